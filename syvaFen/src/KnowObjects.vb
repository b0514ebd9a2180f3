' Wraps library records as domain objects: User reads role flags and a name from a DbUser's
' attributes and can list the enabled users that hold a given right, while Text stands for either
' an internal RTF text or a file attachment kept as a long text in the database. A Text is created
' new or loaded by id, edited through its properties, and written out only when store is called,
' which creates or updates the long text record, or deletes it for a text flagged by delete. For
' attachments, store may copy the file into a configured directory and point the record at the
' copy. Constructors and lookups go through the shared KnowEnv objects for configuration, logging
' and database access.
Imports calratorLib

' ************************************************************************************************************
#Region "User"
''' <summary>
''' Holds no role state of its own: each property asks the wrapped DbUser again, so values follow
''' whatever that object currently reports.
''' </summary>
Public Class User
    Private Const attnameIsDebriefer As String = "usrIsDebriefer"
    Private Const attnameIsExpert As String = "usrIsExpert"
    Private Const attnameIsApprover As String = "usrIsApprover"
    Private Const attnameIsAdmin As String = "usrIsAdmin"
    Private Const attnameIsDisabled As String = "usrIsDisabled"
    Private Const attnameName As String = "usrName"

    Private myDbUser As calratorLib.DbUser

    ''' <summary>
    ''' Builds the DbUser from the id alone, passing empty strings for its other two arguments.
    ''' </summary>
    Sub New(ByVal _id As Long)
        KnowEnv.checkInit()
        myDbUser = New calratorLib.DbUser(_id, "", "")
    End Sub

    Sub New(ByVal _dbUser As calratorLib.DbUser)
        KnowEnv.checkInit()
        myDbUser = _dbUser
    End Sub


    ''' <summary>
    ''' true if user has admin rights
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property isAdmin() As Boolean
        Get
            Return myDbUser.AttributeBool(attnameIsAdmin)
        End Get
    End Property

    ReadOnly Property isApprover() As Boolean
        Get
            Return myDbUser.AttributeBool(attnameIsApprover)
        End Get
    End Property

    ReadOnly Property isDebriefer() As Boolean
        Get
            Return myDbUser.AttributeBool(attnameIsDebriefer)
        End Get
    End Property

    ReadOnly Property isExpert() As Boolean
        Get
            Return myDbUser.AttributeBool(attnameIsExpert)
        End Get
    End Property

    ReadOnly Property isDisabled() As Boolean
        Get
            Return myDbUser.AttributeBool(attnameIsDisabled)
        End Get
    End Property

    ReadOnly Property Name() As String
        Get
            Return myDbUser.AttributeString(attnameName)
        End Get
    End Property

    ReadOnly Property UserID() As Long
        Get
            Return myDbUser.UserID
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return Name
    End Function

    ''' <summary>
    ''' Only the debriefer, expert and approver roles can be granted here; any other role value
    ''' returns False, and neither the admin nor the disabled flag is consulted.
    ''' </summary>
    Public Function mayHaveRole(ByVal _role As DocUserRole) As Boolean
        If (_role = DocUserRole.debriefer And isDebriefer) Then Return True
        If (_role = DocUserRole.expert And isExpert) Then Return True
        If (_role = DocUserRole.approver And isApprover) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Maps the right to a single attribute filter and also excludes disabled users; for
    ''' UserRight.isExpert the condition becomes "usrIsExpert=true AND NOT usrIsDisabled=true". A
    ''' right with no mapping throws before any query runs.
    ''' </summary>
    Public Shared Function getUserList(ByVal _right As UserRight) As User()
        Dim myRows As System.Data.DataTable
        Dim myRow As Integer

        Dim mywhere As String = ""
        If (_right = UserRight.isAdmin) Then mywhere = attnameIsAdmin & "=true"
        If (_right = UserRight.isApprover) Then mywhere = attnameIsApprover & "=true"
        If (_right = UserRight.isDebriefer) Then mywhere = attnameIsDebriefer & "=true"
        If (_right = UserRight.isExpert) Then mywhere = attnameIsExpert & "=true"
        If mywhere = "" Then Throw New syvaFen.KnowException("#know#usrErrWrongUserRight", _right.ToString)

        myRows = KnowEnv.libDbRow.rowSelect("Users", mywhere & " AND NOT " & attnameIsDisabled & "=true", "usrUserSer", "usrUserSer", "KnUserList", False, False)
        ' With zero rows the upper bound is -1, so the caller gets an empty array rather than
        ' Nothing.
        Dim myUserList(myRows.Rows.Count - 1) As User
        For myRow = 0 To myRows.Rows.Count - 1
            ' Each User is rebuilt from its usrUserSer id alone, so its attributes come through a
            ' fresh DbUser.
            myUserList(myRow) = New User(CLng(myRows.Rows(myRow)("usrUserSer")))
        Next

        Return myUserList
    End Function

    Public Function dump(ByVal _title As String, ByVal _indent As String) As String
        Dim mytext As String
        mytext = _indent & "UserDump " & _title & ": "
        mytext &= UserID & "/" & Name & "  " & IIf(isDebriefer, " isDebr.", "") & IIf(isExpert, " isExp.", "") & IIf(isApprover, " isApp.", "") & IIf(isAdmin, " isAdm.", "")
        ' Re-inserts every matched newline ("$&") followed by the indent, so every line after the
        ' first is aligned with the first.
        mytext = System.Text.RegularExpressions.Regex.Replace(mytext, "(?m)\n", "$&" & _indent)
        Return mytext
    End Function
