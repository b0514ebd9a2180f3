' Stand-in for the maker's application framework (see calratorLibController.vb): long texts.

Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Long texts in the LText table, each referring to a row (ltxReferenceID) with some reference
''' info. Texts with an extension ("rtf") hold text; those without hold e.g. a file reference.
''' </summary>
Public Class DbLongTextEngine
    Public Enum searchMode
        byDocID = 1
    End Enum

    Private myDbRow As DbRow

    Friend Sub New(ByVal _dbRow As DbRow)
        myDbRow = _dbRow
    End Sub

    Public Function createLongText(ByVal _title As String, ByVal _contents As String, ByVal _extension As String,
                                   ByVal _referenceID As Long, ByVal _referenceInfo As String) As DbLongText
        Return New DbLongText(myDbRow, 0, _title, _contents, _extension, _referenceID, _referenceInfo)
    End Function

    Public Function createLongText(ByVal _title As String, ByVal _contents As String, ByVal _referenceID As Long,
                                   ByVal _referenceInfo As String) As DbLongText
        Return createLongText(_title, _contents, "", _referenceID, _referenceInfo)
    End Function

    Public Function loadLongText(ByVal _id As Long) As DbLongText
        Dim myTab As DataTable = myDbRow.query("SELECT * FROM LText WHERE ltxLTextID=@p0", _id)
        If myTab.Rows.Count = 0 Then Throw New AppException("##dbErrLTextNotFound", _id)
        Dim myRow As DataRow = myTab.Rows(0)
        Return New DbLongText(myDbRow, _id, CStr(myRow("ltxTitle")), CStr(myRow("ltxContents")), CStr(myRow("ltxExtension")),
                              CLng(myRow("ltxReferenceID")), CStr(myRow("ltxReferenceInfo")))
    End Function

    ''' <summary>The LText rows of a reference, ordered by reference info.</summary>
    Public Function searchLongText(ByVal _mode As searchMode, ByVal _id As Long) As DataTable
        Return myDbRow.query("SELECT * FROM LText WHERE ltxReferenceID=@p0 ORDER BY ltxReferenceInfo", _id)
    End Function
End Class

Public Class DbLongText
    Private myDbRow As DbRow
    Private myID As Long
    Public Title As String
    Public Contents As String
    Public Extension As String
    Private myReferenceID As Long
    Private myReferenceInfo As String

    Friend Sub New(ByVal _dbRow As DbRow, ByVal _id As Long, ByVal _title As String, ByVal _contents As String,
                   ByVal _extension As String, ByVal _referenceID As Long, ByVal _referenceInfo As String)
        myDbRow = _dbRow
        myID = _id
        Title = _title
        Contents = _contents
        Extension = _extension
        myReferenceID = _referenceID
        myReferenceInfo = _referenceInfo
    End Sub

    ''' <summary>0 until first stored.</summary>
    Public ReadOnly Property LTextID() As Long
        Get
            Return myID
        End Get
    End Property

    Public ReadOnly Property ReferenceInfo() As String
        Get
            Return myReferenceInfo
        End Get
    End Property

    Public Function containsText() As Boolean
        Return Extension <> ""
    End Function

    ''' <summary>
    ''' Inserts or updates the row. Its search text is the lower-cased title, plus the plain text of
    ''' the contents when it holds text.
    ''' </summary>
    Public Sub storeChanges()
        Dim mySearch As String = Title
        If containsText() Then mySearch &= " " & plainText(Contents)
        Dim myValues As Object() = {Title, Contents, Extension, myReferenceID, myReferenceInfo, mySearch.ToLower}
        If myID = 0 Then
            myDbRow.execute("INSERT INTO LText (ltxTitle, ltxContents, ltxExtension, ltxReferenceID, ltxReferenceInfo, ltxSearch) " _
                            & "VALUES (@p0, @p1, @p2, @p3, @p4, @p5)", myValues)
            myID = CLng(myDbRow.queryScalar("SELECT last_insert_rowid()"))
        Else
            ReDim Preserve myValues(6)
            myValues(6) = myID
            myDbRow.execute("UPDATE LText SET ltxTitle=@p0, ltxContents=@p1, ltxExtension=@p2, ltxReferenceID=@p3, ltxReferenceInfo=@p4, " _
                            & "ltxSearch=@p5, ltxRev=ltxRev+1 WHERE ltxLTextID=@p6", myValues)
        End If
    End Sub

    Public Sub delete()
        myDbRow.execute("DELETE FROM LText WHERE ltxLTextID=@p0", myID)
    End Sub

    ''' <summary>
    ''' The plain text of an RTF text (one not starting with "{" is taken as it is): control words
    ''' and the groups of font, colour and style tables, pictures and "\*" destinations are dropped,
    ''' \par, \line and \tab become spaces and \'hh becomes its code page 1252 character.
    ''' </summary>
    Friend Shared Function plainText(ByVal _rtf As String) As String
        If _rtf Is Nothing OrElse Not _rtf.TrimStart.StartsWith("{") Then Return _rtf
        Dim myText As New StringBuilder
        Dim mySkip As New Stack(Of Boolean)
        Dim skipping As Boolean = False
        Dim i As Integer = 0
        While i < _rtf.Length
            Dim c As Char = _rtf(i)
            If c = "{"c Then
                mySkip.Push(skipping)
            ElseIf c = "}"c Then
                If mySkip.Count > 0 Then skipping = mySkip.Pop()
            ElseIf c = "\"c And i + 1 < _rtf.Length Then
                Dim myWord As Match = Regex.Match(_rtf.Substring(i + 1), "^([a-z]+)(-?\d+)? ?|^'([0-9a-fA-F]{2})|^.", RegexOptions.Singleline)
                i += myWord.Length
                If myWord.Groups(1).Success Then
                    Select Case myWord.Groups(1).Value
                        Case "par", "line", "tab" : If Not skipping Then myText.Append(" ")
                        Case "fonttbl", "colortbl", "stylesheet", "info", "pict" : skipping = True
                    End Select
                ElseIf myWord.Groups(3).Success Then
                    If Not skipping Then myText.Append(Encoding.GetEncoding(1252).GetString({Convert.ToByte(myWord.Groups(3).Value, 16)}))
                ElseIf myWord.Value = "*" Then
                    skipping = True
                ElseIf Not skipping And "\{}".Contains(myWord.Value) Then
                    myText.Append(myWord.Value)
                End If
            ElseIf Not skipping And c <> vbCr And c <> vbLf Then
                myText.Append(c)
            End If
            i += 1
        End While
        Return myText.ToString
    End Function
End Class
