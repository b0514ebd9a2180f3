' Builds and runs a document search from optional keyword, full-text and status filters, and wraps
' the result table with a message text. Keyword filters join one KeywordUsage alias per ID, so a
' document must carry every listed keyword. Each full-text word adds a LIKE condition on a single
' LText join. The selected table gets short column names and read-only columns before it is
' returned. Because the constructor is private, searchDocs is the only way to obtain an instance.
Imports calratorLib.calratorBasic

Public Class DocSearchResult
    ''' <summary>
    ''' Values 10 to 12 sort descending on the same date columns that 2 to 4 sort ascending; any
    ''' other value sorts by title.
    ''' </summary>
    Public Enum ResultOrder
        [Title] = 1
        [DateCreated] = 2
        [DateChanged] = 3
        [DateReleased] = 4
        [RevertedDateCreated] = 10
        [RevertedDateChanged] = 11
        [RevertedDateReleased] = 12
    End Enum

    Private myMessageText As String = ""
    Public DataTab As DataTable = Nothing

    Private Sub New(ByVal _msg As String, ByVal _dataTab As DataTable)
        myMessageText = _msg
        DataTab = _dataTab
    End Sub

    Public ReadOnly Property MessageText() As String
        Get
            Return myMessageText
        End Get
    End Property

    Public Shared Function searchDocs(ByVal _keywordIDs As Long(), ByVal _fulltext As String, ByVal _loadAbstract As Boolean, ByVal _limit As Integer, ByVal _docStatus As DocStatus, ByVal _orderSeq As ResultOrder) As DocSearchResult
        Dim where As String = ""
        Dim from As String = "Document"
        Dim colNames As String
        Dim n As Integer
        ' Each ID gets its own alias KU0, KU1 and so on. For IDs {5, 9} the filter reads
        ' "KU0.kwuKeywordSer=5 AND KU0.kwuDocumentSer=docDocumentSer AND KU1.kwuKeywordSer=9 AND
        ' ...", so only documents having both keywords match.
        If Not _keywordIDs Is Nothing Then
            For n = 0 To _keywordIDs.Length - 1
                from += ", KeywordUsage as KU" & n
                where &= IIf(where = "", "", " AND ") & "KU" & n & ".kwuKeywordSer=" & _keywordIDs(n) & _
                    " AND KU" & n & ".kwuDocumentSer=docDocumentSer"
            Next
        End If

        If Not _fulltext Is Nothing Then
            ' The input is lowercased and split on runs of commas and spaces, and pieces equal to
            ' "and" or "or" are dropped. "Pump, and valve" therefore yields the terms "pump" and
            ' "valve", and both are required.
            Dim parts As String() = System.Text.RegularExpressions.Regex.Split(_fulltext.Trim.ToLower, "[, ]+")
            Dim joined As Boolean = False
            For Each fulltextPart As String In parts
                If Not (fulltextPart = "" Or fulltextPart = "and" Or fulltextPart = "or") Then
                    ' LText is joined only once, at the first real term. Its join condition is
                    ' written first, so every following LIKE can start with AND. Single quotes in
                    ' a term are doubled to stay inside the SQL literal.
                    If Not joined Then
                        from &= ", LText"
                        where &= IIf(where = "", "", " AND ") & "docDocumentSer=ltxReferenceID"
                        joined = True
                    End If
                    where &= " AND ltxSearch LIKE '%" & fulltextPart.Replace("'", "''") & "%'"
                End If
            Next

        End If

        ' Unknown means no status filter; any other status is compared as the flag string from
        ' Doc.getDocStatusAsFlag.
        If _docStatus <> DocStatus.Unknown Then
            where &= IIf(where = "", "", " AND ") & "docStatus='" & Doc.getDocStatusAsFlag(_docStatus) & "'"
        End If

        Dim order As String = "docTitle"
        If _orderSeq = ResultOrder.DateCreated Then order = "docDateCreated"
        If _orderSeq = ResultOrder.DateChanged Then order = "docDateChanged"
        If _orderSeq = ResultOrder.DateReleased Then order = "docDateReleased"
        If _orderSeq = ResultOrder.RevertedDateCreated Then order = "docDateCreated DESC"
        If _orderSeq = ResultOrder.RevertedDateChanged Then order = "docDateChanged DESC"
        If _orderSeq = ResultOrder.RevertedDateReleased Then order = "docDateReleased DESC"

        colNames = "docDocumentSer, docTitle, docStatus, docDateCreated, docDateChanged, docDateReleased"

        Dim dataTab As DataTable = KnowEnv.libDbRow.rowSelect(from, where, colNames, order, "DocLister", False, True)
        dataTab.TableName = "DocList"

        ' The table is renamed to DocList and its columns are renamed, so callers see DocID,
        ' Title, Status and the three date names rather than database column names.
        dataTab.Columns("docDocumentSer").ColumnName = "DocID"
        dataTab.Columns("docTitle").ColumnName = "Title"
        dataTab.Columns("docStatus").ColumnName = "Status"
        dataTab.Columns("docDateCreated").ColumnName = "DateCreated"
        dataTab.Columns("docDateChanged").ColumnName = "DateChanged"
        dataTab.Columns("docDateReleased").ColumnName = "DateReleased"

        Dim col As DataColumn
        ' Every column is made read-only, so result cells cannot be edited through the returned
        ' table.
        For Each col In dataTab.Columns
            col.ReadOnly = True
        Next

        Return New DocSearchResult("", dataTab)

    End Function
End Class