End Class
#End Region

' ************************************************************************************************************
#Region "Text"
''' <summary>
''' Representation of a text.
''' It wraps a long text of the reference info
''' Codification:
''' - 000: Abstract
''' - 100-150: user defined categories (externally defined)
''' </summary>
''' <remarks></remarks>
Public Class Text
    ''' <summary>
    ''' Stays 0 until the first store copies the id assigned by the long text record.
    ''' </summary>
    Private myLTextID As Long = 0
    Private myTitle As String = ""
    Private myTextType As TextType = TextType.unknown
    Private myTextUsage As TextUsage
    Private myContents As String = Nothing
    Private myCategory As Integer = 0
    Private myFilename As String = Nothing
    Private myFilenameOrig As String = Nothing
    Private deleteFileAfterNextStorage As Boolean = False
    ''' <summary>
    ''' Nothing means the text has no database record yet; hasChanges then reports True, so the
    ''' first store always writes.
    ''' </summary>
    Private dbLongText As DbLongText = Nothing

    Private myHasChanges As Boolean = False
    Private myIsDeleted As Boolean = False

    Private Shared testRTF As String = "{\rtf1\ansi\ansicpg1252\deff0\deflang1031{\fonttbl{\f0\fnil\fcharset0 Microsoft Sans Serif;}{\f1\fnil\fcharset2 Symbol;}} " & vbCrLf & "\viewkind4\uc1\pard\f0\fs17 Test-RTF DocXXXXXXXXXX \par " & vbCrLf & "\fs29 Font\fs17  \b Bold\b0  \i Italic\i0  \ul Underline\ulnone\par " & vbCrLf & "\pard{\pntext\f1\'B7\tab}{\*\pn\pnlvlblt\pnf1\pnindent0{\pntxtb\'B7}}\fi-150\li150 List\par " & vbCrLf & "\pard\li150 Indent\par " & vbCrLf & "}"


    ''' <summary>
    ''' Internal texts must use a category from 0 to 9, must be RTF, and take their title from
    ''' KnowEnv.TextCategory; a category without a configured name is refused.
    ''' </summary>
    Public Sub New(ByVal _texttype As syvaFen.TextType, ByVal _contents As String, ByVal _textCategory As Integer)
        If _textCategory < 0 Or _textCategory > 9 Then Throw New syvaFen.KnowException("#know#txtErrWrongCatInternal", _textCategory)
        If _texttype <> TextType.RTF Then Throw New syvaFen.KnowException("#know#txtErrOnlyRtf4Internal", _texttype)
        myTitle = syvaFen.KnowEnv.TextCategory(_textCategory)
        If myTitle = "" Then Throw New syvaFen.KnowException("#know#txtErrNoIntTextForCatUndef", _textCategory)

        myTextType = _texttype
        myContents = _contents

        myTextUsage = syvaFen.TextUsage.Internal
        myCategory = _textCategory
        myHasChanges = True
    End Sub


    ''' <summary>
    ''' Attachments must use a category from 100 to 999. An empty title falls back to the file name
    ''' without extension, e.g. "C:\docs\report.pdf" gives "report". Filename and original start out
    ''' equal, which is the state copyAttachment needs before it will copy.
    ''' </summary>
    Public Sub New(ByVal _title As String, ByVal _contentsfile As String, ByVal _textCategory As Integer, ByVal _deleteFileAfterStorage As Boolean)
        If _textCategory < 100 Or _textCategory > 999 Then Throw New syvaFen.KnowException("#know#txtErrWrongCatExternal", _textCategory)
        myTitle = _title
        If myTitle = "" Then
            myTitle = System.IO.Path.GetFileNameWithoutExtension(_contentsfile)
        End If
        myFilename = _contentsfile
        myFilenameOrig = _contentsfile

        myTextUsage = syvaFen.TextUsage.Attachment
        myCategory = _textCategory
        If _deleteFileAfterStorage Then deleteFileAfterNextStorage = True
        myHasChanges = True
    End Sub


    Public Sub New(ByVal _textID As Long)
        Dim catTxt As String
        dbLongText = syvaFen.KnowEnv.libLTextMgr.loadLongText(_textID)
        ' The category is the first three characters of the reference info; the "999" padding
        ' keeps Substring from failing on short values, e.g. "" becomes 999 and "1" becomes 199.
        catTxt = (dbLongText.ReferenceInfo & "999").Substring(0, 3)
        myCategory = CInt(catTxt)
        myLTextID = dbLongText.LTextID
        If dbLongText.containsText() Then ' internal text
            ' Categories beyond the configured internal maximum have no name to look up, so the
            ' title is shown as "???".
            If myCategory > KnowEnv.maxCategoryInternal Then
                myTitle = "???"
            Else
                myTitle = syvaFen.KnowEnv.TextCategory(myCategory)
            End If
            myTextType = TextType.RTF
            myTextUsage = TextUsage.Internal
            myContents = dbLongText.Contents
        Else ' attachment
            myTitle = dbLongText.Title
            myTextUsage = TextUsage.Attachment
            Dim myFiles() As String
            Dim myFile As String
            ' Contents are stored as "file|||original". Appending the separator guarantees at
            ' least two parts: "a.pdf" splits into "a.pdf" and "", so the original name is empty,
            ' while "x|||y" gives "x" and "y".
            myFile = dbLongText.Contents & "|||"
            myFiles = System.Text.RegularExpressions.Regex.Split(myFile, "\|\|\|")
            myFilename = myFiles(0).Trim
            myFilenameOrig = myFiles(1).Trim
        End If
    End Sub


    Public Overrides Function ToString() As String
        Return myTitle
    End Function 'ToString

    Public Property Title() As String
        Get
            checkDeleted()
            Return myTitle
        End Get
        Set(ByVal value As String)
            checkDeleted()
            ' The title of an internal text is derived from its category, so only attachments may
            ' rename it.
            If myTextUsage = TextUsage.Internal Then Throw New KnowException("#know#txtErrNoChangeTitleInternal")
            myTitle = value
            myHasChanges = True
        End Set
    End Property


    Public ReadOnly Property TextID() As Long
        Get
            checkDeleted()
            Return myLTextID
        End Get
    End Property
    Public Function getTextIDasText() As String
        checkDeleted()
        Return getTextIDasText(myLTextID)
    End Function
    ''' <summary>
    ''' Pads the id to ten digits, e.g. 42 becomes "0000000042".
    ''' </summary>
    Public Shared Function getTextIDasText(ByVal _textID As Long) As String
        Return CStr(_textID).PadLeft(10, "0"c)
    End Function

    Public ReadOnly Property TextType() As TextType
        Get
            checkDeleted()
            Return myTextType
        End Get
    End Property


    Public ReadOnly Property TextUsage() As TextUsage
        Get
            checkDeleted()
            Return myTextUsage
        End Get
    End Property

    ReadOnly Property TextCategory() As Integer
        Get
            checkDeleted()
            Return myCategory
        End Get
    End Property


    Public Property Contents() As String
        Get
            checkDeleted()
            ' Attachments keep only file names, never text, so their contents cannot be read or
            ' written here.
            If myTextUsage <> TextUsage.Internal Then Throw New KnowException("#know#txtErrNoAcc2TextOfAtt")
            Return myContents
        End Get
        Set(ByVal value As String)
            checkDeleted()
            If myTextUsage <> TextUsage.Internal Then Throw New KnowException("#know#txtErrNoAcc2TextOfAtt")
            myContents = value
            myHasChanges = True
        End Set
    End Property


    Public ReadOnly Property ContentsFile() As String
        Get
            checkDeleted()
            If myTextUsage <> TextUsage.Attachment Then Throw New syvaFen.KnowException("#know#txtErrNoFile4Internal")
            Return myFilename
        End Get
    End Property


    Public ReadOnly Property ContentsFileOrig() As String
        Get
            checkDeleted()
            If myTextUsage <> TextUsage.Attachment Then Throw New syvaFen.KnowException("#know#txtErrNoFile4Internal")
            Return myFilenameOrig
        End Get
    End Property


    ''' <summary>
    ''' Does nothing unless hasChanges is True or _forceStore is set. A deleted text removes its
    ''' record and, when copying is configured, also removes the copied file.
    ''' </summary>
    Friend Sub store(ByVal _docID As Long, ByVal _docTitle As String, Optional ByVal _forceStore As Boolean = False)
        If Not (Me.hasChanges Or _forceStore) Then Return
        Dim cat3 As String

        If myIsDeleted Then
            If Not dbLongText Is Nothing Then
                dbLongText.delete()
                dbLongText = Nothing
            End If
            ' A filename that differs from a non-empty original marks a file that copyAttachment
            ' copied; the original file itself is never deleted here.
            If KnowEnv.libCfg.getConfigValueString("CopyAttachmentsTo", "") <> "" And myFilenameOrig <> myFilename And myFilenameOrig <> "" Then
                ' file was copied:
                If System.IO.File.Exists(myFilename) Then
                    KnowEnv.libLogger.logMsg(calratorLib.Logger.logSeverity.info, calratorLib.Logger.logClass.files, "File deleting: " & myFilename)
                    System.IO.File.Delete(myFilename)
                End If
            End If
        Else
            ' Title:
            cat3 = Format(myCategory, "000")

            ' store contents:
            If dbLongText Is Nothing Then
                If myTextUsage = TextUsage.Internal Then
                    Dim myDocTitle As String = ""
                    ' Only category 0 carries the document title on its record; every other
                    ' internal text is stored with an empty title.
                    If myCategory = 0 Then myDocTitle = _docTitle
                    dbLongText = KnowEnv.libLTextMgr.createLongText(myDocTitle, myContents, "rtf", _docID, cat3)
                Else
                    dbLongText = KnowEnv.libLTextMgr.createLongText(myTitle, myFilename & "|||" & myFilenameOrig, _docID, cat3)
                End If
            Else
                If myTextUsage = TextUsage.Internal Then
                    dbLongText.Contents = myContents
                    dbLongText.Extension = "rtf"
                    dbLongText.Title = ""
                    If myCategory = 0 Then dbLongText.Title = _docTitle
                Else
                    dbLongText.Contents = myFilename & "|||" & myFilenameOrig
                    dbLongText.Title = myTitle
                End If
            End If
            ' The id must be read after storeChanges, because copyAttachment names the copied file
            ' from it.
            dbLongText.storeChanges()
            myLTextID = dbLongText.LTextID
            If myTextUsage = TextUsage.Attachment Then
                copyAttachment()
            End If
            myHasChanges = False
        End If
    End Sub 'Sub store

    Private Sub copyAttachment()
        If KnowEnv.libCfg.getConfigValueString("CopyAttachmentsTo", "").Trim() = "" Then Return
        ' Once a copy has been made, the filename no longer equals the original, so later stores
        ' do not copy the file again.
        If myFilenameOrig <> myFilename Then Return
        Dim myTargetPath As String = KnowEnv.libCfg.getConfigValueString("CopyAttachmentsTo", "").Trim ' for example: g:\knowledge-attachments
        Dim myFilenameTgt As String
        Dim myDirName As String
        ' For id 20001234 this gives "0020001234", so the copy goes to directory "k002000" as
        ' "k0020001234" plus the original extension; the first six digits group 10000 ids per
        ' directory.
        Dim id As String = Format(myLTextID, "0000000000")

        myDirName = myTargetPath & System.IO.Path.DirectorySeparatorChar & "k" & id.Substring(0, 6)
        myFilenameTgt = "k" & id & System.IO.Path.GetExtension(myFilenameOrig) ' for example: k0020001234.ext
        If Not System.IO.Directory.Exists(myDirName) Then System.IO.Directory.CreateDirectory(myDirName)
        myFilenameTgt = myDirName & System.IO.Path.DirectorySeparatorChar & myFilenameTgt

        KnowEnv.libLogger.logMsg(calratorLib.Logger.logSeverity.info, calratorLib.Logger.logClass.files, "File copying: " & myFilenameOrig & " >>> " & myFilenameTgt)
        ' File.Copy without an overwrite flag throws if the target file already exists.
        System.IO.File.Copy(myFilenameOrig, myFilenameTgt)

        ' The record is written a second time so that it points at the copy while keeping the
        ' original name.
        myFilename = myFilenameTgt
        dbLongText.Contents = myFilename & "|||" & myFilenameOrig
        dbLongText.storeChanges()
    End Sub

    Friend Function hasChanges() As Boolean
        ' Unsaved, edited and deleted texts all count as changed.
        If dbLongText Is Nothing Or myHasChanges Or myIsDeleted Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Only sets a flag: the record is removed on the next store, and from now on the checked
    ''' properties throw.
    ''' </summary>
    Public Sub delete()
        myIsDeleted = True
    End Sub

    Private Sub checkDeleted()
        If myIsDeleted Then Throw New KnowException("#know#txtErrIsAlreadyDeleted", myLTextID)
    End Sub

    Friend Function isDeleted() As Boolean
        Return myIsDeleted
    End Function

    Public Function dump(ByVal _title As String, ByVal _indent As String) As String
        Dim mytext As String = ""
        mytext = _indent & "TextDump" & IIf(_title = "", "", " ") & _title & ": Id:" & myLTextID & "  TType:" & myTextType & "  TUsage:" & myTextUsage & "  TCat:" & myCategory & IIf(myIsDeleted, " DELETED", "") & "  Title:" & myTitle
        If myTextUsage = TextUsage.Internal Then
            ' Continuation lines of the contents get four extra spaces before the whole dump is
            ' indented by _indent.
            mytext &= vbCrLf & "  Contents: " & System.Text.RegularExpressions.Regex.Replace(myContents, "(?m)\n", "$&    ")
        Else
            mytext &= vbCrLf & "  File: " & myFilename & vbCrLf & "  FileOrig: " & myFilenameOrig
        End If
        mytext = System.Text.RegularExpressions.Regex.Replace(mytext, "(?m)\n", "$&" & _indent)
        Return mytext
    End Function


End Class
#End Region
