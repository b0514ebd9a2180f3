' Stand-in for the maker's application framework (see calratorLibController.vb): strings.

Imports System.IO

''' <summary>
''' Finds strings by code in the "*.Strings.txt" resources that each part ships (lines
''' "code=text", "\n" for a line break) and formats {0} to {4} with the parameters.
''' </summary>
Public Class ResourceMgr
    Private Shared myStrings As New Dictionary(Of String, String)
    Private Shared myReadAssemblies As New List(Of Reflection.Assembly)

    Private Shared Function lookup(ByVal _code As String) As String
        SyncLock myStrings
            If Not myStrings.ContainsKey(_code) Then
                For Each myAsm As Reflection.Assembly In AppDomain.CurrentDomain.GetAssemblies()
                    If Not myReadAssemblies.Contains(myAsm) Then
                        myReadAssemblies.Add(myAsm)
                        If Not myAsm.IsDynamic Then readStrings(myAsm)
                    End If
                Next
            End If
            If myStrings.ContainsKey(_code) Then Return myStrings(_code)
            Return Nothing
        End SyncLock
    End Function

    Private Shared Sub readStrings(ByVal _asm As Reflection.Assembly)
        For Each myName As String In _asm.GetManifestResourceNames()
            If myName.EndsWith(".Strings.txt") Then
                Using myReader As New StreamReader(_asm.GetManifestResourceStream(myName))
                    Dim myLine As String = myReader.ReadLine()
                    While myLine IsNot Nothing
                        Dim myPos As Integer = myLine.IndexOf("="c)
                        If myPos > 0 Then myStrings(myLine.Substring(0, myPos)) = myLine.Substring(myPos + 1).Replace("\n", vbCrLf)
                        myLine = myReader.ReadLine()
                    End While
                End Using
            End If
        Next
    End Sub

    ''' <summary>
    ''' An unknown code gives "???" and the code, or "" when _emptyIfMissing is set. The stand-in
    ''' neither converts to HTML nor logs a missing code.
    ''' </summary>
    Public Function resGetString(ByVal _code As String, Optional ByVal _par1 As String = Nothing, Optional ByVal _par2 As String = Nothing,
                                 Optional ByVal _par3 As String = Nothing, Optional ByVal _par4 As String = Nothing,
                                 Optional ByVal _par5 As String = Nothing, Optional ByVal _html As Boolean = False,
                                 Optional ByVal _emptyIfMissing As Boolean = False, Optional ByVal _logMissing As Boolean = False) As String
        Dim myText As String = lookup(_code)
        If myText Is Nothing Then
            If _emptyIfMissing Then Return ""
            Return "???" & _code
        End If
        Return String.Format(myText, _par1, _par2, _par3, _par4, _par5)
    End Function
End Class
