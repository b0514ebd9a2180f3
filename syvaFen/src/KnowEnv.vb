' Sets up and holds the application-wide environment. init builds config key definitions, table
' and join metadata and user field metadata, and passes them to the library controller. It then
' copies the library's resource manager, logger, row engine, long-text engine and config into
' module fields, validates the category settings, loads status texts, seeds a freshly created
' database, raises the init flag and builds the keyword tree. Almost every property getter calls
' checkInit, so reads fail until init has finished; appVersion is the exception. requestLogin is a
' separate step that sets the current user, which dump then reads.
Imports System.Text.RegularExpressions

Public Module KnowEnv

#Region " Private data"

  ''' <summary>
  ''' Sized by checkConfig to indexes 0..myMaxCategoryNr, where the index is the category number;
  ''' slots without a CategoryTitle entry stay Nothing, except slot 0, which falls back to
  ''' "Abstract".
  ''' </summary>
  Private myTextCategories() As String
  ''' <summary>
  ''' Replaced as a whole by reloadKeywordTree; stays Nothing until the last step of init.
  ''' </summary>
  Private myKeywordTree As KeywordTree = Nothing

  ''' <summary>
  ''' Assigned only by requestLogin; Nothing before any login, or after a login that was rejected
  ''' for a disabled user.
  ''' </summary>
  Private myUser As User = Nothing
  Private myAppName As String = ""
  Private myAppWWW As String = ""
  ''' <summary>
  ''' Taken from CategoryMaxInternal in checkConfig and kept within 0-99 there; it fixes the upper
  ''' bound of myTextCategories.
  ''' </summary>
  Private myMaxCategoryNr As Integer = 0

  ''' <summary>
  ''' These five references are filled from the library environment right after the controller is
  ''' constructed in init.
  ''' </summary>
  Private myRes As calratorLib.ResourceMgr = Nothing
  Private myCfg As calratorLib.Config = Nothing
  Private myLogger As calratorLib.Logger = Nothing
  Private myDbRow As calratorLib.DbRow = Nothing
  Private myLTextMgr As calratorLib.DbLongTextEngine = Nothing

  ''' <summary>
  ''' Raised after seeding but before reloadKeywordTree, so the guarded getters already pass while
  ''' the tree is being built.
  ''' </summary>
  Private initHasBeenRun As Boolean = False

  ''' <summary>
  ''' Each is filled by loadTextsFromResource with ten entries (index 0-9); an entry is an empty
  ''' string where the resource lookup came back starting with "???".
  ''' </summary>
  Friend DocStatusFlags() As String = Nothing
  Friend DocStatusTexts() As String = Nothing


#End Region

#Region " Start / Management"

  ' --- Initialize
  ' --------------
  Public Sub init(ByVal _appName As String,
                  ByVal _appWWW As String,
                  Optional ByVal _mainFormGUI As Windows.Forms.Form = Nothing)

    myAppName = _appName
    myAppWWW = _appWWW

    ' --- Call calratorLib startup with myAppWWW ...
    Dim myAllConfigKeys As ArrayList = loadConfigKeys()
    ' All three lists must exist before the controller is constructed because they are arguments
    ' to it.
    Dim myAllMetaData As ArrayList = loadMetaData()
    Dim myAllUserMeta As SortedList = loadUserMeta()
    Dim myLib As calratorLib.calratorLibController
    ' Without a form, the library receives the literal "syvaFen" as its application name. myAppName
    ' still keeps _appName.
    If _mainFormGUI IsNot Nothing Then
      ' Both branches pass the same config keys, metadata and user metadata; they differ only in
      ' the form argument and the application name.
      myLib = New calratorLib.calratorLibController(_mainFormGUI, calratorLib.calratorLibController.loggerType.sqlTable, myAllConfigKeys,
                                          New calratorLib.ConfigOptions(False), _appName, myAppWWW,
                                          calratorLib.calratorLibController.DbRowInitType.testForNeededVersionUpdate, True,
                                          myAllMetaData, myAllUserMeta)
    Else
      myLib = New calratorLib.calratorLibController(calratorLib.calratorLibController.loggerType.sqlTable, myAllConfigKeys,
                                          New calratorLib.ConfigOptions(False), "syvaFen", myAppWWW,
                                          calratorLib.calratorLibController.DbRowInitType.testForNeededVersionUpdate, True,
                                          myAllMetaData, myAllUserMeta)
    End If


    ' --- Get environment from calratorLib
    myRes = calratorLib.calratorLibEnvironment.myRes
    ' Order matters: checkConfig and loadTextsFromResource below read myCfg and myRes, so these
    ' copies must be taken before they run.
    myLogger = calratorLib.calratorLibEnvironment.myLogger
    myDbRow = calratorLib.calratorLibEnvironment.myDbRow
    myLTextMgr = calratorLib.calratorLibEnvironment.myDbLongTextEngine
    myCfg = calratorLib.calratorLibEnvironment.myConfig

    ' --------- from here after calratorLibController was called


    checkConfig()
    loadTextsFromResource()

    ' --- Load default values
    If myDbRow.EmptyDbHasBeenInitialized Then
      ' dbLoadStartData needs myDbRow and runs only when the library reports it has just
      ' initialized an empty database, so the seed rows are written once per new database rather
      ' than on every start.
      dbLoadStartData()
    End If

    ' --- Initialisation finished, automatic rowinit allowed
    initHasBeenRun = True

    ' --- Load KeywordTree
    reloadKeywordTree()

  End Sub

  Public Sub main()

  End Sub

