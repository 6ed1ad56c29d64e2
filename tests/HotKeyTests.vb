''' <summary>
''' Presses the print-screen hot keys on the X display through xdotool and checks the size of the
''' PNG the program then writes.
''' </summary>
Public Class HotKeyTests
    ''' <summary>Presses keys on the X display, as a person would, and waits for a PNG in the output folder.</summary>
    Private Shared Function PressAndWaitForPng(ByVal p As RunningProgram, ByVal keys As String) As Size
        Process.Start("xdotool", "key " & keys).WaitForExit()
        ' Polls up to 100 times at 100 ms, about ten seconds in all; if no file appears,
        ' Size.Empty is returned, which fails the size check.
        For i = 1 To 100
            If IO.Directory.Exists(p.OutputDir) AndAlso IO.Directory.GetFiles(p.OutputDir).Length > 0 Then
                ' Half a second more lets the program finish writing the first file before it is
                ' opened.
                Threading.Thread.Sleep(500)
                Using saved As New Bitmap(IO.Directory.GetFiles(p.OutputDir)(0))
                    Return saved.Size
                End Using
            End If
            Threading.Thread.Sleep(100)
        Next
        Return Size.Empty
    End Function

    <Fact>
    Public Sub PrintScreenOutputsTheScreen()
        Using p As New RunningProgram()
            CaptureTests.ShowCover(p, Screen.PrimaryScreen.Bounds)
            p.Run(Sub() p.Main.rdoFile.Checked = True)
            Assert.Equal(SystemInformation.VirtualScreen.Size, PressAndWaitForPng(p, "Print"))
        End Using
    End Sub

    <Fact>
    Public Sub CtrlPrintScreenOutputsTheActiveWindow()
        Using p As New RunningProgram()
            Dim cover = CaptureTests.ShowCover(p, New Rectangle(100, 100, 400, 300))
            p.Run(Sub() p.Main.rdoFile.Checked = True)
            ' The cover gets the X focus by its window handle, so ctrl+Print captures just its 400
            ' by 300 area.
            Process.Start("xdotool", "windowfocus --sync " & p.Run(Function() cover.Handle).ToString()).WaitForExit()
            Assert.Equal(New Size(400, 300), PressAndWaitForPng(p, "ctrl+Print"))
        End Using
    End Sub
End Class
