' Holds one user's role on one document. It maps the DocUserRole enum to display texts and
' one-letter flags through two parallel arrays indexed by the enum's numeric value. Index 0 of
' each array is a placeholder, so the named roles occupy positions 1 to 3. getRoleForFlag reverses
' getRoleFlag by searching the flag array.
Imports calratorLib.calratorBasic

Public Class DocUser

    Private myRole As DocUserRole
    Private myUserID As Long
    Private myDocID As Long
    Private myUserName As String

    ''' <summary>
    ''' The two arrays must stay aligned: a text and its flag sit at the position equal to the enum
    ''' value they describe, e.g. 2 is Approver and "A".
    ''' </summary>
    Friend Shared roleTexts As String() = New String() {"", "Debriefer", "Approver", "Expert"}
    Friend Shared roleFlags As String() = New String() {"", "D", "A", "E"}

    Friend Sub New(ByVal _userID As Long, ByVal _role As DocUserRole, ByVal _docID As Long, ByVal _userName As String)
        myUserID = _userID
        myRole = _role
        myDocID = _docID
        myUserName = _userName
    End Sub

    Public ReadOnly Property Role() As DocUserRole
        Get
            Return myRole
        End Get
    End Property

    Public ReadOnly Property UserID() As Long
        Get
            Return myUserID
        End Get
    End Property

    Public ReadOnly Property UserName() As String
        Get
            Return myUserName
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return UserName & " (" & getRoleText(myRole) & ")"
    End Function

    Public Shared Function getRoleText(ByVal _role As DocUserRole) As String
        Return roleTexts(_role)
    End Function

    Public Shared Function getRoleFlag(ByVal _role As DocUserRole) As String
        Return roleFlags(_role)
    End Function

    ''' <summary>
    ''' Returns the first index whose flag equals the input, so "A" gives role 2. A flag that
    ''' matches nothing throws KnowException carrying that flag.
    ''' </summary>
    Friend Shared Function getRoleForFlag(ByVal _flag As String) As DocUserRole
        Dim n As Integer
        For n = 0 To roleFlags.Length - 1
            If roleFlags(n) = _flag Then Return CType(n, DocUserRole)
        Next

        Throw New KnowException("#know#usrErrWrongRoleFlag", _flag)
    End Function

    ''' <summary>
    ''' With title "x", user 7, role Approver and name "Ann" this gives "DocUserDump x:
    ''' 7/Approver/Ann (Approver)". A blank title adds no space.
    ''' </summary>
    Public Function dump(ByVal _title As String, ByVal _indent As String) As String
        Return _indent & "DocUserDump" & IIf(_title = "", "", " ") & _title & ": " & _
            myUserID & "/" & _
            getRoleText(myRole) & "/" & _
            ToString()
    End Function
End Class
