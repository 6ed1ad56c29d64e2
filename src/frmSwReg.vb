''' <summary>
''' Registration dialog that checks a five-part numeric license key, saves it with a run counter,
''' and broadcasts it on the local subnet so that two machines using the same key can detect each
''' other. loadData reads the key file and calls checkLicense, which recomputes the check digits and
''' updates the main form's label and license button; saveData writes the same layout back.
''' Keystrokes in the five boxes recheck the key through checkLicense, and OK saves through the main
''' form and then calls sendSocket. openSocket must run before receiveCallback can fire; a datagram
''' from another machine carrying this key clears the key and resets bLicenseKey.
''' </summary>
Public Class frmSwReg
   Private Const FILE_LICENSE As String = "license.dat"
   ''' <summary>
   ''' Set by checkLicense and cleared by receiveCallback on a key conflict; loadData and sendSocket
   ''' both use it as a gate.
   ''' </summary>
   Public bLicenseKey As Boolean = False
   Public Const MAX_TRIAL1 As Integer = 25
   Public Const MAX_TRIAL2 As Integer = 30
   Public Const MAX_TRIAL3 As Integer = 35
   ''' <summary>
   ''' Stored as the sixth line of the license file; btnCancel_Click compares it with MAX_TRIAL3.
   ''' </summary>
   Public iExecCount As Integer = 0 ' 起動回数
   Private iLocalPort As Integer = 55187
   ''' <summary>
   ''' Sending and listening use one port, so every instance's broadcast reaches the other instances
   ''' and also its own listener, which receiveCallback filters out by machine name.
   ''' </summary>
   Private iRemotePort As Integer = iLocalPort
   Private objSocket As System.Net.Sockets.UdpClient

   Public Sub loadData(ByVal sDir As String)
      ' A key that is already valid is kept, so the file cannot overwrite it.
      If (bLicenseKey = True) Then Exit Sub

      Dim sFileName As String = sDir & "\" & FILE_LICENSE
      If IO.File.Exists(sFileName) = True Then
         Dim sr As New IO.StreamReader(sFileName, System.Text.Encoding.GetEncoding("shift_jis"))
         ' Each line is read only while data remains, so a short file leaves the later boxes
         ' unchanged.
         If sr.Peek > -1 Then txtKey1.Text = sr.ReadLine
         If sr.Peek > -1 Then txtKey2.Text = sr.ReadLine
         If sr.Peek > -1 Then txtKey3.Text = sr.ReadLine
         If sr.Peek > -1 Then txtKey4.Text = sr.ReadLine
         If sr.Peek > -1 Then txtKey5.Text = sr.ReadLine
         If sr.Peek > -1 Then
            Dim sCount As String = ""
            sCount = sr.ReadLine
            ' An empty count line keeps the current count; a non-integer line makes Integer.Parse
            ' throw out of loadData.
            If 0 < sCount.Length Then
               iExecCount = Integer.Parse(sCount)
            End If
         End If
         checkLicense()
         ' Only the key boxes are cleared, so the run count from the file survives an invalid key.
         If bLicenseKey = False Then
            txtKey1.Text = ""
            txtKey2.Text = ""
            txtKey3.Text = ""
            txtKey4.Text = ""
            txtKey5.Text = ""
         End If
         sr.Close()
      End If
   End Sub

   Public Sub saveData(ByVal sDir As String)
      ' If the directory still cannot be created, nothing is saved and no error is raised.
      If (IO.Directory.Exists(sDir) = False) Then
         IO.Directory.CreateDirectory(sDir)
         If (IO.Directory.Exists(sDir) = False) Then
            Exit Sub
         End If
      End If

      Dim sFileName As String = sDir & "\" & FILE_LICENSE
      ' Overwrites the file, writing five key lines and then the count, the order loadData
      ' expects.
      Dim sw As New IO.StreamWriter(sFileName, False, System.Text.Encoding.GetEncoding("shift_jis"))
      sw.WriteLine(txtKey1.Text)
      sw.WriteLine(txtKey2.Text)
      sw.WriteLine(txtKey3.Text)
      sw.WriteLine(txtKey4.Text)
      sw.WriteLine(txtKey5.Text)
      sw.WriteLine(iExecCount.ToString)
      sw.Close()
   End Sub

   ' チェックデジットの取得する。
   Private Function getCheckDigit() As String
      Dim iDigit0 As Long
      Dim i As Integer
      Dim s As String, sRet As String
      sRet = ""
      ' Every character must be a digit or Long.Parse throws. Typing is filtered by
      ' txtKey_KeyPress, but text loaded from the file is not. Each of the four passes below
      ' yields one digit: each key digit is multiplied by a weight chosen by even or odd position,
      ' XORed with 10 or 5, summed, and the sum is taken mod 10.
      s = txtKey1.Text & txtKey2.Text & txtKey3.Text & txtKey4.Text
      'ややこしいスパゲティコード　結果を出力するためのロジック
      iDigit0 = 0
      For i = 0 To s.Length - 1
         If (i Mod 2 = 0) Then
            ' Multiplication binds tighter than Xor. For a 3 at an even index this adds 3 Xor 10 =
            ' 9; at an odd index it adds 9 Xor 5 = 12.
            iDigit0 = iDigit0 + (Long.Parse(s.Substring(i, 1)) * 1 Xor 10)
         Else
            iDigit0 = iDigit0 + (Long.Parse(s.Substring(i, 1)) * 3 Xor 5)
         End If
      Next
      sRet = sRet & (iDigit0 Mod 10).ToString()
      iDigit0 = 0
      For i = 0 To s.Length - 1
         If (i Mod 2 = 0) Then
            iDigit0 = iDigit0 + (Long.Parse(s.Substring(i, 1)) * 3 Xor 10)
         Else
            iDigit0 = iDigit0 + (Long.Parse(s.Substring(i, 1)) * 7 Xor 5)
         End If
      Next
      sRet = sRet & (iDigit0 Mod 10).ToString()
      iDigit0 = 0
      For i = 0 To s.Length - 1
         If (i Mod 2 = 0) Then
            iDigit0 = iDigit0 + (Long.Parse(s.Substring(i, 1)) * 7 Xor 10)
         Else
            iDigit0 = iDigit0 + (Long.Parse(s.Substring(i, 1)) * 9 Xor 5)
         End If
      Next
      sRet = sRet & (iDigit0 Mod 10).ToString()
      iDigit0 = 0
      For i = 0 To s.Length - 1
         If (i Mod 2 = 0) Then
            iDigit0 = iDigit0 + (Long.Parse(s.Substring(i, 1)) * 9 Xor 10)
         Else
            iDigit0 = iDigit0 + (Long.Parse(s.Substring(i, 1)) * 1 Xor 5)
         End If
      Next
      sRet = sRet & (iDigit0 Mod 10).ToString()
      getCheckDigit = sRet
   End Function

   Public Sub checkLicense()
      Dim sDigit As String
      bLicenseKey = False
      frmMain.btnLicense.Visible = True
      ' The key is checked only when every box is filled to its MaxLength; otherwise bLicenseKey
      ' stays False and the main form's license button stays visible.
      If (txtKey1.Text.Length = txtKey1.MaxLength) And _
         (txtKey2.Text.Length = txtKey2.MaxLength) And _
         (txtKey3.Text.Length = txtKey3.MaxLength) And _
         (txtKey4.Text.Length = txtKey4.MaxLength) And _
         (txtKey5.Text.Length = txtKey5.MaxLength) Then
         sDigit = getCheckDigit()
         ' The fifth group must equal the four computed digits exactly.
         If (txtKey5.Text = sDigit) Then
            ' A correct check digit alone is not enough; the first group must also start with
            ' "15".
            If txtKey1.Text.Substring(0, 2) = "15" Then  'タイプal
               bLicenseKey = True
               ' The main form shows only the first four groups, never the check group.
               frmMain.lblLicenseKey.Text = txtKey1.Text & "-"
               frmMain.lblLicenseKey.Text = frmMain.lblLicenseKey.Text & txtKey2.Text & "-"
               frmMain.lblLicenseKey.Text = frmMain.lblLicenseKey.Text & txtKey3.Text & "-"
               frmMain.lblLicenseKey.Text = frmMain.lblLicenseKey.Text & txtKey4.Text
               frmMain.btnLicense.Visible = False
            End If
         End If
      End If

   End Sub

   Private Sub txtKey_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtKey1.KeyPress, _
      txtKey2.KeyPress, txtKey3.KeyPress, txtKey4.KeyPress, txtKey5.KeyPress
      ' Every key except a digit or backspace is swallowed.
      If ((e.KeyChar < "0"c Or "9"c < e.KeyChar) And (e.KeyChar <> vbBack)) Then
         e.Handled = True
      End If
      If ("0"c <= e.KeyChar And e.KeyChar <= "9"c) Then
         ' KeyPress fires before the character is added, so a length of MaxLength - 1 means this
         ' digit fills the box. Focus then moves on, and from the last box it wraps to txtKey1.
         If (CType(sender, TextBox).Text.Length = CType(sender, TextBox).MaxLength - 1) Then
            If CType(sender, TextBox).Name = "txtKey5" Then
               txtKey1.Focus()
            Else
               Me.SelectNextControl(Me.ActiveControl, True, True, True, True)
            End If
         End If
      End If
   End Sub

   Private Sub txtKey_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtKey1.KeyUp, _
      txtKey2.KeyUp, txtKey3.KeyUp, txtKey4.KeyUp, txtKey5.KeyUp
      ' Rechecking on every key release keeps the main form's label and button current while the
      ' user types.
      checkLicense()
   End Sub


   Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
      checkLicense()
      'ライセンスキーが正しいかチェックする
      If (bLicenseKey = False) Then
         MsgBox("ライセンスキーが正しくありません。")
      Else
         ' Saving and broadcasting happen only after a key passes the check.
         frmMain.saveData()
         sendSocket()
         Me.Visible = False
      End If
   End Sub

   Private Sub BtnLicense_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLicense.Click
      System.Diagnostics.Process.Start("https://support.example/psreg.htm")
   End Sub

   Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
      ' Once the count reaches 35, Cancel asks whether to quit. No keeps this dialog open, and Yes
      ' closes the main form.
      If (MAX_TRIAL3 <= iExecCount) Then
         Dim dr As DialogResult = MessageBox.Show("試用回数の上限到達となりました為、らくらく画面印刷を終了します。" & Chr(13) & _
                                                  "よろしいですか？", "らくらく画面印刷", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, _
                                                  MessageBoxDefaultButton.Button2)
         If (dr = DialogResult.No) Then
            Exit Sub
         ElseIf (dr = DialogResult.Yes) Then
            frmMain.Close()
            Exit Sub
         End If
      End If
      Me.Visible = False
   End Sub

   Public Sub openSocket()
      ' If the bind fails, for example because the port is already in use, the error is only
      ' logged and no datagrams are received.
      Try
         ' UDPソケットを作成
         ' 次に待ち受けポートを指定してUdpClientオブジェクトを作成
         objSocket = New System.Net.Sockets.UdpClient(iLocalPort)
         '受信開始
         objSocket.BeginReceive(AddressOf Me.receiveCallback, objSocket)

      Catch ex As Exception
         Console.WriteLine(ex)
      End Try
   End Sub

   Public Sub closeSocket()
      ' Closing makes a pending EndReceive throw, which the callback's inner Catch logs, and no
      ' new receive is started.
      Try
         '受信用のデリゲートを呼び出さないようにする
         objSocket.Close()
      Catch ex As Exception
      End Try
   End Sub

   Public Sub sendSocket()
      Try
         If (bLicenseKey = False) Then
            Console.WriteLine("キー未設定")
            Exit Sub
         End If
         ' These defaults stay in place when no interface qualifies, giving the broadcast address
         ' 192.168.0.255.
         Dim iMask(4) As String
         iMask(0) = "255"
         iMask(1) = "255"
         iMask(2) = "255"
         iMask(3) = "0"
         Dim Separator() As String = New String() {".", ":"}
         Dim NetworkInterfaces() As Net.NetworkInformation.NetworkInterface
         NetworkInterfaces = System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
         Dim iLocalAddress(4) As String
         iLocalAddress(0) = "192"
         iLocalAddress(1) = "168"
         iLocalAddress(2) = "0"
         iLocalAddress(3) = "0"
         For Each adapter As System.Net.NetworkInformation.NetworkInterface In NetworkInterfaces
            'アクティブで、ループバックではないインターフェイス
            If adapter.OperationalStatus = System.Net.NetworkInformation.OperationalStatus.Up AndAlso _
                adapter.NetworkInterfaceType <> System.Net.NetworkInformation.NetworkInterfaceType.Loopback AndAlso _
                adapter.NetworkInterfaceType <> System.Net.NetworkInformation.NetworkInterfaceType.Tunnel Then
               'プロパティを取得
               Dim adapterProperties As System.Net.NetworkInformation.IPInterfaceProperties = _
                   adapter.GetIPProperties()
               If Not adapterProperties Is Nothing Then
                  For Each uniAddr As System.Net.NetworkInformation.UnicastIPAddressInformation In adapterProperties.UnicastAddresses
                     Console.WriteLine("ユニキャストアドレス:{0}", uniAddr.Address)
                     Console.WriteLine("IPv4マスク:{0}", uniAddr.IPv4Mask)
                     ' Only entries whose mask begins with 255 are used, and the last such entry
                     ' found replaces earlier ones.
                     Dim aryMask() As String = uniAddr.IPv4Mask.ToString.Split(Separator, StringSplitOptions.None)
                     If (aryMask(0) = "255") Then
                        iLocalAddress = uniAddr.Address.ToString.Split(Separator, StringSplitOptions.None)
                        iMask(0) = aryMask(0)
                        iMask(1) = aryMask(1)
                        iMask(2) = aryMask(2)
                        iMask(3) = aryMask(3)
                     End If
                  Next uniAddr
               End If
            End If
         Next adapter
         Dim iBroadcast(4) As String
         For i As Integer = 0 To 3
            iBroadcast(i) = ((Integer.Parse(iLocalAddress(i)) Or (Not Integer.Parse(iMask(i)))) And 255).ToString()
         Next
         Dim sBroadcastAddress As String = iBroadcast(0) & "." & iBroadcast(1) & "." & iBroadcast(2) & "." & iBroadcast(3)
         Console.WriteLine("BroadcastAddress : " & sBroadcastAddress)
         'ソケットを作成
         Dim socket As New System.Net.Sockets.Socket( _
             System.Net.Sockets.AddressFamily.InterNetwork, _
             System.Net.Sockets.SocketType.Dgram, _
             System.Net.Sockets.ProtocolType.Udp)
         'IPAddressの作成
         Dim ip As System.Net.IPAddress = System.Net.IPAddress.Parse(sBroadcastAddress)
         ' The payload is the key padded or cut to 20 characters, a space, then the machine name;
         ' receiveCallback splits it at those fixed positions.
         Dim sValue As String = (txtKey1.Text & txtKey2.Text & txtKey3.Text & txtKey4.Text & txtKey5.Text & Space(20)).Substring(0, 20) & " " & Environment.MachineName
         '送信するデータを読み込む
         Dim msg As Byte() = System.Text.Encoding.GetEncoding("SHIFT-JIS").GetBytes(sValue)
         ' The remote port equals the listening port, so other instances on the subnet receive
         ' this datagram.
         Dim ipEP As New System.Net.IPEndPoint(ip, iRemotePort)
         '送信する
         socket.SendTo(msg, ipEP)
      Catch ex As Exception
         Console.WriteLine(ex)
      End Try
   End Sub

   '非同期受信コールバック
   Private Sub receiveCallback(ByVal ar As IAsyncResult)
      Try
         Dim receiveBytes As Byte()
         Dim receiveInfo As String
         Dim sKey As String
         Dim sName As String

         Try
            Dim buffer As System.Net.IPEndPoint = New System.Net.IPEndPoint(System.Net.IPAddress.Any, 0)
            ' The IPEndPoint is filled with the sender's address, but only the payload is used.
            receiveBytes = objSocket.EndReceive(ar, buffer)
            'バイト型配列から受信した時と同じエンコーディングで、文字列を取得
            receiveInfo = System.Text.Encoding.GetEncoding("SHIFT-JIS").GetString(receiveBytes)
            sKey = receiveInfo.Substring(0, 20)
            ' Offset 21 skips the separating space after the 20-character key.
            sName = receiveInfo.Substring(21)
            ' The sender also receives its own broadcast, so datagrams with this machine's name
            ' are ignored.
            If (sName <> Environment.MachineName) Then
               ' A conflict needs the same padded 20-character key arriving from a different
               ' machine name.
               If (sKey = (txtKey1.Text & txtKey2.Text & txtKey3.Text & txtKey4.Text & txtKey5.Text & Space(20)).Substring(0, 20)) Then
                  frmMain.WindowState = FormWindowState.Normal
                  ' TopMost is raised so the conflict message appears above other windows, then
                  ' lowered again.
                  MyBase.TopMost = True
                  MessageBox.Show(Me, "≪ キー競合発生 ≫" & Chr(13) & _
                                  Chr(13) & "・ 競合ライセンスキー ： " & txtKey1.Text & "-" & txtKey2.Text & "-" & txtKey3.Text & "-" & txtKey4.Text & "-****" & Chr(13) & _
                                  Chr(13) & "・ 競合コンピューター① ： " & Environment.MachineName & Chr(13) & "・ 競合コンピューター② ： " & sName & Chr(13) & _
                                  Chr(13) & "対象のコンピュータに個別のライセンスキーをご登録ください。", _
                                  "らくらく画面印刷", MessageBoxButtons.OK, MessageBoxIcon.Error)
                  MyBase.TopMost = False
                  txtKey1.Text = ""
                  txtKey2.Text = ""
                  txtKey3.Text = ""
                  txtKey4.Text = ""
                  txtKey5.Text = ""
                  bLicenseKey = False
                  frmMain.WindowState = FormWindowState.Minimized
               End If
            End If


            '再度受信開始
            objSocket.BeginReceive(AddressOf Me.receiveCallback, objSocket)
         Catch ex As Exception
            ' Any failure in the block, including EndReceive after closeSocket, is logged here,
            ' and the BeginReceive above is skipped.
            Console.WriteLine(ex)
         End Try
      Finally
      End Try
   End Sub

   Private Sub picSupport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)  '2015/01/14
      ' Opens the support page in the system's default browser.
      System.Diagnostics.Process.Start("https://support.example/")
   End Sub

End Class
