Imports System.Reflection

Public Class TCPIPTests
    Private ReadOnly Program As Assembly = GetType(DranoliaTCPIP.frmMain).Assembly

    Public Sub New()
        CleanFolder()
    End Sub

    <Fact>
    Public Sub FirstStartAsksForSettingsThenReadsThemBack()
        OnUiThread(Sub()
                       Dim titles = AnswerDialogs(Sub(m) Click(m, "OK"),
                                                  Password("changeme"),
                                                  Sub(s)
                                                      Type(s, "txtIpAddress", "127.0.0.1")
                                                      Type(s, "txtPort", "1")
                                                      Type(s, "txtRoutine", "1")
                                                      Click(s, "Save")
                                                  End Sub)
                       Dim f = DefaultForm(Program, "frmMain")
                       f.Show()
                       Assert.Equal({"Missing settings", "Password required", "Settings"}, titles.ToArray())
                       Assert.Equal("127.0.0.1", ReadFile("PBX_IPAddr.txt"))
                       Assert.Equal(1, GetField(f, "gbl_Port"))
                       Finish(f)
                   End Sub)
    End Sub
End Class
