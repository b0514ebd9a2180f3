' Shows a settings dialog for a fixed set of configuration keys, kept in a klvLib.ConfigDlgHelper
' that holds the values and the pending edits. Load builds the helper, then fills tooltips and
' control values from it. Each control's change handler compares the control with the helper's
' current value and calls doChange only when they differ. The Advanced button opens a generic
' dialog on the same helper and then reloads the controls. OK stores any pending changes and ends
' the process; with no changes it just closes the dialog.
Imports System.Text.RegularExpressions

Public Class frmConfig
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Set in Load and used for resource strings, the application name and the icon.
	''' </summary>
	Private myLibEnv As klvLib.klvLibEnv = Nothing
	''' <summary>
	''' Created in Load before setContents runs, so the change handlers that fire while controls are
	''' filled already have a helper to compare against.
	''' </summary>
	Private myHelper As klvLib.ConfigDlgHelper = Nothing

#Region " Windows Form-generierter Code "

	Public Sub New()
		MyBase.New()

		'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
		InitializeComponent()

	End Sub

#End Region

	Private Sub frmConfig_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		myLibEnv = klvLib.klvLibEnv.current(False)

		Call klvLib.FormHelperGUI.FormInit(Me, Me.HelpProvider1, True, klvLib.FormHelperGUI.showVersionInTitleSelection.none, False)

		' Comma-separated key list given to the helper; every key this form reads or writes below
		' appears in it.
		Dim allKeys As String = "dbType, " & _
			"dbPath, dbName, dbPassword, dbServer, " & _
			"dbUser, EditorAutomApproveOnStore, EditorAutomCompleteOnStore, SearchMinFulltextLength, EditorStartTab, " & _
			"ViewerStartTab, " & _
			"CategoryTitle, " & _
			"identifyUser, userLoginShowLast, UserDataPath, " & _
		  "dbUserDefault, CopyAttachmentsTo, CatToDropRTFs, CatToDropURLs, " & _
		  "DeleteDocAllowed, DeleteDocAsk, " & _
		  "TitleMainWindow, " & _
		  "AbortHistoryDo, AbortHistorySize, " & _
			"ContextMenuComplete"
		' The two branches differ only in the fourth argument: a one-entry array "dbType=MsSql"
		' when the licDbSqlServer flag is false, Nothing when it is true.
		If syvaFen.KnowEnv.libCfg.getConfigValueBool("licDbSqlServer", "") Then
			myHelper = New klvLib.ConfigDlgHelper(klvLib.Config.ConfigSource.csrc_userSpezial, allKeys, "MyStructure, Documents", Nothing)
		Else
			myHelper = New klvLib.ConfigDlgHelper(klvLib.Config.ConfigSource.csrc_userSpezial, allKeys, "MyStructure, Documents", _
				New String() {"dbType=MsSql"})
		End If

		' setContents runs last because assigning control values raises the change handlers, which
		' need myHelper. Those handlers see values equal to the helper's and record nothing.
		Call Me.setTooltips()
		Call Me.setContents()
	End Sub

	Private Sub setTooltips()

		set1Tooltip(txtText000, lblText000, "CategoryTitle", "000")
		set1Tooltip(txtText001, lblText001, "CategoryTitle", "001")
		set1Tooltip(txtText002, lblText002, "CategoryTitle", "002")
		set1Tooltip(txtText003, lblText003, "CategoryTitle", "003")
		set1Tooltip(txtText004, lblText004, "CategoryTitle", "004")
		set1Tooltip(txtText005, lblText005, "CategoryTitle", "005")
		set1Tooltip(txtText006, lblText006, "CategoryTitle", "006")
		set1Tooltip(txtText007, lblText007, "CategoryTitle", "007")
		set1Tooltip(txtText008, lblText008, "CategoryTitle", "008")
		set1Tooltip(txtText009, lblText009, "CategoryTitle", "009")
		set1Tooltip(txtMain, lblMain, "TitleMainWindow")
		set1Tooltip(ckbAutoApp, lblAutoApp, "EditorAutomApproveOnStore")
		set1Tooltip(ckbAutoCompl, lblAutoCompl, "EditorAutomCompleteOnStore")
		set1Tooltip(ckbDelDoc, lblDelDoc, "DeleteDocAllowed")
		set1Tooltip(txtDelDocAsk, lblDelDocAsk, "DeleteDocAsk")
		set1Tooltip(txtMinFull, lblMinFull, "SearchMinFulltextLength")
		set1Tooltip(ckbLoginShowLast, lblLoginShowLast, "userLoginShowLast")

		ToolTip1.SetToolTip(btnOK, myLibEnv.engineRes.resGetString("#tooltipCfg_btnOK", Nothing, Nothing, Nothing, Nothing, Nothing, False, True, False))
		ToolTip1.SetToolTip(btnAdvanced, myLibEnv.engineRes.resGetString("#tooltipCfg_btnAdvanced", Nothing, Nothing, Nothing, Nothing, Nothing, False, True, False))
		ToolTip1.SetToolTip(btnCancel, myLibEnv.engineRes.resGetString("#tooltipCfg_btnCancel", Nothing, Nothing, Nothing, Nothing, Nothing, False, True, False))
	End Sub
	''' <summary>
	''' The tooltip text comes first from the resource key "#tooltipCfg_" plus the config key. If
	''' that lookup yields Nothing or "", the helper's description of the key is used instead. The
	''' label is optional and gets the same text.
	''' </summary>
	Private Sub set1Tooltip(ByVal _control As System.Windows.Forms.Control, ByVal _label As System.Windows.Forms.Control, ByVal _key As String, Optional ByVal _par As String = "")
		' _par carries the field number, so the ten field titles can get different texts from the
		' one "CategoryTitle" key.
		Dim myTooltip As String = myLibEnv.engineRes.resGetString("#tooltipCfg_" & _key, _par, Nothing, Nothing, Nothing, Nothing, False, True, False)
		If myTooltip Is Nothing OrElse myTooltip = "" Then
			myTooltip = myHelper.getKeyDescription(_key)
		End If
		ToolTip1.SetToolTip(_control, myTooltip)
		If Not _label Is Nothing Then ToolTip1.SetToolTip(_label, myTooltip)
	End Sub

	''' <summary>
	''' Copies each helper value into its control; this runs at load and again after the Advanced
	''' dialog. The integer key is shown as text, so 3 becomes "3".
	''' </summary>
	Private Sub setContents()
		txtText000.Text = myHelper.getConfigValueString("CategoryTitle", "000")
		txtText001.Text = myHelper.getConfigValueString("CategoryTitle", "001")
		txtText002.Text = myHelper.getConfigValueString("CategoryTitle", "002")
		txtText003.Text = myHelper.getConfigValueString("CategoryTitle", "003")
		txtText004.Text = myHelper.getConfigValueString("CategoryTitle", "004")
		txtText005.Text = myHelper.getConfigValueString("CategoryTitle", "005")
		txtText006.Text = myHelper.getConfigValueString("CategoryTitle", "006")
		txtText007.Text = myHelper.getConfigValueString("CategoryTitle", "007")
		txtText008.Text = myHelper.getConfigValueString("CategoryTitle", "008")
		txtText009.Text = myHelper.getConfigValueString("CategoryTitle", "009")
		txtMain.Text = myHelper.getConfigValueString("TitleMainWindow", "")
		ckbAutoCompl.Checked = myHelper.getConfigValueBool("EditorAutomCompleteOnStore", "")
		ckbAutoApp.Checked = myHelper.getConfigValueBool("EditorAutomApproveOnStore", "")
		ckbDelDoc.Checked = myHelper.getConfigValueBool("DeleteDocAllowed", "")
		txtDelDocAsk.Text = myHelper.getConfigValueString("DeleteDocAsk", "")
		txtMinFull.Text = CStr(myHelper.getConfigValueInt("SearchMinFulltextLength", ""))
		ckbLoginShowLast.Checked = myHelper.getConfigValueBool("userLoginShowLast", "")
	End Sub

	Private Sub btnAdvanced_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdvanced.Click
		' Passes the same helper, so edits made in the advanced dialog join this form's pending
		' changes and count toward hasChanges.
		Dim myCfgDlg As New klvLib.ConfigDlgForm(myHelper, False, False, False)
		myCfgDlg.ShowDialog(Me)
		' Returns focus to this form before the child dialog is disposed and the controls are
		' refreshed from the helper.
		Me.Activate()
		myCfgDlg.Dispose()
		Call Me.setContents()
	End Sub

	''' <summary>
	''' With pending changes, the user must confirm. Cancel returns with the changes still pending
	''' and the dialog still open. OK stores them and terminates the whole process, so DialogResult
	''' is never set on that path. With no changes, DialogResult OK closes the modal dialog.
	''' </summary>
	Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
		If myHelper.hasChanges Then
			Dim myRes As DialogResult = klvLib.MsgBox2Level.show( _
				myLibEnv.engineRes.resGetString("##willTermAfterCfgChange", Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False), _
				"", _
				myLibEnv.appName, _
				myLibEnv.appIcon, _
				klvLib.MsgSeverity.sv_None, _
				Me, _
				Nothing, _
				MsgBoxStyle.OkCancel, _
				"")

			If myRes = DialogResult.Cancel Then
				Exit Sub
			End If
			myHelper.doStore()
			' NOTE:
			' There is a problem when changing to OTHER db server and VERSION.
			' Just for safety use hard exit here- 
			' Then restart will fix all chanegs.
			System.Environment.Exit(0)
		End If

		Me.DialogResult = DialogResult.OK
	End Sub

	''' <summary>
	''' Compares before calling doChange, so reloading an unchanged value does not record a change.
	''' The same pattern is used by every handler below.
	''' </summary>
	Private Sub txtMain_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMain.TextChanged
		If myHelper.getConfigValueString("TitleMainWindow", "") <> txtMain.Text Then
			myHelper.doChange("TitleMainWindow", "", txtMain.Text)
		End If
	End Sub

	Private Sub txtText000_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtText000.TextChanged
		setFieldTitle("000", txtText000.Text)
	End Sub

	Private Sub txtText001_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtText001.TextChanged
		setFieldTitle("001", txtText001.Text)
	End Sub

	Private Sub txtText002_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtText002.TextChanged
		setFieldTitle("002", txtText002.Text)
	End Sub

	Private Sub txtText003_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtText003.TextChanged
		setFieldTitle("003", txtText003.Text)
	End Sub

	Private Sub txtText004_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtText004.TextChanged
		setFieldTitle("004", txtText004.Text)
	End Sub

	Private Sub txtText005_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtText005.TextChanged
		setFieldTitle("005", txtText005.Text)
	End Sub

	Private Sub txtText006_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtText006.TextChanged
		setFieldTitle("006", txtText006.Text)
	End Sub

	Private Sub txtText007_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtText007.TextChanged
		setFieldTitle("007", txtText007.Text)
	End Sub

	Private Sub txtText008_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtText008.TextChanged
		setFieldTitle("008", txtText008.Text)
	End Sub

	Private Sub txtText009_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtText009.TextChanged
		setFieldTitle("009", txtText009.Text)
	End Sub

	''' <summary>
	''' Shared by the ten title text boxes. _nr is the three-digit field number ("000" to "009"),
	''' the same second argument that setTooltips and setContents use for CategoryTitle.
	''' </summary>
	Private Sub setFieldTitle(ByVal _nr As String, ByVal _text As String)
		If myHelper.getConfigValueString("CategoryTitle", _nr) <> _text Then
			myHelper.doChange("CategoryTitle", _nr, _text)
		End If
	End Sub

	''' <summary>
	''' CStr of a Boolean gives "True" or "False", which is the string handed to doChange.
	''' </summary>
	Private Sub ckbAutoApp_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckbAutoApp.CheckedChanged
		If myHelper.getConfigValueBool("EditorAutomApproveOnStore", "") <> ckbAutoApp.Checked Then
			myHelper.doChange("EditorAutomApproveOnStore", "", CStr(ckbAutoApp.Checked))
		End If
	End Sub

	Private Sub ckbAutoCompl_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckbAutoCompl.CheckedChanged
		If myHelper.getConfigValueBool("EditorAutomCompleteOnStore", "") <> ckbAutoCompl.Checked Then
			myHelper.doChange("EditorAutomCompleteOnStore", "", CStr(ckbAutoCompl.Checked))
		End If
	End Sub

	Private Sub ckbDelDoc_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckbDelDoc.CheckedChanged
		If myHelper.getConfigValueBool("DeleteDocAllowed", "") <> ckbDelDoc.Checked Then
			myHelper.doChange("DeleteDocAllowed", "", CStr(ckbDelDoc.Checked))
		End If
	End Sub

	Private Sub txtDelDocAsk_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDelDocAsk.TextChanged
		If myHelper.getConfigValueString("DeleteDocAsk", "") <> txtDelDocAsk.Text Then
			myHelper.doChange("DeleteDocAsk", "", txtDelDocAsk.Text)
		End If
	End Sub

	Private Sub txtMinFull_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMinFull.TextChanged
		' Removes every non-digit, for example pasted "1a2" becomes "12". Assigning the cleaned
		' text raises TextChanged again; that nested call finds nothing to remove and does the
		' compare and change itself.
		Dim myVal As String = System.Text.RegularExpressions.Regex.Replace(txtMinFull.Text, "[^0-9]", "")
		If myVal <> txtMinFull.Text Then
			txtMinFull.Text = myVal
		End If
		' An empty box records no change, so clearing the field leaves the stored value untouched.
		' CInt runs only on the digit-only string.
		If myVal <> "" AndAlso myHelper.getConfigValueInt("SearchMinFulltextLength", "") <> CInt(myVal) Then
			myHelper.doChange("SearchMinFulltextLength", "", myVal)
		End If
	End Sub

	Private Sub txtMinFull_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtMinFull.KeyPress
		' Rejects typed keys other than digits and backspace. Pasted text is not caught here,
		' which is why TextChanged also strips non-digits.
		If (e.KeyChar < "0"c Or e.KeyChar > "9"c) And e.KeyChar <> ControlChars.Back Then
			e.Handled = True
		End If
	End Sub

	Private Sub ckbLoginShowLast_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckbLoginShowLast.CheckedChanged
		If myHelper.getConfigValueBool("userLoginShowLast", "") <> ckbLoginShowLast.Checked Then
			myHelper.doChange("userLoginShowLast", "", CStr(ckbLoginShowLast.Checked))
		End If
	End Sub

	''' <summary>
	''' Field title 000 may not be blank or whitespace only. Setting Cancel keeps focus in the box
	''' until the user enters text.
	''' </summary>
	Private Sub txtText000_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtText000.Validating
		If txtText000.Text.Trim() = "" Then
			klvLib.MsgViewer.viewMsgWinGUI( _
				myLibEnv.engineRes.resGetString("#errCfgTitle000empty", Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False), _
				"", _
				myLibEnv.engineRes.resGetString("#errCfgTitle", Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False), _
				klvLib.MsgSeverity.sv_Error)
			e.Cancel = True
			Exit Sub
		End If
	End Sub
End Class
