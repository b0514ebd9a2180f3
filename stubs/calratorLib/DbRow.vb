' Stand-in for the maker's application framework (see calratorLibController.vb): tables and rows.

Imports System.Collections.Specialized
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

''' <summary>
''' A table: name, key fields and its fields as "codes:name" (n number, s string, d date,
''' b boolean; A auto-numbered key, K key, R revision).
''' </summary>
Public Class DbMetaTable
    Public ReadOnly Name As String
    Public ReadOnly KeyFields As String
    ''' <summary>Field name to its codes, e.g. "docRev" to "nR".</summary>
    Friend ReadOnly Fields As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Public Sub New(ByVal _name As String, ByVal _keyFields As String, ByVal _isView As Boolean, ByVal _fields As String)
        Name = _name
        KeyFields = _keyFields
        For Each myField As String In _fields.Split(","c)
            Dim myParts() As String = myField.Trim.Split(":"c)
            Fields(myParts(1).Trim) = myParts(0).Trim
        Next
    End Sub

    Friend Function fieldWithCode(ByVal _code As String) As String
        For Each myField As KeyValuePair(Of String, String) In Fields
            If myField.Value.Contains(_code) Then Return myField.Key
        Next
        Return Nothing
    End Function

    Friend Function createSql() As String
        Dim myCols As New List(Of String)
        For Each myField As KeyValuePair(Of String, String) In Fields
            Dim myCol As String = myField.Key
            Select Case myField.Value.Substring(0, 1)
                Case "n" : myCol &= " INTEGER"
                Case "d" : myCol &= " DATETIME"
                Case "b" : myCol &= " BOOLEAN NOT NULL DEFAULT 0"
                Case Else : myCol &= " TEXT"
            End Select
            If myField.Value.Contains("A") Then myCol &= " PRIMARY KEY AUTOINCREMENT"
            If myField.Value.Contains("K") Then myCol &= " PRIMARY KEY"
            If myField.Value.Contains("R") Then myCol &= " NOT NULL DEFAULT 1"
            myCols.Add(myCol)
        Next
        If fieldWithCode("A") Is Nothing And fieldWithCode("K") Is Nothing Then myCols.Add("PRIMARY KEY (" & KeyFields & ")")
        Return "CREATE TABLE IF NOT EXISTS " & Name & " (" & String.Join(", ", myCols) & ")"
    End Function
End Class

''' <summary>
''' A join of two tables on a condition such as "usrUserSer=uinUserSer".
''' </summary>
Public Class DbMetaJoin
    Public ReadOnly Table1 As String
    Public ReadOnly Table2 As String
    Public ReadOnly Condition As String

    Public Sub New(ByVal _table1 As String, ByVal _table2 As String, ByVal _condition As String, ByVal _outer As Boolean)
        Table1 = _table1
        Table2 = _table2
        Condition = _condition
    End Sub
End Class

''' <summary>
''' Reads and writes rows of the SQLite database. Where, order and from lists handed in are used as
''' written; values that this class writes itself go in as parameters.
''' </summary>
Public Class DbRow
    Private myConn As SqliteConnection
    Private myTables As New Dictionary(Of String, DbMetaTable)(StringComparer.OrdinalIgnoreCase)
    Private myJoins As New List(Of DbMetaJoin)
    Private myEmptyDbHasBeenInitialized As Boolean = False

    Friend Sub New(ByVal _dbFile As String, ByVal _metaData As ArrayList, ByVal _userMeta As SortedList)
        Dim myUserFields As New List(Of String)
        myUserFields.Add("s:usrName")
        For Each myField As String In _userMeta.Values
            myUserFields.Add(myField)
        Next
        Dim myAll As New ArrayList(_metaData)
        myAll.Add(New DbMetaTable("Users", "usrUserSer", False, String.Join(", ", myUserFields)))
        myAll.Add(New DbMetaTable("LText", "ltxLTextID", False, "nA:ltxLTextID, nR:ltxRev, s:ltxTitle, s:ltxContents, s:ltxExtension, " _
                                  & "n:ltxReferenceID, s:ltxReferenceInfo, s:ltxSearch"))
        myAll.Add(New DbMetaTable("Settings", "setKey, setItem", False, "s:setKey, s:setItem, s:setValue"))
        myAll.Add(New DbMetaTable("Log", "logSer", False, "nA:logSer, d:logStamp, s:logSeverity, s:logClass, s:logText"))
        For Each myMeta As Object In myAll
            If TypeOf myMeta Is DbMetaTable Then myTables(myMeta.Name) = myMeta
            If TypeOf myMeta Is DbMetaJoin Then myJoins.Add(myMeta)
        Next

        myConn = New SqliteConnection("Data Source=" & _dbFile & ";Version=3;")
        myConn.Open()
        myEmptyDbHasBeenInitialized = CLng(queryScalar("SELECT count(*) FROM sqlite_master WHERE type='table' AND name='Users'")) = 0
        For Each myTable As DbMetaTable In myTables.Values
            execute(myTable.createSql())
        Next
    End Sub

    ''' <summary>True when this start has just created the tables of an empty database.</summary>
    Public ReadOnly Property EmptyDbHasBeenInitialized() As Boolean
        Get
            Return myEmptyDbHasBeenInitialized
        End Get
    End Property

#Region " SQL with parameters @p0, @p1, ..."

    Private Function command(ByVal _sql As String, ByVal _values() As Object) As SqliteCommand
        Dim myCmd As New SqliteCommand(_sql, myConn)
        For i As Integer = 0 To _values.Length - 1
            myCmd.Parameters.AddWithValue("@p" & i, IIf(_values(i) Is Nothing, DBNull.Value, _values(i)))
        Next
        Return myCmd
    End Function

    Friend Function query(ByVal _sql As String, ByVal ParamArray _values() As Object) As DataTable
        Dim myTab As New DataTable
        Using myAdapter As New SqliteDataAdapter(command(_sql, _values))
            myAdapter.Fill(myTab)
        End Using
        Return myTab
    End Function

    Friend Function queryScalar(ByVal _sql As String, ByVal ParamArray _values() As Object) As Object
        Using myCmd As SqliteCommand = command(_sql, _values)
            Return myCmd.ExecuteScalar()
        End Using
    End Function

    Friend Function execute(ByVal _sql As String, ByVal ParamArray _values() As Object) As Integer
        Using myCmd As SqliteCommand = command(_sql, _values)
            Return myCmd.ExecuteNonQuery()
        End Using
    End Function

#End Region

    Private Function table(ByVal _table As String) As DbMetaTable
        If Not myTables.ContainsKey(_table) Then Throw New AppException("##dbErrUnknownTable", _table)
        Return myTables(_table)
    End Function

    ''' <summary>
    ''' Pairs of field name and value; each name must be a field of the table.
    ''' </summary>
    Public Function buildNameValueListFromPairs(ByVal _table As String, ByVal ParamArray _pairs() As Object) As ListDictionary
        Dim myMeta As DbMetaTable = table(_table)
        Dim myList As New ListDictionary
        For i As Integer = 0 To _pairs.Length - 2 Step 2
            If Not myMeta.Fields.ContainsKey(CStr(_pairs(i))) Then Throw New AppException("##dbErrUnknownField", CStr(_pairs(i)), _table)
            myList(CStr(_pairs(i))) = _pairs(i + 1)
        Next
        Return myList
    End Function

    ''' <summary>
    ''' The value as the field's type stores it: booleans 1/0, Nothing or "" as NULL for numbers
    ''' and dates.
    ''' </summary>
    Private Function dbValue(ByVal _meta As DbMetaTable, ByVal _field As String, ByVal _value As Object) As Object
        If _value Is Nothing OrElse IsDBNull(_value) Then Return Nothing
        Select Case _meta.Fields(_field).Substring(0, 1)
            Case "b" : Return IIf(CBool(_value), 1L, 0L)
            Case "n" : If CStr(_value) = "" Then Return Nothing Else Return CLng(_value)
            Case "d" : If CStr(_value) = "" Then Return Nothing Else Return CDate(_value)
            Case Else : Return CStr(_value)
        End Select
    End Function

    ''' <summary>Inserts a row; returns its new key (the rowid).</summary>
    Public Function rowInsert(ByVal _table As String, ByVal _values As ListDictionary) As Long
        Dim myMeta As DbMetaTable = table(_table)
        Dim myNames As New List(Of String)
        Dim myParams As New List(Of String)
        Dim myValues As New List(Of Object)
        For Each myName As String In _values.Keys
            myNames.Add(myName)
            myParams.Add("@p" & myValues.Count)
            myValues.Add(dbValue(myMeta, myName, _values(myName)))
        Next
        execute("INSERT INTO " & myMeta.Name & " (" & String.Join(", ", myNames) & ") VALUES (" & String.Join(", ", myParams) & ")",
                myValues.ToArray)
        Return CLng(queryScalar("SELECT last_insert_rowid()"))
    End Function

    ''' <summary>
    ''' Updates the row of that key if it still has revision _rev; returns the new revision. A row
    ''' that has moved on or is gone throws DbExceptionRowChanged.
    ''' </summary>
    Public Function rowUpdate(ByVal _table As String, ByVal _id As String, ByVal _rev As Long, ByVal _values As ListDictionary) As Long
        Dim myMeta As DbMetaTable = table(_table)
        Dim myRevField As String = myMeta.fieldWithCode("R")
        Dim mySets As New List(Of String)
        Dim myValues As New List(Of Object)
        For Each myName As String In _values.Keys
            mySets.Add(myName & "=@p" & myValues.Count)
            myValues.Add(dbValue(myMeta, myName, _values(myName)))
        Next
        mySets.Add(myRevField & "=" & myRevField & "+1")
        myValues.Add(CLng(_id))
        myValues.Add(_rev)
        If execute("UPDATE " & myMeta.Name & " SET " & String.Join(", ", mySets) & " WHERE " & myMeta.KeyFields & "=@p" & (myValues.Count - 2) _
                   & " AND " & myRevField & "=@p" & (myValues.Count - 1), myValues.ToArray) = 0 Then
            Throw New DbExceptionRowChanged(_table, _id)
        End If
        Return _rev + 1
    End Function

    ''' <summary>Deletes the row of that key if it still has revision _rev.</summary>
    Public Sub rowDelete(ByVal _table As String, ByVal _id As Long, ByVal _rev As Long)
        Dim myMeta As DbMetaTable = table(_table)
        If execute("DELETE FROM " & myMeta.Name & " WHERE " & myMeta.KeyFields & "=@p0 AND " & myMeta.fieldWithCode("R") & "=@p1", _id, _rev) = 0 Then
            Throw New DbExceptionRowChanged(_table, _id)
        End If
    End Sub

    ''' <summary>Deletes all rows matching the given where clause.</summary>
    Public Sub setDelete(ByVal _table As String, ByVal _where As String)
        execute("DELETE FROM " & table(_table).Name & " WHERE " & _where)
    End Sub

    Public Function scalarSelect(ByVal _table As String, ByVal _where As String, ByVal _expression As String, Optional ByVal _debugName As String = "") As Object
        Return queryScalar("SELECT " & _expression & " FROM " & _table & IIf(_where = "", "", " WHERE " & _where))
    End Function

    Public Function scalarSelectNum(ByVal _table As String, ByVal _where As String, ByVal _expression As String) As Long
        Dim myValue As Object = scalarSelect(_table, _where, _expression)
        If myValue Is Nothing OrElse IsDBNull(myValue) Then Return 0
        Return CLng(myValue)
    End Function

    ''' <summary>
    ''' SELECT of the columns (all for "") from the from list. With _joins, the tables of the
    ''' registered joins whose fields the columns, where or order name are added with their
    ''' condition.
    ''' </summary>
    Public Function rowSelect(ByVal _from As String, ByVal _where As String, ByVal _columns As String, ByVal _order As String,
                              ByVal _debugName As String, ByVal _joins As Boolean, Optional ByVal _distinct As Boolean = False) As DataTable
        If _joins Then
            Dim myNamed As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each myMatch As Match In Regex.Matches(_columns & " " & _where & " " & _order, "\w+")
                myNamed.Add(myMatch.Value)
            Next
            Dim myTablesIn As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each myPart As String In _from.Split(","c)
                myTablesIn.Add(myPart.Trim.Split(" "c)(0))
            Next
            Dim myAdded As Boolean = True
            While myAdded
                myAdded = False
                For Each myJoin As DbMetaJoin In myJoins
                    For Each myPair() As String In {New String() {myJoin.Table1, myJoin.Table2}, New String() {myJoin.Table2, myJoin.Table1}}
                        If myTablesIn.Contains(myPair(1)) And Not myTablesIn.Contains(myPair(0)) _
                           AndAlso myNamed.Overlaps(table(myPair(0)).Fields.Keys) Then
                            myTablesIn.Add(myPair(0))
                            _from &= ", " & myPair(0)
                            _where = IIf(_where = "", "", "(" & _where & ") AND ") & myJoin.Condition
                            myAdded = True
                        End If
                    Next
                Next
            End While
        End If
        Return query("SELECT " & IIf(_distinct, "DISTINCT ", "") & IIf(_columns = "", "*", _columns) & " FROM " & _from _
                     & IIf(_where = "", "", " WHERE " & _where) & IIf(_order = "", "", " ORDER BY " & _order))
    End Function

End Class
