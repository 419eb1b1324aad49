Imports LanroNor.COM
Imports LanroNor.IOUtils
Imports Xunit

Public Class UtilityTests
    <Fact>
    Public Sub IsNetworkDrive_LocalOrUnknownRootIsNot()
        ' The local temp folder is not a network drive, and neither is a relative path with no
        ' drive root.
        Assert.False(New UtilitaIO().isNetworkDrive(IO.Path.GetTempPath))
        Assert.False(New UtilitaIO().isNetworkDrive("relative\file.txt"))
    End Sub

    <Fact>
    Public Sub KillCom_SkipsWhatIsNotACOMObject()
        ' The test passes if none of these calls throws, whether it gets a plain object, Nothing,
        ' a list holding either, or no list.
        KillCom.Obj(New Object())
        KillCom.Obj(Nothing)
        KillCom.KillList(New List(Of Object) From {New Text.StringBuilder(), Nothing})
        KillCom.KillList(Nothing)
    End Sub
End Class
