Imports System.Net.Sockets

''' <summary>
''' Checks the registration window's key boxes, the removal of a stored key and the key conflict
''' reported over UDP. TypeKeys sends real keystrokes through xdotool, while EnterKey fills the five
''' boxes directly on the program's thread.
''' </summary>
Public Class LicenceTests
    Private Shared Sub TypeKeys(ByVal p As RunningProgram, ByVal text As String)
        Process.Start("xdotool", "windowfocus --sync " & p.Run(Function() p.Reg.Handle).ToString()).WaitForExit()
        ' The program takes the X focus event in its own time; the key box is focused after it.
        Threading.Thread.Sleep(500)
        p.Run(Function() p.Reg.txtKey1.Focus())
        ' Ctrl is pressed and let go first: Mono can miss the release of Ctrl+PrintScreen's Ctrl while the hot
        ' key grab holds the keyboard, and would then take the digits as Ctrl+digit.
        Process.Start("xdotool", "key ctrl type --delay 50 " & text).WaitForExit()
        ' Waits for the typed keys to be handled before the boxes are read.
        Threading.Thread.Sleep(500)
    End Sub

    Private Shared Sub EnterKey(ByVal p As RunningProgram, ByVal key As String())
        p.Run(Sub()
                  ' Set straight in the boxes, the key skips the per-key filtering that TypeKeys
                  ' goes through.
                  p.Reg.txtKey1.Text = key(0) : p.Reg.txtKey2.Text = key(1) : p.Reg.txtKey3.Text = key(2)
                  p.Reg.txtKey4.Text = key(3) : p.Reg.txtKey5.Text = key(4)
              End Sub)
    End Sub

    <Fact>
    Public Sub RegistrationTakesDigitsOnlyMovesOnAfterFourAndRefusesWrongKey()
        Using p As New RunningProgram()
            p.Run(Sub() p.Main.btnLicense.PerformClick())
            Assert.True(p.Run(Function() p.Reg.Visible))
            ' The letter is dropped and the first four digits fill txtKey1, after which focus
            ' moves on, so "567" lands in txtKey2.
            TypeKeys(p, "12a34567")
            Assert.Equal("1234", p.Run(Function() p.Reg.txtKey1.Text))
            Assert.Equal("567", p.Run(Function() p.Reg.txtKey2.Text))
            p.Run(Sub() p.Reg.btnOk.PerformClick())
            Assert.Equal({"ライセンスキーが正しくありません。"}, p.Messages)
            Assert.True(p.Run(Function() p.Reg.Visible))
            Assert.False(p.Run(Function() p.Reg.bLicenseKey))
        End Using
    End Sub

    <Fact>
    Public Sub RemovingTheKeyClearsItAndShowsTheLicenceButton()
        Using p As New RunningProgram()
            EnterKey(p, {"1234", "5678", "9012", "3456", "0000"})
            p.Run(Sub() p.Main.btnLicense.Visible = False)
            ' lblLicenseKey_Click is not public, so it is found and called through reflection.
            Dim click = GetType(frmMain).GetMethod("lblLicenseKey_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            ' No answer is queued, so the harness answers the question No and the key stays.
            p.Run(Sub() click.Invoke(p.Main, {p.Main.lblLicenseKey, EventArgs.Empty}))
            Assert.Equal("1234", p.Run(Function() p.Reg.txtKey1.Text))
            p.Answers.Enqueue(DialogResult.Yes)
            p.Run(Sub() click.Invoke(p.Main, {p.Main.lblLicenseKey, EventArgs.Empty}))
            Assert.Equal("", p.Run(Function() p.Reg.txtKey1.Text & p.Reg.txtKey5.Text))
            Assert.True(p.Run(Function() p.Main.btnLicense.Visible))
        End Using
    End Sub

    <Fact>
    Public Sub SameKeyFromAnotherMachineIsAConflictAndClearsTheKey()
        Using p As New RunningProgram(), sender As New UdpClient()
            EnterKey(p, {"1234", "5678", "9012", "3456", "0000"})
            ' The packet is the twenty key digits, a space and a machine name in Shift_JIS, sent
            ' to the UDP port the program reads; this machine's own name brings no message.
            Dim ownName = Text.Encoding.GetEncoding("shift_jis").GetBytes("12345678901234560000 " & Environment.MachineName)
            sender.Send(ownName, ownName.Length, "127.0.0.1", 55187)
            Threading.Thread.Sleep(1000)
            Assert.Empty(p.Messages)
            Dim otherName = Text.Encoding.GetEncoding("shift_jis").GetBytes("12345678901234560000 OTHER-PC")
            sender.Send(otherName, otherName.Length, "127.0.0.1", 55187)
            ' Waits up to five seconds, in 100 ms steps, for the conflict to clear the key.
            For i = 1 To 50
                If p.Run(Function() p.Reg.txtKey1.Text) = "" Then Exit For
                Threading.Thread.Sleep(100)
            Next
            Assert.Contains("キー競合発生", Assert.Single(p.Messages))
            Assert.Equal("", p.Run(Function() p.Reg.txtKey1.Text & p.Reg.txtKey5.Text))
        End Using
    End Sub
End Class
