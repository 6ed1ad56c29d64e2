<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.picMain = New System.Windows.Forms.PictureBox()
        Me.prtMain = New System.Drawing.Printing.PrintDocument()
        Me.timMain = New System.Windows.Forms.Timer(Me.components)
        Me.btnOutput = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.rdoFile = New System.Windows.Forms.RadioButton()
        Me.rdoPrint = New System.Windows.Forms.RadioButton()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.btnMin = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.btnSupportPage = New System.Windows.Forms.Button()
        Me.btnOpenFolder = New System.Windows.Forms.Button()
        Me.chkSelect = New System.Windows.Forms.CheckBox()
        Me.btnLicense = New System.Windows.Forms.Button()
        Me.pnlLicense = New System.Windows.Forms.Panel()
        Me.lblLicenseKey = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.rdoScreen2 = New System.Windows.Forms.RadioButton()
        Me.rdoScreen1 = New System.Windows.Forms.RadioButton()
        Me.rdoVirtual = New System.Windows.Forms.RadioButton()
        CType(Me.picMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.pnlLicense.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'picMain
        '
        Me.picMain.Location = New System.Drawing.Point(-104, -36)
        Me.picMain.Name = "picMain"
        Me.picMain.Size = New System.Drawing.Size(8000, 6000)
        Me.picMain.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picMain.TabIndex = 55
        Me.picMain.TabStop = False
        Me.picMain.Visible = False
        '
        'prtMain
        '
        Me.prtMain.DocumentName = "VELDEVIA Easy Print Screen"
        '
        'timMain
        '
        Me.timMain.Enabled = True
        Me.timMain.Interval = 60000
        '
        'btnOutput
        '
        Me.btnOutput.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnOutput.Font = New System.Drawing.Font("MS UI Gothic", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnOutput.Image = My.Resources.Resources.ip48x48
        Me.btnOutput.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnOutput.Location = New System.Drawing.Point(12, 12)
        Me.btnOutput.Name = "btnOutput"
        Me.btnOutput.Padding = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.btnOutput.Size = New System.Drawing.Size(204, 63)
        Me.btnOutput.TabIndex = 10
        Me.btnOutput.Text = "画面全体を出力"
        Me.btnOutput.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnOutput.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rdoFile)
        Me.GroupBox1.Controls.Add(Me.rdoPrint)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 167)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(204, 77)
        Me.GroupBox1.TabIndex = 100
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "出力先"
        '
        'rdoFile
        '
        Me.rdoFile.AutoSize = True
        Me.rdoFile.Cursor = System.Windows.Forms.Cursors.Hand
        Me.rdoFile.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.rdoFile.Location = New System.Drawing.Point(6, 48)
        Me.rdoFile.Name = "rdoFile"
        Me.rdoFile.Size = New System.Drawing.Size(184, 19)
        Me.rdoFile.TabIndex = 120
        Me.rdoFile.Text = "画像（PNG）ファイルへ出力"
        Me.rdoFile.UseVisualStyleBackColor = True
        '
        'rdoPrint
        '
        Me.rdoPrint.AutoSize = True
        Me.rdoPrint.Checked = True
        Me.rdoPrint.Cursor = System.Windows.Forms.Cursors.Hand
        Me.rdoPrint.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.rdoPrint.Location = New System.Drawing.Point(6, 22)
        Me.rdoPrint.Name = "rdoPrint"
        Me.rdoPrint.Size = New System.Drawing.Size(166, 19)
        Me.rdoPrint.TabIndex = 110
        Me.rdoPrint.TabStop = True
        Me.rdoPrint.Text = "プリンターへ出力（印刷）"
        Me.rdoPrint.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.btnMin)
        Me.GroupBox2.Controls.Add(Me.btnOk)
        Me.GroupBox2.Controls.Add(Me.btnSupportPage)
        Me.GroupBox2.Controls.Add(Me.btnOpenFolder)
        Me.GroupBox2.Controls.Add(Me.chkSelect)
        Me.GroupBox2.Controls.Add(Me.btnLicense)
        Me.GroupBox2.Controls.Add(Me.pnlLicense)
        Me.GroupBox2.Location = New System.Drawing.Point(222, 12)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(204, 232)
        Me.GroupBox2.TabIndex = 200
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "その他"
        '
        'btnMin
        '
        Me.btnMin.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnMin.Location = New System.Drawing.Point(6, 156)
        Me.btnMin.Name = "btnMin"
        Me.btnMin.Size = New System.Drawing.Size(192, 30)
        Me.btnMin.TabIndex = 240
        Me.btnMin.Text = "当ウィンドウを最小化"
        Me.btnMin.UseVisualStyleBackColor = True
        '
        'btnOk
        '
        Me.btnOk.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnOk.Location = New System.Drawing.Point(6, 192)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(192, 30)
        Me.btnOk.TabIndex = 250
        Me.btnOk.Text = "当アプリを終了"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'btnSupportPage
        '
        Me.btnSupportPage.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnSupportPage.Location = New System.Drawing.Point(6, 84)
        Me.btnSupportPage.Name = "btnSupportPage"
        Me.btnSupportPage.Size = New System.Drawing.Size(192, 30)
        Me.btnSupportPage.TabIndex = 220
        Me.btnSupportPage.Text = "サポートページを表示"
        Me.btnSupportPage.UseVisualStyleBackColor = True
        '
        'btnOpenFolder
        '
        Me.btnOpenFolder.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnOpenFolder.Location = New System.Drawing.Point(6, 48)
        Me.btnOpenFolder.Name = "btnOpenFolder"
        Me.btnOpenFolder.Size = New System.Drawing.Size(192, 30)
        Me.btnOpenFolder.TabIndex = 210
        Me.btnOpenFolder.Text = "画像ファイル出力先を開く"
        Me.btnOpenFolder.UseVisualStyleBackColor = True
        '
        'chkSelect
        '
        Me.chkSelect.AutoSize = True
        Me.chkSelect.Checked = True
        Me.chkSelect.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSelect.Cursor = System.Windows.Forms.Cursors.Hand
        Me.chkSelect.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.chkSelect.Location = New System.Drawing.Point(6, 22)
        Me.chkSelect.Name = "chkSelect"
        Me.chkSelect.Size = New System.Drawing.Size(177, 19)
        Me.chkSelect.TabIndex = 0
        Me.chkSelect.Text = "印刷前にプリンターを選択"
        Me.chkSelect.UseVisualStyleBackColor = True
        '
        'btnLicense
        '
        Me.btnLicense.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnLicense.Location = New System.Drawing.Point(6, 120)
        Me.btnLicense.Name = "btnLicense"
        Me.btnLicense.Size = New System.Drawing.Size(192, 30)
        Me.btnLicense.TabIndex = 230
        Me.btnLicense.Text = "ライセンス登録"
        Me.btnLicense.UseVisualStyleBackColor = True
        '
        'pnlLicense
        '
        Me.pnlLicense.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlLicense.Controls.Add(Me.lblLicenseKey)
        Me.pnlLicense.Location = New System.Drawing.Point(6, 121)
        Me.pnlLicense.Name = "pnlLicense"
        Me.pnlLicense.Size = New System.Drawing.Size(192, 28)
        Me.pnlLicense.TabIndex = 251
        '
        'lblLicenseKey
        '
        Me.lblLicenseKey.AutoSize = True
        Me.lblLicenseKey.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblLicenseKey.Location = New System.Drawing.Point(15, 4)
        Me.lblLicenseKey.Name = "lblLicenseKey"
        Me.lblLicenseKey.Size = New System.Drawing.Size(160, 16)
        Me.lblLicenseKey.TabIndex = 202
        Me.lblLicenseKey.Text = "9999-9999-9999-9999"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.rdoScreen2)
        Me.GroupBox3.Controls.Add(Me.rdoScreen1)
        Me.GroupBox3.Controls.Add(Me.rdoVirtual)
        Me.GroupBox3.Location = New System.Drawing.Point(12, 84)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(204, 77)
        Me.GroupBox3.TabIndex = 50
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "出力対象（複数モニター時）"
        '
        'rdoScreen2
        '
        Me.rdoScreen2.AutoSize = True
        Me.rdoScreen2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.rdoScreen2.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.rdoScreen2.Location = New System.Drawing.Point(104, 48)
        Me.rdoScreen2.Name = "rdoScreen2"
        Me.rdoScreen2.Size = New System.Drawing.Size(94, 19)
        Me.rdoScreen2.TabIndex = 121
        Me.rdoScreen2.Text = "第２モニター"
        Me.rdoScreen2.UseVisualStyleBackColor = True
        '
        'rdoScreen1
        '
        Me.rdoScreen1.AutoSize = True
        Me.rdoScreen1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.rdoScreen1.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.rdoScreen1.Location = New System.Drawing.Point(6, 48)
        Me.rdoScreen1.Name = "rdoScreen1"
        Me.rdoScreen1.Size = New System.Drawing.Size(94, 19)
        Me.rdoScreen1.TabIndex = 120
        Me.rdoScreen1.Text = "第１モニター"
        Me.rdoScreen1.UseVisualStyleBackColor = True
        '
        'rdoVirtual
        '
        Me.rdoVirtual.AutoSize = True
        Me.rdoVirtual.Checked = True
        Me.rdoVirtual.Cursor = System.Windows.Forms.Cursors.Hand
        Me.rdoVirtual.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.rdoVirtual.Location = New System.Drawing.Point(6, 22)
        Me.rdoVirtual.Name = "rdoVirtual"
        Me.rdoVirtual.Size = New System.Drawing.Size(125, 19)
        Me.rdoVirtual.TabIndex = 110
        Me.rdoVirtual.TabStop = True
        Me.rdoVirtual.Text = "全モニターを集約"
        Me.rdoVirtual.UseVisualStyleBackColor = True
        '
        'frmMain
        '
        Me.AcceptButton = Me.btnOutput
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(439, 257)
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnOutput)
        Me.Controls.Add(Me.picMain)
        Me.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "VELDEVIA らくらく画面印刷 Ver.11.7"
        Me.TopMost = True
        CType(Me.picMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.pnlLicense.ResumeLayout(False)
        Me.pnlLicense.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents picMain As System.Windows.Forms.PictureBox
    Public WithEvents prtMain As System.Drawing.Printing.PrintDocument
    Friend WithEvents timMain As System.Windows.Forms.Timer
    Friend WithEvents btnOutput As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rdoFile As System.Windows.Forms.RadioButton
    Friend WithEvents rdoPrint As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents btnSupportPage As System.Windows.Forms.Button
    Friend WithEvents btnOpenFolder As System.Windows.Forms.Button
    Friend WithEvents chkSelect As System.Windows.Forms.CheckBox
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnMin As System.Windows.Forms.Button
    Friend WithEvents btnLicense As System.Windows.Forms.Button
    Friend WithEvents pnlLicense As System.Windows.Forms.Panel
    Friend WithEvents lblLicenseKey As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents rdoScreen2 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoScreen1 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoVirtual As System.Windows.Forms.RadioButton
End Class
