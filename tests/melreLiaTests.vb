Imports System.Globalization
Imports System.Reflection
Imports System.Threading
Imports Xunit

Namespace melreLiaTests

    ' The RTF editor control, driven through its own toolbar and rtbBox events under Xvfb.
    Public Class melreLiaTests
        Implements IDisposable

        ''' <summary>
        ''' Lets Member read the control's non-public instance properties, such as rtbBox and
        ''' ctlToolBar, through reflection.
        ''' </summary>
        Private Const NP As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
        ''' <summary>
        ''' Host form owned by this test instance; Dispose disposes it, and with it the controls it
        ''' contains.
        ''' </summary>
        Private ReadOnly frm As New Form
        Private ctl As melreLia.melreLia

        ''' <summary>
        ''' Shows the form after adding the control so the control's Load logic runs.
        ''' LoadPicksIconsByUiCulture calls this again, so the UI culture in effect at that moment
        ''' is the one Load sees.
        ''' </summary>
        Private Sub Build()
            ctl = New melreLia.melreLia
            frm.Controls.Add(ctl)
            frm.Show() ' raises Load
        End Sub

        ''' <summary>
        ''' xUnit creates a new instance for each test, so every test starts with a fresh form and
        ''' control.
        ''' </summary>
        Public Sub New()
            Build()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            frm.Dispose()
        End Sub

        Private Function Member(name As String) As Object
            Return GetType(melreLia.melreLia).GetProperty(name, NP).GetValue(ctl)
        End Function

        Private Function Box() As RichTextBox
            Return Member("rtbBox")
        End Function

        Private Function Bar() As ToolBar
            Return Member("ctlToolBar")
        End Function

        ' Raises ctlToolBar.ButtonClick for the button with this tag.
        Private Sub Click(tag As String)
            Dim btn = Bar().Buttons.Cast(Of ToolBarButton).First(Function(b) CStr(b.Tag) = tag)
            ' Calls the protected OnButtonClick, which raises ButtonClick, so the control's own
            ' handler runs as it would for a real click.
            GetType(ToolBar).GetMethod("OnButtonClick", NP).Invoke(Bar(), {New ToolBarButtonClickEventArgs(btn)})
        End Sub

        ' Raises rtbBox.KeyPress with a Ctrl character (Ctrl+B arrives as ChrW(2)); True if handled.
        Private Function Press(code As Integer) As Boolean
            Dim e As New KeyPressEventArgs(ChrW(code))
            ' Raises KeyPress on the box. The result depends on whether the control's handler sets
            ' Handled.
            GetType(Control).GetMethod("OnKeyPress", NP).Invoke(Box(), {e})
            Return e.Handled
        End Function

        Private Sub SelectAll(text As String, style As FontStyle)
            ctl.Text = text
            Box().SelectAll()
            ' Gives the whole text one font, so SelectionFont is non-null and its Style holds
            ' exactly the given bits.
            Box().SelectionFont = New Font("Arial", 10, style)
        End Sub

        <Theory>
        <InlineData("btnBold", 2, FontStyle.Bold)>
        <InlineData("btnItalic", 20, FontStyle.Italic)>
        <InlineData("btnUnderline", 31, FontStyle.Underline)>
        Public Sub StyleTogglesOnlyItsOwnBit(tag As String, key As Integer, bit As FontStyle)
            ' Strikeout is a bit no button touches. For Bold: the click gives Strikeout(8) Or
            ' Bold(1) = 9, and the key takes it back to 8. This shows each path flips only its own
            ' bit, by toolbar or by keyboard.
            SelectAll("hello", FontStyle.Strikeout)
            Click(tag)
            Assert.Equal(FontStyle.Strikeout Or bit, Box().SelectionFont.Style)
            Assert.True(Press(key))
            Assert.Equal(FontStyle.Strikeout, Box().SelectionFont.Style)
        End Sub

        ' Mono 6.8's RichTextBox keeps no bullet or indent (SelectionBullet/SelectionIndent are
        ' stubs), so only the wiring is seen: the keys are handled and the text stays.
        <Fact>
        Public Sub BulletIndentAndUndentKeepTheText()
            SelectAll("hello", FontStyle.Regular)
            Click("btnBullet")
            Assert.True(Press(12))
            Click("btnIndent")
            Assert.True(Press(29))
            Click("btnUndent")
            Assert.Equal("hello", ctl.Text)
        End Sub

        <Fact>
        Public Sub MixedSelectionChangesNothing()
            ' Two fonts in one line. Select(1, 2) covers 'b' in Arial and 'c' in Courier New, so
            ' SelectionFont is Nothing, which the next assertion confirms as the precondition.
            ctl.Rtf = "{\rtf1{\fonttbl{\f0 Arial;}{\f1 Courier New;}}\f0\fs20 ab\f1\fs28\i cd}"
            Box().Select(1, 2) ' "bc": Arial and Courier
            Assert.Null(Box().SelectionFont)
            Dim before As String = ctl.Rtf
            For Each tag In {"btnBold", "btnItalic", "btnUnderline"}
                Click(tag)
            Next
            ' Press results are not asserted here; only the unchanged Rtf below matters.
            For Each key In {2, 20, 31}
                Press(key)
            Next
            Assert.Equal(before, ctl.Rtf)
        End Sub

        <Theory>
        <InlineData("{\rtf1\ansi hello \b world\b0}", "hello world")>
        <InlineData("plain {not rtf}", "plain {not rtf}")>
        Public Sub RtfLoadsRtfOnlyWhenItStartsWithBrace(value As String, text As String)
            ' A value starting with "{" is parsed as RTF, so the markup is dropped. Anything else
            ' is kept as literal text, braces included.
            ctl.Rtf = value
            Assert.Equal(text, ctl.Text)
            ' Checked on both the control and the inner box, so the two stay in step.
            Assert.Equal(text, Box().Text)
        End Sub

        <Fact>
        Public Sub ReadOnlyySetsBoxAndToolbar()
            SelectAll("hello", FontStyle.Regular)
            ctl.ReadOnlyy = True
            Assert.True(Box().ReadOnly)
            Assert.False(Bar().Enabled)
            ' With ReadOnlyy set, the Ctrl+B handler does not mark the key handled, and the style
            ' check below shows it left the font alone.
            Assert.False(Press(2))
            Assert.Equal(FontStyle.Regular, Box().SelectionFont.Style)
        End Sub

        <Theory>
        <InlineData("mailto:someone@example.org", "mailto:someone@example.org")>
        <InlineData(" www.example.org ", "http://www.example.org/")>
        <InlineData("file:///etc/passwd", Nothing)>
        <InlineData("not a link", Nothing)>
        <InlineData(Nothing, Nothing)>
        Public Sub LinksOnlyForKnownSchemes(link As String, expected As String)
            Dim uri = CType(GetType(melreLia.melreLia).GetMethod("getLinkUri", NP).Invoke(ctl, {link}), Uri)
            Assert.Equal(expected, If(uri Is Nothing, Nothing, uri.AbsoluteUri))
        End Sub

        <Theory>
        <InlineData("de-DE", "2,7,8,6,1,3,5")>
        <InlineData("en-US", "2,0,4,6,1,3,5")>
        Public Sub LoadPicksIconsByUiCulture(culture As String, indexes As String)
            Dim saved = Thread.CurrentThread.CurrentUICulture
            Try
                Thread.CurrentThread.CurrentUICulture = New CultureInfo(culture)
                ' Disposes the old control and builds a new one in the same form, so Load runs
                ' again under the new culture.
                ctl.Dispose()
                Build()
            Finally
                ' Restored in Finally, so the culture change cannot leak into later tests that run
                ' on this thread.
                Thread.CurrentThread.CurrentUICulture = saved
            End Try
            Assert.Equal(9, Bar().ImageList.Images.Count)
            ' Nine images for seven buttons. The two cultures differ only in the second and third
            ' buttons' image indexes.
            Assert.Equal(indexes, String.Join(",", Bar().Buttons.Cast(Of ToolBarButton).Select(Function(b) b.ImageIndex)))
        End Sub

    End Class

End Namespace
