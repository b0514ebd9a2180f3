' Edits one document in a tabbed form: its title, rich texts per category, file attachments,
' keywords, expert users and completion or approval status. The constructors load or create the
' document object, and initDocControls then fills every tab from it. Each edit handler changes
' both the list control and the document object, then refreshes the status bar counts. Editor text
' reaches the document only when changeText runs, on a category switch or on OK. OK stores the
' document and disposes the form, while Cancel disposes it without calling store. The Friend
' Shared drag-drop and status-bar helpers take the document and config as parameters instead of
' using form state.
Imports System.Text

Public Class frmDocEditor
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Only builds the controls. myDoc stays Nothing, so the Load handler throws unless one of the
    ''' other constructors was used.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub

    ''' <summary>
    ''' A docId of 0 or less creates a new document with the localized default title and can
    ''' preassign one keyword. Any positive ID loads that existing document instead.
    ''' </summary>
    Public Sub New(ByVal _docId As Long, Optional ByVal _initKeyword As syvaFen.Keyword = Nothing)
        Me.New()

        If _docId <= 0 Then
            myDoc = New syvaFen.Doc(Main.__libRes.resGetString("#titleNewDoc"))
            If Not _initKeyword Is Nothing Then myDoc.addKeyword(_initKeyword.ID)
        Else
            myDoc = New syvaFen.Doc(_docId)
        End If

        Me.initDocControls()
    End Sub

    ''' <summary>
    ''' Works on the caller's Doc instance, so edits made here change that same object even before
    ''' OK stores it.
    ''' </summary>
    Public Sub New(ByVal _doc As syvaFen.Doc)
        Me.New()

        myDoc = _doc

        Me.initDocControls()
    End Sub

    ''' <summary>
    ''' Order matters here. The beta check runs first so a blocked new document never fills the
    ''' form. loadCategories selects index 0, which fires changeText while lst_Text_lastIndex is
    ''' still -1, so nothing is saved and only the first category's text is loaded.
    ''' EnableDisableControls runs last because it reads the checkbox states set above.
    ''' </summary>
    Private Sub initDocControls()
        Dim betaDocCount As Long
        Dim betaDocLimit As Integer

        'MODULE LOCKING
        If myDoc.DocID < 1 Then
            ' The limit applies only to new documents and only while betaDate is set (nonzero
            ' Ticks). For example, 50 or more Document rows makes the constructor throw, with "50"
            ' as the message argument.
            If frmDocLister.betaDate.Ticks <> 0 Then
                betaDocCount = Main.__klvLibEnv.engineDbRow.scalarSelectNum("Document", "", "count(*)")
                betaDocLimit = 50
                If betaDocCount >= betaDocLimit Then
                    Throw New klvLib.AppException("#BetaLimitDoc", CStr(betaDocLimit))
                End If
            End If
        End If

        ' Setting Text raises txt_Title_TextChanged, so its accreditation check already runs
        ' during construction.
        txt_Title.Text = myDoc.Title
        ' "R" sets both boxes, "C" only Completed, and "-" leaves both clear. Setting Checked here
        ' raises the CheckedChanged handlers, which also write DocStatus, so Approved goes last.
        Select Case myDoc.getDocStatusAsFlag()
            Case "-"
            Case "R"
                ckbCompleted.Checked = True : ckbApproved.Checked = True
            Case "C"
                ckbCompleted.Checked = True
        End Select

        Me.loadCategories()
        Me.initKeywords()
        Me.initUsers()
        Me.initAttachments()

        Me.EnableDisableControls()
    End Sub

    ''' <summary>
    ''' Index in lst_Text of the category whose text the editor currently shows. It is -1 until the
    ''' first changeText, which tells changeText there is nothing to save yet.
    ''' </summary>
    Private lst_Text_lastIndex As Integer = -1

    Private myDoc As syvaFen.Doc = Nothing
    Private userHashTable As collections.Hashtable = New collections.Hashtable

    ''' <summary>
    ''' Runs after a full constructor has set myDoc. It applies the start tab from config, fills the
    ''' status bar and moves focus to the title. SendKeys sends Alt+T, then a Right arrow key only
    ''' when the title box is enabled. Finally it calls the resize handler directly so the text tab
    ''' is laid out once.
    ''' </summary>
    Private Sub frmDocEditor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        klvLib.FormHelperGUI.FormInit(Me, HelpProvider1)

        If myDoc Is Nothing Then
            Throw New klvLib.AppException("#errWrongFormConstructorUsed")
        End If

        ' Out-of-range values are ignored. With 4 tabs, a config value of 2 selects the third tab,
        ' while -1 or 7 leaves the default tab in place.
        Dim idx As Integer = Main.__libCfg.getConfigValueInt("EditorStartTab")
        If (idx >= 0) And (idx < Me.tctrl_Edit.TabCount) Then Me.tctrl_Edit.SelectedIndex = idx

        statusbar_FillFromDoc(stbDoc, myDoc, syvaFen.KnowEnv.libRes, syvaFen.KnowEnv.libCfg)

        txt_Title.Focus()
        SendKeys.Send("%T")
        If txt_Title.Enabled Then SendKeys.Send("{RIGHT}")

        Me.frmDocEditor_Resize(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Resize only lays out the text tab's controls, so the layout is reapplied whenever that tab
    ''' becomes visible again.
    ''' </summary>
    Private Sub tctrl_Edit_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tctrl_Edit.SelectedIndexChanged
        If Me.tctrl_Edit.SelectedIndex = 0 Then Me.frmDocEditor_Resize(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Sizes the text tab from the tab control. Both list and editor are as tall as the tab page
    ''' area below the list's top. The editor fills the width right of its left edge, minus 1.5
    ''' times the list's left margin. Sizes are logged before and after at debug level.
    ''' </summary>
    Private Sub frmDocEditor_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Main.__libLogger.logMsg(klvLib.Logger.logSeverity.logDebugInfo, klvLib.Logger.logClass.logGui, "ScrBarTest 'ResizeToDo+++' Dlg:" & Me.Width & "/" & Me.Height & "  Tab:" & Me.tctrl_Edit.Left & "/" & Me.tctrl_Edit.Top & "/" & Me.tctrl_Edit.Width & "/" & Me.tctrl_Edit.Height & "  Edit:" & Me.rteTexter.Left & "/" & Me.rteTexter.Top & "/" & Me.rteTexter.Width & "/" & Me.rteTexter.Height)

        Me.lst_Text.Height = Me.tctrl_Edit.Height - Me.tctrl_Edit.ItemSize.Height - Me.lst_Text.Top
        Me.rteTexter.Height = Me.lst_Text.Height
        ' Example: a tab width of 600, editor Left 150 and list Left 8 give 600 - 150 - 12 = 438.
        ' The Double product is converted back to Integer on assignment.
        Me.rteTexter.Width = Me.tctrl_Edit.Width - Me.rteTexter.Left - (Me.lst_Text.Left * 1.5)
        Main.__libLogger.logMsg(klvLib.Logger.logSeverity.logDebugInfo, klvLib.Logger.logClass.logGui, "ScrBarTest 'ResizeDone+++' Dlg:" & Me.Width & "/" & Me.Height & "  Tab:" & Me.tctrl_Edit.Left & "/" & Me.tctrl_Edit.Top & "/" & Me.tctrl_Edit.Width & "/" & Me.tctrl_Edit.Height & "  Edit:" & Me.rteTexter.Left & "/" & Me.rteTexter.Top & "/" & Me.rteTexter.Width & "/" & Me.rteTexter.Height)
    End Sub

    ''' <summary>
    ''' Keeps the keyword tree exactly as tall as the document's keyword list beside it.
    ''' </summary>
    Private Sub lbox_KeywordsDoc_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
     Handles lbox_KeywordsDoc.SizeChanged
        Me.tvw_Keywords.Height = Me.lbox_KeywordsDoc.Height
    End Sub

    ''' <summary>
    ''' Lists every category number from 0 to maxCategoryInternal that has a non-empty name. Each
    ''' item carries its category number as ID, so gaps in the numbering are allowed, and a list
    ''' index need not equal the category number.
    ''' </summary>
    Private Sub loadCategories()
        Me.lst_Text.Items.Clear()
        Dim actCat As Integer
        Dim actCatName As String
        Dim actCatItem As klvLib.ListBoxItemNum
        For actCat = 0 To syvaFen.KnowEnv.maxCategoryInternal
            actCatName = syvaFen.KnowEnv.TextCategory(actCat)
            If actCatName <> "" Then
                actCatItem = New klvLib.ListBoxItemNum(actCatName, actCat)
                Me.lst_Text.Items.Add(actCatItem)
            End If
        Next actCat
        ' Needs at least one named category, because setting SelectedIndex to 0 on an empty
        ' ListBox throws. The selection fires lst_Text_SelectedIndexChanged and thereby
        ' changeText.
        Me.lst_Text.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Any error while swapping texts aborts the whole form through FormAbort, not just this
    ''' switch.
    ''' </summary>
    Private Sub lst_Text_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lst_Text.SelectedIndexChanged
        Try
            changeText()
        Catch ex As Exception
            klvLib.FormHelperGUI.FormAbort(Me, "#errAbortEditor", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the editor's RTF into the category selected before, then loads the text of the
    ''' category selected now. Only debriefers' edits are written back to the document.
    ''' </summary>
    Private Sub changeText()
        Dim actText As String = Me.rteTexter.Rtf
        If actText Is Nothing Then actText = ""

        ' Nothing is written back before the first selection or when the user is not a debriefer.
        ' For those users, edits in the editor are dropped on a category switch.
        If Me.lst_Text_lastIndex >= 0 And Main.__actUser.isDebriefer Then
            Dim lastSelItem As klvLib.ListBoxItemNum
            lastSelItem = CType(Me.lst_Text.Items(Me.lst_Text_lastIndex), klvLib.ListBoxItemNum)
            ' Blankness is judged on the editor's plain Text, while the stored value is its RTF. A
            ' missing text is created when the editor has visible text, or always for category 0.
            ' An existing text is removed when the editor is blank, except in category 0, and
            ' otherwise updated only if the trimmed RTF differs. Example: leaving category 3 blank
            ' deletes its text, while leaving category 0 blank keeps or creates one.
            If (myDoc.getInternalText(lastSelItem.ID) Is Nothing) And _
               ((Me.rteTexter.Text.Trim <> "") Or (lastSelItem.ID = 0)) Then
                myDoc.setInternalText(New syvaFen.Text(syvaFen.TextType.RTF, actText, lastSelItem.ID))
            ElseIf Not (myDoc.getInternalText(lastSelItem.ID) Is Nothing) Then
                If (Me.rteTexter.Text.Trim = "") _
                      And (lastSelItem.ID <> 0) Then
                    myDoc.removeInternalText(myDoc.getInternalText(lastSelItem.ID))
                ElseIf myDoc.getInternalText(lastSelItem.ID).Contents <> actText.Trim Then
                    myDoc.getInternalText(lastSelItem.ID).Contents = actText.Trim
                End If
            End If
        End If
        ' Recorded before loading, so the next switch or OK saves into this category. When OK
        ' calls changeText, the index is unchanged and the same category is saved and then
        ' reloaded.
        Me.lst_Text_lastIndex = Me.lst_Text.SelectedIndex

        Dim selItem As klvLib.ListBoxItemNum = CType(Me.lst_Text.SelectedItem, klvLib.ListBoxItemNum)
        If Not selItem Is Nothing Then
            ' A category without a stored text shows an empty editor rather than keeping the
            ' previous category's content.
            If myDoc.getInternalText(selItem.ID) Is Nothing Then
                Me.rteTexter.Rtf = ""
            Else
                Me.rteTexter.Rtf = myDoc.getInternalText(selItem.ID).Contents
            End If
        End If

        ' Texts may have been created or removed above, so the count panels are refreshed.
        statusbar_FillFromDoc(stbDoc, myDoc, syvaFen.KnowEnv.libRes, syvaFen.KnowEnv.libCfg)
    End Sub


#Region "Keywords"


    ''' <summary>
    ''' Fills the tree of all keywords first, then the document's own keyword list.
    ''' </summary>
    Private Sub initKeywords()
        Me.initKeywordsTree()
        Me.initKeywordsPerDoc()
    End Sub

    Private Sub initKeywordsTree()
        Me.tvw_Keywords.Nodes.Clear()
        ' The add handler casts each node's Tag to a Keyword, so the nodes from getTreeWinGUI must
        ' carry Keyword objects as Tag.
        Me.tvw_Keywords.Nodes.AddRange(syvaFen.KnowEnv.actKeywordTree.getTreeWinGUI)

    End Sub

    ''' <summary>
    ''' BeginUpdate and EndUpdate suppress redrawing while the list is refilled from the document's
    ''' keyword array.
    ''' </summary>
    Private Sub initKeywordsPerDoc()
        Dim kw As syvaFen.Keyword
        Me.lbox_KeywordsDoc.BeginUpdate()
        Me.lbox_KeywordsDoc.Items.Clear()

        Dim dockws() As syvaFen.Keyword = myDoc.getKeywordList
        Dim actKeyword As Integer
        For actKeyword = 0 To dockws.Length - 1
            kw = dockws(actKeyword)
            Me.lbox_KeywordsDoc.Items.Add(kw)
        Next
        Me.lbox_KeywordsDoc.EndUpdate()
    End Sub

    ''' <summary>
    ''' Adds the keyword from the selected tree node to the list and to the document. Contains
    ''' compares items through Equals, so whether a keyword already on the document is caught
    ''' depends on how Keyword compares. A Tag that is not a Keyword makes the CType fail and aborts
    ''' the form.
    ''' </summary>
    Private Sub btn_KeywordAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_KeywordAdd.Click
        If Not Me.tvw_Keywords.SelectedNode Is Nothing Then
            Try
                If Not Me.lbox_KeywordsDoc.Items.Contains(Me.tvw_Keywords.SelectedNode.Tag) Then
                    Me.lbox_KeywordsDoc.Items.Add(Me.tvw_Keywords.SelectedNode.Tag)
                    myDoc.addKeyword(CType(Me.tvw_Keywords.SelectedNode.Tag, syvaFen.Keyword).ID)
                End If
            Catch ex As Exception
                klvLib.FormHelperGUI.FormAbort(Me, "#errAbortEditor", ex)
            End Try
        End If
        statusbar_FillFromDoc(stbDoc, myDoc, syvaFen.KnowEnv.libRes, syvaFen.KnowEnv.libCfg)
    End Sub

    ''' <summary>
    ''' Removes the keyword from the document first, then from the list, so a failing removeKeyword
    ''' leaves the list unchanged. SelectedItem.ID is resolved late-bound on the Keyword item. With
    ''' nothing selected, the user is asked to select an entry.
    ''' </summary>
    Private Sub btn_KeywordRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_KeywordRemove.Click
        If Me.lbox_KeywordsDoc.SelectedIndex >= 0 Then
            Try
                myDoc.removeKeyword(Me.lbox_KeywordsDoc.SelectedItem.ID)
                Me.lbox_KeywordsDoc.Items.RemoveAt(Me.lbox_KeywordsDoc.SelectedIndex)
            Catch ex As Exception
                klvLib.FormHelperGUI.FormAbort(Me, "#errAbortEditor", ex)
            End Try
        Else
            MsgBox(syvaFen.KnowEnv.libRes.resGetString("#pleaseSelect"), MsgBoxStyle.OKOnly, syvaFen.KnowEnv.appName)
        End If
        statusbar_FillFromDoc(stbDoc, myDoc, syvaFen.KnowEnv.libRes, syvaFen.KnowEnv.libCfg)
    End Sub

    ''' <summary>
    ''' Double-clicking a tree node is the same as pressing Add. The handler ignores its arguments,
    ''' so Nothing is passed.
    ''' </summary>
    Private Sub tvw_Keywords_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvw_Keywords.DoubleClick
        btn_KeywordAdd_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Double-clicking a document keyword is the same as pressing Remove.
    ''' </summary>
    Private Sub lbox_KeywordsDoc_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbox_KeywordsDoc.DoubleClick
        btn_KeywordRemove_Click(Nothing, Nothing)
    End Sub

#End Region

#Region "Users"

    ''' <summary>
    ''' initExpertsAvail reads lbox_ExpertAssoc to decide which experts to leave out, so it must run
    ''' after initExpertsDoc.
    ''' </summary>
    Private Sub initUsers()
        Me.initExpertsDoc()
        Me.initExpertsAvail()
        Me.initOtherUsersDoc()
    End Sub

    Private Sub initExpertsDoc()
        Dim expert As syvaFen.DocUser
        Dim ListBoxItem As klvLib.ListBoxItemNum

        ' Each item shows the user name and carries the UserID as ID, which the add and remove
        ' handlers pass to the document.
        For Each expert In myDoc.getUserList(syvaFen.DocUserRole.Expert)
            ListBoxItem = New klvLib.ListBoxItemNum(expert.UserName, expert.UserID)
            Me.lbox_ExpertAssoc.Items.Add(ListBoxItem)
        Next
    End Sub

    Private Sub initExpertsAvail()
        Dim arAvailUsers() As syvaFen.User
        Dim listboxitem As klvLib.ListBoxItemNum
        ' Maps the IDs of associated experts to their items. Hashtable.Add throws on a repeated
        ' key, so a user listed twice as expert on the document would fail here.
        Dim ht As New Hashtable()
        For Each listboxitem In lbox_ExpertAssoc.Items
            ht.Add(listboxitem.ID, listboxitem)
        Next
        ' Lists users with the expert right who are not yet associated. Example: expert users 4, 7
        ' and 9 with 7 on the document leave 4 and 9 in the available list.
        arAvailUsers = syvaFen.User.getUserList(syvaFen.UserRight.isExpert)
        Dim CurrUser As Integer
        For CurrUser = 0 To arAvailUsers.Length - 1
            If Not ht.ContainsKey(arAvailUsers(CurrUser).UserID) Then
                listboxitem = New klvLib.ListBoxItemNum(arAvailUsers(CurrUser).Name, arAvailUsers(CurrUser).UserID)
                Me.lbox_ExpertAvail.Items.Add(listboxitem)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Debriefers and then approvers go into one list as DocUser objects, shown through their own
    ''' text. No handler here changes these associations.
    ''' </summary>
    Private Sub initOtherUsersDoc()
        Dim debriefer As syvaFen.DocUser
        For Each debriefer In myDoc.getUserList(syvaFen.DocUserRole.Debriefer)
            Me.lbox_OtherUserAssoc.Items.Add(debriefer)
        Next
        For Each debriefer In myDoc.getUserList(syvaFen.DocUserRole.Approver)
            Me.lbox_OtherUserAssoc.Items.Add(debriefer)
        Next
    End Sub

    ''' <summary>
    ''' Moves the selected expert back to the available list and dissociates that user ID from the
    ''' document. SelectedItem is read before RemoveAt because removing the item clears the
    ''' selection.
    ''' </summary>
    Private Sub btn_ExpertRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_ExpertRemove.Click
        If Me.lbox_ExpertAssoc.SelectedIndex >= 0 Then
            Try
                Me.lbox_ExpertAvail.Items.Add(Me.lbox_ExpertAssoc.SelectedItem)
                myDoc.dissociateUser(CType(Me.lbox_ExpertAssoc.SelectedItem, klvLib.ListBoxItemNum).ID, syvaFen.DocUserRole.Expert)
                Me.lbox_ExpertAssoc.Items.RemoveAt(Me.lbox_ExpertAssoc.SelectedIndex)
            Catch ex As Exception
                klvLib.FormHelperGUI.FormAbort(Me, "#errAbortEditor", ex)
            End Try
        End If
        statusbar_FillFromDoc(stbDoc, myDoc, syvaFen.KnowEnv.libRes, syvaFen.KnowEnv.libCfg)
    End Sub

    ''' <summary>
    ''' Mirror of the remove handler: adds the user to the associated list, associates the ID with
    ''' the document in the Expert role, and removes the user from the available list.
    ''' </summary>
    Private Sub btn_ExpertAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_ExpertAdd.Click
        If Me.lbox_ExpertAvail.SelectedIndex >= 0 Then
            Try
                Me.lbox_ExpertAssoc.Items.Add(Me.lbox_ExpertAvail.SelectedItem)
                myDoc.associateUser(CType(Me.lbox_ExpertAvail.SelectedItem, klvLib.ListBoxItemNum).ID, syvaFen.DocUserRole.Expert, False)
                Me.lbox_ExpertAvail.Items.RemoveAt(Me.lbox_ExpertAvail.SelectedIndex)
            Catch ex As Exception
                klvLib.FormHelperGUI.FormAbort(Me, "#errAbortEditor", ex)
            End Try
        End If
        statusbar_FillFromDoc(stbDoc, myDoc, syvaFen.KnowEnv.libRes, syvaFen.KnowEnv.libCfg)
    End Sub

    ''' <summary>
    ''' Double-clicking an associated expert removes that expert.
    ''' </summary>
    Private Sub lbox_ExpertAssoc_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbox_ExpertAssoc.DoubleClick
        btn_ExpertRemove_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Double-clicking an available expert associates that expert.
    ''' </summary>
    Private Sub lbox_ExpertAvail_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbox_ExpertAvail.DoubleClick
        btn_ExpertAdd_Click(sender, e)
    End Sub

#End Region

#Region "Attachments"

    ''' <summary>
    ''' The list holds the document's Text attachment objects directly. After Clear nothing is
    ''' selected, so showAttFieldsFromList empties the edit fields. The drop handler also calls this
    ''' method to reload the list.
    ''' </summary>
    Private Sub initAttachments()
        Me.lst_Attachments.Items.Clear()
        Dim actAtt As syvaFen.Text
        For Each actAtt In myDoc.getAttachmentList
            Me.lst_Attachments.Items.Add(actAtt)
        Next
        showAttFieldsFromList()
    End Sub

    Private Sub lst_Attachments_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lst_Attachments.SelectedIndexChanged
        showAttFieldsFromList()
    End Sub

    ''' <summary>
    ''' Adds the file named in the path box as a new attachment. Title and path are first checked
    ''' against the listed attachments, and a match asks for confirmation. The file must exist, and
    ''' its path is made absolute. A free category is picked, the attachment gets "???" as title
    ''' when none was typed, and it is added to both the document and the list.
    ''' </summary>
    Private Sub btn_AttAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_AttAdd.Click
        If Me.txt_Attachment.Text = "" Then
            MsgBox(syvaFen.KnowEnv.libRes.resGetString("#errNothingToAdd"), MsgBoxStyle.OKOnly, syvaFen.KnowEnv.appName)
            Exit Sub
        End If

        Dim firstFreeAttCategory As Integer, newAtt As syvaFen.Text
        Dim usedTitle As Boolean, usedPath As Boolean
        Dim actAtt As syvaFen.Text
        Dim queryAddAttachment As String
        Dim resp As MsgBoxResult
        Dim newFileInfo As System.IO.FileInfo
        Try
            'Checking if title is already in list
            usedTitle = False
            usedPath = False
            ' Compares the path as typed, before it is made absolute below, with the stored paths.
            For Each actAtt In Me.lst_Attachments.Items
                If actAtt.Title = Me.txt_AttTitle.Text Then
                    usedTitle = True
                End If
                If actAtt.ContentsFile = Me.txt_Attachment.Text Then
                    usedPath = True
                End If
            Next actAtt
            If usedTitle Or usedPath Then
                queryAddAttachment = ""
                If usedTitle Then
                    queryAddAttachment = Main.__libRes.resGetString("#errAttTitleAlreadyEx")
                End If
                If usedPath Then
                    ' The path message is put on a new line only when a title message precedes it.
                    queryAddAttachment &= IIf(queryAddAttachment = "", "", vbCrLf) & Main.__libRes.resGetString("#errAttPathAlreadyEx")
                End If
                resp = MsgBox(queryAddAttachment & vbCrLf & Main.__libRes.resGetString("#askAddAttAnyway") & " ?", MsgBoxStyle.YesNoCancel, syvaFen.KnowEnv.appName)
                ' With YesNoCancel, both No and Cancel stop the add; only Yes continues.
                If resp = MsgBoxResult.Cancel Or resp = MsgBoxResult.No Then
                    Exit Sub
                End If
            End If

            If System.IO.File.Exists(txt_Attachment.Text) Then
                newFileInfo = New System.IO.FileInfo(Me.txt_Attachment.Text)
                ' Writing the absolute path raises txt_Attachment_TextChanged, which clears the
                ' original-path box.
                Me.txt_Attachment.Text = newFileInfo.FullName
            Else
                MsgBox(syvaFen.KnowEnv.libRes.resGetString("#errFileNotExists"), MsgBoxStyle.OKOnly, syvaFen.KnowEnv.appName)
                Exit Sub
            End If
            firstFreeAttCategory = getFirstFreeAttCategory()
            ' getFirstFreeAttCategory returns 0 only when every category from 100 to 999 is taken.
            If firstFreeAttCategory = 0 Then
                MsgBox(syvaFen.KnowEnv.libRes.resGetString("#errNoAttCatAvailable"), MsgBoxStyle.OKOnly, syvaFen.KnowEnv.appName)
                Exit Sub
            End If
            newAtt = New syvaFen.Text(IIf(txt_AttTitle.Text = "", "???", txt_AttTitle.Text), txt_Attachment.Text, firstFreeAttCategory, False)
            myDoc.addAttachment(newAtt)
            Me.lst_Attachments.Items.Add(newAtt)
        Catch ex As Exception
            klvLib.FormHelperGUI.FormAbort(Me, "#errAbortEditor", ex)
        End Try
        ' A newly added item is not selected, so the fields show whatever item is still selected,
        ' or are cleared.
        showAttFieldsFromList()
        statusbar_FillFromDoc(stbDoc, myDoc, syvaFen.KnowEnv.libRes, syvaFen.KnowEnv.libCfg)
    End Sub

    ''' <summary>
    ''' Picks the first free category above the highest used one in the range 100 to 999. catStart
    ''' is the first free number, and catLast the start of the current free run, reset to 0 at every
    ''' used number. Example: with 100, 101 and 105 used, catStart is 102 and catLast ends at 106,
    ''' which is returned. If 999 is used, catLast ends at 0, and catStart, the first gap, is
    ''' returned instead. A result of 0 means nothing is free.
    ''' </summary>
    Private Function getFirstFreeAttCategory() As Integer
        ' Indices 0 to 999. An attachment category outside that range makes the marking loop below
        ' throw.
        Dim arUsedCat(999) As Boolean
        Dim actAtt As syvaFen.Text
        '1 2 3 4 5
        'F F F T T
        For Each actAtt In Me.lst_Attachments.Items
            arUsedCat(actAtt.TextCategory) = True
        Next
        Dim catStart As Integer = 0
        Dim catLast As Integer = 0
        For cat As Integer = 100 To 999
            If arUsedCat(cat) Then
                catLast = 0
            Else
                If catStart = 0 Then catStart = cat
                If catLast = 0 Then catLast = cat
            End If
        Next
        If catLast = 0 Then
            Return catStart
        Else
            Return catLast
        End If
    End Function

    ''' <summary>
    ''' Removes the selected attachment from the document first and then from the list, and
    ''' refreshes the fields and counts.
    ''' </summary>
    Private Sub btn_AttRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_AttRemove.Click
        If Not Me.lst_Attachments.SelectedItem Is Nothing Then
            Try
                myDoc.removeAttachment(Me.lst_Attachments.SelectedItem)
                Me.lst_Attachments.Items.Remove(Me.lst_Attachments.SelectedItem)
            Catch ex As Exception
                klvLib.FormHelperGUI.FormAbort(Me, "#errAbortEditor", ex)
            End Try
        End If
        showAttFieldsFromList()
        statusbar_FillFromDoc(stbDoc, myDoc, syvaFen.KnowEnv.libRes, syvaFen.KnowEnv.libCfg)
    End Sub

    ''' <summary>
    ''' Only the title can be changed here. An empty title becomes "???". A changed path is refused
    ''' with a message, and Exit Sub then skips the field refresh, so the typed path stays visible.
    ''' </summary>
    Private Sub btn_AttChange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_AttChange.Click
        If Not Me.lst_Attachments.SelectedItem Is Nothing Then
            Dim actAtt As syvaFen.Text
            Try
                actAtt = CType(Me.lst_Attachments.SelectedItem, syvaFen.Text)
                If (actAtt.Title <> Me.txt_AttTitle.Text) Then
                    actAtt.Title = IIf(Me.txt_AttTitle.Text = "", "???", txt_AttTitle.Text)
                    ' Assigning the item back to its slot makes the ListBox redraw that entry with
                    ' the new title.
                    Me.lst_Attachments.Items.Item(Me.lst_Attachments.SelectedIndex) = actAtt
                End If
                If (actAtt.ContentsFile <> Me.txt_Attachment.Text) Then
                    MsgBox(syvaFen.KnowEnv.libRes.resGetString("#errAttPathReadonly"), MsgBoxStyle.OKOnly, syvaFen.KnowEnv.appName)
                    Exit Sub
                End If
            Catch ex As Exception
                klvLib.FormHelperGUI.FormAbort(Me, "#errAbortEditor", ex)
            End Try
        End If
        showAttFieldsFromList()
    End Sub

    ''' <summary>
    ''' Lets the user pick one existing file and fills the path box and a suggested title from it.
    ''' </summary>
    Private Sub btn_AttBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_AttBrowse.Click
        Try
            Dim openDlg As New OpenFileDialog()
            Dim dlgResult As System.Windows.Forms.DialogResult
            openDlg.Filter = "All files (*.*)|*.*"
            openDlg.FilterIndex = 1
            openDlg.RestoreDirectory = True
            openDlg.Multiselect = False
            openDlg.CheckFileExists = True
            dlgResult = openDlg.ShowDialog()

            If dlgResult <> System.Windows.Forms.DialogResult.OK Then Exit Sub

            Dim files() As String
            ' With Multiselect off, FileNames holds at most the one chosen file.
            files = openDlg.FileNames
            If files.Length > 0 Then
                Me.txt_Attachment.Text = files(0)
                Me.txt_AttPathOrig.Text = ""
                ' Keeps the text between the last backslash and the first dot after it. Example:
                ' C:\docs\report.v2.pdf gives "report". Without a backslash the pattern does not
                ' match and the full path is kept.
                Me.txt_AttTitle.Text = System.Text.RegularExpressions.Regex.Replace(files(0), "^.*\\([^\.]*).*$", "$1")
            End If
        Catch ex As Exception
            klvLib.FormHelperGUI.FormAbort(Me, "#errAbortEditor", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the selected attachment through the shell association of its file. When
    ''' CopyAttachmentsTo is configured and the attachment still points at its original path, a
    ''' message is shown instead. Errors are shown in the message viewer and the form stays open.
    ''' </summary>
    Private Sub lst_Attachments_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lst_Attachments.DoubleClick
        Try
            If Me.lst_Attachments.SelectedIndex >= 0 Then
                Dim actAtt As syvaFen.Text = CType(Me.lst_Attachments.SelectedItem, syvaFen.Text)
                If syvaFen.KnowEnv.libCfg.getConfigValueString("CopyAttachmentsTo") <> "" And actAtt.ContentsFile = actAtt.ContentsFileOrig Then
                    klvLib.MsgViewer.viewMsgWinGUI(Main.__libRes.resGetString("#errLinkAttIsOrig"), "", Main.__klvLibEnv.appName)
                Else
                    System.Diagnostics.Process.Start(actAtt.ContentsFile)
                End If
            End If
        Catch ex As Exception
            klvLib.MsgViewer.viewMsgWinGUI(Main.__libRes.resGetString("#errLinkAttachment", ex.Message), ex, Main.__klvLibEnv.appName)
        End Try
    End Sub

    ''' <summary>
    ''' Any edit to the path box clears the shown original path, since it no longer matches the
    ''' typed path.
    ''' </summary>
    Private Sub txt_Attachment_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txt_Attachment.TextChanged
        txt_AttPathOrig.Text = ""
    End Sub

    ''' <summary>
    ''' Copies the selected attachment into the three fields, or clears them when nothing is
    ''' selected. The path is set before the original path because setting it raises TextChanged,
    ''' which clears the original-path box.
    ''' </summary>
    Private Sub showAttFieldsFromList()
        Try
            If Me.lst_Attachments.SelectedIndex >= 0 Then
                Dim actAtt As syvaFen.Text = CType(Me.lst_Attachments.SelectedItem, syvaFen.Text)
                Me.txt_Attachment.Text = actAtt.ContentsFile
                Me.txt_AttPathOrig.Text = actAtt.ContentsFileOrig
                Me.txt_AttTitle.Text = actAtt.Title
            Else
                Me.txt_Attachment.Text = ""
                Me.txt_AttPathOrig.Text = ""
                Me.txt_AttTitle.Text = ""
            End If
        Catch ex As Exception
            klvLib.FormHelperGUI.FormAbort(Me, "#errAbortEditor", ex)
        End Try
    End Sub

#End Region


#Region "Document Status Handling"

    ''' <summary>
    ''' Approved is enabled only for approvers, and only while Completed is checked. Completed is
    ''' enabled only for debriefers, and only while Approved is not checked. All editing controls
    ''' are enabled only for a debriefer while Completed is unchecked. Example: an approver who is
    ''' not a debriefer, on a completed document, can only toggle Approved. The drag-enter handler
    ''' uses txt_Title.Enabled as its editability flag.
    ''' </summary>
    Private Sub EnableDisableControls()
        Dim debrieferMode As Boolean = False

        If Main.__actUser.isApprover Then
            If Me.ckbCompleted.Checked Then
                Me.ckbApproved.Enabled = True
            Else
                Me.ckbApproved.Enabled = False
            End If
        Else
            Me.ckbApproved.Enabled = False
        End If

        If Main.__actUser.isDebriefer Then debrieferMode = True

        If debrieferMode And Not (Me.ckbApproved.Checked) Then
            Me.ckbCompleted.Enabled = True
        Else
            Me.ckbCompleted.Enabled = False
        End If

        If Me.ckbCompleted.Checked Or Not debrieferMode Then
            Me.txt_Title.Enabled = False
            Me.rteTexter.ReadOnlyy = True
            Me.btn_KeywordRemove.Enabled = False
            Me.btn_KeywordAdd.Enabled = False
            Me.tvw_Keywords.Enabled = False
            Me.lbox_KeywordsDoc.Enabled = False
            Me.btn_ExpertRemove.Enabled = False
            Me.btn_ExpertAdd.Enabled = False
            Me.lbox_ExpertAssoc.Enabled = False
            Me.lbox_ExpertAvail.Enabled = False
            Me.btn_AttAdd.Enabled = False
            Me.btn_AttRemove.Enabled = False
            Me.btn_AttBrowse.Enabled = False
            Me.btn_AttChange.Enabled = False
            Me.txt_Attachment.Enabled = False
            Me.txt_AttTitle.Enabled = False
        Else
            Me.txt_Title.Enabled = True
            Me.rteTexter.ReadOnlyy = False
            Me.btn_KeywordRemove.Enabled = True
            Me.btn_KeywordAdd.Enabled = True
            Me.tvw_Keywords.Enabled = True
            Me.lbox_KeywordsDoc.Enabled = True
            Me.btn_ExpertRemove.Enabled = True
            Me.btn_ExpertAdd.Enabled = True
            Me.lbox_ExpertAssoc.Enabled = True
            Me.lbox_ExpertAvail.Enabled = True
            Me.btn_AttAdd.Enabled = True
            Me.btn_AttRemove.Enabled = True
            Me.btn_AttBrowse.Enabled = True
            Me.btn_AttChange.Enabled = True
            Me.txt_Attachment.Enabled = True
            Me.txt_AttTitle.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Checking Approved sets the status to Released; unchecking it falls back to Completed. The
    ''' control states are recomputed first, so Completed becomes editable again once Approved is
    ''' cleared.
    ''' </summary>
    Private Sub ckbApproved_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckbApproved.CheckedChanged
        Try
            Me.EnableDisableControls()
            If Me.ckbApproved.Checked Then
                myDoc.DocStatus = syvaFen.DocStatus.Released
            Else
                myDoc.DocStatus = syvaFen.DocStatus.Completed ' no automatic downgrading to "un-completed"
            End If

        Catch ex As Exception
            klvLib.FormHelperGUI.FormAbort(Me, "#errAbortEditor", ex)
        End Try
        statusbar_FillFromDoc(stbDoc, myDoc, syvaFen.KnowEnv.libRes, syvaFen.KnowEnv.libCfg)
    End Sub

    ''' <summary>
    ''' Checked gives Completed and unchecked gives UnderConstruction. During construction, an "R"
    ''' document passes through Completed here before the Approved handler sets Released.
    ''' </summary>
    Private Sub ckbCompleted_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckbCompleted.CheckedChanged
        Try
            Me.EnableDisableControls()
            If Me.ckbCompleted.Checked Then
                myDoc.DocStatus = syvaFen.DocStatus.Completed
            Else
                myDoc.DocStatus = syvaFen.DocStatus.UnderConstruction
            End If
        Catch ex As Exception
            klvLib.FormHelperGUI.FormAbort(Me, "#errAbortEditor", ex)
        End Try
        statusbar_FillFromDoc(stbDoc, myDoc, syvaFen.KnowEnv.libRes, syvaFen.KnowEnv.libCfg)
    End Sub

#End Region


#Region "DragDrop handling"

    ''' <summary>
    ''' Refuses drops while the title box is disabled, which means the document is read-only for
    ''' this user. Otherwise URLs may be dropped, while plain text and HTML are not.
    ''' </summary>
    Private Sub frmDocEditor_DragEnter(ByVal sender As Object, _
            ByVal e As System.Windows.Forms.DragEventArgs) Handles MyBase.DragEnter
        Dim dropAllowed As Boolean = Me.txt_Title.Enabled
        If Not (dropAllowed) Then
            e.Effect = DragDropEffects.None
            Exit Sub
        End If
        draghelper_DragEnter("frmDocEditor/form", syvaFen.KnowEnv.libCfg, sender, e, True, False)
    End Sub

    ''' <summary>
    ''' Passes the editor along, so a dropped URL is inserted at the editor's caret instead of being
    ''' stored directly. File drops reload the attachment list and the title, because the first
    ''' file's title replaces the document title, then show the attachments tab. URL drops show the
    ''' texts tab.
    ''' </summary>
    Private Sub frmDocEditor_DragDrop(ByVal sender As Object, _
            ByVal e As System.Windows.Forms.DragEventArgs) Handles MyBase.DragDrop
        Dim dropTarget As itemDropped
        dropTarget = draghelper_DragDrop("frmDocEditor/form", Me.myDoc, syvaFen.KnowEnv.libRes, syvaFen.KnowEnv.libCfg, sender, e, True, False, Me.rteTexter)
        If dropTarget = itemDropped.idpAttachment Then
            Me.initAttachments()
            Me.txt_Title.Text = myDoc.Title
            statusbar_FillFromDoc(stbDoc, myDoc, syvaFen.KnowEnv.libRes, syvaFen.KnowEnv.libCfg)
            Me.tctrl_Edit.SelectedIndex = 1
        ElseIf dropTarget = itemDropped.idpURL Then
            Me.tctrl_Edit.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Picks the drag effect by priority. Files get Link when the source allows linking. A URL gets
    ''' Link when linking is allowed and its target category is valid. HTML or plain text gets Copy
    ''' when copying is allowed and its category is valid. Anything else gets None.
    ''' </summary>
    Friend Shared Sub draghelper_DragEnter(ByVal _debugText As String, ByVal _cfg As klvLib.Config, _
                                           ByVal _sender As Object, ByVal _e As System.Windows.Forms.DragEventArgs, _
                                           Optional ByVal _allowURL As Boolean = False, Optional ByVal _allowText As Boolean = False)
        Dim catURL As Integer, catText As Integer
        ' Each value is -1 when that kind of drop is switched off by the argument or by invalid
        ' config.
        catURL = draghelper_getDropCat(_allowURL, "CatToDropURLs", _cfg)
        catText = draghelper_getDropCat(_allowText, "CatToDropRTFs", _cfg)

        If _e.Data.GetDataPresent(DataFormats.FileDrop) _
               And ((_e.AllowedEffect And DragDropEffects.Link) <> 0) Then
            _e.Effect = DragDropEffects.Link
        ElseIf _e.Data.GetDataPresent("UniformResourceLocator") _
               And ((_e.AllowedEffect And DragDropEffects.Link) <> 0) _
               And (0 <= catURL) Then
            _e.Effect = DragDropEffects.Link
        ElseIf (_e.Data.GetDataPresent("HTML Format") Or _e.Data.GetDataPresent("Text")) _
               And ((_e.AllowedEffect And DragDropEffects.Copy) <> 0) _
               And (0 <= catText) Then
            _e.Effect = DragDropEffects.Copy
        Else
            _e.Effect = DragDropEffects.None
        End If
    End Sub

    '''' Returns the target category nr if drop is allowed by config, otherwise returns -1
    Private Shared Function draghelper_getDropCat(ByVal _allow As Boolean, ByVal _configKey As String, _
                                                  ByVal _cfg As klvLib.Config) As Integer
        If Not (_allow) Then Return -1
        Dim cat As Integer = _cfg.getConfigValueInt(_configKey)
        ' OrElse makes sure TextCategory is only indexed for a number inside 0 to
        ' maxCategoryInternal. Example: a config value of 5 whose category name is empty still
        ' yields -1.
        If (cat < 0 Or cat > syvaFen.KnowEnv.maxCategoryInternal) _
              OrElse ("" = syvaFen.KnowEnv.TextCategory(cat)) Then
            Return -1
        End If
        Return cat
    End Function

    ''' <summary>
    ''' Applies a drop to the document and returns the kind of item added. When nothing matched or
    ''' an error occurred, the result stays at the enum's default value, which callers do not treat
    ''' as an attachment or URL. The branches test for data in the same priority order as
    ''' draghelper_DragEnter.
    ''' </summary>
    Friend Shared Function draghelper_DragDrop(ByVal _debugText As String, ByVal _doc As syvaFen.Doc, _
                                               ByVal _resMgr As klvLib.ResourceMgr, ByVal _cfg As klvLib.Config, _
                                               ByVal _sender As Object, ByVal _e As System.Windows.Forms.DragEventArgs, _
                                               Optional ByVal _allowURL As Boolean = False, _
                                               Optional ByVal _allowText As Boolean = False, _
                                               Optional ByVal _rtfEditor As melreLia.melreLia = Nothing) _
               As itemDropped
        Dim result As itemDropped = Nothing
        Dim catURL As Integer, catText As Integer
        catURL = draghelper_getDropCat(_allowURL, "CatToDropURLs", _cfg)
        catText = draghelper_getDropCat(_allowText, "CatToDropRTFs", _cfg)

        Try
            ' Each dropped file becomes an attachment in the document's next free attachment
            ' category, with an empty title passed to the Text constructor. The title that the
            ' Text object ends up with for the first file overwrites the document title.
            If _e.Data.GetDataPresent(DataFormats.FileDrop) Then
                Dim files() As Object = _e.Data.GetData(DataFormats.FileDrop)
                Dim actFile As Integer
                Dim newAtt As syvaFen.Text
                For actFile = 0 To files.Length - 1
                    newAtt = New syvaFen.Text("", CType(files(actFile), String), _doc.getNextFreeAttachmentCategoryNr, False)
                    If actFile = 0 Then _doc.Title = newAtt.Title
                    _doc.addAttachment(newAtt)
                Next
                result = itemDropped.idpAttachment
            ElseIf _e.Data.GetDataPresent("UniformResourceLocator") _
                    And (0 <= catURL) Then
                ' The URL arrives as a MemoryStream. Null characters are stripped from the decoded
                ' text.
                Dim uriStream As System.IO.MemoryStream = CType(_e.Data.GetData("UniformResourceLocator"), System.IO.MemoryStream)
                Dim reader As New System.IO.StreamReader(uriStream)
                Dim uriText As String = reader.ReadToEnd.Replace(vbNullChar, "")

                ' Without an editor, the URL text is stored as the configured category's RTF text.
                ' With an editor, it is inserted after a line break at the selection of the inner
                ' RichTextBox named "rtbBox", and reaches the document only when changeText later
                ' saves the editor.
                If _rtfEditor Is Nothing Then
                    Dim newText As New syvaFen.Text(syvaFen.TextType.RTF, uriText, catURL)
                    _doc.setInternalText(newText)
                Else
                    CType(_rtfEditor.Controls("rtbBox"), RichTextBox).SelectedText = vbCrLf & uriText
                End If
                result = itemDropped.idpURL
            ElseIf (_e.Data.GetDataPresent("HTML Format") Or _e.Data.GetDataPresent("Text")) And (0 <= catText) Then
                Dim dropText As String = ""
                If _e.Data.GetDataPresent("HTML Format") Then
                    ' The HTML clipboard string is turned into bytes with the system default code
                    ' page and decoded again as UTF-8 before the tags are stripped.
                    Dim htmlBytes() As Byte = Encoding.Default.GetBytes(CType(_e.Data.GetData("HTML Format"), String))
                    Dim dataStr As String = Encoding.UTF8.GetString(htmlBytes)
                    dropText = klvLib.FormsHelperHTML.stripHtml(dataStr, "*")
                Else
                    dropText = CType(_e.Data.GetData("Text"), String)
                End If
                ' Plain or stripped text is stored as an RTF-type text in the configured drop
                ' category.
                Dim newText As New syvaFen.Text(syvaFen.TextType.RTF, dropText, catText)
                _doc.setInternalText(newText)
                result = itemDropped.idpText
            End If
        Catch ex As Exception
            ' Errors are shown and swallowed here, so callers only see the returned result.
            klvLib.MsgViewer.viewMsgWinGUI(_resMgr.resGetString("#errDragDrop", ex.Message), ex, Main.__klvLibEnv.appName)
        End Try

        Return result
    End Function

#End Region

    ''' <summary>
    ''' Writes the keyword, attachment and internal-text counts into panels 0 to 2, so the status
    ''' bar needs at least three panels. Only non-Nothing entries of the internal-text list are
    ''' counted.
    ''' </summary>
    Friend Shared Sub statusbar_FillFromDoc(ByVal _statusbar As System.Windows.Forms.StatusBar, ByVal _doc As syvaFen.Doc, _
                 ByVal _resMgr As klvLib.ResourceMgr, ByVal _cfg As klvLib.Config)
        Dim cntKeywords As Integer = _doc.getKeywordList().Length
        Dim cntAttachments As Integer = _doc.getAttachmentList().Length
        Dim cntInternalTexts As Integer = 0
        For Each actText As syvaFen.Text In _doc.getInternalTextList
            If Not (actText Is Nothing) Then cntInternalTexts += 1
        Next

        _statusbar.Panels.Item(0).Text = _resMgr.resGetString("#statbarDocCntIntText", CStr(cntInternalTexts))
        _statusbar.Panels.Item(1).Text = _resMgr.resGetString("#statbarDocCntAtt", CStr(cntAttachments))
        _statusbar.Panels.Item(2).Text = _resMgr.resGetString("#statbarDocCntKw", CStr(cntKeywords))
    End Sub

#Region "CancelOnDialogResult handling"

    ''' <summary>
    ''' Logs the layout sizes and closes the form without calling store.
    ''' </summary>
    Private Sub btn_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Cancel.Click
        Main.__libLogger.logMsg(klvLib.Logger.logSeverity.logDebugInfo, klvLib.Logger.logClass.logGui, "ScrBarTest 'Cancel+++' Dlg:" & Me.Width & "/" & Me.Height & "  Tab:" & Me.tctrl_Edit.Left & "/" & Me.tctrl_Edit.Top & "/" & Me.tctrl_Edit.Width & "/" & Me.tctrl_Edit.Height & "  Edit:" & Me.rteTexter.Left & "/" & Me.rteTexter.Top & "/" & Me.rteTexter.Width & "/" & Me.rteTexter.Height)
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Runs the accreditation check first. It then requires a title, saves the editor via
    ''' changeText, sets an automatic status for new documents, stores the document and saves the
    ''' form's user config. An empty title only shows a message and keeps the form open; every other
    ''' path, including errors, disposes the form.
    ''' </summary>
    Private Sub btn_Ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Ok.Click
        If frmDocLister.isAcredited Then
            ' The resource key is spliced from fixed pieces of this literal. Its text is written
            ' to the Windows event log under the application name, and the application is then
            ' aborted with the same key.
            Dim _licCheckHiddenData As String = "Betimiime"
            Dim eventLog1 As New EventLog
            eventLog1.Source = syvaFen.KnowEnv.appName
            eventLog1.WriteEntry(syvaFen.KnowEnv.libRes.resGetString("#" & _licCheckHiddenData.Substring(0, 3) & "aL" & _licCheckHiddenData.Substring(3, 3) & "tT" & _licCheckHiddenData.Substring(6, 3)))
            klvLib.klvLibEnv.AbortApp("#" & _licCheckHiddenData.Substring(0, 3) & "aL" & _licCheckHiddenData.Substring(3, 3) & "tT" & _licCheckHiddenData.Substring(6, 3))
        End If

        Try
            If txt_Title.Text <> "" Then
                If (txt_Title.Text <> myDoc.Title) Then
                    myDoc.Title = txt_Title.Text
                End If
            Else
                MsgBox(Main.__libRes.resGetString("#pleaseEnterTitle"), MsgBoxStyle.OKOnly, Main.__libRes.resGetString("#titleInputErrorBox"))
                Exit Sub
            End If

            ' Saves the current category's editor content into myDoc before storing.
            changeText()

            ' Applies only to new documents. An approver with EditorAutomApproveOnStore gets
            ' Released. Otherwise either config flag gives Completed, so a non-approver with
            ' EditorAutomApproveOnStore also gets Completed.
            If myDoc.DocID <= 0 Then
                If Main.__actUser.isApprover And Main.__libCfg.getConfigValueBool("EditorAutomApproveOnStore") Then
                    myDoc.DocStatus = syvaFen.DocStatus.Released
                ElseIf Main.__libCfg.getConfigValueBool("EditorAutomApproveOnStore") Or Main.__libCfg.getConfigValueBool("EditorAutomCompleteOnStore") Then
                    myDoc.DocStatus = syvaFen.DocStatus.Completed
                End If
            End If

            myDoc.store()
            klvLib.FormHelperGUI.FormExtractUserConfig(Me)
        Catch ex As Exception
            ' A DbExceptionRowChanged anywhere among the exception's reasons gets its own abort
            ' message; all other errors use the generic one.
            If klvLib.AppException.hasReason(ex, GetType(klvLib.DbExceptionRowChanged)) Then
                klvLib.FormHelperGUI.FormAbort(Me, "#errAbortEditorChange", ex)
            Else
                klvLib.FormHelperGUI.FormAbort(Me, "#errAbortEditor", ex)
            End If
        End Try
        Me.Dispose()
    End Sub

#End Region

#Region "context menu handling"

    ''' <summary>
    ''' The four context-menu handlers map to tabs 0 to 3, which are texts, attachments, keywords
    ''' and experts. Each moves focus to that tab's main control.
    ''' </summary>
    Private Sub mnuCxActTexts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCxActTexts.Click
        Me.tctrl_Edit.SelectedIndex = 0
        Me.rteTexter.Focus()
    End Sub

    Private Sub mnuCxActAtt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCxActAtt.Click
        Me.tctrl_Edit.SelectedIndex = 1
        Me.lst_Attachments.Focus()
    End Sub

    Private Sub mnuCxActKw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCxActKw.Click
        Me.tctrl_Edit.SelectedIndex = 2
        Me.tvw_Keywords.Focus()
    End Sub

    Private Sub mnuCxActExperts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCxActExperts.Click
        Me.tctrl_Edit.SelectedIndex = 3
        Me.lbox_ExpertAvail.Focus()
    End Sub

#End Region

    ''' <summary>
    ''' Runs the same accreditation check as OK on every change of the title text, including the
    ''' initial fill in initDocControls.
    ''' </summary>
    Private Sub txt_Title_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txt_Title.TextChanged
        If frmDocLister.isAcredited Then
            Dim _licCheckHiddenData As String = "Betimiime"
            Dim eventLog1 As New EventLog
            eventLog1.Source = syvaFen.KnowEnv.appName
            eventLog1.WriteEntry(syvaFen.KnowEnv.libRes.resGetString("#" & _licCheckHiddenData.Substring(0, 3) & "aL" & _licCheckHiddenData.Substring(3, 3) & "tT" & _licCheckHiddenData.Substring(6, 3)))
            klvLib.klvLibEnv.AbortApp("#" & _licCheckHiddenData.Substring(0, 3) & "aL" & _licCheckHiddenData.Substring(3, 3) & "tT" & _licCheckHiddenData.Substring(6, 3))
        End If
    End Sub

    ''' <summary>
    ''' Writes a diagnostic dump to "DumpFile": a separator line, the document's own dump, and a hex
    ''' dump of each non-Nothing internal text's contents labelled with its TextID.
    ''' </summary>
    Private Sub mnuDumpDoc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDumpDoc.Click
        Dim s As String
        s = "##########################################################################" & vbCrLf
        s += myDoc.dump("DocumentDump", "")

        Dim ar() As syvaFen.Text = myDoc.getInternalTextList
        For Each itm As syvaFen.Text In ar
            If Not (itm Is Nothing) Then
                s = s & vbCrLf & klvLib.Helper.dumpStringHex("Contents HEX Id=" & CStr(itm.TextID), itm.Contents)
            End If
        Next itm

        klvLib.Helper.writeFileFromString("DumpFile", s, True)
    End Sub


End Class
