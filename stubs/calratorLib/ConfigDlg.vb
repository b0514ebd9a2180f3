' Stand-in for the maker's application framework (see calratorLibController.vb), which cannot be
' had: the settings dialogs' helper, which collects edits until they are stored, and the
' "Advanced" dialog, a grid of the helper's keys.

''' <summary>
''' Reads the values of the given keys (comma-separated; names the Config does not know are left
''' out) and collects changes until doStore writes them. _excluded lists "key=value" pairs that
''' are not offered as value choices.
''' </summary>
Public Class ConfigDlgHelper
    Private myCfg As Config
    Friend ReadOnly Keys As New List(Of ConfigKey)
    Private myExcluded As New List(Of String)
    Private myChanges As New Dictionary(Of String, String)

    Public Sub New(ByVal _source As Config.ConfigSource, ByVal _keys As String, ByVal _categories As String, ByVal _excluded As String())
        myCfg = calratorLibEnvironment.myConfig
        For Each myName As String In _keys.Split(","c)
            Dim myKey As ConfigKey = myCfg.getKey(myName.Trim)
            If myKey IsNot Nothing Then Keys.Add(myKey)
        Next
        ' Keys of the categories named first (in that order), then the others as given.
        Dim mySorted As New List(Of ConfigKey)
        For Each myCategory As String In (_categories & ",").Split(","c)
            For Each myKey As ConfigKey In Keys
                If (myKey.Category = myCategory.Trim Or myCategory = "") And Not mySorted.Contains(myKey) Then mySorted.Add(myKey)
            Next
        Next
        Keys.Clear()
        Keys.AddRange(mySorted)
        If _excluded IsNot Nothing Then myExcluded.AddRange(_excluded)
    End Sub

    Private Shared Function changeKey(ByVal _key As String, ByVal _item As String) As String
        Return _key.ToLower & "|" & _item
    End Function

    ''' <summary>The changed value, else the stored one.</summary>
    Public Function getConfigValueString(ByVal _key As String, ByVal _item As String) As String
        If myChanges.ContainsKey(changeKey(_key, _item)) Then Return myChanges(changeKey(_key, _item))
        Return myCfg.getConfigValueString(_key, _item)
    End Function

    Public Function getConfigValueInt(ByVal _key As String, ByVal _item As String) As Integer
        Return Config.toInt(getConfigValueString(_key, _item))
    End Function

    Public Function getConfigValueBool(ByVal _key As String, ByVal _item As String) As Boolean
        Return Config.toBool(getConfigValueString(_key, _item))
    End Function

    Public Function getKeyDescription(ByVal _key As String) As String
        Dim myKey As ConfigKey = myCfg.getKey(_key)
        If myKey Is Nothing Then Return ""
        Return myKey.Description
    End Function

    ''' <summary>The value choices of a key, without the excluded ones.</summary>
    Friend Function valueChoices(ByVal _key As ConfigKey) As List(Of String)
        Dim myChoices As New List(Of String)
        For Each myValue As String In _key.ValueChoices.Replace(" ", "").Split(","c)
            If myValue <> "" And Not myExcluded.Contains(_key.Name & "=" & myValue) Then myChoices.Add(myValue)
        Next
        Return myChoices
    End Function

    ''' <summary>Records a change; a value equal to the stored one drops it.</summary>
    Public Sub doChange(ByVal _key As String, ByVal _item As String, ByVal _value As String)
        If myCfg.getConfigValueString(_key, _item) = _value Then
            myChanges.Remove(changeKey(_key, _item))
        Else
            myChanges(changeKey(_key, _item)) = _value
        End If
    End Sub

    Public ReadOnly Property hasChanges() As Boolean
        Get
            Return myChanges.Count > 0
        End Get
    End Property

    ''' <summary>Stores all changes where their keys live.</summary>
    Public Sub doStore()
        For Each myChange As KeyValuePair(Of String, String) In myChanges
            Dim myParts() As String = myChange.Key.Split("|"c)
            myCfg.setConfigValue(myCfg.getKey(myParts(0)).Name, myParts(1), myChange.Value)
        Next
        myChanges.Clear()
    End Sub
End Class

''' <summary>
''' The "Advanced" settings dialog: one grid row per key and item with its value (a list where the
''' key offers choices) and description. OK hands the changed values to the helper. The stand-in
''' has no read-only view and no source or category columns; its one caller asks for none.
''' </summary>
Public Class ConfigDlgForm
    Inherits Form

    Private myHelper As ConfigDlgHelper
    Friend WithEvents grdKeys As New DataGridView
    Friend WithEvents btnOK As New Button
    Private btnCancel As New Button

    Public Sub New(ByVal _helper As ConfigDlgHelper, ByVal _readOnly As Boolean, ByVal _showSource As Boolean, ByVal _showCategory As Boolean)
        myHelper = _helper
        Text = calratorLibEnvironment.myRes.resGetString("##titleConfigDlg", calratorLibEnvironment.myAppName)
        ClientSize = New Size(720, 420)
        StartPosition = FormStartPosition.CenterParent
        ShowInTaskbar = False
        grdKeys.SetBounds(8, 8, 704, 368)
        grdKeys.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        grdKeys.AllowUserToAddRows = False
        grdKeys.AllowUserToDeleteRows = False
        grdKeys.RowHeadersVisible = False
        grdKeys.Columns.Add("Key", "Key")
        grdKeys.Columns.Add("Item", "Item")
        grdKeys.Columns.Add("Value", "Value")
        grdKeys.Columns.Add("Description", "Description")
        grdKeys.Columns("Value").Width = 180
        grdKeys.Columns("Description").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        For Each myCol As DataGridViewColumn In grdKeys.Columns
            If myCol.Name <> "Value" Then myCol.ReadOnly = True
        Next
        For Each myKey As ConfigKey In myHelper.Keys
            Dim myItems() As String = {""}
            If myKey.HasItems Then myItems = myKey.ItemChoices.Replace(" ", "").Split(","c)
            Dim myChoices As List(Of String) = myHelper.valueChoices(myKey)
            For Each myItem As String In myItems
                Dim myValue As String = myHelper.getConfigValueString(myKey.Name, myItem)
                Dim myRow As Integer = grdKeys.Rows.Add(myKey.Name, myItem, myValue, myKey.Description)
                If myChoices.Count > 0 Then
                    Dim myCell As New DataGridViewComboBoxCell
                    myCell.Items.AddRange(myChoices.ToArray)
                    If Not myChoices.Contains(myValue) Then myCell.Items.Add(myValue)
                    ' Mono's cell indexer inserts without replacing, so the cell is swapped by hand.
                    grdKeys.Rows(myRow).Cells.RemoveAt(2)
                    grdKeys.Rows(myRow).Cells.Insert(2, myCell)
                    myCell.Value = myValue
                End If
            Next
        Next
        btnOK.Text = "OK"
        btnOK.SetBounds(556, 384, 75, 28)
        btnCancel.Text = calratorLibEnvironment.myRes.resGetString("##btnCancel")
        btnCancel.SetBounds(637, 384, 75, 28)
        btnCancel.DialogResult = DialogResult.Cancel
        btnOK.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        btnCancel.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        Controls.AddRange(New Control() {grdKeys, btnOK, btnCancel})
        CancelButton = btnCancel
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        grdKeys.EndEdit()
        For Each myRow As DataGridViewRow In grdKeys.Rows
            Dim myValue As String = myRow.Cells("Value").Value & ""
            Dim myKey As String = CStr(myRow.Cells("Key").Value), myItem As String = CStr(myRow.Cells("Item").Value)
            If myValue <> myHelper.getConfigValueString(myKey, myItem) Then myHelper.doChange(myKey, myItem, myValue)
        Next
        DialogResult = DialogResult.OK
    End Sub
End Class
