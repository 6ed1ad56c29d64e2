''' <summary>
''' Checks the trial limits on the use count: the limit message once outputs pass 25, and the quit
''' question the registration window's cancel asks from 35 on.
''' </summary>
Public Class TrialTests
    <Fact>
    Public Sub OutputPast25ShowsLimitMessageAndRegistrationWindow()
        Using p As New RunningProgram(CaptureTests.LicenseData(24))
            CaptureTests.ShowCover(p, Screen.PrimaryScreen.Bounds)
            p.Run(Sub()
                      p.Main.rdoFile.Checked = True
                      p.Main.btnOutput.PerformClick()
                  End Sub)
            ' The count of 24 becomes 25 with this output, which is still within the limit.
            Assert.Empty(p.Messages)
            Assert.False(p.Run(Function() p.Reg.Visible))
            p.Run(Sub() p.Main.btnOutput.PerformClick())
            Assert.Contains("試用回数の上限到達", Assert.Single(p.Messages))
            Assert.True(p.Run(Function() p.Reg.Visible))
            ' The over-limit output is still counted, so 25 becomes 26.
            Assert.Equal(26, CaptureTests.UseCount(p))
        End Using
    End Sub

    <Fact>
    Public Sub NotNowHidesBelow35AndAsksToQuitFrom35()
        Using p As New RunningProgram(CaptureTests.LicenseData(34))
            p.Run(Sub()
                      p.Reg.Visible = True
                      p.Reg.btnCancel.PerformClick()
                  End Sub)
            Assert.Empty(p.Messages)
            Assert.False(p.Run(Function() p.Reg.Visible))
            p.Run(Sub()
                      p.Reg.iExecCount = 35
                      p.Reg.Visible = True
                      p.Reg.btnCancel.PerformClick()
                  End Sub)
            ' At 35 cancel asks a question, and the default No answer keeps the window open.
            Assert.Single(p.Messages)
            Assert.True(p.Run(Function() p.Reg.Visible))
            p.Answers.Enqueue(DialogResult.Yes)
            ' BeginInvoke is used instead of Run because the Yes answer ends the program, so the
            ' click is only queued and Ended waits for the thread instead.
            p.Main.BeginInvoke(New Action(AddressOf p.Reg.btnCancel.PerformClick))
            Assert.True(p.Ended())
        End Using
    End Sub

    <Fact>
    Public Sub QuitAsksFirstAndSavesOnYes()
        Using p As New RunningProgram()
            p.Run(Sub()
                      p.Reg.iExecCount = 9
                      p.Main.btnOk.PerformClick()
                  End Sub)
            Assert.Single(p.Messages)
            ' The default No answer keeps the program running.
            Assert.False(p.Ended(500))
            p.Answers.Enqueue(DialogResult.Yes)
            p.Main.BeginInvoke(New Action(AddressOf p.Main.btnOk.PerformClick))
            Assert.True(p.Ended())
            ' The count of 9 set in memory is what the Yes path writes to license.dat.
            Assert.Equal(9, CaptureTests.UseCount(p))
        End Using
    End Sub
End Class
