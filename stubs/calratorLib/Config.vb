' Stand-in for the maker's application framework (see calratorLibController.vb): settings.

Imports System.IO

''' <summary>
''' Values of csSqlTable keys live in the Settings table; the framework's own keys live in the
''' local settings file (lines "key=value"); csLicence keys always hold their defaults, since no
''' licence is granted.
''' </summary>
Public Class Config

    Public Enum ConfigValueType
        CvString = 1
        CvInteger = 2
        CvBoolean = 3
    End Enum

    Public Enum ConfigCheckType
        CcNoCheck = 0
        CcInteger = 1
        CcFileOrDirectory = 2
    End Enum

    Public Enum ConfigSource
        csSqlTable = 1
        csLicence = 2
        csStartupArguments = 3
        csLocalFile = 4
        csrc_userSpezial = 5
    End Enum

    Private myKeys As New Dictionary(Of String, ConfigKey)(StringComparer.OrdinalIgnoreCase)
    Private myLocalFile As String
    Private myLocalValues As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Friend myDbRow As DbRow = Nothing

    Friend Sub New(ByVal _appKeys As ArrayList, ByVal _localFile As String)
        For Each myName As String In New String() {"dbType", "dbPath", "dbName", "dbPassword", "dbServer", "dbUser", "identifyUser",
                                                   "userLoginShowLast", "UserDataPath", "dbUserDefault", "AbortHistoryDo", "AbortHistorySize"}
            Dim myType As ConfigValueType = ConfigValueType.CvString
            Dim myDefault As String = ""
            Dim myChoices As String = ""
            If myName = "dbType" Then myDefault = "SQLite" : myChoices = "SQLite, MsSql"
            If myName = "userLoginShowLast" Or myName = "AbortHistoryDo" Then myType = ConfigValueType.CvBoolean : myDefault = "false"
            If myName = "AbortHistorySize" Then myType = ConfigValueType.CvInteger : myDefault = "10"
            addKey(New ConfigKey(myName, False, False, myType, ConfigCheckType.CcNoCheck, ConfigSource.csLocalFile, myDefault,
                                 "Framework setting '" & myName & "', kept in " & _localFile, "", "Framework", myChoices, ""))
        Next
        For Each myKey As ConfigKey In _appKeys
            addKey(myKey)
        Next

        myLocalFile = _localFile
        If File.Exists(myLocalFile) Then
            For Each myLine As String In File.ReadAllLines(myLocalFile)
                Dim myPos As Integer = myLine.IndexOf("="c)
                If myPos > 0 Then myLocalValues(myLine.Substring(0, myPos).Trim) = myLine.Substring(myPos + 1).Trim
            Next
        End If
    End Sub

    Private Sub addKey(ByVal _key As ConfigKey)
        myKeys(_key.Name) = _key
    End Sub

    ''' <summary>The key of that name, or Nothing.</summary>
    Public Function getKey(ByVal _key As String) As ConfigKey
        If Not myKeys.ContainsKey(_key) Then Return Nothing
        Return myKeys(_key)
    End Function

    Private Function needKey(ByVal _key As String) As ConfigKey
        Dim myKey As ConfigKey = getKey(_key)
        If myKey Is Nothing Then Throw New AppException("##cfgErrUnknownKey", _key)
        Return myKey
    End Function

    Public Function getConfigValueString(ByVal _key As String, Optional ByVal _item As String = "") As String
        Dim myKey As ConfigKey = needKey(_key)
        Select Case myKey.Source
            Case ConfigSource.csSqlTable
                Dim myValue As Object = myDbRow.queryScalar("SELECT setValue FROM Settings WHERE setKey=@p0 AND setItem=@p1", myKey.Name, _item)
                If myValue IsNot Nothing AndAlso Not IsDBNull(myValue) Then Return CStr(myValue)
            Case ConfigSource.csLocalFile
                If myLocalValues.ContainsKey(myKey.Name) Then Return myLocalValues(myKey.Name)
        End Select
        Return myKey.DefaultValue
    End Function

    Public Function getConfigValueInt(ByVal _key As String, Optional ByVal _item As String = "") As Integer
        Return toInt(getConfigValueString(_key, _item))
    End Function

    Public Function getConfigValueBool(ByVal _key As String, Optional ByVal _item As String = "") As Boolean
        Return toBool(getConfigValueString(_key, _item))
    End Function

    ''' <summary>A stored value as number; "" counts as 0.</summary>
    Friend Shared Function toInt(ByVal _value As String) As Integer
        Return CInt(Val(_value))
    End Function

    ''' <summary>A stored value as boolean ("true", "1", ...); "" counts as False.</summary>
    Friend Shared Function toBool(ByVal _value As String) As Boolean
        Return _value.Trim <> "" AndAlso CBool(_value.Trim)
    End Function

    ''' <summary>The stored values of a key, one per item.</summary>
    Public Function getConfigValueGroup(ByVal _key As String) As ArrayList
        Dim myList As New ArrayList
        Dim myKey As ConfigKey = needKey(_key)
        If myKey.Source <> ConfigSource.csSqlTable Then Return myList
        For Each myRow As DataRow In myDbRow.query("SELECT setKey, setItem, setValue FROM Settings WHERE setKey=@p0 ORDER BY setItem", myKey.Name).Rows
            myList.Add(New ConfigValue(CStr(myRow("setKey")), CStr(myRow("setItem")), CStr(myRow("setValue"))))
        Next
        Return myList
    End Function

    ''' <summary>
    ''' Stores a value where its key lives. Licence and startup keys cannot be set.
    ''' </summary>
    Public Sub setConfigValue(ByVal _key As String, ByVal _item As String, ByVal _value As String)
        Dim myKey As ConfigKey = needKey(_key)
        Select Case myKey.Source
            Case ConfigSource.csSqlTable
                myDbRow.execute("DELETE FROM Settings WHERE setKey=@p0 AND setItem=@p1", myKey.Name, _item)
                myDbRow.execute("INSERT INTO Settings (setKey, setItem, setValue) VALUES (@p0, @p1, @p2)", myKey.Name, _item, _value)
            Case ConfigSource.csLocalFile
                myLocalValues(myKey.Name) = _value
                Dim myLines As New List(Of String)
                For Each myPair As KeyValuePair(Of String, String) In myLocalValues
                    myLines.Add(myPair.Key & "=" & myPair.Value)
                Next
                File.WriteAllLines(myLocalFile, myLines)
            Case Else
                Throw New AppException("##cfgErrReadOnlyKey", _key)
        End Select
    End Sub

