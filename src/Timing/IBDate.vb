Namespace Timing
''' <summary>
''' Date helper of the library; CreaFileXLS holds one instance and calls none of its members.
''' </summary>
Public Class IBDate
End Class
End Namespace
