''' <summary>
''' Drives screen capture to file through the main window, then checks the saved PNG and the use
''' count kept in license.dat. ShowCover and LicenseData set up the screen and the stored count
''' before a run, and UseCount reads the count back from the file afterwards.
''' </summary>
Public Class CaptureTests
    ''' <summary>Shows a white window of the given bounds on the program's thread, so the capture is not all black.</summary>
    Public Shared Function ShowCover(ByVal p As RunningProgram, ByVal bounds As Rectangle) As Form
        Return p.Run(Function()
                         Dim cover As New Form With {.FormBorderStyle = FormBorderStyle.None, .BackColor = Color.White, .StartPosition = FormStartPosition.Manual, .Bounds = bounds, .Text = "cover"}
                         cover.Show()
                         ' Bounds is given again once the window is shown, so the shown cover
                         ' keeps the size and place asked for.
                         cover.Bounds = bounds
                         Return cover
                     End Function)
    End Function

    ''' <summary>A license.dat with no key and the given use count.</summary>
    Public Shared Function LicenseData(ByVal count As Integer) As String
        ' Five empty lines come before the count, so the count sits at line index 5;
        ' LicenseData(3) gives five CrLf pairs, then "3" and a CrLf.
        Return String.Concat(Enumerable.Repeat(vbCrLf, 5)) & count & vbCrLf
    End Function

    Public Shared Function UseCount(ByVal p As RunningProgram) As Integer
        Return Integer.Parse(IO.File.ReadAllLines(IO.Path.Combine(p.DataDir, "license.dat"))(5))
    End Function

    <Fact>
    Public Sub ScreenIsSavedAsPngInOutputFolderAndCounted()
        Using p As New RunningProgram(LicenseData(3))
            ShowCover(p, Screen.PrimaryScreen.Bounds)
            p.Run(Sub()
                      p.Main.rdoFile.Checked = True
                      p.Main.btnOutput.PerformClick()
                  End Sub)
            Dim files = IO.Directory.GetFiles(p.OutputDir, "*.png")
            Assert.Single(files)
            Using saved As New Bitmap(files(0))
                Assert.Equal(SystemInformation.VirtualScreen.Size, saved.Size)
            End Using
            ' The stored count of 3 goes up by one for the saved capture.
            Assert.Equal(4, UseCount(p))
            Assert.True(p.Run(Function() p.Main.Visible))
        End Using
    End Sub

    <Fact>
    Public Sub AllBlackCaptureOfSecondMonitorWithOneScreenSavesAndCountsNothing()
        Using p As New RunningProgram()
            p.Run(Sub()
                      p.Main.rdoFile.Checked = True
                      p.Main.rdoScreen2.Checked = True
                      p.Main.btnOutput.PerformClick()
                  End Sub)
            ' With one monitor the second screen captures all black, so no output folder is even
            ' created and the count stays 0.
            Assert.False(IO.Directory.Exists(p.OutputDir))
            Assert.Equal(0, p.Run(Function() p.Reg.iExecCount))
        End Using
    End Sub
End Class
