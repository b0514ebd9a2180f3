' Stand-in for the maker's application framework (see calratorLibController.vb): users and the
' sign-in, a plain stand-in that picks a user of the Users table.

''' <summary>
''' A row of the Users table.
''' </summary>
Public Class DbUser
    Private myRow As DataRow

    Public Sub New(ByVal _id As Long, ByVal _name As String, ByVal _password As String)
        Dim myTab As DataTable = calratorLibEnvironment.myDbRow.query("SELECT * FROM Users WHERE usrUserSer=@p0", _id)
        If myTab.Rows.Count = 0 Then Throw New AppException("##usrErrNotFound", _id)
        myRow = myTab.Rows(0)
    End Sub

    Public ReadOnly Property UserID() As Long
        Get
            Return CLng(myRow("usrUserSer"))
        End Get
    End Property

    Public Function AttributeBool(ByVal _name As String) As Boolean
        Return CBool(myRow(_name))
    End Function

    Public Function AttributeString(ByVal _name As String) As String
        If IsDBNull(myRow(_name)) Then Return ""
        Return CStr(myRow(_name))
    End Function
End Class

Public Class UserLogin

    ''' <summary>
    ''' The user named by the setting dbUserDefault, else the one picked in a small dialog. An
    ''' unknown name or Cancel throws.
    ''' </summary>
    Public Shared Function Login(ByVal _mainForm As Form) As DbUser
        Dim myRes As ResourceMgr = calratorLibEnvironment.myRes
        Dim myUsers As DataTable = calratorLibEnvironment.myDbRow.query("SELECT usrUserSer, usrName FROM Users ORDER BY usrName")
        Dim myName As String = calratorLibEnvironment.myConfig.getConfigValueString("dbUserDefault")
        If myName = "" Then
            Using myDlg As New Form, myList As New ListBox, myOK As New Button, myCancel As New Button
                myDlg.Text = myRes.resGetString("##titleLogin", calratorLibEnvironment.myAppName)
                myDlg.FormBorderStyle = FormBorderStyle.FixedDialog
                myDlg.StartPosition = FormStartPosition.CenterScreen
                myDlg.ClientSize = New Size(260, 230)
                myList.SetBounds(10, 10, 240, 170)
                For Each myRow As DataRow In myUsers.Rows
                    myList.Items.Add(myRow("usrName"))
                Next
                If myList.Items.Count > 0 Then myList.SelectedIndex = 0
                myOK.Text = "OK"
                myOK.DialogResult = DialogResult.OK
                myOK.SetBounds(90, 190, 75, 28)
                myCancel.Text = myRes.resGetString("##btnCancel")
                myCancel.DialogResult = DialogResult.Cancel
                myCancel.SetBounds(175, 190, 75, 28)
                myDlg.Controls.AddRange(New Control() {myList, myOK, myCancel})
                myDlg.AcceptButton = myOK
                myDlg.CancelButton = myCancel
                If myDlg.ShowDialog() <> DialogResult.OK Or myList.SelectedItem Is Nothing Then
                    Throw New AppException("##errLoginCancelled")
                End If
                myName = CStr(myList.SelectedItem)
            End Using
        End If
        For Each myRow As DataRow In myUsers.Rows
            If CStr(myRow("usrName")) = myName Then Return New DbUser(CLng(myRow("usrUserSer")), myName, "")
        Next
        Throw New AppException("##usrErrUnknownUser", myName)
    End Function

End Class
