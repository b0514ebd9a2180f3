''' <summary>
''' The main window: the stored documents (all, or those matching the full-text box) with New,
''' Edit (and double-click), Delete, Settings and About. Files, a URL or a text dropped on it make
''' a new document that opens in the editor.
''' </summary>
Public Class frmDocLister
    Inherits System.Windows.Forms.Form

    ''' <summary>The end date of a beta build; this build is no beta and sets none.</summary>
    Public Shared ReadOnly betaDate As Date

    ''' <summary>True once a set beta date has passed.</summary>
    Public Shared ReadOnly Property isAcredited() As Boolean
        Get
            Return betaDate.Ticks <> 0 AndAlso Now > betaDate
        End Get
    End Property

    Friend WithEvents txtSearch As New TextBox
    Friend WithEvents btnSearch As New Button
    Friend WithEvents lvwDocs As New ListView
    Friend WithEvents btnNew As New Button
    Friend WithEvents btnEdit As New Button
    Friend WithEvents btnDelete As New Button
    Friend WithEvents btnConfig As New Button
    Friend WithEvents btnAbout As New Button

    Public Sub New()
        MyBase.New()
        Name = "frmDocLister"
        ClientSize = New Size(640, 420)
        MinimumSize = New Size(480, 300)
        AllowDrop = True
        Dim lblSearch As New Label
        lblSearch.Text = "Full text:"
        lblSearch.TextAlign = ContentAlignment.MiddleLeft
        lblSearch.SetBounds(8, 10, 64, 22)
        txtSearch.SetBounds(76, 10, 460, 22)
        txtSearch.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        btnSearch.Text = "&Search"
        btnSearch.SetBounds(544, 8, 88, 26)
        btnSearch.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        lvwDocs.SetBounds(8, 42, 624, 330)
        lvwDocs.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        lvwDocs.View = View.Details
        lvwDocs.FullRowSelect = True
        lvwDocs.MultiSelect = False
        lvwDocs.HideSelection = False
        lvwDocs.Columns.Add("Title", 380)
        lvwDocs.Columns.Add("Status", 110)
        lvwDocs.Columns.Add("Changed", 120)
        Dim myButtons() As Button = {btnNew, btnEdit, btnDelete, btnConfig, btnAbout}
        Dim myTexts() As String = {"&New", "&Edit", "&Delete", "Se&ttings", "&About"}
        For i As Integer = 0 To myButtons.Length - 1
            myButtons(i).Text = myTexts(i)
            myButtons(i).SetBounds(8 + i * 96, 384, 88, 28)
            myButtons(i).Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        Next
        Controls.AddRange(New Control() {lblSearch, txtSearch, btnSearch, lvwDocs, btnNew, btnEdit, btnDelete, btnConfig, btnAbout})
        AcceptButton = btnSearch
    End Sub

    Private Sub frmDocLister_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        klvLib.FormHelperGUI.FormInit(Me, Nothing)
        Text = syvaFen.KnowEnv.appName & " - " & Main.__libCfg.getConfigValueString("TitleMainWindow")
        fillList()
    End Sub

    ''' <summary>
    ''' Lists the documents, those matching the full-text box when it is filled. A search text
    ''' shorter than SearchMinFulltextLength (spaces not counted) is refused with a message.
    ''' </summary>
    Private Sub fillList()
        Dim myText As String = txtSearch.Text.Trim
        Dim myMin As Integer = Main.__libCfg.getConfigValueInt("SearchMinFulltextLength")
        If myText <> "" And myText.Replace(" ", "").Length < myMin Then
            MsgBox(Main.__libRes.resGetString("#errSearchTooShort", CStr(myMin)), MsgBoxStyle.OkOnly, syvaFen.KnowEnv.appName)
            Exit Sub
        End If
        Dim myResult As syvaFen.DocSearchResult = syvaFen.DocSearchResult.searchDocs(Nothing, IIf(myText = "", Nothing, myText), False, 0,
                                                                                    syvaFen.DocStatus.Unknown, syvaFen.DocSearchResult.ResultOrder.Title)
        lvwDocs.BeginUpdate()
        lvwDocs.Items.Clear()
        For Each myRow As DataRow In myResult.DataTab.Rows
            Dim myItem As New ListViewItem(CStr(myRow("Title")))
            myItem.SubItems.Add(syvaFen.Doc.getDocStatusAsText(syvaFen.Doc.getDocStatusFromFlag(CStr(myRow("Status")))))
            If IsDBNull(myRow("DateChanged")) Then
                myItem.SubItems.Add("")
            Else
                myItem.SubItems.Add(CDate(myRow("DateChanged")).ToString("g"))
            End If
            myItem.Tag = CLng(myRow("DocID"))
            lvwDocs.Items.Add(myItem)
        Next
        lvwDocs.EndUpdate()
    End Sub

    Private Sub btnSearch_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSearch.Click
        fillList()
    End Sub

    ''' <summary>The DocID of the selected document, else 0 after asking to select one.</summary>
    Private Function selectedDocID() As Long
        If lvwDocs.SelectedItems.Count > 0 Then Return CLng(lvwDocs.SelectedItems(0).Tag)
        MsgBox(Main.__libRes.resGetString("#pleaseSelect"), MsgBoxStyle.OkOnly, syvaFen.KnowEnv.appName)
        Return 0
    End Function

    ''' <summary>
    ''' Opens the editor on _doc, else on the stored document _docId (0 for a new one), then lists
    ''' the documents again.
    ''' </summary>
    Private Sub openEditor(ByVal _docId As Long, Optional ByVal _doc As syvaFen.Doc = Nothing)
        Try
            Dim myEditor As frmDocEditor
            If _doc Is Nothing Then
                myEditor = New frmDocEditor(_docId)
            Else
                myEditor = New frmDocEditor(_doc)
            End If
            Using myEditor
                myEditor.ShowDialog(Me)
            End Using
            ' Mono leaves the owner disabled when a modal form disposes itself, as the editor's OK
            ' and Cancel do.
            Enabled = True
        Catch ex As Exception
            klvLib.MsgViewer.viewMsgWinGUI(Main.__libRes.resGetString("#errOpenEditor", ex.Message), ex, syvaFen.KnowEnv.appName)
        End Try
        fillList()
    End Sub

    Private Sub btnNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNew.Click
        openEditor(0)
    End Sub

    Private Sub btnEdit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnEdit.Click, lvwDocs.DoubleClick
        Dim myDocID As Long = selectedDocID()
        If myDocID > 0 Then openEditor(myDocID)
    End Sub

    ''' <summary>
    ''' Asks the question of DeleteDocAsk when it is set; the core refuses unless DeleteDocAllowed.
    ''' </summary>
    Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDelete.Click
        Dim myDocID As Long = selectedDocID()
        If myDocID <= 0 Then Exit Sub
        Dim myAsk As String = Main.__libCfg.getConfigValueString("DeleteDocAsk")
        If myAsk <> "" AndAlso MsgBox(myAsk, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, syvaFen.KnowEnv.appName) <> MsgBoxResult.Yes Then Exit Sub
        Try
            Dim myDoc As New syvaFen.Doc(myDocID)
            myDoc.delete()
        Catch ex As Exception
            klvLib.MsgViewer.viewMsgWinGUI(Main.__libRes.resGetString("#errDeleteDoc", ex.Message), "", syvaFen.KnowEnv.appName)
        End Try
        fillList()
    End Sub

    Private Sub btnConfig_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnConfig.Click
        Using myDlg As New frmConfig
            myDlg.ShowDialog(Me)
        End Using
    End Sub

    Private Sub btnAbout_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAbout.Click
        Using myDlg As New frmAbout
            myDlg.ShowDialog(Me)
        End Using
    End Sub

    Private Sub frmDocLister_DragEnter(ByVal sender As Object, ByVal e As DragEventArgs) Handles MyBase.DragEnter
        frmDocEditor.draghelper_DragEnter("frmDocLister/form", Main.__libCfg, sender, e, True, True)
    End Sub

    ''' <summary>
    ''' Files become attachments, a URL or a text goes into its category (CatToDropURLs,
    ''' CatToDropRTFs) of a new document, which then opens in the editor.
    ''' </summary>
    Private Sub frmDocLister_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs) Handles MyBase.DragDrop
        Dim myDoc As New syvaFen.Doc(Main.__libRes.resGetString("#titleNewDoc"))
        Dim myDropped As itemDropped = frmDocEditor.draghelper_DragDrop("frmDocLister/form", myDoc, Main.__libRes, Main.__libCfg, sender, e, True, True)
        If myDropped <> 0 Then openEditor(0, myDoc)
    End Sub
End Class
