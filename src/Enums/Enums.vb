Namespace Enums
    ''' <summary>
    ''' Orientamento delle pagine, come lo prende ImageHelper
    ''' </summary>
    Public Enum EnOrientamento
        Verticale
        Orizzontale
        Originale
    End Enum

    ''' <summary>
    ''' Senso di rotazione delle pagine, come lo prende ImageHelper
    ''' </summary>
    Public Enum EnSensoRotazione
        SensoOrario
        SensoAntiorario
    End Enum
End Namespace
