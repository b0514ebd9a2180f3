' Holds one document version in memory: its title, status and dates, plus keyword links, involved
' users and long texts, either read from the database by ID or started fresh from a title.
' Keywords, users and texts are loaded lazily on first use. Each loaded collection is paired with
' a database-side snapshot (dbTitle, dbDocStatus, dbKeywordList, dbUserList) that store compares
' against to decide which Document, KeywordUsage, UserInvolved and text rows to write. Edits stay
' in memory until store runs. After delete, most instance members throw through checkDeleted.
Imports calratorLib

Public Class Doc
    'external identifiers of a document version
    Private myTitle As String = ""
    ''' <summary>
    ''' 0 means not yet stored. store uses this to choose insert over update and to add creation
    ''' date and rating fields.
    ''' </summary>
    Private myDocID As Long = 0
    ''' <summary>
    ''' Revision passed to rowUpdate and rowDelete. It is set to 1 on insert and replaced by
    ''' rowUpdate's return value after each update.
    ''' </summary>
    Private myDocRev As Long = 0

    Private myDocStatus As DocStatus = DocStatus.UnderConstruction
    Private myDateCreated As DateTime = Nothing
    Private myDateChanged As DateTime = Nothing
    Private myDateReleased As DateTime = Nothing

    ''' <summary>
    ''' Keys are keyword IDs (Long) and values are only a "+" placeholder. Nothing means not loaded
    ''' yet, which loadKeywordList tests.
    ''' </summary>
    Private myKeywordList As SortedList = Nothing
    ''' <summary>
    ''' Texts ordered by TextCategory through insertLText. Entries reporting isDeleted stay here
    ''' until updateTexts or delete removes them, so every lookup skips them.
    ''' </summary>
    Private myLTexts As New ArrayList
    ''' <summary>
    ''' Keyed by "userID~roleNumber" so one user can hold several roles. Values are DocUser objects,
    ''' and Nothing means not loaded.
    ''' </summary>
    Private myUserList As SortedList = Nothing

    ''' <summary>
    ''' Highest uinPerRoleSort seen on load. Each newly inserted UserInvolved row takes the next
    ''' number.
    ''' </summary>
    Private myMaxRoleSort As Integer = 0
    Private myIsDeleted As Boolean = False

    'update controls
    Private dbTitle As String = ""
    Private dbDocStatus As DocStatus = DocStatus.UnderConstruction
    ''' <summary>
    ''' Snapshots of keyword IDs and user keys as last read or written.
    ''' checkChangesKw/checkChangesUsers compare against them, and updateKw/updateUsers diff against
    ''' them.
    ''' </summary>
    Private dbKeywordList As New SortedList
    Private dbUserList As New SortedList
    ''' <summary>
    ''' A new document starts True, so readTexts never queries texts for ID 0.
    ''' </summary>
    Private dbTextsAreAlreadyRead As Boolean = False

    'common fields for all knowledge objects
    Private myCfg As Config = Nothing
    Private myLogger As Logger = Nothing
    Private myDbRow As DbRow = Nothing
    Private myLTextMgr As DbLongTextEngine = Nothing

    ''' <summary>
    ''' Both constructors call this first. checkInit runs before the shared config, logger, row
    ''' access and long-text engine are copied into fields.
    ''' </summary>
    Private Sub getKnowEnvData()
        KnowEnv.checkInit()

        myCfg = KnowEnv.libCfg
        myLogger = KnowEnv.libLogger
        myDbRow = KnowEnv.libDbRow
        myLTextMgr = KnowEnv.libLTextMgr
    End Sub

    Public Sub New(ByVal _title As String)
        getKnowEnvData()

        myTitle = _title

        myDateCreated = Now   'creating date as long as this instance is alive, 
            '"always" up to date and will be set to the real value on store
        myDateChanged = Now

        dbTextsAreAlreadyRead = True    'new doc does not have any texts
        ' Empty, non-Nothing lists count as already loaded, so the lazy loaders never query with
        ' ID 0.
        myKeywordList = New SortedList
        myUserList = New SortedList     'Kw and users are loaded from db
    End Sub

    Public Sub New(ByVal _docID As Long)

        getKnowEnvData()

        Dim t As DataTable
        t = myDbRow.rowSelect("Document", "docDocumentSer=" & _docID.ToString, "", "", "ReadDoc", False)
        ' Exactly one Document row is required. No match and several matches both raise the same
        ' message key; the second adds an ambiguity argument.
        If t.Rows.Count <= 0 Then
            Throw New KnowException("#know#docErrNotFoundInDb", _docID.ToString)
        ElseIf t.Rows.Count > 1 Then
            Throw New KnowException("#know#docErrNotFoundInDb", _docID.ToString, "!!!ambiguous")
        End If

        myDocID = t.Rows(0).Item("docDocumentSer")
        myDocRev = t.Rows(0).Item("docRev")
        ' The stored flag is mapped back to the enum. An unmatched flag yields DocStatus.Unknown.
        myDocStatus = getDocStatusFromFlag(CStr(t.Rows(0).Item("docStatus")))
        myTitle = t.Rows(0).Item("docTitle")
        myDateCreated = t.Rows(0).Item("docDateCreated")
        myDateChanged = t.Rows(0).Item("docDateChanged")
        ' docDateReleased is NULL until a release; then the field keeps its default value.
        If Not t.Rows(0).IsNull("docDateReleased") Then myDateReleased = t.Rows(0).Item("docDateReleased")

        dbTitle = myTitle                           'all data for update controls 
        dbDocStatus = myDocStatus

        dbTextsAreAlreadyRead = False   '  are loaded on demand and 
        myKeywordList = Nothing         '  keywords and users
        myUserList = Nothing            '  on demand

    End Sub

    Public Property Title() As String
        Get
            checkDeleted()
            Return myTitle
        End Get
        Set(ByVal Value As String)
            checkDeleted()
            myTitle = Value
        End Set
    End Property

    Public ReadOnly Property DocID() As Long
        Get
            checkDeleted()
            Return myDocID
        End Get
    End Property

    Public Function getDocIDasText() As String
        checkDeleted()
        Return getDocIDasText(myDocID)
    End Function

    ''' <summary>
    ''' Zero-pads to ten digits, e.g. 42 becomes "0000000042". Longer numbers come back unpadded,
    ''' since PadLeft never truncates.
    ''' </summary>
    Public Shared Function getDocIDasText(ByVal _docID As Long) As String
        'just simple now
        Return _docID.ToString.PadLeft(10, "0"c)
    End Function

    Public ReadOnly Property DateCreated As Date
        Get
            checkDeleted()
            Return myDateCreated
        End Get
    End Property

    Public ReadOnly Property DateChanged As Date
        Get
            checkDeleted()
            Return myDateChanged
        End Get
    End Property

    Public ReadOnly Property DateReleased As Date
        Get
            checkDeleted()
            Return myDateReleased
        End Get
    End Property

    Public Property DocStatus As DocStatus
        Get
            checkDeleted()
            Return myDocStatus
        End Get
        Set(ByVal Value As DocStatus)
            checkDeleted()
            myDocStatus = Value
        End Set
    End Property

    ''' <summary>
    ''' The enum's integer value is the index into KnowEnv.DocStatusFlags. getDocStatusFromFlag
    ''' depends on the same positions.
    ''' </summary>
    Public Function getDocStatusAsFlag() As String
        checkDeleted()
        Return KnowEnv.DocStatusFlags(myDocStatus)
    End Function

    Public Function getDocStatusAsText() As String
        checkDeleted()
        Return KnowEnv.DocStatusTexts(myDocStatus)
    End Function

    Public Shared Function getDocStatusAsFlag(ByVal _docStatus As DocStatus) As String
        Return KnowEnv.DocStatusFlags(_docStatus)
    End Function

    Public Shared Function getDocStatusAsText(ByVal _docStatus As DocStatus) As String
        Return KnowEnv.DocStatusTexts(_docStatus)
    End Function

    ''' <summary>
    ''' Linear search. The position of the first matching flag is cast back to DocStatus, and no
    ''' match gives Unknown.
    ''' </summary>
    Public Shared Function getDocStatusFromFlag(ByVal _docStatusFlag As String) As DocStatus
        Dim i As Integer
        For i = 0 To KnowEnv.DocStatusFlags.Length - 1
            If KnowEnv.DocStatusFlags(i) = _docStatusFlag Then Return CType(i, DocStatus)
        Next i
        Return DocStatus.Unknown
    End Function

    Public Function getKeywordList() As Keyword()
        checkDeleted()
        loadKeywordList()  'on demand

        Dim i As Integer
        ' The array is sized to the list, so an empty list gives a zero-length array. SortedList
        ' keeps keys ascending, so keywords come back in ID order.
        Dim kwList(myKeywordList.Count - 1) As Keyword
        For i = 0 To myKeywordList.Count - 1
            kwList(i) = KnowEnv.actKeywordTree.getKeywordForID(CLng(myKeywordList.GetKey(i)))
        Next i

        Return kwList
    End Function

    Public Sub addKeyword(ByVal _keywordID As Long)
        checkDeleted()
        loadKeywordList()  'on demand
        ' A duplicate add is ignored quietly.
        If myKeywordList.ContainsKey(_keywordID) Then Exit Sub
        myKeywordList.Add(_keywordID, "+")
    End Sub

    Public Sub removeKeyword(ByVal _keywordID As Long)
        checkDeleted()
        loadKeywordList()  'on demand
        ' Removing an absent ID is a no-op, unlike dissociateUser, which throws.
        If Not myKeywordList.ContainsKey(_keywordID) Then Exit Sub
        myKeywordList.Remove(_keywordID)
    End Sub

    Private Sub loadKeywordList()
        ' The working list and the snapshot are filled from the same rows, so right after loading
        ' checkChangesKw sees no difference.
        If Not (myKeywordList Is Nothing) Then Exit Sub     'already loaded

        myKeywordList = New SortedList
        dbKeywordList = New SortedList

        Dim row As DataRow
        Dim t As DataTable

        t = myDbRow.rowSelect("KeywordUsage", "kwuDocumentSer=" & myDocID.ToString, "", "kwuKeywordSer", "ReadDocKw", False)
        For Each row In t.Rows
            myKeywordList.Add(CLng(row.Item("kwuKeywordSer")), "+")
            dbKeywordList.Add(CLng(row.Item("kwuKeywordSer")), "+")
        Next row
    End Sub

    Public Function getInternalTextList() As Text()
        'need not to be in connected sequence
        checkDeleted()
        readTexts()

        ' Ten slots, one per category 0 to 9, indexed by category. Categories without a live text
        ' stay Nothing, so callers must test each slot.
        Dim aLTexts(9) As Text
        Dim t As Text
        For Each t In myLTexts
            If Not t.isDeleted Then
                If t.TextCategory <= 9 Then aLTexts(t.TextCategory) = t
            End If
        Next t

        Return aLTexts
    End Function

    Public Function getInternalText(ByVal _category As Integer) As Text
        checkDeleted()
        readTexts()

        ' Categories above 9 are refused. Otherwise the lookup is an exact category match among
        ' live texts, returning Nothing if none.
        If _category > 9 Then Throw New KnowException("#know#docErrIllegalCat", _category.ToString)

        Dim nr As Integer = getLTextIndex(_category)
        If nr >= 0 Then Return CType(myLTexts(nr), Text)

        Return Nothing  'nothing there for this category
    End Function

    Public Sub setInternalText(ByVal _text As Text)
        checkDeleted()
        readTexts()

        ' Rejects attachments, and rejects a second live text in the same category. A deleted text
        ' with that category does not block.
        If _text.TextUsage = TextUsage.Attachment Then Throw New KnowException("#know#docErrUsingAttAsInternal", _text.Title)
        If getLTextIndex(_text.TextCategory) >= 0 Then Throw New KnowException("#know#docErrInternalAlreadyEx", _text.TextCategory.ToString & "/" & _text.Title)

        insertLText(_text)
    End Sub

    Public Sub removeInternalText(ByVal _text As Text)
        checkDeleted()
        readTexts()

        ' Only calls the text's own delete. The entry stays in myLTexts until updateTexts, during
        ' store, drops entries reporting isDeleted.
        _text.delete()
    End Sub

    Public Sub removeInternalText(ByVal _category As Integer)
        checkDeleted()
        readTexts()

        Dim nr As Integer = getLTextIndex(_category)
        ' A category with no live text is ignored silently.
        If nr >= 0 Then CType(myLTexts(nr), Text).delete()
    End Sub

    Public Function getAttachmentList() As Text()
        'need not to be in connected sequence
        Dim i As Integer
        checkDeleted()
        readTexts()

        Dim ar As New ArrayList
        Dim t As Text
        For Each t In myLTexts
            If Not t.isDeleted Then
                ' Attachments are live texts with category 100 or more. They keep the order of
                ' myLTexts, which insertLText sorts by category.
                If t.TextCategory >= 100 Then ar.Add(t)
            End If
        Next t

        ' With no attachments, the array has upper bound -1 and length 0.
        Dim aLTexts(ar.Count - 1) As Text
        For i = 0 To ar.Count - 1
            aLTexts(i) = CType(ar(i), Text)
        Next i

        Return aLTexts
    End Function

    Public Function getAttachmentByIndex(ByVal _index As Integer) As Text
        checkDeleted()
        readTexts()

        ' _index counts only live attachments, zero-based. For example, 1 means the second
        ' attachment, whatever internal or deleted texts lie before it.
        Dim nr As Integer = getLTextIndex(False, _index)
        Return CType(myLTexts(nr), Text)
    End Function

    Public Function getAttachment(ByVal _category As Integer) As Text
        checkDeleted()
        readTexts()

        ' Exact category match among all live texts; no match returns Nothing.
        Dim nr As Integer = getLTextIndex(_category)
        If nr >= 0 Then Return CType(myLTexts(nr), Text)
        Return Nothing
    End Function

    Public Sub addAttachment(ByVal _text As Text)
        checkDeleted()
        readTexts()

        ' Mirror of setInternalText: internal texts and a second live text in the same category
        ' are refused.
        If _text.TextUsage = TextUsage.Internal Then Throw New KnowException("#know#docErrUsingInternalAsAtt", _text.Title)
        If getLTextIndex(_text.TextCategory) >= 0 Then Throw New KnowException("#know#docErrAttAlreadyEx", _text.TextCategory.ToString & "/" & _text.Title)

        insertLText(_text)
    End Sub

    Public Sub removeAttachment(ByVal _text As Text)
        checkDeleted()
        readTexts()

        ' As with internal texts, the entry is only marked through the text itself and is removed
        ' at the next store.
        _text.delete()
    End Sub

    Public Sub removeAttachmentAt(ByVal _index As Integer)
        checkDeleted()
        readTexts()

        Dim nr As Integer = getLTextIndex(False, _index)
        ' A missing index yields -1 and nothing happens.
        If nr >= 0 Then CType(myLTexts(nr), Text).delete()
    End Sub

    Public Function getNextFreeAttachmentCategoryNr() As Integer
        checkDeleted()

        ' Starting at 99 makes the answer 100 when no category above 99 exists. Internal texts 0
        ' to 9 are marked in the bit array but never raise highestNr.
        Dim highestNr As Integer = 99
        Dim aTakenNrsFound As New BitArray(1000)
        readTexts()
        Dim t As Text
        Dim i As Integer
        For Each t In myLTexts
            If Not t.isDeleted Then
                aTakenNrsFound(t.TextCategory) = True
                If t.TextCategory > highestNr Then highestNr = t.TextCategory
            End If
        Next t

        'An empty list --> 100
        'Highest of list 700 --> 701
        'Highest of list 999 --> first free nr from 100 on
        If highestNr >= 999 Then
            ' Once 999 is used, the lowest gap from 100 is returned. For example, live categories
            ' 100, 101, 103 and 999 give 102.
            For i = 100 To 999
                If Not aTakenNrsFound(i) Then Return i    'next free nr
            Next i
            Throw New KnowException("#know#docErrNoFreeAttNr")  'all nrs taken
        End If

        Return highestNr + 1
    End Function

    Public Function getUserList() As DocUser()
        checkDeleted()
        ' -1 is not a real role here. It acts as a wildcard that the overload below treats as all
        ' roles.
        Return getUserList(CType(-1, DocUserRole))
    End Function

    Public Function getUserList(ByVal _role As DocUserRole) As DocUser()
        checkDeleted()
        loadUserList()  'on demand

        Dim i As Integer
        Dim alResult As New ArrayList
        Dim d As DocUser

        ' Users come in SortedList key order, i.e. by the string "userID~role". For example, user
        ' 12 sorts before user 3.
        For i = 0 To myUserList.Count - 1
            d = CType(myUserList.GetByIndex(i), DocUser)
            If (_role = CType(-1, DocUserRole)) Or d.Role = _role Then alResult.Add(d)
        Next i

        Return CType(alResult.ToArray(GetType(DocUser)), DocUser())
    End Function

    Public Sub associateUser(ByVal _userID As Long, ByVal _role As DocUserRole _
                            , Optional ByVal _ignoreAlreadyAssigned As Boolean = False)
        checkDeleted()
        loadUserList()  'on demand
        ' Same key format as loadUserList, e.g. user 57 in role 2 gives "57~2".
        Dim key As String = _userID.ToString & "~" & CInt(_role).ToString

        ' An existing pair throws unless _ignoreAlreadyAssigned is set. store sets it so the
        ' current user can be added again without error.
        If myUserList.ContainsKey(key) Then
            If _ignoreAlreadyAssigned Then
                Exit Sub
            Else
                Throw New KnowException("#know#usrErrWrongAssoc", _userID.ToString & "/" & CInt(_role).ToString)
            End If
        End If

        ' A User is built from the ID to check the role and to get the name for the DocUser. No
        ' row is written until store.
        Dim u As New User(_userID)
        If Not u.mayHaveRole(_role) Then
            Throw New KnowException("#know#usrErrWrongRole", _userID.ToString & "/" & u.Name & "/" & CInt(_role).ToString)
        End If

        myUserList.Add(key, New DocUser(_userID, _role, myDocID, u.Name))
    End Sub

    Public Sub dissociateUser(ByVal _userID As Long, ByVal _role As DocUserRole)
        checkDeleted()
        loadUserList()  'on demand
        Dim key As String = _userID.ToString & "~" & CInt(_role).ToString

        ' An unknown pair throws rather than being ignored.
        If myUserList.ContainsKey(key) Then
            myUserList.Remove(key)
        Else
            Throw New KnowException("#know#usrErrWrongDissoc", _userID.ToString & "/" & CInt(_role).ToString)
        End If
    End Sub

    Private Sub loadUserList()
        Dim key As String
        Dim i As Integer
        Dim t As DataTable
        Dim row As DataRow

        ' Same lazy pattern as loadKeywordList. Rows arrive sorted by role, then per-role sort,
        ' while tracking the highest sort number.
        If Not (myUserList Is Nothing) Then Exit Sub     'already loaded

        myUserList = New SortedList
        dbUserList = New SortedList

        Dim u As DocUser
        'select distinct must not have the same field list as the sub sort order
        t = myDbRow.rowSelect("UserInvolved" _
                , "uinDocumentSer=" & myDocID.ToString _
                , "uinDocumentSer, uinRole, uinUserSer, uinPerRoleSort, usrName" _
                , "uinRole, uinPerRoleSort" _
                , "ReadDoc", True, False)
        For Each row In t.Rows
            ' The stored role flag is converted to the enum's integer, so keys use the same number
            ' as associateUser.
            Dim role As Integer = CInt(DocUser.getRoleForFlag(CStr(row.Item("uinRole"))))
            Dim userid As Long = CLng(row.Item("uinUserSer"))
            Dim username As String = CStr(row.Item("usrName"))
            u = New DocUser(userid, CType(role, DocUserRole), myDocID, username)

            myUserList.Add(userid.ToString & "~" & role.ToString, u)
            i = CInt(row.Item("uinPerRoleSort"))
            If i > myMaxRoleSort Then myMaxRoleSort = i
        Next row

        ' The snapshot copies only the keys, after the loop, so it matches the working list
        ' exactly.
        For Each key In myUserList.Keys
            dbUserList.Add(key, "+")
        Next key
    End Sub

    Private Sub readTexts()
        ' Runs once per instance. Each long-text row for this document ID becomes a Text placed by
        ' category.
        If dbTextsAreAlreadyRead Then Exit Sub

        Dim t As DataTable
        Dim row As DataRow
        Dim lt As Text

        t = myLTextMgr.searchLongText(DbLongTextEngine.searchMode.byDocID, myDocID)

        For Each row In t.Rows
            lt = New Text(CLng(row.Item("ltxLTextID")))
            insertLText(lt)
        Next row

        dbTextsAreAlreadyRead = True
    End Sub

    Private Sub insertLText(ByVal _text As Text)
        Dim i As Integer
        Dim t As Text
        ' Inserts before the first live entry with a larger category, otherwise appends; equal
        ' categories go after existing ones. For example, live 0, 3, 100 plus a new 5 gives 0, 3,
        ' 5, 100. Deleted entries are not compared.
        For i = 0 To myLTexts.Count - 1
            t = CType(myLTexts(i), Text)
            If Not t.isDeleted AndAlso t.TextCategory > _text.TextCategory Then
                myLTexts.Insert(i, _text)
                Exit Sub
            End If
        Next i
        myLTexts.Add(_text)
    End Sub

    Private Function getLTextIndex(ByVal _searchInternalText As Boolean, ByVal _index As Integer) As Integer
        Dim i As Integer
        Dim j As Integer = -1
        Dim t As Text
        ' Counts live texts of one kind, internal below 100 or attachments from 100, and returns
        ' the list position of the _index-th one. It returns -1 when there are fewer.
        For i = 0 To myLTexts.Count - 1
            t = CType(myLTexts(i), Text)
            If Not t.isDeleted AndAlso ((_searchInternalText And (t.TextCategory < 100)) Or (Not _searchInternalText And (t.TextCategory >= 100))) Then
                j = j + 1
                If j = _index Then Return i
            End If
        Next i
        Return -1   'not found
    End Function

    Private Function getLTextIndex(ByVal _category As Integer) As Integer
        Dim i As Integer
        Dim t As Text
        ' Position of the first live text with exactly this category, searching both kinds. It
        ' returns -1 if there is none.
        For i = 0 To myLTexts.Count - 1
            t = CType(myLTexts(i), Text)
            If Not t.isDeleted AndAlso t.TextCategory = _category Then Return i
        Next i
        Return -1   'not found
    End Function

    Public Sub store()
        checkDeleted()

        Dim nvBase As ArrayList  'gets name/value array
        Dim ltextChgs As Boolean = False
        Dim kwChgs As Boolean = False
        Dim userChgs As Boolean = False

        ' All four checks run before anything is written. checkChangesBase may stamp the release
        ' date, and checkChangesTexts may load texts.
        nvBase = checkChangesBase()
        ltextChgs = checkChangesTexts()
        kwChgs = checkChangesKw()
        userChgs = checkChangesUsers()

        ' If nothing changed, no row is touched and the change date stays.
        If Not (nvBase.Count > 0 Or ltextChgs Or kwChgs Or userChgs) Then Exit Sub

        'is modification relevant?
        If checkSetDocChange(nvBase) Or ltextChgs Or kwChgs Or userChgs Then
            'set last user as debriefer (including search by user)
            associateUser(KnowEnv.actUser.UserID, DocUserRole.Debriefer, True)
            'set last modification date
            myDateChanged = Now
            ' Reached only when a field other than status or date changed, or texts, keywords or
            ' users changed. A status-only change such as a release does not bump docDateChanged
            ' or add a debriefer.
            nvBase.Add("docDateChanged")
            nvBase.Add(myDateChanged)
        End If

        ' A change into Released adds the current user as approver, without error if already
        ' assigned.
        If Not myDocStatus = dbDocStatus And myDocStatus = DocStatus.Released Then
            associateUser(KnowEnv.actUser.UserID, DocUserRole.Approver, True)
        End If

        ' Document ID 0 means first store. It inserts with the creation date and zero rating
        ' fields and takes the new ID from rowInsert.
        If myDocID = 0 Then
            myDateCreated = Now
            nvBase.Add("docDateCreated")
            nvBase.Add(myDateCreated)
            nvBase.Add("docRatingValue")                        'first set requires '
            nvBase.Add("0")
            nvBase.Add("docRatingCount")
            nvBase.Add("0")
            myDocID = myDbRow.rowInsert("Document" _
                                        , myDbRow.buildNameValueListFromPairs("Document", nvBase.ToArray))
            myDocRev = 1
        Else
            ' Updates by ID and current revision; the returned value becomes the revision for the
            ' next update or delete.
            myDocRev = myDbRow.rowUpdate("Document", myDocID.ToString, myDocRev _
                                        , myDbRow.buildNameValueListFromPairs("Document", nvBase.ToArray))
        End If

        'ltext records do their own decision to store
        If ltextChgs Then updateTexts()
        ' Keywords are diffed only when they changed.
        If kwChgs Then updateKw()
        ' Runs even when userChgs was False, because the debriefer or approver added above was not
        ' yet present at the check and must still be inserted.
        updateUsers()

        ' Refreshed only after all writes. The keyword and user snapshots are refreshed inside
        ' updateKw and updateUsers.
        dbTitle = myTitle                           'all data for update controls
        dbDocStatus = myDocStatus
    End Sub

    Private Function checkChangesBase() As ArrayList
        Dim alNvBase As New ArrayList           'name value buffer 

        ' Pairs are appended as name then value. checkSetDocChange walks them in steps of two, and
        ' buildNameValueListFromPairs consumes them.
        If Not (myTitle = dbTitle) Then
            alNvBase.Add("docTitle")
            alNvBase.Add(myTitle)
        End If

        ' Status is always written on first insert, even if unchanged. Reaching Released stamps
        ' myDateReleased with the current time, also on a first store that is already Released.
        If myDocID = 0 Or Not (myDocStatus = dbDocStatus) Then
            alNvBase.Add("docStatus")
            alNvBase.Add(getDocStatusAsFlag(myDocStatus))
            If myDocStatus = DocStatus.Released Then
                myDateReleased = Now
                alNvBase.Add("docDateReleased")
                alNvBase.Add(myDateReleased)
            End If
        End If

        Return alNvBase
    End Function

    Private Function checkSetDocChange(ByVal _nvBase As ArrayList) As Boolean
        'detect target field starting with or like docDate or docStatus
        Dim i As Integer
        Dim s As String
        ' Only the names at even positions are checked. Any name other than docStatus and not
        ' starting with docDate returns True. An empty list, or one with only those names, falls
        ' through to the default False. Padding to seven characters keeps Substring from failing
        ' on short names.
        For i = 0 To _nvBase.Count - 1 Step 2
            s = CStr(_nvBase(i)).ToLower
            If Not (s = "docstatus" Or (s & "       ").Substring(0, 7) = "docdate") Then
                Return True         'not a date/status only change
            End If
        Next i
    End Function

    Private Function checkChangesTexts() As Boolean
        ' A title change counts as a text change. Texts are loaded so that updateTexts can pass
        ' the new title to each Text.store.
        If Not (myTitle = dbTitle) Then
            'the composed title of the document is used in lTexts also
            'all childs of a grandfather changes in addition to changes of the grandfather itself
            readTexts()
            Return True
        End If

        Dim i As Integer
        Dim t As Text
        For i = 0 To myLTexts.Count - 1         'with all instaced, even the 'sleeping' ones
            t = CType(myLTexts(i), Text)
            ' A deleted entry still in the list means a pending removal.
            If t.isDeleted Then Return True
            If t.hasChanges Then Return True
        Next i

        Return False                    'no changes in texts
    End Function

    Private Sub updateTexts()
        Dim i As Integer
        Dim t As Text
        Dim alDeleted As New ArrayList
        For i = 0 To myLTexts.Count - 1
            t = CType(myLTexts(i), Text)
            ' Every entry, including deleted ones, is handed to its own store with the document ID
            ' and title. The last flag is True only for the first entry when the title changed.
            t.store(myDocID, myTitle, i = 0 And Not myTitle = dbTitle)
            If t.isDeleted Then alDeleted.Add(t)
        Next i

        ' Removal happens after the loop, so indexes stay valid while storing.
        For Each t In alDeleted
            myLTexts.Remove(t)
        Next
    End Sub

    Private Function checkChangesKw() As Boolean
        ' Never loaded means never edited, so there is no change.
        If myKeywordList Is Nothing Then Return False
        If myKeywordList.Count <> dbKeywordList.Count Then Return True

        Dim i As Integer
        For i = 0 To myKeywordList.Count - 1
            ' Both are SortedLists of Long keys, so equal counts plus equal keys at every index
            ' means the same set.
            If Not (myKeywordList.GetKey(i) = dbKeywordList.GetKey(i)) Then Return True
        Next i

        Return False
    End Function

    Private Sub updateKw()
        Dim newKwList As SortedList
        Dim kwID As Long

        'deletions
        For Each kwID In dbKeywordList.Keys
            ' Deletes rows for IDs present in the snapshot but gone from the working list, then
            ' inserts rows for new IDs. The next snapshot is built from the working list.
            If Not myKeywordList.ContainsKey(kwID) Then
                myDbRow.setDelete("KeywordUsage", "kwuDocumentSer=" & myDocID.ToString _
                                    & " AND kwuKeywordSer=" & kwID.ToString)
            End If
        Next kwID

        newKwList = New SortedList
        For Each kwID In myKeywordList.Keys
            newKwList.Add(kwID, "+")
            If Not dbKeywordList.ContainsKey(kwID) Then
                myDbRow.rowInsert("KeywordUsage" _
                                , myDbRow.buildNameValueListFromPairs("KeywordUsage" _
                                                            , "kwuDocumentSer", myDocID.ToString _
                                                            , "kwuKeywordSer", kwID.ToString _
                                                                ))
            End If
        Next kwID

        dbKeywordList = newKwList
    End Sub

    Private Function checkChangesUsers() As Boolean
        If myUserList Is Nothing Then Return False              'not yet loaded
        If myUserList.Count <> dbUserList.Count Then Return True

        Dim i As Integer
        For i = 0 To myUserList.Count - 1
            ' Same count-then-key comparison as for keywords, on "userID~role" strings.
            If Not (myUserList.GetKey(i) = dbUserList.GetKey(i)) Then Return True
        Next i

        Return False
    End Function

    Private Sub updateUsers()
        If myUserList Is Nothing Then Exit Sub                  'not yet loaded

        Dim newUserList As SortedList

        Dim key As String
        Dim s1(), s2() As String
        Dim role As DocUserRole

        'deletions
        For Each key In dbUserList.Keys
            If Not myUserList.ContainsKey(key) Then
                ' The key is split back into user ID and role number, and the role is turned into
                ' the stored flag for the delete condition.
                s1 = key.Split(CChar("~"))
                role = CInt(s1(1))
                myDbRow.setDelete("UserInvolved", "uinDocumentSer=" & myDocID.ToString _
                                    & " AND uinRole='" & DocUser.getRoleFlag(role) _
                                    & "' AND uinUserSer=" & s1(0))
            End If
        Next key

        newUserList = New SortedList
        For Each key In myUserList.Keys
            newUserList.Add(key, "+")
            If Not dbUserList.ContainsKey(key) Then
                s2 = key.Split(CChar("~"))
                role = CInt(s2(1))

                ' Each inserted row takes the next sort number. For example, with a loaded maximum
                ' of 4, two new users get 5 and 6.
                myMaxRoleSort += 1              'insert 
                myDbRow.rowInsert("UserInvolved" _
                                    , myDbRow.buildNameValueListFromPairs("UserInvolved" _
                                                            , "uinDocumentSer", myDocID _
                                                            , "uinRole", DocUser.getRoleFlag(role) _
                                                            , "uinUserSer", s2(0) _
                                                            , "uinPerRoleSort", myMaxRoleSort _
                                                                ))
            End If
        Next key

        dbUserList = newUserList
    End Sub

    Public Sub delete()
        Dim lt As Text

        ' Allowed only when config DeleteDocAllowed is true. Texts are then loaded, marked, stored
        ' and dropped one at a time before the relation rows and the Document row go.
        If Not myCfg.getConfigValueBool("DeleteDocAllowed", "") Then
            Throw New KnowException("#know#docErrDeleteNotAllowed", myDocID.ToString)
        End If
        readTexts()

        While myLTexts.Count > 0
            lt = CType(myLTexts(0), Text)
            If Not lt.isDeleted Then lt.delete()
            lt.store(myDocID, myTitle, False)
            myLTexts.RemoveAt(0)
        End While

        'all relations removed
        myDbRow.setDelete("UserInvolved", "uinDocumentSer=" & myDocID.ToString)
        myDbRow.setDelete("KeywordUsage", "kwuDocumentSer=" & myDocID.ToString)
        ' An unstored document (ID 0) has no Document row, so only the relation deletes run.
        If myDocID > 0 Then myDbRow.rowDelete("Document", myDocID, myDocRev)

        ' Set last. From here on, checkDeleted makes most members throw.
        myIsDeleted = True
    End Sub

    Private Sub checkDeleted()
        If myIsDeleted Then Throw New KnowException("#know#docErrIsAlreadyDeleted", myDocID.ToString)
    End Sub

    Public Function isDeleted() As Boolean
        'no checkDeleted(), can be tested
        Return myIsDeleted
    End Function

    Public Function dump(ByVal _title As String, ByVal _indent As String) As String
        Dim i As Integer
        Dim aKw() As Keyword
        Dim aU() As DocUser

        Dim s As String = _indent & "DocDump " & _title & ": Id:" & myDocID.ToString _
                        & "  St:" & CInt(myDocStatus).ToString & "/" & Me.getDocStatusAsFlag _
                                        & "/" & Me.getDocStatusAsText _
                                        & ": " & myTitle _
                        & vbCrLf & "  Dates:" _
                                & KnowEnv.dumpDate(myDateCreated) & "/" _
                                & KnowEnv.dumpDate(myDateChanged) & "/" _
                                & KnowEnv.dumpDate(myDateReleased)

        ' getUserList and getKeywordList load on demand, so dumping can query the database and
        ' fill both lists.
        aU = Me.getUserList
        s = s & vbCrLf & "  Users:"
        Dim dv As DocUser
        For Each dv In aU
            s = s & vbCrLf & dv.dump("", "    ")
        Next

        aKw = Me.getKeywordList
        s = s & vbCrLf & "  Kw:"
        For i = 0 To aKw.Length - 1
            s = s & IIf(i = 0, "", "/") & aKw(i).myID.ToString
        Next i

        readTexts()
        s = s & vbCrLf & "  Texts:"
        Dim lt As Text
        For Each lt In myLTexts
            s = s & vbCrLf & lt.dump("", "    ")
        Next lt

        ' Inserts _indent after every newline, so each following line is indented too, not only
        ' the first.
        s = System.Text.RegularExpressions.Regex.Replace(s, "(?m)\n", "$&" & _indent)
        Return s
    End Function

End Class
