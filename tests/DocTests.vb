Imports System.IO
Imports Xunit
Imports syvaFen

Public Class DocTests
    ''' <summary>A stored document with an abstract, the first root keyword and TestUser as expert.</summary>
    Private Function newDoc(ByVal _title As String, Optional ByVal _words As String = "replace the valve seal") As Doc
        Dim myDoc As New Doc(_title)
        myDoc.setInternalText(New Text(TextType.RTF, TestEnv.rtf(_words), 0))
        myDoc.addKeyword(1)
        ' When this document is stored, the current user is recorded both as Expert (set here) and
        ' as Debriefer, as the role rows checked below show.
        myDoc.associateUser(KnowEnv.actUser.UserID, DocUserRole.Expert)
        myDoc.store()
        Return myDoc
    End Function

    <Fact>
    Public Sub NewDocumentIsStoredWithItsRows()
        TestEnv.start()
        Dim myDoc As Doc = newDoc("Pump maintenance")
        ' Each test starts with an empty database, so this is the only Document row.
        Dim myRow As DataRow = TestEnv.rows("SELECT * FROM Document").Rows(0)
        ' A new document is stored with the UnderConstruction flag "-" and revision 1. It has
        ' created and changed dates but no release date.
        Assert.Equal("-", myRow("docStatus"))
        Assert.Equal(1L, myRow("docRev"))
        Assert.Equal(myDoc.DocID, myRow("docDocumentSer"))
        Assert.False(IsDBNull(myRow("docDateCreated")) Or IsDBNull(myRow("docDateChanged")))
        Assert.True(IsDBNull(myRow("docDateReleased")))
        Assert.Equal(myRow("docDateCreated"), myDoc.DateCreated)
        ' The creator (user 1) ends up in two UserInvolved rows, D and E.
        Assert.Equal("D,E", String.Join(",", TestEnv.rows("SELECT uinRole FROM UserInvolved WHERE uinUserSer=1 ORDER BY uinRole").Rows.Cast(Of DataRow).Select(Function(r) r(0))))
        Assert.Equal(1L, TestEnv.count("KeywordUsage WHERE kwuKeywordSer=1 AND kwuDocumentSer=(SELECT docDocumentSer FROM Document)"))
        ' ltxSearch holds the lowercased title followed by the text. ltxReferenceInfo holds the
        ' category as three digits, "000" for category 0.
        Assert.Equal(1L, TestEnv.count("LText WHERE ltxSearch LIKE '%pump maintenance%replace the valve seal%' AND ltxExtension='rtf' AND ltxReferenceInfo='000'"))
    End Sub

    <Fact>
    Public Sub StoringAsReleasedStampsTheDateAndAddsTheApprover()
        TestEnv.start()
        ' A document stored directly as Released gets a release date, and the current user is
        ' added as approver (role "A").
        Dim myDoc As New Doc("Released at once")
        myDoc.DocStatus = DocStatus.Released
        myDoc.store()
        Assert.Equal(1L, TestEnv.count("Document WHERE docStatus='R' AND docDateReleased IS NOT NULL"))
        Assert.Equal(TestEnv.rows("SELECT docDateReleased FROM Document").Rows(0)(0), myDoc.DateReleased)
        Assert.Equal(1L, TestEnv.count("UserInvolved WHERE uinRole='A' AND uinUserSer=1"))
    End Sub

    <Fact>
    Public Sub WrongTextsAndRolesAreRefused()
        TestEnv.start()
        Dim myDoc As New Doc("Refusals")
        Dim myFile As String = Path.Combine(TestEnv.DataDir, "a.txt")
        ' A Text built from a file path with category 100 is an attachment, so setInternalText
        ' refuses it.
        TestEnv.throwsCode("#know#docErrUsingAttAsInternal", Sub() myDoc.setInternalText(New Text("", myFile, 100, False)))
        myDoc.setInternalText(New Text(TextType.RTF, TestEnv.rtf("one"), 0))
        ' Category 0 already has an internal text, so a second one for it is refused.
        TestEnv.throwsCode("#know#docErrInternalAlreadyEx", Sub() myDoc.setInternalText(New Text(TextType.RTF, TestEnv.rtf("two"), 0)))
        ' Internal texts must be RTF.
        TestEnv.throwsCode("#know#txtErrOnlyRtf4Internal", Sub() myDoc.setInternalText(New Text(TextType.HTML, "<p/>", 0)))
        ' Only category 0 has a title by default, so an internal text for category 5 is refused.
        TestEnv.throwsCode("#know#txtErrNoIntTextForCatUndef", Sub() myDoc.setInternalText(New Text(TextType.RTF, TestEnv.rtf("x"), 5)))
        Dim myReader As Long = TestEnv.addUser("Reader")
        ' Reader was added without rights, so it cannot take the Expert role.
        TestEnv.throwsCode("#know#usrErrWrongRole", Sub() myDoc.associateUser(myReader, DocUserRole.Expert))
    End Sub

    <Fact>
    Public Sub ReopenedDocumentComesBackAndChangesReachTheDatabase()
        TestEnv.start()
        Dim myID As Long = newDoc("Pump maintenance").DocID
        ' Loading by id restores the title, status, RTF text and keyword. The two user entries are
        ' the D and E roles of the creator.
        Dim myDoc As New Doc(myID)
        Assert.Equal("Pump maintenance", myDoc.Title)
        Assert.Equal(DocStatus.UnderConstruction, myDoc.DocStatus)
        Assert.Equal(TestEnv.rtf("replace the valve seal"), myDoc.getInternalText(0).Contents)
        Assert.Equal(1L, myDoc.getKeywordList()(0).ID)
        Assert.Equal(2, myDoc.getUserList().Length)
        Dim myChanged As Object = TestEnv.rows("SELECT docDateChanged FROM Document").Rows(0)(0)

        ' Storing with nothing changed writes nothing: the revision stays 1 and docDateChanged
        ' keeps its value.
        myDoc.store()
        Assert.Equal(1L, TestEnv.count("Document WHERE docRev=1"))
        Assert.Equal(myChanged, TestEnv.rows("SELECT docDateChanged FROM Document").Rows(0)(0))

        ' A title change raises the revision to 2 and refreshes the change date. It also rewrites
        ' the LText title and the start of its search text.
        myDoc.Title = "Pump service"
        myDoc.store()
        Assert.Equal(1L, TestEnv.count("Document WHERE docRev=2 AND docTitle='Pump service'"))
        Assert.Equal(TestEnv.rows("SELECT docDateChanged FROM Document").Rows(0)(0), myDoc.DateChanged)
        Assert.Equal(1L, TestEnv.count("LText WHERE ltxTitle='Pump service' AND ltxSearch LIKE 'pump service%'"))

        ' Removing the keyword, the Expert role and the text deletes their rows. The Debriefer row
        ' stays, because only the Expert role was dissociated.
        myDoc.removeKeyword(1)
        myDoc.dissociateUser(1, DocUserRole.Expert)
        myDoc.removeInternalText(0)
        myDoc.store()
        Assert.Equal(0L, TestEnv.count("KeywordUsage") + TestEnv.count("LText") + TestEnv.count("UserInvolved WHERE uinRole='E'"))
        Assert.Equal(1L, TestEnv.count("UserInvolved WHERE uinRole='D'"))
    End Sub

    <Fact>
    Public Sub ConcurrentStoreAndUnknownIdAreRefused()
        TestEnv.start()
        Dim myID As Long = newDoc("Shared").DocID
        ' Both objects are loaded at revision 1. After the first store raises the revision, the
        ' second store finds the row changed and is refused, so the first title stays.
        Dim myFirst As New Doc(myID), mySecond As New Doc(myID)
        myFirst.Title = "First"
        myFirst.store()
        mySecond.Title = "Second"
        Assert.Throws(Of calratorLib.DbExceptionRowChanged)(Sub() mySecond.store())
        Assert.Equal(1L, TestEnv.count("Document WHERE docTitle='First'"))
        ' No document has id 4711, so the constructor throws. ToString only gives the lambda a
        ' statement to run.
        TestEnv.throwsCode("#know#docErrNotFoundInDb", Sub() Call New Doc(4711L).ToString())
    End Sub

    <Fact>
    Public Sub AttachmentsAreNumberedCopiedAndRemoved()
        TestEnv.start()
        Dim myArchive As String = Path.Combine(TestEnv.DataDir, "archive")
        ' With CopyAttachmentsTo set, stored attachments are copied below this folder.
        TestEnv.setting("CopyAttachmentsTo", "", myArchive)
        Dim myFile As String = Path.Combine(TestEnv.DataDir, "report.pdf")
        File.WriteAllText(myFile, "pdf")
        Dim myDoc As New Doc("With attachments")
        ' getNextFreeAttachmentCategoryNr gives 100 for the first attachment and 101 once that one
        ' is added. An empty title is replaced by the file name without its extension, here
        ' "report".
        myDoc.addAttachment(New Text("", myFile, myDoc.getNextFreeAttachmentCategoryNr, False))
        myDoc.addAttachment(New Text("Second", myFile, myDoc.getNextFreeAttachmentCategoryNr, False))
        ' An RTF text in category 0 is internal, so addAttachment refuses it.
        TestEnv.throwsCode("#know#docErrUsingInternalAsAtt", Sub() myDoc.addAttachment(New Text(TextType.RTF, "{x}", 0)))
        myDoc.store()

        Dim myAtt As Text = myDoc.getAttachmentList()(0)
        Assert.Equal({100, 101}, myDoc.getAttachmentList().Select(Function(t) t.TextCategory))
        Assert.Equal("report", myAtt.Title)
        ' The copy sits at archive\k<first six chars of the text id>\k<text id>.pdf. ContentsFile
        ' points to the copy, while ContentsFileOrig keeps the source path.
        Dim myCopy As String = Path.Combine(myArchive, "k" & myAtt.getTextIDasText.Substring(0, 6), "k" & myAtt.getTextIDasText & ".pdf")
        Assert.Equal(myCopy, myAtt.ContentsFile)
        Assert.Equal(myFile, myAtt.ContentsFileOrig)
        Assert.True(File.Exists(myCopy))
        ' A document reloaded from the database also reports the copy path.
        Assert.Equal(myCopy, New Doc(myDoc.DocID).getAttachmentList()(0).ContentsFile)

        ' Removing the attachment deletes the archived copy but not the source file. Only the
        ' second attachment's LText row remains.
        myDoc.removeAttachment(myAtt)
        myDoc.store()
        Assert.False(File.Exists(myCopy))
        Assert.True(File.Exists(myFile))
        Assert.Equal(1L, TestEnv.count("LText"))
    End Sub

    <Fact>
    Public Sub DeleteNeedsTheSettingThenRemovesAllRows()
        TestEnv.start()
        Dim myDoc As Doc = newDoc("To delete")
        ' Deleting is refused until DeleteDocAllowed is "true". After that, the rows in all four
        ' tables are removed.
        TestEnv.throwsCode("#know#docErrDeleteNotAllowed", Sub() myDoc.delete())
        TestEnv.setting("DeleteDocAllowed", "", "true")
        myDoc.delete()
        Assert.Equal(0L, TestEnv.count("Document") + TestEnv.count("LText") + TestEnv.count("UserInvolved") + TestEnv.count("KeywordUsage"))
        ' Any property read on a deleted Doc throws.
        TestEnv.throwsCode("#know#docErrIsAlreadyDeleted", Sub() myDoc.Title.ToString())
    End Sub

    <Fact>
    Public Sub SearchFiltersAndOrders()
        TestEnv.start()
        Dim myA As Doc = newDoc("Alpha", "red pump and blue valve")
        ' The pause gives Beta a later creation time than Alpha, so the date orders below are
        ' fixed.
        Threading.Thread.Sleep(20)
        Dim myB As New Doc("Beta")
        myB.setInternalText(New Text(TextType.RTF, TestEnv.rtf("red valve"), 0))
        myB.addKeyword(1)
        myB.addKeyword(2)
        myB.DocStatus = DocStatus.Released
        myB.store()
        ' Returns the titles of the hits, comma-joined in result order. The False and 0 arguments
        ' stay the same in every call.
        Dim search = Function(_kw As Long(), _text As String, _status As DocStatus, _order As DocSearchResult.ResultOrder) _
            String.Join(",", DocSearchResult.searchDocs(_kw, _text, False, 0, _status, _order).DataTab.Rows.Cast(Of DataRow).Select(Function(r) r("Title")))

        ' The keyword filter needs all given keywords: both docs carry 1, but only Beta also
        ' carries 2.
        Assert.Equal("Alpha,Beta", search({1L}, Nothing, DocStatus.Unknown, DocSearchResult.ResultOrder.Title))
        Assert.Equal("Beta", search({1L, 2L}, Nothing, DocStatus.Unknown, DocSearchResult.ResultOrder.Title))
        ' Matching ignores case. Of the two docs, only Alpha contains both pump and valve.
        Assert.Equal("Alpha", search(Nothing, "pump, VALVE and", DocStatus.Unknown, DocSearchResult.ResultOrder.Title))
        ' Both docs match "red or valve". RevertedDateCreated lists the newer Beta first.
        Assert.Equal("Beta,Alpha", search(Nothing, "red or valve", DocStatus.Unknown, DocSearchResult.ResultOrder.RevertedDateCreated))
        Assert.Equal("Alpha,Beta", search(Nothing, "", DocStatus.Unknown, DocSearchResult.ResultOrder.DateChanged))
        Assert.Equal("Beta", search(Nothing, "", DocStatus.Released, DocSearchResult.ResultOrder.Title))
        ' No doc holds both words: Beta has "beta" only in its title, and Alpha has "pump" but not
        ' "beta".
        Assert.Equal("", search(Nothing, "pump beta", DocStatus.Unknown, DocSearchResult.ResultOrder.Title))
        Dim myTab As DataTable = DocSearchResult.searchDocs(Nothing, Nothing, False, 0, DocStatus.Unknown, DocSearchResult.ResultOrder.DateReleased).DataTab
        ' The result table has these six columns in this order.
        Assert.Equal("DocID,Title,Status,DateCreated,DateChanged,DateReleased", String.Join(",", myTab.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName)))
        ' In release-date order, Alpha (no release date) comes first, so row 1 is the released
        ' Beta.
        Assert.Equal("R", myTab.Rows(1)("Status"))
    End Sub

    <Fact>
    Public Sub UsersByRightAreTheEnabledHolders()
        TestEnv.start()
        TestEnv.addUser("Expert2", "usrIsExpert")
        TestEnv.addUser("Gone", "usrIsExpert", "usrIsDisabled")
        TestEnv.addUser("Reader")
        ' Only enabled users that hold the right are listed: Gone is disabled and Reader has no
        ' rights. The admin list holds only TestUser.
        Assert.Equal("TestUser,Expert2", String.Join(",", User.getUserList(UserRight.isExpert).Select(Function(u) u.Name)))
        Assert.Equal("TestUser", String.Join(",", User.getUserList(UserRight.isAdmin).Select(Function(u) u.Name)))
    End Sub

    <Fact>
    Public Sub DumpsGiveTheDocumentedText()
        TestEnv.start()
        ' "tree:5" counts the roots. "cat:" joins the ten category titles with ';', and only
        ' category 0 has a title.
        Assert.Equal("Dump KnowEnv: app:TestApp  www:www.example.org" & vbCrLf & "  tree:5" & vbCrLf & "  cat:Abstract;;;;;;;;;" & vbCrLf _
                     & "  user: TestUser/1  isDb/Ex/Ap/Ad:True/True/True/True", KnowEnv.dump())
        Dim myDump As String = newDoc("Dumped").dump("D", "> ")
        ' The second argument prefixes every line of the dump, and nested parts are indented by
        ' two further spaces.
        Assert.StartsWith("> DocDump D: Id:1  St:0/-/Under construction: Dumped" & vbCrLf & ">   Dates:~", myDump)
        Assert.Contains(vbCrLf & ">   Users:" & vbCrLf & ">     DocUserDump: 1/Debriefer/TestUser (Debriefer)", myDump)
        Assert.Contains(vbCrLf & ">   Kw:1" & vbCrLf & ">   Texts:" & vbCrLf & ">     TextDump: Id:1  TType:3  TUsage:1  TCat:0  Title:Abstract", myDump)
        ' dumpTree starts at keyword 21 and writes each node as id=name>superior. Deeper levels
        ' are indented by four spaces, and each line is padded to 50 characters before the
        ' hierarchy path.
        Dim myTree As String = KnowEnv.actKeywordTree.dumpTree("T", "", 21)
        Assert.StartsWith("TreeDump T" & vbCrLf & "21=Processes>0", myTree)
        Assert.Contains(vbCrLf & "    23=Phase 1>22".PadRight(50) & "(Processes > Process 1 > Phase 1)", myTree)
    End Sub
End Class
