Imports System.IO
Imports System.Reflection
Imports Xunit
Imports ixreTor

' The program, started as Main starts it on a fresh data folder and driven through its
' forms under Xvfb. Modal dialogs are answered by replies given to withDialogs.
Public Class ixreTorTests
    Implements IDisposable

    ''' <summary>
    ''' Reaches non-public instance members: the msgbox_text field and the protected On&lt;Event&gt;
    ''' methods.
    ''' </summary>
    Private Const NP As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
    ''' <summary>
    ''' xUnit creates a new instance for each test, so each test gets its own data folder, which
    ''' Dispose deletes.
    ''' </summary>
    Private Dir As String = Path.Combine(Path.GetTempPath(), "ixreTorTest" & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' The assembly name is used for the settings and database file names and is expected in window
    ''' titles.
    ''' </summary>
    Private ReadOnly App As String = GetType(frmDocLister).Assembly.GetName.Name
    Private Lister As frmDocLister
    ''' <summary>
    ''' Seen keeps growing across every withDialogs call in a test, so assertions index into it in
    ''' the order the dialogs opened.
    ''' </summary>
    Private Seen As New List(Of String) ' "form type|title|message" of each dialog answered

    ''' <summary>
    ''' Setting DialogResult on a modal form closes it with that result. EditorOK instead clicks the
    ''' editor's OK button, so the editor's own store logic runs.
    ''' </summary>
    Private Shared ReadOnly OK As Action(Of Form) = Sub(f) f.DialogResult = DialogResult.OK
    Private Shared ReadOnly Yes As Action(Of Form) = Sub(f) f.DialogResult = DialogResult.Yes
    Private Shared ReadOnly No As Action(Of Form) = Sub(f) f.DialogResult = DialogResult.No
    Private Shared ReadOnly Cancel As Action(Of Form) = Sub(f) f.DialogResult = DialogResult.Cancel
    Private Shared ReadOnly EditorOK As Action(Of Form) = Sub(f) CType(f, frmDocEditor).btn_Ok.PerformClick()

    ''' <summary>Starts the program on the data folder (new, unless restarting) with these local settings.</summary>
    Private Sub start(Optional _settings As String = "dbUserDefault=TestUser", Optional _reply As Action(Of Form) = Nothing)
        ' The settings file is written only for a new folder. A later start on the same folder
        ' reruns startup on the existing database and settings, including any changed through
        ' TestEnv.setting.
        If Not Directory.Exists(Dir) Then Directory.CreateDirectory(Dir) : File.WriteAllText(Path.Combine(Dir, App & ".settings"), _settings)
        Environment.SetEnvironmentVariable("CALRATORLIB_DATA", Dir)
        ' Points the TestEnv row and count helpers at the program's own database.
        TestEnv.DbFile = Path.Combine(Dir, App & ".sqlite")
        Lister = New frmDocLister
        ' When the settings name no default user, startup opens a login dialog, which is answered
        ' by _reply.
        withDialogs(Sub() Main.start(Lister), If(_reply Is Nothing, {}, {_reply}))
        Lister.Show()
    End Sub

    ''' <summary>
    ''' Runs _act; each modal dialog that opens meanwhile gets the next reply (one too many is
    ''' cancelled and fails the test, as does a reply left over).
    ''' </summary>
    Private Sub withDialogs(_act As Action, ParamArray _replies() As Action(Of Form))
        ' Replies are used in order: the first dialog gets the first reply, and so on.
        Dim myQueue As New Queue(Of Action(Of Form))(_replies)
        Dim myDone As New HashSet(Of Form), myError As Exception = Nothing, myUnexpected As String = Nothing
        ' A WinForms Timer ticks on the UI thread, and it keeps ticking inside a modal dialog's
        ' message loop. So it can answer dialogs while _act is blocked waiting for them.
        Using myTimer As New Timer With {.Interval = 100}
            AddHandler myTimer.Tick,
                Sub()
                    ' Picks the most recent visible modal form not yet handled. myDone prevents
                    ' answering the same form again while it is still closing.
                    Dim f As Form = Application.OpenForms.Cast(Of Form).ToList.LastOrDefault(Function(x) x.Modal And x.Visible And Not myDone.Contains(x))
                    If f Is Nothing Then Return
                    myDone.Add(f)
                    ' For forms with a non-public msgbox_text field, the message is recorded too,
                    ' so assertions can look for text in Seen.
                    Dim myMsg As FieldInfo = f.GetType.GetField("msgbox_text", NP)
                    Seen.Add(f.GetType.Name & "|" & f.Text & "|" & If(myMsg Is Nothing, "", myMsg.GetValue(f)))
                    ' A dialog with no reply left is cancelled so that _act can return, and it
                    ' fails the test afterwards.
                    If myQueue.Count = 0 Then myUnexpected = Seen.Last
                    Dim myReply As Action(Of Form) = If(myQueue.Count = 0, Cancel, myQueue.Dequeue)
                    ' BeginInvoke runs the reply after the Tick handler returns. If the reply
                    ' throws, the form is closed so the modal loop ends rather than hangs, and the
                    ' error is rethrown once _act returns.
                    f.BeginInvoke(Sub()
                                      Try
                                          myReply(f)
                                      Catch ex As Exception
                                          myError = ex : f.Close()
                                      End Try
                                  End Sub)
                End Sub
            myTimer.Start()
            _act()
        End Using
        ' These checks run after the timer is disposed. They fail on a reply error, an unanswered
        ' dialog or an unused reply.
        If myError IsNot Nothing Then Throw New Exception("reply failed", myError)
        Assert.Null(myUnexpected)
        Assert.Empty(myQueue)
    End Sub

    ''' <summary>
    ''' Stores a document through the core directly, without the GUI.
    ''' </summary>
    Private Sub storeDoc(_title As String, _text As String)
        Dim myDoc As New syvaFen.Doc(_title)
        myDoc.setInternalText(New syvaFen.Text(syvaFen.TextType.RTF, TestEnv.rtf(_text), 0))
        myDoc.store()
    End Sub

    ''' <summary>
    ''' Shows the editor non-modally. Id 0 opens a new document.
    ''' </summary>
    Private Shared Function editor(_docID As Long) As frmDocEditor
        editor = New frmDocEditor(_docID)
        editor.Show()
    End Function

    ''' <summary>
    ''' Returns the id in the first Document row. Callers use it where the database holds one
    ''' document.
    ''' </summary>
    Private Function firstDocID() As Long
        Return CLng(rows("SELECT docDocumentSer FROM Document").Rows(0)(0))
    End Function

    ''' <summary>
    ''' Calls the protected On&lt;Event&gt; method, so the control's handlers run as if the event
    ''' had come from the user.
    ''' </summary>
    Private Shared Sub raise(_ctl As Control, _event As String, _args As EventArgs)
        GetType(Control).GetMethod("On" & _event, NP).Invoke(_ctl, {_args})
    End Sub

    ''' <summary>
    ''' Wraps the data in the given clipboard format, with every effect allowed and Link as the
    ''' chosen effect.
    ''' </summary>
    Private Shared Function drop(_format As String, _data As Object) As DragEventArgs
        Return New DragEventArgs(New DataObject(_format, _data), 0, 0, 0, DragDropEffects.All, DragDropEffects.Link)
    End Function

    ''' <summary>
    ''' Disposes every open form before the folder is deleted.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
            f.Dispose()
        Next
        Directory.Delete(Dir, True)
    End Sub

    <Fact>
    Public Sub StartLogsInByDialogOrDefaultUserAndShowsMainWindow()
        ' Empty settings name no default user, so the login dialog opens. Its accept button logs
        ' in as TestUser.
        start("", Sub(f) f.AcceptButton.PerformClick())
        Assert.StartsWith("Form|Login - " & App, Seen.Single)
        Assert.Equal("TestUser", Main.__actUser.Name)
        Assert.True(File.Exists(Path.Combine(Dir, App & ".sqlite")))
        Assert.Equal(App & " - structure, archive and find your knowledge", Lister.Text)
        ' Moves to a new folder, which start creates with dbUserDefault set. Seen still holds only
        ' the first login dialog, so no dialog opened this time.
        Dir &= "2"
        start()
        Assert.Single(Seen)
        Assert.Equal("TestUser", Main.__actUser.Name)
    End Sub

    <Fact>
    Public Sub MainWindowListsSearchesAndRefusesShortSearch()
        start()
        storeDoc("Pump", "valve and seal")
        storeDoc("Fan", "blade")
        ' An empty search lists every document.
        Lister.btnSearch.PerformClick()
        Assert.Equal(2, Lister.lvwDocs.Items.Count)
        Lister.txtSearch.Text = "seal"
        Lister.btnSearch.PerformClick()
        Assert.Equal("Pump", Lister.lvwDocs.Items.Cast(Of ListViewItem).Single.Text)
        ' Search words shorter than three characters are refused with a message, and the list
        ' keeps its earlier result.
        Lister.txtSearch.Text = "b l"
        withDialogs(Sub() Lister.btnSearch.PerformClick(), OK)
        Assert.Contains("at least 3 characters", Seen.Single)
        Assert.Single(Lister.lvwDocs.Items)
    End Sub

    <Fact>
    Public Sub MainWindowOpensEditorSettingsAndAbout()
        start()
        ' New opens the editor modally. The reply sets the title and stores through OK.
        withDialogs(Sub() Lister.btnNew.PerformClick(), Sub(f)
                                                          CType(f, frmDocEditor).txt_Title.Text = "First"
                                                          EditorOK(f)
                                                      End Sub)
        Assert.Equal("First", rows("SELECT docTitle FROM Document").Rows(0)(0))
        Lister.lvwDocs.Items(0).Selected = True
        Dim myTitles As New List(Of String)
        ' Records the title shown and closes without storing.
        Dim myLook As Action(Of Form) = Sub(f)
                                            myTitles.Add(CType(f, frmDocEditor).txt_Title.Text)
                                            f.Close()
                                        End Sub
        withDialogs(Sub() Lister.btnEdit.PerformClick(), myLook)
        Lister.lvwDocs.Items(0).Selected = True
        ' Double-clicking the list opens the same editor as Edit.
        withDialogs(Sub() raise(Lister.lvwDocs, "DoubleClick", EventArgs.Empty), myLook)
        Assert.Equal({"First", "First"}, myTitles)
        withDialogs(Sub() Lister.btnConfig.PerformClick(), Cancel)
        withDialogs(Sub() Lister.btnAbout.PerformClick(), OK)
        ' The three editor entries come from New, Edit and the double-click.
        Assert.Equal({"frmDocEditor", "frmDocEditor", "frmDocEditor", "frmConfig", "frmAbout"}, Seen.Select(Function(s) s.Split("|"c)(0)))
    End Sub

    <Fact>
    Public Sub MainWindowDeleteAsksAndNeedsDeleteDocAllowed()
        start()
        storeDoc("Old", "x")
        Lister.btnSearch.PerformClick()
        Lister.lvwDocs.Items(0).Selected = True
        ' DeleteDocAllowed is off by default, so the first delete only shows a refusal.
        withDialogs(Sub() Lister.btnDelete.PerformClick(), OK)
        Assert.Contains("not allowed", Seen(0))
        TestEnv.setting("DeleteDocAllowed", "", "true")
        ' DeleteDocAsk becomes the question shown before deleting. No keeps the document, and Yes
        ' deletes it.
        TestEnv.setting("DeleteDocAsk", "", "Really delete?")
        Lister.lvwDocs.Items(0).Selected = True
        withDialogs(Sub() Lister.btnDelete.PerformClick(), No)
        Assert.Equal(1L, count("Document"))
        Lister.lvwDocs.Items(0).Selected = True
        withDialogs(Sub() Lister.btnDelete.PerformClick(), Yes)
        Assert.Equal(0L, count("Document"))
        ' Seen(2) is the question answered with Yes, the third dialog of this test.
        Assert.Contains("|Really delete?", Seen(2))
    End Sub

    <Fact>
    Public Sub MainWindowDropsMakeNewDocuments()
        start()
        ' The lister reads settings at start, so category 001 is named and URL drops are routed to
        ' it before the restart.
        TestEnv.setting("CategoryTitle", "001", "Links")
        TestEnv.setting("CatToDropURLs", "", "1")
        start()
        Dim myFile As String = Path.Combine(Dir, "report.txt")
        File.WriteAllText(myFile, "r")
        ' The URL arrives as an ASCII stream ended by a NUL character.
        Dim myUrl As New MemoryStream(Text.Encoding.ASCII.GetBytes("http://example.org/a" & Chr(0)))
        ' Each drop opens a new editor modally, and EditorOK stores it.
        For Each myDrop As DragEventArgs In {drop(DataFormats.FileDrop, {myFile}), drop("UniformResourceLocator", myUrl), drop("Text", "line 1" & vbCrLf & "line 2")}
            withDialogs(Sub() raise(Lister, "DragDrop", myDrop), EditorOK)
        Next
        ' The dropped file becomes an attachment in category 100.
        Assert.Equal(myFile & "|||" & myFile, rows("SELECT ltxContents FROM LText WHERE ltxReferenceInfo='100'").Rows(0)(0))
        ' A file drop takes its title from the file name. URL and text drops keep the default
        ' title.
        Assert.Equal({"report", "New document", "New document"}, rows("SELECT docTitle FROM Document ORDER BY docDocumentSer").Rows.Cast(Of DataRow).Select(Function(r) r(0)))
        ' The URL goes into category 001 as CatToDropURLs says, while plain text goes into
        ' category 000.
        Assert.Equal(1L, count("LText WHERE ltxReferenceInfo='001' AND ltxSearch LIKE '%http://example.org/a%'"))
        Assert.Equal(1L, count("LText WHERE ltxReferenceInfo='000' AND ltxSearch LIKE '%line 1%line 2%'"))
    End Sub

    <Fact>
    Public Sub EditorKeepsTextsPerCategoryAndStoresOnOK()
        start()
        TestEnv.setting("CategoryTitle", "001", "Details")
        start()
        ' Id 0 makes a new document with the default title.
        Dim ed As frmDocEditor = editor(0)
        Assert.Equal("New document", ed.txt_Title.Text)
        ' Each category keeps its own text when the list selection changes, so switching back
        ' shows "summary" again.
        ed.rteTexter.Text = "summary"
        ed.lst_Text.SelectedIndex = 1
        ed.rteTexter.Text = "more"
        ed.lst_Text.SelectedIndex = 0
        Assert.Equal("summary", ed.rteTexter.Text.Trim)
        ed.lst_Text.SelectedIndex = 1
        ' Category 1 is still selected at OK, yet both texts are stored.
        ed.btn_Ok.PerformClick()
        Assert.Equal({"000", "001"}, rows("SELECT ltxReferenceInfo FROM LText ORDER BY 1").Rows.Cast(Of DataRow).Select(Function(r) r(0)))
        ed = editor(firstDocID())
        ed.lst_Text.SelectedIndex = 1
        Assert.Equal("more", ed.rteTexter.Text.Trim)
        ' The text of category 1 is cleared to a single space. On store its row is removed,
        ' leaving only the summary.
        ed.rteTexter.Text = " "
        ed.lst_Text.SelectedIndex = 0
        ed.btn_Ok.PerformClick()
        Assert.Equal(1L, count("LText WHERE ltxSearch LIKE '%summary%'"))
        Assert.Equal(1L, count("LText"))
    End Sub

    <Fact>
    Public Sub EditorMovesKeywordsAndExpertsAndFillsStatusBar()
        start()
        ' EditorStartTab picks the tab the editor opens on.
        TestEnv.setting("EditorStartTab", "", "2")
        Dim ed As frmDocEditor = editor(0)
        Assert.Equal(2, ed.tctrl_Edit.SelectedIndex)
        ed.tvw_Keywords.SelectedNode = ed.tvw_Keywords.Nodes(0)
        ' Adds the selected tree keyword to the document, removes it, then adds it again, leaving
        ' one keyword.
        ed.btn_KeywordAdd.PerformClick()
        ed.lbox_KeywordsDoc.SelectedIndex = 0
        ed.btn_KeywordRemove.PerformClick()
        Assert.Empty(ed.lbox_KeywordsDoc.Items)
        ed.btn_KeywordAdd.PerformClick()
        ed.tctrl_Edit.SelectedIndex = 3
        ed.lbox_ExpertAvail.SelectedIndex = 0
        ' TestUser is the only expert candidate. Moving it empties the available list.
        ed.btn_ExpertAdd.PerformClick()
        Assert.Equal("TestUser", ed.lbox_ExpertAssoc.Items(0).ToString)
        Assert.Empty(ed.lbox_ExpertAvail.Items)
        ' The first three status bar panels count the texts, attachments and keywords.
        Assert.Equal({"Texts: 0", "Attachments: 0", "Keywords: 1"}, ed.stbDoc.Panels.Cast(Of StatusBarPanel).Take(3).Select(Function(p) p.Text))
        ' The dump menu writes the document dump into DumpFile in the data folder.
        ed.mnuDumpDoc.PerformClick()
        Assert.Contains("DocDump DocumentDump", File.ReadAllText(Path.Combine(Dir, "DumpFile")))
        ed.btn_Ok.PerformClick()
        Assert.Equal(1L, count("KeywordUsage"))
        Assert.Equal(1L, count("UserInvolved WHERE uinRole='E'"))
    End Sub

    <Fact>
    Public Sub EditorHandlesAttachments()
        start()
        Dim myFile As String = Path.Combine(Dir, "open.sh")
        ' When the script is run, it creates the file "opened", which proves that double-clicking
        ' the attachment launched it. chmod makes the script executable.
        File.WriteAllText(myFile, "#!/bin/sh" & vbLf & "touch """ & Dir & "/opened""" & vbLf)
        Process.Start("chmod", "+x " & myFile).WaitForExit()
        Dim ed As frmDocEditor = editor(0)
        ed.tctrl_Edit.SelectedIndex = 1
        ed.txt_Attachment.Text = Path.Combine(Dir, "missing.txt")
        ' A path that does not exist is refused with a message.
        withDialogs(Sub() ed.btn_AttAdd.PerformClick(), OK)
        ed.txt_Attachment.Text = myFile
        ed.txt_AttTitle.Text = "Script"
        ed.btn_AttAdd.PerformClick()
        ' With nothing selected, the same path is offered again. The question is answered No, so
        ' the list keeps one entry.
        ed.lst_Attachments.SelectedIndex = -1
        ed.txt_Attachment.Text = myFile
        withDialogs(Sub() ed.btn_AttAdd.PerformClick(), No)
        Assert.Contains("does not exist", Seen(0))
        Assert.Contains("path is already listed", Seen(1))
        Assert.Single(ed.lst_Attachments.Items)
        ' The browse dialog is cancelled.
        withDialogs(Sub() ed.btn_AttBrowse.PerformClick(), Cancel)
        ed.lst_Attachments.SelectedIndex = 0
        ed.txt_AttTitle.Text = "Run"
        ' Change renames the selected attachment.
        ed.btn_AttChange.PerformClick()
        Assert.Equal("Run", ed.lst_Attachments.Items(0).ToString)
        raise(ed.lst_Attachments, "DoubleClick", EventArgs.Empty)
        Dim myWait As Integer = 0
        ' The file is launched asynchronously, so the loop waits up to 50 × 100 ms for the marker
        ' file.
        While Not File.Exists(Path.Combine(Dir, "opened")) And myWait < 50
            Threading.Thread.Sleep(100) : myWait += 1
        End While
        Assert.True(File.Exists(Path.Combine(Dir, "opened")))
        ed.btn_Ok.PerformClick()
        Assert.Equal(1L, count("LText WHERE ltxTitle='Run'"))
        ed = editor(firstDocID())
        ed.tctrl_Edit.SelectedIndex = 1
        ed.lst_Attachments.SelectedIndex = 0
        ' Removing the attachment and storing deletes its LText row.
        ed.btn_AttRemove.PerformClick()
        ed.btn_Ok.PerformClick()
        Assert.Equal(0L, count("LText WHERE ltxTitle='Run'"))
    End Sub

    <Fact>
    Public Sub EditorStatusFollowsRightsAndStoreRules()
        start()
        ' With EditorAutomApproveOnStore, storing as TestUser, who holds all rights, releases the
        ' document ("R").
        TestEnv.setting("EditorAutomApproveOnStore", "", "true")
        Dim ed As frmDocEditor = editor(0)
        ed.txt_Title.Text = ""
        ' An empty title stops the store with a message.
        withDialogs(Sub() ed.btn_Ok.PerformClick(), OK)
        Assert.Contains("Please enter a title", Seen.Single)
        ed.txt_Title.Text = "Auto"
        ed.btn_Ok.PerformClick()
        ed = editor(0)
        ' Approval stays disabled until the document is marked completed. Marking it completed
        ' also locks the title.
        Assert.False(ed.ckbApproved.Enabled)
        ed.ckbCompleted.Checked = True
        Assert.True(ed.ckbApproved.Enabled)
        Assert.False(ed.txt_Title.Enabled)
        ' Cancel stores nothing, so the released "Auto" document remains the only row.
        ed.btn_Cancel.PerformClick()
        Assert.Equal("R", rows("SELECT docStatus FROM Document").Rows.Cast(Of DataRow).Single()(0))
        Dim myDocID As Long = firstDocID()
        ' Storing the released document unchanged keeps it released.
        editor(myDocID).btn_Ok.PerformClick()
        Assert.Equal("R", rows("SELECT docStatus FROM Document").Rows(0)(0))
        ' Both editors load the same revision. ed1 un-approves and stores, setting "C", so ed2's
        ' store is refused as changed by someone else, and "C" stays.
        Dim ed1 As frmDocEditor = editor(myDocID), ed2 As frmDocEditor = editor(myDocID)
        ed1.ckbApproved.Checked = False
        ed1.btn_Ok.PerformClick()
        ed2.ckbApproved.Checked = False
        withDialogs(Sub() ed2.btn_Ok.PerformClick(), OK)
        ' Seen(0) is the earlier empty-title message.
        Assert.Contains("changed by someone else", Seen(1))
        Assert.Equal("C", rows("SELECT docStatus FROM Document").Rows(0)(0))
        TestEnv.addUser("Deb", "usrIsDebriefer")
        ' Deb holds only the debriefer right. After the restart, approval stays disabled even for
        ' a completed document, so it is stored as "C".
        TestEnv.setting("dbUserDefault", "", "Deb")
        start()
        ed = editor(0)
        ed.ckbCompleted.Checked = True
        Assert.False(ed.ckbApproved.Enabled)
        ed.btn_Ok.PerformClick()
        Assert.Equal(1L, count("Document WHERE docStatus='C' AND docTitle='New document'"))
    End Sub

    <Fact>
    Public Sub EditorTakesDroppedFileAndURL()
        start()
        Dim ed As frmDocEditor = editor(0)
        ed.rteTexter.Text = "see"
        Dim myFile As String = Path.Combine(Dir, "plan.txt")
        File.WriteAllText(myFile, "p")
        ' A dropped file becomes an attachment titled after the file, and the editor switches to
        ' the attachments tab.
        raise(ed, "DragDrop", drop(DataFormats.FileDrop, {myFile}))
        Assert.Equal(1, ed.tctrl_Edit.SelectedIndex)
        Assert.Equal("plan", ed.lst_Attachments.Items(0).ToString)
        ' A dropped URL switches back to the text tab and goes into the text.
        raise(ed, "DragDrop", drop("UniformResourceLocator", New MemoryStream(Text.Encoding.ASCII.GetBytes("http://example.org/b"))))
        Assert.Equal(0, ed.tctrl_Edit.SelectedIndex)
        Assert.Contains("http://example.org/b", ed.rteTexter.Text)
    End Sub

    <Fact>
    Public Sub AboutShowsVersionCopyrightAndBetaOnlyWithBetaDate()
        start()
        Dim myAbout As New frmAbout
        myAbout.Show()
        ' With no beta date set, lblBeta stays empty.
        Assert.Equal({syvaFen.KnowEnv.appVersion(False), syvaFen.KnowEnv.appVersion(True), "", GetType(frmAbout).Assembly.GetCustomAttribute(Of AssemblyCopyrightAttribute).Copyright},
                     {myAbout.lblVersion.Text, myAbout.lblBuild.Text, myAbout.lblBeta.Text, myAbout.lblCopyright.Text})
        ' betaDate is a shared field. The Finally block restores the default Date, so later tests
        ' in the same process, such as the licence test, see zero ticks.
        Dim myBeta As FieldInfo = GetType(frmDocLister).GetField("betaDate")
        Try
            Dim myDate As Date = Now.AddDays(10)
            myBeta.SetValue(Nothing, myDate)
            myAbout = New frmAbout
            myAbout.Show()
            Assert.Equal("Beta version until " & Format(myDate, "d"), myAbout.lblBeta.Text)
            ' A beta date doesn't make the program accredited.
            Assert.False(frmDocLister.isAcredited)
        Finally
            myBeta.SetValue(Nothing, New Date)
        End Try
    End Sub

    <Fact>
    Public Sub SettingsShowEditCheckAndAskBeforeStoring()
        start()
        Dim myCfg As New frmConfig
        myCfg.Show()
        ' Defaults: the main title text, a minimum search length of 3, and document deletion off.
        Assert.Equal({"structure, archive and find your knowledge", "3", "False"}, {myCfg.txtMain.Text, myCfg.txtMinFull.Text, CStr(myCfg.ckbDelDoc.Checked)})
        ' The field keeps only digits: "1a2" becomes "12".
        myCfg.txtMinFull.Text = "1a2"
        Assert.Equal("12", myCfg.txtMinFull.Text)
        myCfg.txtMinFull.Text = "3"
        ' OK with nothing changed closes without any dialog.
        withDialogs(Sub() myCfg.btnOK.PerformClick())
        Assert.Equal(DialogResult.OK, myCfg.DialogResult)
        myCfg.txtText000.Text = ""
        ' An empty title for category 0 fails validation and shows a message.
        withDialogs(Sub() Assert.False(myCfg.ValidateChildren()), OK)
        myCfg.txtText000.Text = "Summary"
        Dim myChoices As String() = Nothing
        ' The advanced grid offers SQLite as the only dbType choice. A value changed there comes
        ' back to the main form, and the "Summary" typed before is kept.
        withDialogs(Sub() myCfg.btnAdvanced.PerformClick(),
                    Sub(f)
                        Dim myGrid As DataGridView = f.Controls.OfType(Of DataGridView).Single
                        Dim myRow As Func(Of String, DataGridViewRow) = Function(k) myGrid.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(0).Value) = k)
                        myChoices = CType(myRow("dbType").Cells(2), DataGridViewComboBoxCell).Items.Cast(Of String).ToArray
                        myRow("TitleMainWindow").Cells(2).Value = "Changed"
                        f.Controls.OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick()
                    End Sub)
        Assert.Equal({"SQLite"}, myChoices)
        Assert.Equal({"Changed", "Summary"}, {myCfg.txtMain.Text, myCfg.txtText000.Text})
        ' OK after changes asks whether to go on, mentioning that the program ends. Cancel means
        ' the change is not stored, so no TitleMainWindow row exists.
        withDialogs(Sub() myCfg.btnOK.PerformClick(), Cancel)
        Assert.Contains("program ends", Seen.Last)
        Assert.Equal(0L, count("Settings WHERE setKey='TitleMainWindow'"))
    End Sub

    <Fact>
    Public Sub LicenceDescriptorTakesItsProductOnlyAndNothingIsLicensed()
        ' The product name the descriptor matches is read from its own code, not written here.
        Dim myCtor As ConstructorInfo = GetType(klvLicInfo_pDOC_v1).GetConstructors.Single
        ' Finds the first ldstr opcode (0x72) in the constructor's IL. The four bytes after it are
        ' a little-endian metadata token, and ResolveString turns that token into the string
        ' literal.
        Dim myIL As Byte() = myCtor.GetMethodBody.GetILAsByteArray
        Dim myName As String = myCtor.Module.ResolveString(BitConverter.ToInt32(myIL, Array.IndexOf(myIL, CByte(&H72)) + 1))
        ' The name the code holds, with version "v2.0", is accepted. It gives this key type,
        ' licence type, a tempDura of 30 and five config fields.
        Dim myInfo As New klvLicInfo_pDOC_v1(myName, "v2.0")
        Assert.Equal(klvLicInfo.keyTypes.kt5parts5bytes5bits, myInfo.keyType)
        Assert.Equal(klvLicInfo.licTypes.ltPowerDoc_v1, myInfo.licType)
        Assert.Equal(30, myInfo.tempDura)
        Assert.Equal({"h1", "h2", "h3", "licDbSqlServer", "licUsrCnt"}, myInfo.config.Keys.Cast(Of String).OrderBy(Function(k) k))
        ' Refused are "v10.0", a version without "v", and a name with an extra character.
        For Each myWrong As String() In New String()() {New String() {myName, "v10.0"}, New String() {myName, "2.0"}, New String() {myName & "X", "v1.0"}}
            Assert.ThrowsAny(Of Exception)(Function() New klvLicInfo_pDOC_v1(myWrong(0), myWrong(1)))
        Next
        start()
        ' The licDbSqlServer setting reads false, and setting it throws.
        Assert.False(syvaFen.KnowEnv.libCfg.getConfigValueBool("licDbSqlServer"))
        Assert.ThrowsAny(Of Exception)(Sub() TestEnv.setting("licDbSqlServer", "", "true"))
        Assert.False(frmDocLister.isAcredited)
        ' The program is not accredited and has no beta date.
        Assert.Equal(0L, frmDocLister.betaDate.Ticks)
    End Sub
End Class
