' Stand-in for the maker's application framework (see calratorLibController.vb), which cannot be
' had: its Windows Forms side (form set-up, message boxes, list items, dumps) and klvLibEnv, the
' name under which the program ("klvLib") reaches the framework's environment.

Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' The framework's environment as the program sees it. engineRes and engineDbRow are the same
''' objects as calratorLibEnvironment.myRes and myDbRow.
''' </summary>
Public Class klvLibEnv
    Private Shared myCurrent As New klvLibEnv
    Private Shared myAppIcon As Icon = Nothing

    ''' <summary>
    ''' The environment; unless _mayBeUnstarted, the framework must have been started.
    ''' </summary>
    Public Shared Function current(ByVal _mayBeUnstarted As Boolean) As klvLibEnv
        If calratorLibEnvironment.myRes Is Nothing And Not _mayBeUnstarted Then Throw New AppException("##errLibNotStarted")
        Return myCurrent
    End Function

    Public ReadOnly Property engineRes() As ResourceMgr
        Get
            Return calratorLibEnvironment.myRes
        End Get
    End Property

    Public ReadOnly Property engineDbRow() As DbRow
        Get
            Return calratorLibEnvironment.myDbRow
        End Get
    End Property

    Public ReadOnly Property appName() As String
        Get
            Return calratorLibEnvironment.myAppName
        End Get
    End Property

    ''' <summary>The application icon: a blank 32x32 placeholder, since the art is missing.</summary>
    Public ReadOnly Property appIcon() As Icon
        Get
            If myAppIcon Is Nothing Then myAppIcon = Icon.FromHandle(New Bitmap(32, 32).GetHicon())
            Return myAppIcon
        End Get
    End Property

    ''' <summary>
    ''' Logs and shows the text of _resCode, then ends the program.
    ''' </summary>
    Public Shared Sub AbortApp(ByVal _resCode As String)
        Dim myText As String = calratorLibEnvironment.myRes.resGetString(_resCode)
        If calratorLibEnvironment.myLogger IsNot Nothing Then
            calratorLibEnvironment.myLogger.logMsg(Logger.logSeverity.info, Logger.logClass.logGui, "AbortApp: " & myText)
        End If
        MsgViewer.viewMsgWinGUI(myText, "", calratorLibEnvironment.myAppName, MsgSeverity.sv_Error)
        Environment.Exit(1)
    End Sub
End Class

Public Enum MsgSeverity
    sv_None = 0
    sv_Error = 3
End Enum

''' <summary>
''' Message boxes: the message, a line break and the detail (the exception's message, when one is
''' given), with the severity's icon.
''' </summary>
Public Class MsgViewer
    Public Shared Sub viewMsgWinGUI(ByVal _msg As String, ByVal _detail As String, ByVal _title As String,
                                    Optional ByVal _severity As MsgSeverity = MsgSeverity.sv_Error)
        Dim myText As String = _msg
        If _detail <> "" Then myText &= vbCrLf & vbCrLf & _detail
        MessageBox.Show(myText, _title, MessageBoxButtons.OK, MsgBox2Level.severityIcon(_severity))
    End Sub

    Public Shared Sub viewMsgWinGUI(ByVal _msg As String, ByVal _ex As Exception, ByVal _title As String,
                                    Optional ByVal _severity As MsgSeverity = MsgSeverity.sv_Error)
        Dim myDetail As String = ""
        If _ex IsNot Nothing Then myDetail = _ex.Message
        viewMsgWinGUI(_msg, myDetail, _title, _severity)
    End Sub
End Class

''' <summary>
''' A question with a main text and a second-level detail, answered with the buttons of _style. The
''' plain stand-in shows a message box: the icon and the help keyword are not shown.
''' </summary>
Public Class MsgBox2Level
    Public Shared Function show(ByVal _msg As String, ByVal _detail As String, ByVal _title As String, ByVal _icon As Icon,
                                ByVal _severity As MsgSeverity, ByVal _owner As IWin32Window, ByVal _ex As Exception,
                                ByVal _style As MsgBoxStyle, ByVal _helpKeyword As String) As DialogResult
        Dim myText As String = _msg
        If _detail <> "" Then myText &= vbCrLf & vbCrLf & _detail
        If _ex IsNot Nothing Then myText &= vbCrLf & vbCrLf & _ex.Message
        ' The low bits of MsgBoxStyle number the buttons as MessageBoxButtons does.
        Return MessageBox.Show(_owner, myText, _title, CType(_style And 7, MessageBoxButtons), severityIcon(_severity))
    End Function

    Friend Shared Function severityIcon(ByVal _severity As MsgSeverity) As MessageBoxIcon
        If _severity = MsgSeverity.sv_Error Then Return MessageBoxIcon.Error
        Return MessageBoxIcon.None
    End Function
End Class

''' <summary>
''' Set-up of forms: the application icon and the size and position the user left them in (kept
''' per form name in the folder of the setting UserDataPath, else the data folder).
''' </summary>
Public Module FormHelperGUI
    Public Enum showVersionInTitleSelection
        none = 0
    End Enum

    ''' <summary>The folder of the setting UserDataPath, else the data folder.</summary>
    Friend Function userDataDirectory() As String
        Dim myDir As String = calratorLibEnvironment.myConfig.getConfigValueString("UserDataPath")
        If myDir = "" Then myDir = calratorLibEnvironment.dataDirectory(calratorLibEnvironment.myAppName)
        Return myDir
    End Function

    Private Function userConfigFile(ByVal _form As Form) As String
        Return Path.Combine(userDataDirectory(), _form.Name & ".form")
    End Function

    ''' <summary>
    ''' Gives the form the application icon (_setAppIcon) and the saved size and position
    ''' (_restoreUserConfig). No help file exists, so the help provider is left as it is, and only
    ''' "none" is known for the version in the title.
    ''' </summary>
    Public Sub FormInit(ByVal _form As Form, ByVal _help As HelpProvider, Optional ByVal _setAppIcon As Boolean = True,
                        Optional ByVal _showVersion As showVersionInTitleSelection = showVersionInTitleSelection.none,
                        Optional ByVal _restoreUserConfig As Boolean = True)
        If _setAppIcon Then _form.Icon = klvLibEnv.current(False).appIcon
        If _restoreUserConfig AndAlso File.Exists(userConfigFile(_form)) Then
            Dim myValues() As String = File.ReadAllText(userConfigFile(_form)).Split(";"c)
            _form.StartPosition = FormStartPosition.Manual
            _form.Bounds = New Rectangle(CInt(myValues(0)), CInt(myValues(1)), CInt(myValues(2)), CInt(myValues(3)))
        End If
    End Sub

    ''' <summary>Saves the form's size and position ("left;top;width;height").</summary>
    Public Sub FormExtractUserConfig(ByVal _form As Form)
        Dim myBounds As Rectangle = IIf(_form.WindowState = FormWindowState.Normal, _form.Bounds, _form.RestoreBounds)
        File.WriteAllText(userConfigFile(_form), myBounds.Left & ";" & myBounds.Top & ";" & myBounds.Width & ";" & myBounds.Height)
    End Sub

    ''' <summary>
    ''' Logs the exception and shows the text of _resCode (with the exception's message as {0}),
    ''' then closes the form.
    ''' </summary>
    Public Sub FormAbort(ByVal _form As Form, ByVal _resCode As String, ByVal _ex As Exception)
        Dim myText As String = calratorLibEnvironment.myRes.resGetString(_resCode, _ex.Message)
        calratorLibEnvironment.myLogger.logMsg(Logger.logSeverity.info, Logger.logClass.logGui, _form.Name & ": " & myText & vbCrLf & _ex.ToString)
        MsgViewer.viewMsgWinGUI(myText, "", calratorLibEnvironment.myAppName)
        _form.Close()
    End Sub
End Module

''' <summary>
''' A list box item: shows its text and carries a number.
''' </summary>
Public Class ListBoxItemNum
    Public ReadOnly Text As String
    Public ReadOnly ID As Long

    Public Sub New(ByVal _text As String, ByVal _id As Long)
        Text = _text
        ID = _id
    End Sub

    Public Overrides Function ToString() As String
        Return Text
    End Function
End Class

Public Class Helper
    ''' <summary>
    ''' The title, then per 16 characters a line with the offset, their codes in hex and the
    ''' printable characters.
    ''' </summary>
    Public Shared Function dumpStringHex(ByVal _title As String, ByVal _text As String) As String
        Dim myDump As New StringBuilder(_title & ":" & vbCrLf)
        If _text Is Nothing Then _text = ""
        For myPos As Integer = 0 To _text.Length - 1 Step 16
            Dim myPart As String = _text.Substring(myPos, Math.Min(16, _text.Length - myPos))
            myDump.Append(myPos.ToString("X6") & "  ")
            For Each c As Char In myPart
                myDump.Append(AscW(c).ToString("X2") & " ")
            Next
            myDump.Append(New String(" "c, (16 - myPart.Length) * 3) & " " & Regex.Replace(myPart, "[\x00-\x1F]", ".") & vbCrLf)
        Next
        Return myDump.ToString
    End Function

    ''' <summary>
    ''' Writes (or, with _append, appends) the text to the file; a relative name is taken in the
    ''' folder of the setting UserDataPath, else the data folder.
    ''' </summary>
    Public Shared Sub writeFileFromString(ByVal _fileName As String, ByVal _text As String, ByVal _append As Boolean)
        If Not Path.IsPathRooted(_fileName) Then
            _fileName = Path.Combine(FormHelperGUI.userDataDirectory(), _fileName)
        End If
        If _append Then File.AppendAllText(_fileName, _text) Else File.WriteAllText(_fileName, _text)
    End Sub
End Class

Public Class FormsHelperHTML
    ''' <summary>
    ''' The plain text of HTML: the fragment of a clipboard "HTML Format" when marked, line breaks
    ''' for br, p, div, li and tr, and no tags, comments, scripts or styles; entities are decoded.
    ''' The stand-in strips all tags, as its one caller asks with "*".
    ''' </summary>
    Public Shared Function stripHtml(ByVal _html As String, ByVal _tags As String) As String
        Dim myText As String = _html
        Dim myFragment As Match = Regex.Match(myText, "<!--StartFragment-->(.*)<!--EndFragment-->", RegexOptions.Singleline)
        If myFragment.Success Then myText = myFragment.Groups(1).Value
        myText = Regex.Replace(myText, "<!--.*?-->|<(script|style)\b.*?</\1>", "", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
        myText = Regex.Replace(myText, "[\r\n]+", " ")
        myText = Regex.Replace(myText, "<(br|/p|/div|/li|/tr)\b[^>]*>", vbCrLf, RegexOptions.IgnoreCase)
        myText = Regex.Replace(myText, "</?[a-z][a-z0-9]*[^>]*>", "", RegexOptions.IgnoreCase)
        Return System.Net.WebUtility.HtmlDecode(myText).Trim
    End Function
End Class
