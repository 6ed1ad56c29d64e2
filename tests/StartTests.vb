Public Class StartTests
    <Fact>
    Public Sub StartOpensMainWindowWithDataLoaded()
        ' A key that fails the check is dropped at load; the use count is kept.
        Using p As New RunningProgram("1234" & vbCrLf & "5678" & vbCrLf & "9012" & vbCrLf & "3456" & vbCrLf & "0000" & vbCrLf & "7" & vbCrLf)
            Assert.Equal("VELDEVIA らくらく画面印刷 Ver.11.7", p.Run(Function() p.Main.Text))
            Assert.True(p.Run(Function() p.Main.btnLicense.Visible))
            Assert.NotNull(p.Run(Function() p.Main.Icon))
            Assert.NotNull(p.Run(Function() p.Main.btnOutput.Image))
            Assert.Equal(7, p.Run(Function() p.Reg.iExecCount))
            Assert.False(p.Run(Function() p.Reg.bLicenseKey))
            Assert.Equal("", p.Run(Function() p.Reg.txtKey1.Text))
        End Using
    End Sub
End Class
