<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfig
	Inherits System.Windows.Forms.Form

	'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Wird vom Windows Form Designer benötigt.
	Private components As System.ComponentModel.IContainer

	'Hinweis: Die folgende Prozedur ist für den Windows Form Designer erforderlich.
	'Das Bearbeiten ist mit dem Windows Form Designer möglich.  
	'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		components = New System.ComponentModel.Container
		Me.btnOK = New System.Windows.Forms.Button
		Me.btnCancel = New System.Windows.Forms.Button
		Me.btnAdvanced = New System.Windows.Forms.Button
		Me.lblMain = New System.Windows.Forms.Label
		Me.txtMain = New System.Windows.Forms.TextBox
		Me.lblText000 = New System.Windows.Forms.Label
		Me.txtText000 = New System.Windows.Forms.TextBox
		Me.HelpProvider1 = New System.Windows.Forms.HelpProvider
		Me.txtText001 = New System.Windows.Forms.TextBox
		Me.txtText002 = New System.Windows.Forms.TextBox
		Me.txtText003 = New System.Windows.Forms.TextBox
		Me.txtText004 = New System.Windows.Forms.TextBox
		Me.txtText005 = New System.Windows.Forms.TextBox
		Me.txtText006 = New System.Windows.Forms.TextBox
		Me.txtText007 = New System.Windows.Forms.TextBox
		Me.txtText008 = New System.Windows.Forms.TextBox
		Me.txtText009 = New System.Windows.Forms.TextBox
		Me.lblText001 = New System.Windows.Forms.Label
		Me.lblText002 = New System.Windows.Forms.Label
		Me.lblText003 = New System.Windows.Forms.Label
		Me.lblText004 = New System.Windows.Forms.Label
		Me.lblText005 = New System.Windows.Forms.Label
		Me.lblText006 = New System.Windows.Forms.Label
		Me.lblText007 = New System.Windows.Forms.Label
		Me.lblText008 = New System.Windows.Forms.Label
		Me.lblText009 = New System.Windows.Forms.Label
		Me.lblAutoApp = New System.Windows.Forms.Label
		Me.ckbAutoApp = New System.Windows.Forms.CheckBox
		Me.lblAutoCompl = New System.Windows.Forms.Label
		Me.ckbAutoCompl = New System.Windows.Forms.CheckBox
		Me.lblDelDoc = New System.Windows.Forms.Label
		Me.ckbDelDoc = New System.Windows.Forms.CheckBox
		Me.lblDelDocAsk = New System.Windows.Forms.Label
		Me.txtDelDocAsk = New System.Windows.Forms.TextBox
		Me.lblMinFull = New System.Windows.Forms.Label
		Me.txtMinFull = New System.Windows.Forms.TextBox
		Me.lblLoginShowLast = New System.Windows.Forms.Label
		Me.ckbLoginShowLast = New System.Windows.Forms.CheckBox
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.lblTitle1 = New System.Windows.Forms.Label
		Me.lblTitle2 = New System.Windows.Forms.Label
		Me.SuspendLayout()
		'
		'btnOK
		'
		Me.btnOK.Location = New System.Drawing.Point(488, 280)
		Me.btnOK.Name = "btnOK"
		Me.btnOK.TabIndex = 0
		Me.btnOK.Text = "&OK"
		'
		'btnCancel
		'
		Me.btnCancel.CausesValidation = False
		Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.btnCancel.Location = New System.Drawing.Point(584, 280)
		Me.btnCancel.Name = "btnCancel"
		Me.btnCancel.TabIndex = 1
		Me.btnCancel.Text = "&Cancel"
		'
		'btnAdvanced
		'
		Me.btnAdvanced.CausesValidation = False
		Me.btnAdvanced.Location = New System.Drawing.Point(320, 280)
		Me.btnAdvanced.Name = "btnAdvanced"
		Me.btnAdvanced.TabIndex = 2
		Me.btnAdvanced.Text = "Advanced"
		'
		'lblMain
		'
		Me.lblMain.Location = New System.Drawing.Point(320, 48)
		Me.lblMain.Name = "lblMain"
		Me.lblMain.Size = New System.Drawing.Size(144, 16)
		Me.lblMain.TabIndex = 3
		Me.lblMain.Text = "Title main window:"
		'
		'txtMain
		'
		Me.txtMain.Location = New System.Drawing.Point(368, 64)
		Me.txtMain.Name = "txtMain"
		Me.txtMain.Size = New System.Drawing.Size(288, 20)
		Me.txtMain.TabIndex = 16
		Me.txtMain.Text = ""
		'
		'lblText000
		'
		Me.lblText000.Location = New System.Drawing.Point(24, 48)
		Me.lblText000.Name = "lblText000"
		Me.lblText000.Size = New System.Drawing.Size(104, 23)
		Me.lblText000.TabIndex = 5
		Me.lblText000.Text = "Field name 1 (000):"
		'
		'txtText000
		'
		Me.txtText000.Location = New System.Drawing.Point(136, 48)
		Me.txtText000.Name = "txtText000"
		Me.txtText000.Size = New System.Drawing.Size(112, 20)
		Me.txtText000.TabIndex = 6
		Me.txtText000.Text = ""
		'
		'txtText001
		'
		Me.txtText001.Location = New System.Drawing.Point(136, 72)
		Me.txtText001.Name = "txtText001"
		Me.txtText001.Size = New System.Drawing.Size(112, 20)
		Me.txtText001.TabIndex = 7
		Me.txtText001.Text = ""
		'
		'txtText002
		'
		Me.txtText002.Location = New System.Drawing.Point(136, 96)
		Me.txtText002.Name = "txtText002"
		Me.txtText002.Size = New System.Drawing.Size(112, 20)
		Me.txtText002.TabIndex = 8
		Me.txtText002.Text = ""
		'
		'txtText003
		'
		Me.txtText003.Location = New System.Drawing.Point(136, 120)
		Me.txtText003.Name = "txtText003"
		Me.txtText003.Size = New System.Drawing.Size(112, 20)
		Me.txtText003.TabIndex = 9
		Me.txtText003.Text = ""
		'
		'txtText004
		'
		Me.txtText004.Location = New System.Drawing.Point(136, 144)
		Me.txtText004.Name = "txtText004"
		Me.txtText004.Size = New System.Drawing.Size(112, 20)
		Me.txtText004.TabIndex = 10
		Me.txtText004.Text = ""
		'
		'txtText005
		'
		Me.txtText005.Location = New System.Drawing.Point(136, 168)
		Me.txtText005.Name = "txtText005"
		Me.txtText005.Size = New System.Drawing.Size(112, 20)
		Me.txtText005.TabIndex = 11
		Me.txtText005.Text = ""
		'
		'txtText006
		'
		Me.txtText006.Location = New System.Drawing.Point(136, 192)
		Me.txtText006.Name = "txtText006"
		Me.txtText006.Size = New System.Drawing.Size(112, 20)
		Me.txtText006.TabIndex = 12
		Me.txtText006.Text = ""
		'
		'txtText007
		'
		Me.txtText007.Location = New System.Drawing.Point(136, 216)
		Me.txtText007.Name = "txtText007"
		Me.txtText007.Size = New System.Drawing.Size(112, 20)
		Me.txtText007.TabIndex = 13
		Me.txtText007.Text = ""
		'
		'txtText008
		'
		Me.txtText008.Location = New System.Drawing.Point(136, 240)
		Me.txtText008.Name = "txtText008"
		Me.txtText008.Size = New System.Drawing.Size(112, 20)
		Me.txtText008.TabIndex = 14
		Me.txtText008.Text = ""
		'
		'txtText009
		'
		Me.txtText009.Location = New System.Drawing.Point(136, 264)
		Me.txtText009.Name = "txtText009"
		Me.txtText009.Size = New System.Drawing.Size(112, 20)
		Me.txtText009.TabIndex = 15
		Me.txtText009.Text = ""
		'
		'lblText001
		'
		Me.lblText001.Location = New System.Drawing.Point(24, 72)
		Me.lblText001.Name = "lblText001"
		Me.lblText001.Size = New System.Drawing.Size(104, 23)
		Me.lblText001.TabIndex = 16
		Me.lblText001.Text = "Field name 2 (001):"
		'
		'lblText002
		'
		Me.lblText002.Location = New System.Drawing.Point(24, 96)
		Me.lblText002.Name = "lblText002"
		Me.lblText002.Size = New System.Drawing.Size(112, 23)
		Me.lblText002.TabIndex = 17
		Me.lblText002.Text = "Field name 3 (002):"
		'
		'lblText003
		'
		Me.lblText003.Location = New System.Drawing.Point(24, 120)
		Me.lblText003.Name = "lblText003"
		Me.lblText003.Size = New System.Drawing.Size(104, 23)
		Me.lblText003.TabIndex = 18
		Me.lblText003.Text = "Field name 4 (003):"
		'
		'lblText004
		'
		Me.lblText004.Location = New System.Drawing.Point(24, 144)
		Me.lblText004.Name = "lblText004"
		Me.lblText004.Size = New System.Drawing.Size(104, 23)
		Me.lblText004.TabIndex = 19
		Me.lblText004.Text = "Field name 5 (004):"
		'
		'lblText005
		'
		Me.lblText005.Location = New System.Drawing.Point(24, 168)
		Me.lblText005.Name = "lblText005"
		Me.lblText005.Size = New System.Drawing.Size(112, 23)
		Me.lblText005.TabIndex = 20
		Me.lblText005.Text = "Field name 6 (005):"
		'
		'lblText006
		'
		Me.lblText006.Location = New System.Drawing.Point(24, 192)
		Me.lblText006.Name = "lblText006"
		Me.lblText006.Size = New System.Drawing.Size(112, 23)
		Me.lblText006.TabIndex = 21
		Me.lblText006.Text = "Field name 7 (006):"
		'
		'lblText007
		'
		Me.lblText007.Location = New System.Drawing.Point(24, 216)
		Me.lblText007.Name = "lblText007"
		Me.lblText007.Size = New System.Drawing.Size(112, 23)
		Me.lblText007.TabIndex = 22
		Me.lblText007.Text = "Field name 8 (007):"
		'
		'lblText008
		'
		Me.lblText008.Location = New System.Drawing.Point(24, 240)
		Me.lblText008.Name = "lblText008"
		Me.lblText008.Size = New System.Drawing.Size(112, 23)
		Me.lblText008.TabIndex = 23
		Me.lblText008.Text = "Field name 9 (008):"
		'
		'lblText009
		'
		Me.lblText009.Location = New System.Drawing.Point(24, 264)
		Me.lblText009.Name = "lblText009"
		Me.lblText009.Size = New System.Drawing.Size(112, 23)
		Me.lblText009.TabIndex = 24
		Me.lblText009.Text = "Field name 10 (009): "
		'
		'lblAutoApp
		'
		Me.lblAutoApp.Location = New System.Drawing.Point(320, 96)
		Me.lblAutoApp.Name = "lblAutoApp"
		Me.lblAutoApp.Size = New System.Drawing.Size(192, 23)
		Me.lblAutoApp.TabIndex = 25
		Me.lblAutoApp.Text = "Automatically approve on first store:"
		'
		'ckbAutoApp
		'
		Me.ckbAutoApp.Location = New System.Drawing.Point(520, 96)
		Me.ckbAutoApp.Name = "ckbAutoApp"
		Me.ckbAutoApp.TabIndex = 17
		'
		'lblAutoCompl
		'
		Me.lblAutoCompl.Location = New System.Drawing.Point(320, 120)
		Me.lblAutoCompl.Name = "lblAutoCompl"
		Me.lblAutoCompl.Size = New System.Drawing.Size(200, 23)
		Me.lblAutoCompl.TabIndex = 27
		Me.lblAutoCompl.Text = "Automatically complete on first store:"
		'
		'ckbAutoCompl
		'
		Me.ckbAutoCompl.Location = New System.Drawing.Point(520, 120)
		Me.ckbAutoCompl.Name = "ckbAutoCompl"
		Me.ckbAutoCompl.TabIndex = 18
		'
		'lblDelDoc
		'
		Me.lblDelDoc.Location = New System.Drawing.Point(320, 144)
		Me.lblDelDoc.Name = "lblDelDoc"
		Me.lblDelDoc.Size = New System.Drawing.Size(192, 23)
		Me.lblDelDoc.TabIndex = 29
		Me.lblDelDoc.Text = "Deleting of documents allowed: "
		'
		'ckbDelDoc
		'
		Me.ckbDelDoc.Location = New System.Drawing.Point(520, 144)
		Me.ckbDelDoc.Name = "ckbDelDoc"
		Me.ckbDelDoc.TabIndex = 19
		'
		'lblDelDocAsk
		'
		Me.lblDelDocAsk.Location = New System.Drawing.Point(320, 168)
		Me.lblDelDocAsk.Name = "lblDelDocAsk"
		Me.lblDelDocAsk.Size = New System.Drawing.Size(224, 23)
		Me.lblDelDocAsk.TabIndex = 31
		Me.lblDelDocAsk.Text = "Question to ask before deleting a doc.:"
		'
		'txtDelDocAsk
		'
		Me.txtDelDocAsk.Location = New System.Drawing.Point(368, 184)
		Me.txtDelDocAsk.Name = "txtDelDocAsk"
		Me.txtDelDocAsk.Size = New System.Drawing.Size(288, 20)
		Me.txtDelDocAsk.TabIndex = 20
		Me.txtDelDocAsk.Text = ""
		'
		'lblMinFull
		'
		Me.lblMinFull.Location = New System.Drawing.Point(320, 216)
		Me.lblMinFull.Name = "lblMinFull"
		Me.lblMinFull.Size = New System.Drawing.Size(192, 23)
		Me.lblMinFull.TabIndex = 33
		Me.lblMinFull.Text = "Minimum length for fulltext search:"
		'
		'txtMinFull
		'
		Me.txtMinFull.Location = New System.Drawing.Point(520, 216)
		Me.txtMinFull.MaxLength = 9
		Me.txtMinFull.Name = "txtMinFull"
		Me.txtMinFull.Size = New System.Drawing.Size(40, 20)
		Me.txtMinFull.TabIndex = 21
		Me.txtMinFull.Text = ""
		'
		'lblLoginShowLast
		'
		Me.lblLoginShowLast.Location = New System.Drawing.Point(320, 240)
		Me.lblLoginShowLast.Name = "lblLoginShowLast"
		Me.lblLoginShowLast.Size = New System.Drawing.Size(184, 23)
		Me.lblLoginShowLast.TabIndex = 35
		Me.lblLoginShowLast.Text = "Show last user on login:"
		'
		'ckbLoginShowLast
		'
		Me.ckbLoginShowLast.Location = New System.Drawing.Point(520, 240)
		Me.ckbLoginShowLast.Name = "ckbLoginShowLast"
		Me.ckbLoginShowLast.TabIndex = 22
		'
		'lblTitle1
		'
		Me.lblTitle1.Location = New System.Drawing.Point(8, 16)
		Me.lblTitle1.Name = "lblTitle1"
		Me.lblTitle1.Size = New System.Drawing.Size(264, 32)
		Me.lblTitle1.TabIndex = 36
		Me.lblTitle1.Text = "Here you can define up to 10 user defined field names for 'My Structure':"
		'
		'lblTitle2
		'
		Me.lblTitle2.Location = New System.Drawing.Point(304, 16)
		Me.lblTitle2.Name = "lblTitle2"
		Me.lblTitle2.TabIndex = 37
		Me.lblTitle2.Text = "Other config:"
		'
		'frmConfig
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.CancelButton = Me.btnCancel
		Me.ClientSize = New System.Drawing.Size(666, 311)
		Me.Controls.Add(Me.lblTitle2)
		Me.Controls.Add(Me.lblTitle1)
		Me.Controls.Add(Me.ckbLoginShowLast)
		Me.Controls.Add(Me.lblLoginShowLast)
		Me.Controls.Add(Me.txtMinFull)
		Me.Controls.Add(Me.lblMinFull)
		Me.Controls.Add(Me.txtDelDocAsk)
		Me.Controls.Add(Me.lblDelDocAsk)
		Me.Controls.Add(Me.ckbDelDoc)
		Me.Controls.Add(Me.lblDelDoc)
		Me.Controls.Add(Me.ckbAutoCompl)
		Me.Controls.Add(Me.lblAutoCompl)
		Me.Controls.Add(Me.ckbAutoApp)
		Me.Controls.Add(Me.lblAutoApp)
		Me.Controls.Add(Me.lblText009)
		Me.Controls.Add(Me.lblText008)
		Me.Controls.Add(Me.lblText007)
		Me.Controls.Add(Me.lblText006)
		Me.Controls.Add(Me.lblText005)
		Me.Controls.Add(Me.lblText004)
		Me.Controls.Add(Me.lblText003)
		Me.Controls.Add(Me.lblText002)
		Me.Controls.Add(Me.lblText001)
		Me.Controls.Add(Me.txtText009)
		Me.Controls.Add(Me.txtText008)
		Me.Controls.Add(Me.txtText007)
		Me.Controls.Add(Me.txtText006)
		Me.Controls.Add(Me.txtText005)
		Me.Controls.Add(Me.txtText004)
		Me.Controls.Add(Me.txtText003)
		Me.Controls.Add(Me.txtText002)
		Me.Controls.Add(Me.txtText001)
		Me.Controls.Add(Me.txtText000)
		Me.Controls.Add(Me.lblText000)
		Me.Controls.Add(Me.txtMain)
		Me.Controls.Add(Me.lblMain)
		Me.Controls.Add(Me.btnAdvanced)
		Me.Controls.Add(Me.btnCancel)
		Me.Controls.Add(Me.btnOK)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.HelpProvider1.SetHelpKeyword(Me, "frmConfig.html")
		Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
		Me.Name = "frmConfig"
		Me.HelpProvider1.SetShowHelp(Me, True)
		Me.ShowInTaskbar = False
		Me.Text = "Change Configuration"
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents btnOK As System.Windows.Forms.Button
	Friend WithEvents btnCancel As System.Windows.Forms.Button
	Friend WithEvents btnAdvanced As System.Windows.Forms.Button
	Friend WithEvents txtMain As System.Windows.Forms.TextBox
	Friend WithEvents lblText000 As System.Windows.Forms.Label
	Friend WithEvents txtText000 As System.Windows.Forms.TextBox
	Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
	Friend WithEvents txtText001 As System.Windows.Forms.TextBox
	Friend WithEvents txtText002 As System.Windows.Forms.TextBox
	Friend WithEvents txtText003 As System.Windows.Forms.TextBox
	Friend WithEvents txtText004 As System.Windows.Forms.TextBox
	Friend WithEvents txtText005 As System.Windows.Forms.TextBox
	Friend WithEvents txtText006 As System.Windows.Forms.TextBox
	Friend WithEvents txtText007 As System.Windows.Forms.TextBox
	Friend WithEvents txtText008 As System.Windows.Forms.TextBox
	Friend WithEvents txtText009 As System.Windows.Forms.TextBox
	Friend WithEvents lblText001 As System.Windows.Forms.Label
	Friend WithEvents lblText002 As System.Windows.Forms.Label
	Friend WithEvents lblText003 As System.Windows.Forms.Label
	Friend WithEvents lblMinFull As System.Windows.Forms.Label
	Friend WithEvents lblText004 As System.Windows.Forms.Label
	Friend WithEvents lblText005 As System.Windows.Forms.Label
	Friend WithEvents lblText006 As System.Windows.Forms.Label
	Friend WithEvents lblText007 As System.Windows.Forms.Label
	Friend WithEvents lblText008 As System.Windows.Forms.Label
	Friend WithEvents lblText009 As System.Windows.Forms.Label
	Friend WithEvents lblAutoApp As System.Windows.Forms.Label
	Friend WithEvents ckbAutoApp As System.Windows.Forms.CheckBox
	Friend WithEvents lblAutoCompl As System.Windows.Forms.Label
	Friend WithEvents ckbAutoCompl As System.Windows.Forms.CheckBox
	Friend WithEvents lblDelDoc As System.Windows.Forms.Label
	Friend WithEvents ckbDelDoc As System.Windows.Forms.CheckBox
	Friend WithEvents txtDelDocAsk As System.Windows.Forms.TextBox
	Friend WithEvents lblDelDocAsk As System.Windows.Forms.Label
	Friend WithEvents txtMinFull As System.Windows.Forms.TextBox
	Friend WithEvents lblLoginShowLast As System.Windows.Forms.Label
	Friend WithEvents ckbLoginShowLast As System.Windows.Forms.CheckBox
	Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
	Friend WithEvents lblMain As System.Windows.Forms.Label
	Friend WithEvents lblTitle1 As System.Windows.Forms.Label
	Friend WithEvents lblTitle2 As System.Windows.Forms.Label
End Class
