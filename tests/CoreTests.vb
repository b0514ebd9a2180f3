Imports System.IO
Imports Xunit
Imports syvaFen

Public Class StartTests
    <Fact>
    Public Sub InitCreatesDatabaseAndSeedsOnce()
        TestEnv.start()
        Assert.Equal(1L, TestEnv.count("Users WHERE usrName='TestUser' AND usrIsDebriefer AND usrIsExpert AND usrIsApprover AND usrIsAdmin"))
        Assert.Equal(37L, TestEnv.count("Keyword"))
        Assert.Equal(5L, TestEnv.count("Keyword WHERE kwdKeywordSerSuperior=0"))
        Assert.Equal(12L, TestEnv.count("Keyword k JOIN Keyword p ON k.kwdKeywordSerSuperior=p.kwdKeywordSer WHERE k.kwdKeywordMixedcase LIKE 'Phase _'" _
                                        & " AND p.kwdKeywordMixedcase LIKE 'Process _'"))
        Assert.Equal(1L, TestEnv.count("Keyword k JOIN Keyword p ON k.kwdKeywordSerSuperior=p.kwdKeywordSer WHERE k.kwdKeywordMixedcase='Phase 3'" _
                                        & " AND p.kwdKeywordMixedcase='Process 4' AND k.kwdKeywordSer=37"))
        TestEnv.restart()
        Assert.Equal(1L, TestEnv.count("Users"))
        Assert.Equal(37L, TestEnv.count("Keyword"))
        Assert.Equal("Abstract", KnowEnv.TextCategory(0))
        Assert.Equal(9, KnowEnv.maxCategoryInternal)
        Assert.Equal("R", Doc.getDocStatusAsFlag(DocStatus.Released))
        Assert.Equal("Completed", Doc.getDocStatusAsText(DocStatus.Completed))
        Assert.Equal(DocStatus.UnderConstruction, Doc.getDocStatusFromFlag("-"))
    End Sub

    <Fact>
    Public Sub CategoryTitlesLoadUpToTheDefaultMaximum()
        TestEnv.start()
        TestEnv.setting("CategoryTitle", "001", "Details")
        TestEnv.setting("CategoryTitle", "009", "Notes")
        TestEnv.restart()
        Assert.Equal("Details", KnowEnv.TextCategory(1))
        Assert.Equal("Notes", KnowEnv.TextCategory(9))
        Assert.Equal("Abstract", KnowEnv.TextCategory(0))
    End Sub

    <Theory>
    <InlineData("CategoryMaxInternal", "", "100", "#know#cfgErrInvalidConfigValue")>
    <InlineData("CategoryMaxInternal", "", "-1", "#know#cfgErrInvalidConfigValue")>
    <InlineData("CategoryTitle", "x1", "Bad", "#know#cfgErrInvalidItem")>
    <InlineData("CategoryTitle", "010", "Beyond", "#know#cfgErrInvalidItem")>
    Public Sub BadCategorySettingsStopTheStart(ByVal _key As String, ByVal _item As String, ByVal _value As String, ByVal _code As String)
        TestEnv.start()
        TestEnv.setting(_key, _item, _value)
        TestEnv.throwsCode(_code, Sub() TestEnv.restart())
    End Sub

    <Fact>
    Public Sub GuardedPropertiesNeedInit()
        Dim myDomain As AppDomain = AppDomain.CreateDomain("noInit", Nothing, AppDomain.CurrentDomain.SetupInformation)
        myDomain.DoCallBack(AddressOf readUserBeforeInit)
        Assert.Contains("[#know#runInitFirst]", CStr(myDomain.GetData("msg")))
        AppDomain.Unload(myDomain)
    End Sub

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
        Assert.Equal("TestUser", KnowEnv.actUser.Name)
        Assert.True(KnowEnv.actUser.isAdmin And KnowEnv.actUser.isApprover And KnowEnv.actUser.isDebriefer And KnowEnv.actUser.isExpert)
        TestEnv.addUser("Reader")
        File.WriteAllText(Path.Combine(TestEnv.DataDir, "syvaFen.settings"), "dbUserDefault=Reader")
        TestEnv.restart()
        Assert.False(KnowEnv.actUser.isDebriefer Or KnowEnv.actUser.isExpert Or KnowEnv.actUser.isApprover Or KnowEnv.actUser.isAdmin)
    End Sub

    <Fact>
    Public Sub DisabledUserIsRefused()
        TestEnv.start()
        TestEnv.addUser("Gone", "usrIsDebriefer", "usrIsDisabled")
        File.WriteAllText(Path.Combine(TestEnv.DataDir, "syvaFen.settings"), "dbUserDefault=Gone")
        TestEnv.restart(False)
        TestEnv.throwsCode("#know#usrErrUserDisabled", Sub() KnowEnv.requestLogin(Nothing))
        Assert.Null(KnowEnv.actUser)
    End Sub
End Class
