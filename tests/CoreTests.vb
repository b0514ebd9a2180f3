Imports System.IO
Imports Xunit
Imports syvaFen

Public Class StartTests
    <Fact>
    Public Sub InitCreatesDatabaseAndSeedsOnce()
        TestEnv.start()
        ' TestEnv.start works on a fresh folder and database, so the seeding has run exactly once.
        ' Seeding yields one user row that holds all four rights, and its name matches the
        ' dbUserDefault that start writes.
        Assert.Equal(1L, TestEnv.count("Users WHERE usrName='TestUser' AND usrIsDebriefer AND usrIsExpert AND usrIsApprover AND usrIsAdmin"))
        ' The seed has 37 keywords. Five of them are roots, marked by a superior serial of 0.
        Assert.Equal(37L, TestEnv.count("Keyword"))
        Assert.Equal(5L, TestEnv.count("Keyword WHERE kwdKeywordSerSuperior=0"))
        ' Twelve "Phase n" keywords sit under "Process n" parents. The next check pins serial 37,
        ' the highest seeded serial, to Phase 3 under Process 4.
        Assert.Equal(12L, TestEnv.count("Keyword k JOIN Keyword p ON k.kwdKeywordSerSuperior=p.kwdKeywordSer WHERE k.kwdKeywordMixedcase LIKE 'Phase _'" _
                                        & " AND p.kwdKeywordMixedcase LIKE 'Process _'"))
        Assert.Equal(1L, TestEnv.count("Keyword k JOIN Keyword p ON k.kwdKeywordSerSuperior=p.kwdKeywordSer WHERE k.kwdKeywordMixedcase='Phase 3'" _
                                        & " AND p.kwdKeywordMixedcase='Process 4' AND k.kwdKeywordSer=37"))
        ' restart runs init again on the same folder. The unchanged counts of users and keywords
        ' show that seeding is skipped once the database already has rows.
        TestEnv.restart()
        Assert.Equal(1L, TestEnv.count("Users"))
        Assert.Equal(37L, TestEnv.count("Keyword"))
        ' With no CategoryTitle settings, only category 0 has a title, and the internal categories
        ' run up to 9.
        Assert.Equal("Abstract", KnowEnv.TextCategory(0))
        Assert.Equal(9, KnowEnv.maxCategoryInternal)
        ' Each DocStatus has a one-character flag ("R" for Released, "-" for UnderConstruction)
        ' and a display text. Both directions of the mapping are checked here.
        Assert.Equal("R", Doc.getDocStatusAsFlag(DocStatus.Released))
        Assert.Equal("Completed", Doc.getDocStatusAsText(DocStatus.Completed))
        Assert.Equal(DocStatus.UnderConstruction, Doc.getDocStatusFromFlag("-"))
    End Sub

    <Fact>
    Public Sub CategoryTitlesLoadUpToTheDefaultMaximum()
        TestEnv.start()
        ' Items are three-digit category numbers. 009 is the highest accepted, because the default
        ' maximum is 9; the theory below shows 010 being refused.
        TestEnv.setting("CategoryTitle", "001", "Details")
        TestEnv.setting("CategoryTitle", "009", "Notes")
        ' Titles are read during init, so they only show after restart.
        TestEnv.restart()
        Assert.Equal("Details", KnowEnv.TextCategory(1))
        Assert.Equal("Notes", KnowEnv.TextCategory(9))
        Assert.Equal("Abstract", KnowEnv.TextCategory(0))
    End Sub

    ''' <summary>
    ''' Each row gives a setting key, an item, a value and the code that the restart must report. An
    ''' empty value for CategoryMaxInternal is refused, as are a non-numeric item and an item above
    ''' the maximum.
    ''' </summary>
    <Theory>
    <InlineData("CategoryMaxInternal", "", "100", "#know#cfgErrInvalidConfigValue")>
    <InlineData("CategoryTitle", "x1", "Bad", "#know#cfgErrInvalidItem")>
    <InlineData("CategoryTitle", "010", "Beyond", "#know#cfgErrInvalidItem")>
    Public Sub BadCategorySettingsStopTheStart(ByVal _key As String, ByVal _item As String, ByVal _value As String, ByVal _code As String)
        TestEnv.start()
        TestEnv.setting(_key, _item, _value)
        ' The bad setting is already stored, so the following init meets it and throws. throwsCode
        ' checks that the message contains the code in square brackets.
        TestEnv.throwsCode(_code, Sub() TestEnv.restart())
    End Sub

    <Fact>
    Public Sub GuardedPropertiesNeedInit()
        ' A new AppDomain has its own static state, so KnowEnv.init has never run there, even when
        ' other tests have already initialised this domain.
        Dim myDomain As AppDomain = AppDomain.CreateDomain("noInit", Nothing, AppDomain.CurrentDomain.SetupInformation)
        myDomain.DoCallBack(AddressOf readUserBeforeInit)
        Assert.Contains("[#know#runInitFirst]", CStr(myDomain.GetData("msg")))
        AppDomain.Unload(myDomain)
    End Sub

    ''' <summary>
    ''' Runs inside the new domain. The outcome crosses back to the caller only as a string, through
    ''' SetData and GetData.
    ''' </summary>
    Private Shared Sub readUserBeforeInit()
        Try
            AppDomain.CurrentDomain.SetData("msg", KnowEnv.actUser.Name)
        Catch ex As Exception
            AppDomain.CurrentDomain.SetData("msg", ex.Message)
        End Try
    End Sub
End Class

Public Class LoginTests
    <Fact>
    Public Sub DefaultUserLogsInWithTheRightsOfItsRow()
        TestEnv.start()
        ' start logs in as TestUser, so the current user gets every right of the seeded row.
        Assert.Equal("TestUser", KnowEnv.actUser.Name)
        Assert.True(KnowEnv.actUser.isAdmin And KnowEnv.actUser.isApprover And KnowEnv.actUser.isDebriefer And KnowEnv.actUser.isExpert)
        TestEnv.addUser("Reader")
        ' Overwriting the settings file replaces its whole content. After the restart, the login
        ' takes Reader, whose row was added without any rights columns set.
        File.WriteAllText(Path.Combine(TestEnv.DataDir, "syvaFen.settings"), "dbUserDefault=Reader")
        TestEnv.restart()
        Assert.False(KnowEnv.actUser.isDebriefer Or KnowEnv.actUser.isExpert Or KnowEnv.actUser.isApprover Or KnowEnv.actUser.isAdmin)
    End Sub

    <Fact>
    Public Sub DisabledUserIsRefused()
        TestEnv.start()
        TestEnv.addUser("Gone", "usrIsDebriefer", "usrIsDisabled")
        File.WriteAllText(Path.Combine(TestEnv.DataDir, "syvaFen.settings"), "dbUserDefault=Gone")
        ' Login is skipped here, so the refused requestLogin can run inside throwsCode.
        TestEnv.restart(False)
        TestEnv.throwsCode("#know#usrErrUserDisabled", Sub() KnowEnv.requestLogin(Nothing))
        ' A refused login leaves no current user behind.
        Assert.Null(KnowEnv.actUser)
    End Sub
End Class

Public Class KeywordTreeTests
    <Fact>
    Public Sub TreeChangesFromTheGuiReachTheDatabase()
        TestEnv.start()
        Dim myTree As KeywordTree = KnowEnv.actKeywordTree
        ' getTreeWinGUI returns the root TreeNodes. Each node's Tag holds its Keyword, as the cast
        ' at the end shows.
        Dim myRoots() As TreeNode = myTree.getTreeWinGUI()
        Assert.Equal("Clients,Competencies,Processes,Products,Projects", String.Join(",", myRoots.Select(Function(n) n.Text).OrderBy(Function(t) t)))
        ' Looks up a root by its current text, so after the root is renamed further down it must
        ' be asked for by the new text.
        Dim node = Function(_text As String) myRoots.First(Function(n) n.Text = _text)
        Assert.Equal(4, node("Processes").Nodes.Count)
        ' The fourth child of Processes holds the three phases checked here.
        Assert.Equal("Phase 1,Phase 2,Phase 3", String.Join(",", node("Processes").Nodes(3).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text)))

        ' Four GUI edits follow: a node is added, a node is renamed, Project 1 is moved from
        ' Projects to Clients, and Product 4 is removed.
        node("Clients").Nodes.Add(New TreeNode("Client 5"))
        node("Clients").Nodes(0).Text = "Client One"
        Dim myMoved As TreeNode = node("Projects").Nodes(0)
        myMoved.Remove()
        node("Clients").Nodes.Add(myMoved)
        node("Products").Nodes(3).Remove()
        ' The edited nodes are read back into the tree, storeChanges writes them to the database,
        ' and the reload rebuilds the tree from the rows.
        myTree.updateFromTreeWinGUI(myRoots)
        myTree.storeChanges()
        KnowEnv.reloadKeywordTree()

        ' The count stays at 37, because one keyword was added and one removed.
        Assert.Equal(37L, TestEnv.count("Keyword"))
        ' Renaming keeps serial 2, rewrites the lowercase search column and raises kwdRev to 2.
        Assert.Equal(1L, TestEnv.count("Keyword WHERE kwdKeywordSer=2 AND kwdKeywordMixedcase='Client One' AND kwdKeywordLowercase='client one' AND kwdRev=2"))
        ' The added node gets a new serial above the seeded 37, with Clients (serial 1) as its
        ' superior.
        Assert.Equal(1L, TestEnv.count("Keyword WHERE kwdKeywordMixedcase='Client 5' AND kwdKeywordSerSuperior=1 AND kwdKeywordSer>37"))
        Assert.Equal(1L, TestEnv.count("Keyword WHERE kwdKeywordMixedcase='Project 1' AND kwdKeywordSerSuperior=1"))
        Assert.Equal(0L, TestEnv.count("Keyword WHERE kwdKeywordMixedcase='Product 4'"))
        ' Clients now shows its earlier children plus Client 5 and the moved Project 1, six in
        ' all.
        Assert.Equal(6, KnowEnv.actKeywordTree.getTreeWinGUI().First(Function(n) n.Text = "Clients").Nodes.Count)

        ' The roots are fetched fresh and the Clients root is blanked. The update then runs
        ' without storeChanges, so only the in-memory tree changes.
        myRoots = KnowEnv.actKeywordTree.getTreeWinGUI()
        node("Clients").Text = ""
        KnowEnv.actKeywordTree.updateFromTreeWinGUI(myRoots)
        ' HierarchyText joins the names from the root down with " > ", so an empty root name
        ' leaves the string starting with a space.
        Assert.Equal(" > Client One", CType(node("").Nodes(0).Tag, Keyword).HierarchyText)
    End Sub

    <Fact>
    Public Sub UsedKeywordsAndLoopsAreRefused()
        TestEnv.start()
        Dim myDoc As New Doc("Uses Client 2")
        ' Keyword 3 is Client 2, as checkKeywordInUse reports below.
        myDoc.addKeyword(3)
        myDoc.store()
        Dim myTree As KeywordTree = KnowEnv.actKeywordTree
        ' Removing the subtree of root 1 is refused because a keyword below it is used.
        ' checkKeywordInUse names that keyword as "id/name".
        Assert.Throws(Of KnowExceptionKwInUse)(Sub() myTree.removeKeywordSubtree(1))
        Assert.Equal("3/Client 2", myTree.checkKeywordInUse(1))
        ' Keyword 23 (Phase 1) lies below keyword 21 (Processes), so making 23 the superior of 21
        ' would close a loop.
        TestEnv.throwsCode("#know#kwErrKwLoopRejected", Sub() myTree.changeKeywordSuperiorID(21, 23))
        ' The subtree under keyword 6 holds five rows in all, so the count drops from 37 to 32.
        myTree.removeKeywordSubtree(6)
        myTree.storeChanges()
        Assert.Equal(32L, TestEnv.count("Keyword"))
    End Sub
End Class
