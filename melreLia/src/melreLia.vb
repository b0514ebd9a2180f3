' Wraps a RichTextBox in an editing control with a toolbar and Ctrl-key shortcuts for bold,
' italic, underline, font, bullets and indenting. The constructor builds the designer controls and
' then sets the bullet indent. On load, toolbar icons are swapped for language-specific ones
' according to the UI culture. Both the toolbar and the keyboard shortcuts call the same private
' formatting methods, which act on the current selection. A read-only box disables the toolbar and
' ignores the shortcuts. Clicked links open only if they parse to one of a short list of URI
' schemes.
Imports System.Text.RegularExpressions

Public Class melreLia

#Region "Membervariable"
    ''' <summary>
    ''' Pixel step used for the bullet indent and for each indent or undent.
    ''' </summary>
    Dim myIndentSize As Int32 = 10
#End Region

#Region "Membervariable, only in DE-Version needed"
    'Wenn weitere Sprachen dazu kommen "_XX" im Array hinzufügen
    Dim myIconsInImagelist() As String = { _
                                           "btnBold", _
                                           "btnBullet", _
                                           "btnFont", _
                                           "btnIndent", _
                                           "btnItalic", _
                                           "btnUndent", _
                                           "btnUnderline", _
                                           "btnBold_DE", _
                                           "btnItalic_DE" _
                                           }
#End Region

    ' Init
    Public Sub New()
        MyBase.New()
        ' InitializeComponent must run first, because myInit uses rtbBox, which it creates.
        Call InitializeComponent()

        Call myInit()
    End Sub

    Private Sub myInit()
        rtbBox.BulletIndent = myIndentSize
    End Sub

    Private Sub melreLia_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call switchIconsLanguage()
    End Sub

    Private Sub switchIconsLanguage()
        ' Maps each lower-cased icon name to its position in myIconsInImagelist, and that position
        ' becomes the ImageIndex. The array must therefore follow image list order, and a
        ' duplicate name makes Hashtable.Add throw.
        Dim myImageListSearcher As New Hashtable
        Dim i As Integer
        For i = 0 To myIconsInImagelist.Length - 1
            myImageListSearcher.Add(myIconsInImagelist(i).Trim.ToLower, i)
        Next

        Dim myCurLanguage As String = Threading.Thread.CurrentThread.CurrentUICulture.Name
        ' Keeps only the language part of the culture name, e.g. "de-DE" becomes "de".
        myCurLanguage = Regex.Replace(myCurLanguage, "-.*$", "").ToLower

        Dim myButton As ToolBarButton
        For Each myButton In Me.ctlToolBar.Buttons
            Dim myButtonTag As String
            myButtonTag = CStr(myButton.Tag).ToLower

            ' check for right iconfile
            Dim myDesiredImageName As String
            ' For tag "btnBold" under "de" this looks up "btnbold_de" and finds index 7. Under
            ' "en" there is no "btnbold_en", so the button keeps its designer image.
            myDesiredImageName = myButtonTag & "_" & myCurLanguage
            If myImageListSearcher.ContainsKey(myDesiredImageName) Then
                myButton.ImageIndex = CInt(myImageListSearcher(myDesiredImageName))
            End If
        Next

    End Sub

#Region "properties"

    Public Property Rtf() As String
        Get
            Return rtbBox.Rtf
        End Get
        Set(ByVal Value As String)
            ' Text that starts with "{\rtf" after optional spaces is loaded as RTF; anything else is
            ' loaded as plain text.
            If Regex.IsMatch(Value, "^ *\{\\rtf") Then
                rtbBox.Rtf = Value
            Else
                rtbBox.Text = Value
            End If
        End Set
    End Property

    Public Overrides Property Text() As String
        Get
            Return rtbBox.Text
        End Get
        Set(ByVal Value As String)
            rtbBox.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' When read-only, the toolbar is disabled as well, so no button can change formatting.
    ''' </summary>
    Property ReadOnlyy() As Boolean
        Get
            Return rtbBox.ReadOnly
        End Get
        Set(ByVal Value As Boolean)
            rtbBox.ReadOnly = Value
            If Value = True Then
                Me.ctlToolBar.Enabled = False
            Else
                Me.ctlToolBar.Enabled = True
            End If
        End Set
    End Property
#End Region

#Region "Private Actions"

