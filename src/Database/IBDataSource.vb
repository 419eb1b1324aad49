Namespace Database
<ComClass(IBDataSource.ClassId, IBDataSource.InterfaceId, IBDataSource.EventsId)> _
Public Class IBDataSource
    Public Const ClassId As String = "71532d37-cc1e-4416-af19-9524a24a02ad"
    Public Const InterfaceId As String = "8f7ea12c-9f0d-4928-9037-22dca51d3118"
    Public Const EventsId As String = "3db567c2-16e2-4c0d-97ac-27b9d78ca865"

    Public Dati As Object()

    Public Enum TypeConnectionString
        PSQL_FROM_BSW
    End Enum

    ''' <summary>
    ''' Request codes for SQLConfigDataSource as defined by the ODBC installer API; only the add
    ''' code is used here.
    ''' </summary>
    Const ODBC_ADD_SYS_DSN As Integer = 4
    Const ODBC_CONFIG_SYS_DSN As Integer = 5
    Const ODBC_REMOVE_SYS_DSN As Integer = 6

    ''' <summary>
    ''' Registers a system DSN and returns True only when the installer call returns nonzero.
    ''' </summary>
    Public Function createForPervasive(ByVal data_source_name As String, ByVal DDF_path As String, ByVal Data_path As String) As Boolean
        Dim Driver As String = ""
        Dim Attributes As String = ""

        'Let's define the connection string for the PSQL (Pervasive) ODBC driver
        Driver = "Pervasive Software ODBC-32"
        ' Attributes are key=value pairs, each ending in Chr(0); one more Chr(0), added in the call,
        ' closes the list. They go as bytes: Mono would cut a String at its first Chr(0).
        Attributes = "DSN=" & data_source_name & Chr(0)
        Attributes = Attributes & "DESCRIPTION=Pervasive Software ODBC Interface" & Chr(0)
        Attributes = Attributes & "DDFPATH=" & DDF_path & Chr(0)
        Attributes = Attributes & "DATAPATH=" & Data_path & Chr(0)
        Attributes = Attributes & "LOGINSCRIPT=Set StringNull = ''" & Chr(0)
        Attributes = Attributes & "NULLENABLED=NO" & Chr(0)
        Attributes = Attributes & "FEATURESUSED=YES" & Chr(0)
        ' il datefromat NON deve essere messo a UK, ma deve essere usata l'impostazione predefinita (MDY)
        Attributes = Attributes & "DATEFORMAT=MDY" & Chr(0)
        'Let's make the call
        If SQLConfigDataSource(0, ODBC_ADD_SYS_DSN, Driver, System.Text.Encoding.Default.GetBytes(Attributes & Chr(0))) Then
            'Success!!! 
            Return True
        Else
            'Whack! failed
            Return False
        End If
    End Function

    ''' <summary>
    ''' hwndParent 0 shows no dialog, so the call runs without prompting.
    ''' </summary>
    Private Declare Function SQLConfigDataSource Lib "ODBCCP32.DLL" (ByVal hwndParent As Integer, ByVal fRequest As Integer, ByVal lpszDriver As String, ByVal lpszAttributes As Byte()) As Integer

End Class
End Namespace
