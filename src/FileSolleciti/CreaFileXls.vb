Namespace FileSolleciti
''' <summary>
''' Holds the paths and options for building a spreadsheet from a text file.
''' </summary>
Public Class CreaFileXLS
    '*******************************************************************************************
    '                               Variabili private della classe
    '-------------------------------------------------------------------------------------------
    Dim IB_Date As New LanroNor.Timing.IBDate
#Region "Variabili"
    Dim iFileOrigine_TXT As String
    Dim iFileTemplate_XLS As String
    Dim iDestinazione_XLS As String
    ''' <summary>
    ''' No check is made on set: the row count defaults to 0 and takes any integer, negative
    ''' included.
    ''' </summary>
    Dim iTotaleRighe_TXT As Integer
    ''' <summary>
    ''' Defaults to False, and the path fields default to Nothing until set.
    ''' </summary>
    Dim bCreaFileXLS As Boolean
#End Region

#Region "Proprieta'"
    '*******************************************************************************************
    '                                    Proprieta'
    '-------------------------------------------------------------------------------------------
    Public Property CreaFileXLS As Boolean
        Get
            Return bCreaFileXLS
        End Get
        Set(ByVal value As Boolean)
            bCreaFileXLS = value
        End Set
    End Property
    Public Property TotaleRighe_TXT As Integer
        Get
            Return iTotaleRighe_TXT
        End Get
        Set(ByVal value As Integer)
            iTotaleRighe_TXT = value
        End Set
    End Property
    Public Property FileOrigine_TXT As String
        Get
            Return iFileOrigine_TXT
        End Get
        Set(ByVal value As String)
            iFileOrigine_TXT = value
        End Set
    End Property
    Public Property FileTemplate_XLS As String
        Get
            Return iFileTemplate_XLS
        End Get
        Set(ByVal value As String)
            iFileTemplate_XLS = value
        End Set
    End Property
    Public Property Destinazione_XLS As String
        Get
            Return iDestinazione_XLS
        End Get
        Set(ByVal value As String)
            iDestinazione_XLS = value
        End Set
    End Property
#End Region


    '*******************************************************************************************
    '                                   Metodi pubblici della classe
    '-------------------------------------------------------------------------------------------
    Public Sub Genera_XLS_From_TXT()

    End Sub
End Class
End Namespace
