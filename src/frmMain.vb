' Captures all monitors, one monitor, or the foreground window into picMain, then saves it as a
' timestamped PNG or prints it scaled to the page. A capture starts from btnOutput or a global
' PrintScreen hotkey, and Ctrl+PrintScreen switches to window capture through the
' bCaptureActiveWindow flag. btnOutput_Click hides the form and calls printScreen or printWindow,
' which replace picMain.Image. It then calls printImage, which skips an all-black image, writes or
' prints the rest, and counts the use. Settings and licence state live in frmSwReg, which is
' loaded at startup and saved on each counted use and on close.
Imports System.IO
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports Microsoft.Win32


Public Class frmMain
    Private Const APPLICATION_NAME As String = "らくらく画面印刷"
    Private Const FILE_LOG As String = "parameter.txt"
    ''' <summary>
    ''' Folder passed to frmSwReg for loading and saving settings.
    ''' </summary>
    Public sDir1 As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\VELDEVIA\" & "らくらく画面印刷"
    ''' <summary>
    ''' Folder under My Pictures where file-mode captures are written as PNGs; it is created on
    ''' demand before saving or opening.
    ''' </summary>
    Public sDir3 As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyPictures), "らくらく画面印刷")
    ''' <summary>
    ''' Page margin in millimetres; prtMain_PrintPage multiplies by 10/2.54 to get hundredths of an
    ''' inch, so 15 becomes 59 on each side.
    ''' </summary>
    Public iMargin As Integer = 15
    ''' <summary>
    ''' Extra horizontal and vertical shift of the printed image, converted with the same millimetre
    ''' formula as iMargin.
    ''' </summary>
    Public iSegX As Integer = 0
    Public iSegY As Integer = 0


    'システムホットキーインスタンス
    Private hotkeyPrintScreen As HotKey
    Private hotkeyCtrlPrintScreen As HotKey
    ''' <summary>
    ''' True only while hotkeyCtrlPrintScreen_Pressed is running btnOutput_Click, telling it to
    ''' capture the foreground window instead of a screen.
    ''' </summary>
    Private bCaptureActiveWindow As Boolean = False


    <StructLayout(LayoutKind.Sequential)> Private Structure RECT
        Dim left As Integer
        Dim top As Integer
        Dim right As Integer
        Dim bottom As Integer
    End Structure

    Private Declare Function GetWindowDC _
    Lib "user32.dll" ( _
    ByVal hwnd As IntPtr) _
    As IntPtr

    Private Declare Function ReleaseDC _
    Lib "user32.dll" ( _
    ByVal hwnd As IntPtr, _
    ByVal hdc As IntPtr) _
    As Integer

    Private Declare Function GetForegroundWindow _
    Lib "user32.dll" () _
    As IntPtr

    Private Declare Function GetWindowRect _
    Lib "user32.dll" ( _
    ByVal hwnd As IntPtr, _
    ByRef lpRect As RECT) _
    As Integer

    Declare Auto Function FindWindow Lib "user32.dll" Alias "FindWindow" (<MarshalAs(UnmanagedType.LPTStr)> ByVal lpClassName As String, _
    <MarshalAs(UnmanagedType.LPTStr)> ByVal lpWindowName As String) As IntPtr

    Declare Function SetForegroundWindow Lib "user32.dll" Alias "SetForegroundWindow" _
    (ByVal hWnd As IntPtr) As Boolean

    ''' <summary>
    ''' Errors from frmSwReg.saveData are swallowed, so callers such as printImage and btnOk_Click
    ''' continue even if the settings cannot be written.
    ''' </summary>
    Public Sub saveData()
        Try
            frmSwReg.saveData(sDir1)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Each startup step is wrapped separately so a failure loading settings does not stop the
    ''' socket from opening or the hotkeys from being registered.
    ''' </summary>
    Private Sub frmMain_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Try
            frmSwReg.loadData(sDir1)
        Catch ex As Exception
        End Try
        Try
            frmSwReg.openSocket()
        Catch ex As Exception
        End Try
        ' PrintScreen alone runs the normal capture path, with the screen chosen by the radio
        ' buttons.
        hotkeyPrintScreen = New HotKey(0, Keys.PrintScreen)
        AddHandler hotkeyPrintScreen.Pressed, AddressOf btnOutput_Click
        hotkeyCtrlPrintScreen = New HotKey(HotKey.MOD_CONTROL, Keys.PrintScreen)
        AddHandler hotkeyCtrlPrintScreen.Pressed, AddressOf hotkeyCtrlPrintScreen_Pressed

        ' bLicenseKey is read after loadData, so the label shows the four stored key parts joined
        ' by hyphens.
        If frmSwReg.bLicenseKey Then

            lblLicenseKey.Text = frmSwReg.txtKey1.Text & "-"
            lblLicenseKey.Text = lblLicenseKey.Text & frmSwReg.txtKey2.Text & "-"
            lblLicenseKey.Text = lblLicenseKey.Text & frmSwReg.txtKey3.Text & "-"
            lblLicenseKey.Text = lblLicenseKey.Text & frmSwReg.txtKey4.Text
            btnLicense.Visible = False
            frmSwReg.sendSocket()
        Else
            btnLicense.Visible = True
        End If


    End Sub

    Private Sub frmMain_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            saveData()
            frmSwReg.closeSocket()
            hotkeyPrintScreen.Dispose()
            hotkeyCtrlPrintScreen.Dispose()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The flag is set only for the duration of the call, so the button and the plain hotkey always
    ''' capture a screen.
    ''' </summary>
    Private Sub hotkeyCtrlPrintScreen_Pressed(sender As Object, e As EventArgs)
        bCaptureActiveWindow = True
        btnOutput_Click(sender, e)
        bCaptureActiveWindow = False
    End Sub

    ''' <summary>
    ''' Index -1 captures the whole virtual screen spanning every monitor, whose origin can be
    ''' negative when a monitor sits left of or above the primary one; 0 and up selects
    ''' Screen.AllScreens(Index).
    ''' </summary>
    Private Sub printScreen(ByVal Index As Integer)
        'キャプチャするスクリーン領域を作成する。
        Dim intCaptWidth As Integer
        Dim intCaptHeight As Integer
        Dim scrBounds As Rectangle
        Dim ptStartP As System.Drawing.Point
        Dim myBitmap As Bitmap
        Dim g As Graphics
        ' If a window with this exact title exists, it is brought to the front before the copy so
        ' it appears in the capture.
        Dim hWnd = FindWindow(vbNullString, "印刷")
        If hWnd.Equals(IntPtr.Zero) = False Then
            SetForegroundWindow(hWnd)
        End If
        If Index < 0 Then
            'すべてのキャプチャする幅を合計する。
            intCaptWidth = SystemInformation.VirtualScreen.Width
            intCaptHeight = SystemInformation.VirtualScreen.Height
            myBitmap = New Bitmap(intCaptWidth, intCaptHeight)
            g = Graphics.FromImage(myBitmap)
            g.CopyFromScreen(SystemInformation.VirtualScreen.Location, New Point(0, 0), myBitmap.Size)
        Else
            'スクリーンの境界を得る。
            scrBounds = System.Windows.Forms.Screen.AllScreens(Index).Bounds
            intCaptWidth = scrBounds.Width
            intCaptHeight = scrBounds.Height
            myBitmap = New Bitmap(intCaptWidth, intCaptHeight)
            g = Graphics.FromImage(myBitmap)
            ptStartP = scrBounds.Location
            g.CopyFromScreen(ptStartP, New Point(0, 0), myBitmap.Size)
        End If
        ' 描画リソースの解放
        g.Dispose()
        ' The previous capture is disposed before being replaced so each capture does not keep its
        ' bitmap alive.
        If picMain.Image IsNot Nothing Then picMain.Image.Dispose()
        picMain.Image = myBitmap
    End Sub
    ''' <summary>
    ''' Copies the screen pixels inside the foreground window's rectangle, so anything overlapping
    ''' that window is captured too. If the titled window from printScreen exists, it is made
    ''' foreground first and becomes the captured window.
    ''' </summary>
    Private Sub printWindow()
        Dim hWnd = FindWindow(vbNullString, "印刷")
        If hWnd.Equals(IntPtr.Zero) = False Then
            SetForegroundWindow(hWnd)
        End If
        Dim hWndActive As IntPtr = GetForegroundWindow()
        Dim hDC As IntPtr = GetWindowDC(hWndActive)
        Dim winRect As RECT = New RECT()
        GetWindowRect(hWndActive, winRect)
        Dim myBitmap As Bitmap = New Bitmap(winRect.right - winRect.left, winRect.bottom - winRect.top)
        Dim g As Graphics = Graphics.FromImage(myBitmap)
        g.CopyFromScreen(New Point(winRect.left, winRect.top), _
                         New Point(0, 0), myBitmap.Size)
        ' 描画リソースの解放
        g.Dispose()
        ReleaseDC(hWndActive, hDC)
        If picMain.Image IsNot Nothing Then picMain.Image.Dispose()
        picMain.Image = myBitmap
    End Sub

    ''' <summary>
    ''' Samples a 5 by 5 grid over the middle half of the image and treats the capture as empty when
    ''' every sample is pure black. For a height of 1080 the rows are 270, 405, 540, 675 and 810.
    ''' </summary>
    Private Sub printImage()
        Dim myBitmap = CType(picMain.Image, Bitmap)
        'イメージの色を調査していって、最初に黒くない所があったら、そこに Position 
        Dim ySpan As Double
        Dim xSpan As Double
        Dim xCurrent As Double
        Dim yCurrent As Double
        Dim bColor As Boolean
        Dim myColor As Color
        ySpan = myBitmap.Size.Height / 4 * 3 - myBitmap.Size.Height / 4
        xSpan = myBitmap.Size.Width / 4 * 3 - myBitmap.Size.Width / 4
        bColor = False
        For yCurrent = myBitmap.Size.Height / 4 To myBitmap.Size.Height / 4 * 3 Step ySpan / 4
            For xCurrent = myBitmap.Size.Width / 4 To myBitmap.Size.Width / 4 * 3 Step xSpan / 4
                myColor = myBitmap.GetPixel(xCurrent, yCurrent)
                ' The three channel strings join to "000" only when R, G and B are all zero, since
                ' each part has at least one digit.
                If myColor.R.ToString & myColor.G.ToString & myColor.B.ToString <> "000" Then 'RGBでの確認を行う
                    bColor = True
                    Exit For
                End If
            Next xCurrent
            If bColor = True Then
                Exit For
            End If
        Next yCurrent
        If bColor = False Then
            'カラーイメージが存在しなかったとき
        Else
            If rdoFile.Checked Then
                If Not System.IO.Directory.Exists(sDir3) Then
                    System.IO.Directory.CreateDirectory(sDir3)
                    If Not System.IO.Directory.Exists(sDir3) Then
                        Exit Sub
                    End If
                End If
                ' The file name has one-second resolution, so two saves within the same second use
                ' the same path.
                myBitmap.Save(Path.Combine(sDir3, Format(Now(), "yyyy年MM月dd日HH時mm分ss秒") & ".png"), ImageFormat.Png)
            Else
                ' Static, so it persists across calls; it stops a hotkey pressed while the print
                ' dialog is open from opening a second dialog, because ShowDialog keeps processing
                ' messages.
                Static bDialog As Boolean = False
                If chkSelect.Checked Then
                    If bDialog Then Exit Sub
                    SetForegroundWindow(MyBase.Handle)
                    bDialog = True
                    Dim dialog As New PrintDialog
                    Dim i As Integer

                    dialog.Document = prtMain
                    If dialog.ShowDialog() = DialogResult.OK Then
                        bDialog = False
                        ' Waits about one second while pumping messages so the dialog has closed
                        ' before printing starts.
                        For i = 1 To 100
                            Application.DoEvents()
                            System.Threading.Thread.Sleep(10)
                        Next i
                    Else
                        bDialog = False
                        Exit Sub
                    End If
                End If
                Dim intHeight As Integer
                Dim intWidth As Integer
                Dim state As Boolean
                intHeight = picMain.Image.Height
                intWidth = picMain.Image.Width
                state = prtMain.DefaultPageSettings.Landscape
                ' Orientation follows the image: wider than tall prints landscape. The user's
                ' setting is saved first and restored after the synchronous Print call.
                If intHeight / intWidth < 1 Then
                    prtMain.DefaultPageSettings.Landscape = True
                Else
                    prtMain.DefaultPageSettings.Landscape = False
                End If
                prtMain.Print()
                prtMain.DefaultPageSettings.Landscape = state
            End If
            ' The counter stops at 30000 and is saved after each successful capture. Above 25
            ' without a licence, every further capture shows the notice and brings up frmSwReg.
            If frmSwReg.iExecCount < 30000 Then
                frmSwReg.iExecCount = frmSwReg.iExecCount + 1
                saveData()
            End If
            If Not frmSwReg.bLicenseKey And 25 < frmSwReg.iExecCount Then
                Me.TopMost = True
                MessageBox.Show(Me, "≪ 試用回数の上限到達 ≫" & vbCr & vbCr & "ご利用を完了する場合は、" & vbCr & "らくらく画面印刷を、アンインストールしてください。" & vbCr & vbCr & "継続してご利用いただく場合は、" & vbCr & "ライセンスキーをご登録のほど、よろしくお願い申し上げます。", APPLICATION_NAME, MessageBoxButtons.OK, MessageBoxIcon.Stop)
                Me.TopMost = False
                Me.WindowState = FormWindowState.Minimized
                frmSwReg.Visible = True
                frmSwReg.TopMost = True
            End If
        End If
    End Sub


    ''' <summary>
    ''' Fits the image inside the margins while keeping its aspect ratio, filling one dimension and
    ''' centring along the other. Example: a 732×900 printable area and a 1920×1080 image give ratio
    ''' 0.5625 ≤ 1.23, so height 412 and a vertical offset of 244.
    ''' </summary>
    Private Sub prtMain_PrintPage(ByVal sender As Object, _
                                  ByVal e As System.Drawing.Printing.PrintPageEventArgs) _
                              Handles prtMain.PrintPage
        Dim dblSrcRatio As Double, dblDstRatio As Double
        Dim intWidth As Integer, intHeight As Integer
        Dim intMarginX As Integer
        Dim intSegX As Integer, intSegY As Integer
        Dim intOffsetPos As Integer
        Dim intW As Integer, intH As Integer
        Try
            ' PageBounds is in hundredths of an inch, so the millimetre settings are scaled by
            ' 10/2.54.
            intMarginX = CInt(iMargin * 10 / 2.54)
            intSegX = CInt(iSegX * 10 / 2.54)
            intSegY = CInt(iSegY * 10 / 2.54)
            intWidth = e.PageBounds.Width - intMarginX * 2
            intHeight = e.PageBounds.Height - intMarginX * 2
            ' Mono reports a landscape page's bounds upright, so they are turned here.
            If e.PageSettings.Landscape And intWidth < intHeight Then
                intWidth = e.PageBounds.Height - intMarginX * 2
                intHeight = e.PageBounds.Width - intMarginX * 2
            End If
            dblDstRatio = intHeight / intWidth
            dblSrcRatio = picMain.Image.Height / picMain.Image.Width
            intOffsetPos = 0
            '出力先を指定してDrawImage
            If dblSrcRatio <= dblDstRatio Then
                intH = CInt(intWidth * dblSrcRatio)
                intOffsetPos = CInt((intHeight - intH) / 2)
                e.Graphics.DrawImage(picMain.Image, e.PageBounds.X + intMarginX + intSegX, e.PageBounds.Y + intOffsetPos + intMarginX + intSegY, intWidth, intH)
            Else
                intW = CInt(intHeight / dblSrcRatio)
                intOffsetPos = CInt((intWidth - intW) / 2)
                e.Graphics.DrawImage(picMain.Image, e.PageBounds.X + intOffsetPos + intMarginX + intSegX, e.PageBounds.Y + intMarginX + intSegY, intW, intHeight)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub dispWebPage_Click(sender As Object, e As EventArgs)
        System.Diagnostics.Process.Start("https://support.example/ps.htm")
    End Sub

    Private Sub setLicense_Click(sender As Object, e As EventArgs) Handles btnLicense.Click
        Me.WindowState = FormWindowState.Minimized
        frmSwReg.Visible = True
        frmSwReg.TopMost = True
    End Sub

    Private Sub btnSupportPage_Click(sender As Object, e As EventArgs) Handles btnSupportPage.Click
        Me.WindowState = FormWindowState.Minimized
        System.Diagnostics.Process.Start("https://support.example/")
    End Sub

    ''' <summary>
    ''' No is the default button, so pressing Enter keeps the application running.
    ''' </summary>
    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        Dim r As DialogResult
        r = MessageBox.Show("らくらく画面印刷を終了します。" & vbCr & "よろしいですか？", APPLICATION_NAME, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2)
        If r = DialogResult.No Then
            Exit Sub
        Else
            saveData()
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Acts only when the clock reads 10:30, 13:30 or 16:30, on every tick during that minute. With
    ''' a licence it calls sendSocket; without one it brings up frmSwReg once the use count reaches
    ''' 30.
    ''' </summary>
    Private Sub timMain_Tick(sender As Object, e As EventArgs) Handles timMain.Tick
        Try
            Dim sTime As String
            Dim dt As DateTime = DateTime.Now
            sTime = dt.ToString("HH:mm")
            If Mid(sTime, 4, 2) = "30" And (Mid(sTime, 1, 2) = "10" Or Mid(sTime, 1, 2) = "13" Or Mid(sTime, 1, 2) = "16") Then
                If frmSwReg.bLicenseKey Then
                    frmSwReg.sendSocket()
                Else
                    If 30 <= frmSwReg.iExecCount Then
                        frmSwReg.Visible = True
                        frmSwReg.TopMost = True
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub openFolder_Click(sender As Object, e As EventArgs) Handles btnOpenFolder.Click
        Me.WindowState = FormWindowState.Minimized
        Try
            If Not System.IO.Directory.Exists(sDir3) Then
                System.IO.Directory.CreateDirectory(sDir3)
                If Not System.IO.Directory.Exists(sDir3) Then
                    Exit Sub
                End If
            End If
            Process.Start(sDir3)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnMin_Click(sender As Object, e As EventArgs) Handles btnMin.Click
        Me.WindowState = FormWindowState.Minimized
    End Sub

    ''' <summary>
    ''' Minimizes and hides the form, then pumps messages for about a second so the form is gone
    ''' from the screen before the pixels are copied.
    ''' </summary>
    Private Sub btnOutput_Click(sender As Object, e As EventArgs) Handles btnOutput.Click
        Dim i As Integer
        Dim monitorIndex As Integer
        Me.WindowState = FormWindowState.Minimized
        Me.Visible = False

        For i = 1 To 100
            Application.DoEvents()
            System.Threading.Thread.Sleep(10)
        Next i
        monitorIndex = 0
        If rdoVirtual.Checked Then
            monitorIndex = -1
        Else
            If rdoScreen1.Checked = True Then
                monitorIndex = 0
            End If
            ' Screen 2 is chosen only if at least two screens exist; otherwise the index stays 0
            ' and the primary screen is captured.
            If rdoScreen2.Checked = True And 1 < System.Windows.Forms.Screen.AllScreens.GetLength(0) Then
                monitorIndex = 1
            End If
        End If

        If bCaptureActiveWindow Then
            printWindow()
        Else
            printScreen(monitorIndex)
        End If
        printImage()
        Me.Visible = True
    End Sub

    ''' <summary>
    ''' Clears all five key boxes and lets frmSwReg.checkLicense re-evaluate the licence state, then
    ''' shows the licence button again.
    ''' </summary>
    Private Sub lblLicenseKey_Click(sender As Object, e As EventArgs) Handles lblLicenseKey.Click
        Dim r As DialogResult
        r = MessageBox.Show("ライセンスキーを削除しても、よろしいですか？", APPLICATION_NAME, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2)
        '判定
        If r = DialogResult.Yes Then
            frmSwReg.txtKey1.Text = ""
            frmSwReg.txtKey2.Text = ""
            frmSwReg.txtKey3.Text = ""
            frmSwReg.txtKey4.Text = ""
            frmSwReg.txtKey5.Text = ""
            frmSwReg.checkLicense()
            btnLicense.Visible = True
        Else
            Return
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the key label and button visibility from frmSwReg on every resize, including
    ''' restore from minimized.
    ''' </summary>
    Private Sub frmMain_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        If frmSwReg.bLicenseKey Then
            lblLicenseKey.Text = frmSwReg.txtKey1.Text & "-"
            lblLicenseKey.Text = lblLicenseKey.Text & frmSwReg.txtKey2.Text & "-"
            lblLicenseKey.Text = lblLicenseKey.Text & frmSwReg.txtKey3.Text & "-"
            lblLicenseKey.Text = lblLicenseKey.Text & frmSwReg.txtKey4.Text
            btnLicense.Visible = False
        Else
            btnLicense.Visible = True
        End If

    End Sub
End Class