#End Region

#Region " Init parts"

  ' ---
  ' --- 1. Load config data from here
  ' ---
  Private Function loadConfigKeys() As ArrayList

    ' Each entry defines one config key for the library: name, two flags, value type, check type,
    ' source, default, description, then category and two list arguments.
    Dim myList As New ArrayList

    ' The ten three-digit item numbers 000-009. For CategoryTitle they go in the last argument,
    ' matching its per-item description; for CatToDropURLs/RTFs they go in the argument where
    ' EditorStartTab keeps its allowed tab indexes.
    Dim myNumbers As String = "000, 001, 002, 003, 004, 005, 006, 007, 008, 009"

    ' -- Must be first, not in category
    myList.Add(New calratorLib.ConfigKey("cfgopt-Qauto", False, False, calratorLib.Config.ConfigValueType.CvString,
                                    calratorLib.Config.ConfigCheckType.CcNoCheck, calratorLib.Config.ConfigSource.csStartupArguments, "",
                                    "???", "", "others", "", ""))

    ' --- Category: 'Document'
    myList.Add(New calratorLib.ConfigKey("CategoryTitle", True, False, calratorLib.Config.ConfigValueType.CvString,
                                    calratorLib.Config.ConfigCheckType.CcNoCheck, calratorLib.Config.ConfigSource.csSqlTable, "",
                                    "Title of text category given in item. (Item=nnn, Category number with 3 digits)", "",
                                    "Documents", "", myNumbers))
    ' Default 9 agrees with the 000-009 items above; checkConfig rejects values outside 0-99 at
    ' startup.
    myList.Add(New calratorLib.ConfigKey("CategoryMaxInternal", False, False, calratorLib.Config.ConfigValueType.CvInteger,
                                    calratorLib.Config.ConfigCheckType.CcNoCheck, calratorLib.Config.ConfigSource.csSqlTable, "9",
                                    "Maximum category number for internal texts (0-99)", "", "KnowDocs", "", ""))

    myList.Add(New calratorLib.ConfigKey("CopyAttachmentsTo", False, False, calratorLib.Config.ConfigValueType.CvString,
                                    calratorLib.Config.ConfigCheckType.CcFileOrDirectory, calratorLib.Config.ConfigSource.csSqlTable, "",
                                    "Directory where all attachments are copied to. If a directory is given, all attachments are copied " _
                                      & "to this directory. Further on only this copied version is used. If this config value is empty " _
                                      & "no copying takes place, links to the original version are used.", "", "Documents", "", ""))


    ' The editor lists four tab indexes (0-3), while the viewer below lists six (0-5).
    myList.Add(New calratorLib.ConfigKey("EditorStartTab", False, False, calratorLib.Config.ConfigValueType.CvInteger,
                                    calratorLib.Config.ConfigCheckType.CcInteger, calratorLib.Config.ConfigSource.csSqlTable, "0",
                                    "0-based index of the tab page selected when the document editor starts " _
                                      & "(eg: 0='Texts')",
                                    "", "Documents", "0, 1, 2, 3", ""))
    myList.Add(New calratorLib.ConfigKey("ViewerStartTab", False, False, calratorLib.Config.ConfigValueType.CvInteger,
                                    calratorLib.Config.ConfigCheckType.CcInteger, calratorLib.Config.ConfigSource.csSqlTable, "0",
                                    "0-based index of the tab page selected when the document viewer starts " _
                                      & "(eg: 0='Texts')",
                                    "", "Documents", "0, 1, 2, 3, 4, 5", ""))
    myList.Add(New calratorLib.ConfigKey("EditorAutomApproveOnStore", False, False, calratorLib.Config.ConfigValueType.CvBoolean,
                                    calratorLib.Config.ConfigCheckType.CcNoCheck, calratorLib.Config.ConfigSource.csSqlTable, "false",
                                    "Automatically approve/release the document when storing a new document ('AutoApprove')", "",
                                    "Documents", "", ""))
    myList.Add(New calratorLib.ConfigKey("EditorAutomCompleteOnStore", False, False, calratorLib.Config.ConfigValueType.CvBoolean,
                                    calratorLib.Config.ConfigCheckType.CcNoCheck, calratorLib.Config.ConfigSource.csSqlTable, "false",
                                    "Automatically set document to status 'completed' when storing a new document ('AutoComplete')",
                                    "", "Documents", "", ""))

    ' Both drop targets default to category 000, the slot checkConfig always gives a title.
    myList.Add(New calratorLib.ConfigKey("CatToDropURLs", False, False, calratorLib.Config.ConfigValueType.CvInteger,
                                    calratorLib.Config.ConfigCheckType.CcInteger, calratorLib.Config.ConfigSource.csSqlTable, "000",
                                    "Internal text category where document search / document lister will store all URLs " _
                                      & "dropped by drag and drop operations",
                                    "", "Documents", myNumbers, ""))
    myList.Add(New calratorLib.ConfigKey("CatToDropRTFs", False, False, calratorLib.Config.ConfigValueType.CvInteger,
                                    calratorLib.Config.ConfigCheckType.CcInteger, calratorLib.Config.ConfigSource.csSqlTable, "000",
                                    "Internal text category where document search / document lister will store all RTF-texts " _
                                      & "dropped by drag and drop operations",
                                    "", "Documents", myNumbers, ""))

    ' --- Category: 'others'
    myList.Add(New calratorLib.ConfigKey("SearchMinFulltextLength", False, False, calratorLib.Config.ConfigValueType.CvInteger,
                                    calratorLib.Config.ConfigCheckType.CcNoCheck, calratorLib.Config.ConfigSource.csSqlTable, "3",
                                    "Minimum lenght of search text for full text search (in characters, space not counted)", "",
                                    "others", "", ""))
    myList.Add(New calratorLib.ConfigKey("DeleteDocAllowed", False, False, calratorLib.Config.ConfigValueType.CvBoolean,
                                    calratorLib.Config.ConfigCheckType.CcNoCheck, calratorLib.Config.ConfigSource.csSqlTable, "false",
                                    "Allow deletion of documents", "", "Documents", "", ""))
    myList.Add(New calratorLib.ConfigKey("DeleteDocAsk", False, False, calratorLib.Config.ConfigValueType.CvString,
                                    calratorLib.Config.ConfigCheckType.CcNoCheck, calratorLib.Config.ConfigSource.csSqlTable, "",
                                    "Question asked before a document is deleted (empty: no question)", "", "Documents", "", ""))
    myList.Add(New calratorLib.ConfigKey("TitleMainWindow", False, False, calratorLib.Config.ConfigValueType.CvString,
                                    calratorLib.Config.ConfigCheckType.CcNoCheck, calratorLib.Config.ConfigSource.csSqlTable,
                                    "structure, archive and find your knowledge",
                                    "Sets the customizable part of the title bar of the main window.", "", "Documents", "", ""))

    ' The last two keys come from the licence source instead of the SQL table.
    myList.Add(New calratorLib.ConfigKey("licDbSqlServer", False, False, calratorLib.Config.ConfigValueType.CvBoolean,
                                    calratorLib.Config.ConfigCheckType.CcNoCheck, calratorLib.Config.ConfigSource.csLicence, "false",
                                    "Licence option: MS-SQL-Server allowed as DB", "", "others", "", ""))
    myList.Add(New calratorLib.ConfigKey("licUsrCnt", False, False, calratorLib.Config.ConfigValueType.CvInteger,
                                    calratorLib.Config.ConfigCheckType.CcNoCheck, calratorLib.Config.ConfigSource.csLicence, "0",
                                    "Licence option: Number of users allowed", "", "others", "", ""))

    Return myList
  End Function

  ''' <summary>
  ''' Worked example: CategoryMaxInternal=9 gives an array of 10 slots. Item "005" is stored in slot
  ''' 5. Item "012" passes the digit test but 12 &gt; 9, so it throws. Item "abc" fails the digit
  ''' test and throws. An invalid setting stops init with a KnowException.
  ''' </summary>
  Private Sub checkConfig()

    ' --- Max internal categories
    myMaxCategoryNr = myCfg.getConfigValueInt("CategoryMaxInternal", "")
    If myMaxCategoryNr < 0 Or myMaxCategoryNr > 99 Then
      Throw New KnowException("#know#cfgErrInvalidConfigValue", "CategoryMaxInternal=" & CStr(myMaxCategoryNr) & " (0-99)")
    End If
    ' ReDim without Preserve discards earlier contents, so every run starts with all slots
    ' Nothing.
    ReDim myTextCategories(myMaxCategoryNr)

    ' --- Test names of standard categories
    Dim myItem As String
    For Each myCfgValue As calratorLib.ConfigValue In myCfg.getConfigValueGroup("CategoryTitle")
      ' The group result is filtered again by key name (case-insensitive), so only CategoryTitle
      ' entries fill slots.
      If myCfgValue.ConfigKey.ToLower = "categorytitle" Then
        myItem = myCfgValue.ConfigItem

        ' --- Config with invalid item
        If Not Regex.IsMatch(myItem, "^\d+$") Then
          Throw New KnowException("#know#cfgErrInvalidItem", "CategoryTitel:" & myItem & " (0-99)")
        End If

        ' --- Config with invalid item number
        Dim actCategoryNr As Integer = CInt(myItem)
        ' "100" passes the digit test but fails this range test; a digit string too long for
        ' Integer makes CInt throw an OverflowException before this check.
        If actCategoryNr < 0 Or actCategoryNr > 99 Then
          Throw New KnowException("#know#cfgErrInvalidItem", "CategoryTitel:" & myItem & " (0-99)")
        End If

        ' --- Config with invalid item number
        If actCategoryNr > myMaxCategoryNr Then
          Throw New KnowException("#know#cfgErrInvalidItem", "CategoryTitel:" & myItem & " (> 'CategoryMaxInternal')")
        End If

        ' --- Save value
        myTextCategories(actCategoryNr) = myCfgValue.getValueString
      End If
    Next

    ' In VB a Nothing string compares equal to "", so slot 0 gets "Abstract" whether it was never
    ' configured or configured empty.
    If myTextCategories(0) = "" Then
      myTextCategories(0) = "Abstract"
    End If

  End Sub

#End Region

#Region " Preload metadata"

  '
  ' --- 2. Load metadata
  '
  Private Function loadMetaData() As ArrayList
    ' Each table entry gives a name, a list of columns taken from its field spec, a flag, and a
    ' comma-separated field spec in prefix:column form; the padding spaces inside the spec strings
    ' are only layout.
    Dim myList As New ArrayList

    ' --- DbTable for "Keyword usage"
    myList.Add(New calratorLib.DbMetaTable("KeywordUsage",
                                      "kwuDocumentSer, kwuKeywordSer",
                                      False,
                                      "n:kwuDocumentSer,  " _
                                        & "n:kwuKeywordSer"))

    ' --- DbTable for "Document Log"
    myList.Add(New calratorLib.DbMetaTable("DocumentLog",
                                      "dlgDocLogSer",
                                      False,
                                      "nK:dlgDocLogSer,   " _
                                        & "nR:dlgRev,          " _
                                        & "d:dlgStamp, " _
                                        & "n:dlgDocumentSer,  " _
                                        & "s:dlgEventType,     " _
                                        & "n:dlgUserSer, " _
                                        & "n:dlgDataNum1,     " _
                                        & "n:dlgDataNum2,      " _
                                        & "n:dlgDataNum3, " _
                                        & "n:dlgDataNum4,     " _
                                        & "n:dlgDataNum5,      " _
                                        & "s:dlgDataText1"))

    ' --- DbTable for "User involved"
    myList.Add(New calratorLib.DbMetaTable("UserInvolved",
                                      "uinDocumentSer, uinRole, uinUserSer",
                                      False,
                                      "n:uinDocumentSer,  " _
                                        & "s:uinRole,          " _
                                        & "n:uinUserSer, " _
                                        & "n:uinPerRoleSort"))

    ' --- DbTable for "Document"
    myList.Add(New calratorLib.DbMetaTable("Document",
                                      "docDocumentSer",
                                      False,
                                      "nA:docDocumentSer, " _
                                        & "nR:docRev,          " _
                                        & "s:docTitle, " _
                                        & "s:docStatus,       " _
                                        & "d:docDateCreated,   " _
                                        & "d:docDateChanged, " _
                                        & "d:docDateReleased, " _
                                        & "s:docDateLimit,    " _
                                        & "n:docRatingValue,   " _
                                        & "n:docRatingCount"))


    ' --- DbTable for "Keyword"
    myList.Add(New calratorLib.DbMetaTable("Keyword",
                                      "kwdKeywordSer",
                                      False,
                                      "nA:kwdKeywordSer,  " _
                                        & "nR:kwdRev,          " _
                                        & "s:kwdKeywordLowercase, " _
                                        & "s:kwdKeywordMixedcase, " _
                                        & "n:kwdKeywordSerSuperior"))

    ' --- DbJoin: "Document <=> Keyword/Usage"
    myList.Add(New calratorLib.DbMetaJoin("Document", "LText", "docDocumentSer=ltxReferenceID", True))
    ' The joins link documents to long texts through ltxReferenceID and to keyword usage through
    ' kwuDocumentSer, both matched on docDocumentSer.
    myList.Add(New calratorLib.DbMetaJoin("Document", "KeywordUsage", "docDocumentSer=kwuDocumentSer", True))

    ' --- DbJoin: "User <=> UserInvolved"
    myList.Add(New calratorLib.DbMetaJoin("Users", "UserInvolved", "usrUserSer=uinUserSer", True))

    Return myList
  End Function

  '
  ' --- 3. Load usermetadata
  '
  Private Function loadUserMeta() As SortedList
    ' SortedList keeps keys in sorted order rather than insertion order, and Add throws
    ' ArgumentException on a duplicate key, so every user field name must be unique.
    Dim mySort As New SortedList

    ' --- User table
    mySort.Add("UserID", "nA:usrUserSer")
    mySort.Add("Mail", "s:usrMail")
    mySort.Add("Text1", "s:usrText1")
    mySort.Add("Text2", "s:usrText2")
    mySort.Add("Text3", "s:usrText3")
    mySort.Add("Text4", "s:usrText4")
    mySort.Add("Text5", "s:usrText5")
    mySort.Add("Text6", "s:usrText6")
    mySort.Add("Text7", "s:usrText7")
    mySort.Add("Text8", "s:usrText8")
    mySort.Add("Text9", "s:usrText9")
    mySort.Add("Text10", "s:usrText10")
    mySort.Add("IsDebriefer", "b:usrIsDebriefer")
    mySort.Add("IsExpert", "b:usrIsExpert")
    mySort.Add("IsApprover", "b:usrIsApprover")
    mySort.Add("IsAdmin", "b:usrIsAdmin")
    mySort.Add("IsDisabled", "b:usrIsDisabled")

    Return mySort

  End Function

#End Region

#Region " Preload texts"

  '
  ' --- 4. Load localized strings
  '
  Private Sub loadTextsFromResource()

    ' --- Statusflags
    Dim myFlags(9) As String
    ' VB array bounds are inclusive, so (9) gives ten slots, matching the loop from 0 to 9.
    Dim myTexts(9) As String
    Dim myPos As Integer
    For myPos = 0 To 9
      myFlags(myPos) = myRes.resGetString("#know#DocStatusFlag" & CStr(myPos))
      ' Appending three spaces keeps Substring(0, 3) from throwing on short or empty results, for
      ' example "X" becomes "X   " and yields "X  ". Only a result that starts with "???" is
      ' treated as missing.
      If (myFlags(myPos) & "   ").Substring(0, 3) = "???" Then
        myFlags(myPos) = ""
      End If
      myTexts(myPos) = myRes.resGetString("#know#DocStatusText" & CStr(myPos))
      If (myTexts(myPos) & "   ").Substring(0, 3) = "???" Then
        myTexts(myPos) = ""
      End If
    Next

    ' The module arrays are replaced only after both local arrays are complete, so readers never
    ' see a half-filled array.
    DocStatusFlags = myFlags
    DocStatusTexts = myTexts
  End Sub

#End Region

#Region " Load predefined start data"

  ''' <summary>
  ''' Seeds one user with all four role flags and a keyword hierarchy. The hierarchy is encoded by
  ''' the number of leading ° characters, so the array order decides each keyword's parent.
  ''' </summary>
  Private Sub dbLoadStartData()

    ' --- Create test user
    myDbRow.rowInsert("Users", myDbRow.buildNameValueListFromPairs("Users", _
                        "usrName", "TestUser", _
                        "usrIsDebriefer", "true", _
                        "usrIsExpert", "true", _
                        "usrIsApprover", "true", _
                        "usrIsAdmin", "true"))

    '  --- Create some keywords for testing
    '  ' insert in proper sequence to get correct keyword numeration
    Dim myKeywords() As String = {"Clients", "°Client 1", "°Client 2", "°Client 3", "°Client 4", _
                                  "Competencies", "°Competence 1", "°Competence 2", "°Competence 3", "°Competence 4", _
                                  "Projects", "°Project 1", "°Project 2", "°Project 3", "°Project 4", _
                                  "Products", "°Product 1", "°Product 2", "°Product 3", "°Product 4", _
                                  "Processes", "°Process 1", "°°Phase 1", "°°Phase 2", "°°Phase 3", _
                                  "°Process 2", "°°Phase 1", "°°Phase 2", "°°Phase 3", _
                                  "°Process 3", "°°Phase 1", "°°Phase 2", "°°Phase 3", _
                                  "°Process 4", "°°Phase 1", "°°Phase 2", "°°Phase 3"}
    ' Holds the most recently inserted serial at each depth 0-5; a keyword at depth d takes slot
    ' d-1 as its superior.
    Dim myKeywordSer(5) As Long
    Dim myKeywordNoLen As Integer
    Dim myKeywordSerSup As Integer
    Dim myKeywordRaw, myKeyword As String

    For Each myKeywordRaw In myKeywords
      ' Worked example: "°°Phase 1" becomes "  Phase 1" and then "Phase 1", so the length
      ' difference is 2 (depth 2) and the superior is myKeywordSer(1), the latest "°Process n".
      ' Top-level entries get superior 0. Depth above 5 would index outside the array.
      myKeyword = myKeywordRaw.Replace("°"c, " "c).TrimStart()
      myKeywordNoLen = myKeywordRaw.Length - myKeyword.Length
      myKeywordSerSup = 0
      If myKeywordNoLen > 0 Then
        myKeywordSerSup = CInt(myKeywordSer(myKeywordNoLen - 1))
      End If
      ' The value returned by rowInsert is stored at this depth, so the keywords that follow can
      ' use it as their superior; this is why the array must list each parent before its children.
      myKeywordSer(myKeywordNoLen) = myDbRow.rowInsert("Keyword", myDbRow.buildNameValueListFromPairs("Keyword", _
                                                              "kwdKeywordMixedcase", myKeyword, _
                                                              "kwdKeywordLowercase", myKeyword.ToLower, _
                                                              "kwdKeywordSerSuperior", myKeywordSerSup))
    Next
  End Sub

#End Region

#Region " Environment data"

  ' --- Keyword Tree
  Public ReadOnly Property actKeywordTree() As KeywordTree
    Get
      ' Every guarded getter throws AppException "#know#runInitFirst" until init has finished.
      checkInit()
      Return myKeywordTree
    End Get
  End Property

  ' --- Central Knowledge logged User
  Public ReadOnly Property actUser() As User
    Get
      checkInit()
      Return myUser
    End Get
  End Property

  ' --- Text category by number
  Public ReadOnly Property TextCategory(ByVal _categoryNr As Integer) As String
    Get
      checkInit()
      ' A number outside 0..maxCategoryInternal throws IndexOutOfRangeException; an unconfigured
      ' category returns Nothing, except category 0.
      Return myTextCategories(_categoryNr)
    End Get
  End Property

  ' --- Scanning categories 0-maxCategory
  Public ReadOnly Property maxCategoryInternal() As Integer
    Get
      checkInit()
      Return myMaxCategoryNr
    End Get
  End Property

  ' --- Application name
  Public ReadOnly Property appName() As String
    Get
      checkInit()
      Return myAppName
    End Get
  End Property

  ' --- Application version
  Public ReadOnly Property appVersion(Optional ByVal _full As Boolean = False) As String
    Get
      ' This getter skips checkInit and reads the library environment directly.
      If _full Then
        Return calratorLib.calratorLibEnvironment.appVersionFull
      End If
      Return calratorLib.calratorLibEnvironment.appVersion
    End Get
  End Property

  ' --- Application WWW
  Public ReadOnly Property appWWW() As String
    Get
      checkInit()
      Return myAppWWW
    End Get
  End Property

  ' --- Config
  Public ReadOnly Property libCfg() As calratorLib.Config
    Get
      checkInit()
      Return myCfg
    End Get
  End Property

  ' --- Resource
  Public ReadOnly Property libRes() As calratorLib.ResourceMgr
    Get
      checkInit()
      Return myRes
    End Get
  End Property

  ' --- Logger
  Public ReadOnly Property libLogger() As calratorLib.Logger
    Get
      checkInit()
      Return myLogger
    End Get
  End Property

  ' --- DbRow
  Friend ReadOnly Property libDbRow() As calratorLib.DbRow
    Get
      checkInit()
      Return myDbRow
    End Get
  End Property

  ' --- Long text manager
  Friend ReadOnly Property libLTextMgr() As calratorLib.DbLongTextEngine
    Get
      checkInit()
      Return myLTextMgr
    End Get
  End Property

#End Region

#Region " Login / User Changed"

  ' --- Request login for application
  Public Sub requestLogin(ByVal _mainForm As Windows.Forms.Form)
    ' Cleared first so that a login that throws leaves no earlier user in place.
    myUser = Nothing

    ' --- Call calratorLib login ...
    Dim myDbUser As calratorLib.DbUser = calratorLib.UserLogin.Login(_mainForm)
    ' --- Now check login
    myUser = New User(myDbUser)
    ' A disabled user is dropped again before the exception, so actUser stays Nothing.
    If myUser.isDisabled Then
      myUser = Nothing
      Throw New KnowException("#know#usrErrUserDisabled")
    End If
  End Sub

  ' --- Checks if init has been run (if not => exception)
  Friend Sub checkInit()
    ' Called by the getters of this module; the flag is only raised near the end of init, so any
    ' failure earlier in init leaves every guarded getter throwing.
    If Not initHasBeenRun Then
      Throw New calratorLib.AppException("#know#runInitFirst")
    End If
  End Sub

#End Region

#Region " Complex data"

  Public Sub reloadKeywordTree()
    ' Replaces the whole tree instance; callers holding the old instance from actKeywordTree keep
    ' the old data.
    myKeywordTree = New KeywordTree
  End Sub

  Public Function dump() As String
    ' Reads myKeywordTree and myUser directly without checkInit, so it requires both init and a
    ' successful requestLogin; otherwise dereferencing Nothing throws.
    Dim myDump As String = "Dump KnowEnv: "

    ' --- Insert app data
    myDump += "app:" & myAppName & "  www:" & myAppWWW

    ' --- Insert tree data
    myDump += vbCrLf & "  tree:" & CStr(myKeywordTree.getTreeWinGUI.Length)
    ' String.Join writes unconfigured (Nothing) category slots as empty text between the
    ' semicolons.
    myDump += vbCrLf & "  cat:" & String.Join(";", myTextCategories)

    ' --- Insert user data
    myDump += vbCrLf & "  user: " & myUser.Name & "/" & CStr(myUser.UserID) _
              & "  isDb/Ex/Ap/Ad:" & CStr(myUser.isDebriefer) & "/" & CStr(myUser.isExpert) _
              & "/" & CStr(myUser.isApprover) & "/" & CStr(myUser.isAdmin)

    Return myDump
  End Function

  Public Function dumpDate(ByVal _date As DateTime) As String
    ' Gives "~" followed by the date as yyyyMMdd, a space, the 24-hour time as HHmmss and
    ' milliseconds after a dot, so a same-length string sorts in time order.
    Return ("~" & Format(_date, "yyyyMMdd HHmmss.fff"))
  End Function

#End Region

End Module