#Region "MenuBar Actions"
    Private Sub ctlToolBar_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ctlToolBar.ButtonClick
        ' Tags are compared exactly and case-sensitively, and a button with any other tag does
        ' nothing.
        If CStr(e.Button.Tag) = "btnBullet" Then
            toggleBulletList()
        ElseIf CStr(e.Button.Tag) = "btnBold" Then
            toggleBold()
        ElseIf CStr(e.Button.Tag) = "btnItalic" Then
            toggleItalic()
        ElseIf CStr(e.Button.Tag) = "btnUnderline" Then
            toggleUnderline()
        ElseIf CStr(e.Button.Tag) = "btnFont" Then
            changeFont()
        ElseIf CStr(e.Button.Tag) = "btnIndent" Then
            textIndent()
        ElseIf CStr(e.Button.Tag) = "btnUndent" Then
            textUndent()

        End If
    End Sub

    Private Sub changeFont()
        ' Starts the dialog from the selection's current font, and the selection changes only if
        ' the user confirms with OK.
        Me.dlgFontDialog.Font = Me.rtbBox.SelectionFont
        If Me.dlgFontDialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            Me.rtbBox.SelectionFont = Me.dlgFontDialog.Font
        End If
    End Sub

    Private Sub toggleBold()
        ' SelectionFont is Nothing when the selection mixes fonts, and then nothing is changed.
        If Not rtbBox.SelectionFont Is Nothing Then
            Dim myCurrentStyle As System.Drawing.FontStyle = rtbBox.SelectionFont.Style
            ' Xor flips only the bold bit, so other styles are kept, e.g. Bold Or Italic Xor Bold
            ' gives Italic.
            rtbBox.SelectionFont = New Font(rtbBox.SelectionFont, myCurrentStyle Xor FontStyle.Bold)
        End If
    End Sub

    Private Sub toggleItalic()
        If Not rtbBox.SelectionFont Is Nothing Then
            Dim myCurrentStyle As System.Drawing.FontStyle = rtbBox.SelectionFont.Style
            rtbBox.SelectionFont = New Font(rtbBox.SelectionFont, myCurrentStyle Xor FontStyle.Italic)
        End If
    End Sub

    Private Sub toggleUnderline()
        If Not rtbBox.SelectionFont Is Nothing Then
            Dim myCurrentStyle As System.Drawing.FontStyle = rtbBox.SelectionFont.Style
            rtbBox.SelectionFont = New Font(rtbBox.SelectionFont, myCurrentStyle Xor FontStyle.Underline)
        End If
    End Sub

    Private Sub toggleBulletList()
        If rtbBox.SelectionBullet = True Then
            rtbBox.SelectionBullet = False
        Else
            rtbBox.SelectionBullet = True
        End If
    End Sub

    Private Sub textIndent()
        rtbBox.SelectionIndent += myIndentSize
    End Sub

    Private Sub textUndent()
        ' Undent never goes below zero, e.g. an indent of 5 would give -5 and is stored as 0.
        Dim myNextIndent As Integer = rtbBox.SelectionIndent - myIndentSize
        If myNextIndent < 0 Then myNextIndent = 0
        rtbBox.SelectionIndent = myNextIndent
    End Sub

#End Region

    Private Sub rtbBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles rtbBox.KeyPress
        ' With Ctrl held, a letter key arrives as its place in the alphabet, e.g. Ctrl+B as 2.
        ' Setting Handled keeps the control character out of the text. A read-only box changes no
        ' formatting.
        If rtbBox.ReadOnly Then Exit Sub
        ' Letter codes 2 (B), 6 (F), 20 (T) and 12 (L) map to bold, font, italic and bullets. Any
        ' key not listed passes through unchanged.
        Select Case e.KeyChar
            Case ChrW(2)
                Call toggleBold()
                e.Handled = True
            Case ChrW(6)
                Call changeFont()
                e.Handled = True
            Case ChrW(31)
                Call toggleUnderline()
                e.Handled = True
            Case ChrW(20)
                Call toggleItalic()
                e.Handled = True
            Case ChrW(29)
                Call textIndent()
                e.Handled = True
            Case ChrW(12)
                Call toggleBulletList()
                e.Handled = True
        End Select
    End Sub

    Private Sub rtbBox_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkClickedEventArgs) Handles rtbBox.LinkClicked
        Dim myLinkUri As Uri = getLinkUri(e.LinkText)
        If Not myLinkUri Is Nothing Then
            ' Only a URI accepted by getLinkUri is passed to the shell.
            System.Diagnostics.Process.Start(myLinkUri.AbsoluteUri)
        End If
    End Sub

    Private Function getLinkUri(ByVal linkText As String) As Uri
        If linkText Is Nothing Then Return Nothing
        Dim myText As String = linkText.Trim
        If myText.StartsWith("www.", StringComparison.OrdinalIgnoreCase) Then
            myText = Uri.UriSchemeHttp & Uri.SchemeDelimiter & myText
        End If
        Dim myUri As Uri = Nothing
        ' Text that does not parse as an absolute URI yields Nothing.
        If Not Uri.TryCreate(myText, UriKind.Absolute, myUri) Then Return Nothing
        ' Uri.Scheme is lower-case, so it matches the lower-case scheme constants. Any other
        ' scheme, such as file, returns Nothing.
        Select Case myUri.Scheme
            Case Uri.UriSchemeHttp, Uri.UriSchemeHttps, Uri.UriSchemeFtp, Uri.UriSchemeMailto, Uri.UriSchemeNews, Uri.UriSchemeNntp
                Return myUri
        End Select
        Return Nothing
    End Function

#End Region
End Class