End Class

''' <summary>
''' Describes one setting: name, whether it has items (e.g. "000" to "009"), where it lives, its
''' default, description, category and the offered values and items (the stand-in checks no types).
''' </summary>
Public Class ConfigKey
    Public ReadOnly Name As String
    Public ReadOnly HasItems As Boolean
    Public ReadOnly Source As Config.ConfigSource
    Public ReadOnly DefaultValue As String
    Public ReadOnly Description As String
    Public ReadOnly Category As String
    Public ReadOnly ValueChoices As String
    Public ReadOnly ItemChoices As String

    Public Sub New(ByVal _name As String, ByVal _hasItems As Boolean, ByVal _hidden As Boolean, ByVal _valueType As Config.ConfigValueType,
                   ByVal _checkType As Config.ConfigCheckType, ByVal _source As Config.ConfigSource, ByVal _default As String,
                   ByVal _description As String, ByVal _helpKeyword As String, ByVal _category As String,
                   ByVal _valueChoices As String, ByVal _itemChoices As String)
        Name = _name
        HasItems = _hasItems
        Source = _source
        DefaultValue = _default
        Description = _description
        Category = _category
        ValueChoices = _valueChoices
        ItemChoices = _itemChoices
    End Sub
End Class

''' <summary>
''' One stored value of a key and item.
''' </summary>
Public Class ConfigValue
    Public ReadOnly ConfigKey As String
    Public ReadOnly ConfigItem As String
    Private myValue As String

    Friend Sub New(ByVal _key As String, ByVal _item As String, ByVal _value As String)
        ConfigKey = _key
        ConfigItem = _item
        myValue = _value
    End Sub

    Public Function getValueString() As String
        Return myValue
    End Function
End Class
