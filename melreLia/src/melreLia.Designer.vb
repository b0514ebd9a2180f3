Partial Class melreLia
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents rtbBox As System.Windows.Forms.RichTextBox
    Friend WithEvents ctlImgListRTF As System.Windows.Forms.ImageList
    Friend WithEvents ctlToolBar As System.Windows.Forms.ToolBar
    Friend WithEvents btnBullet As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnBold As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnItalic As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnUnderline As System.Windows.Forms.ToolBarButton
    Friend WithEvents dlgFontDialog As System.Windows.Forms.FontDialog
    Friend WithEvents btnFont As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnIndent As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnUndent As System.Windows.Forms.ToolBarButton
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(melreLia))
        Me.ctlImgListRTF = New System.Windows.Forms.ImageList(Me.components)
        Me.rtbBox = New System.Windows.Forms.RichTextBox
        Me.dlgFontDialog = New System.Windows.Forms.FontDialog
        Me.ctlToolBar = New System.Windows.Forms.ToolBar
        Me.btnFont = New System.Windows.Forms.ToolBarButton
        Me.btnBold = New System.Windows.Forms.ToolBarButton
        Me.btnItalic = New System.Windows.Forms.ToolBarButton
        Me.btnUnderline = New System.Windows.Forms.ToolBarButton
        Me.btnBullet = New System.Windows.Forms.ToolBarButton
        Me.btnIndent = New System.Windows.Forms.ToolBarButton
        Me.btnUndent = New System.Windows.Forms.ToolBarButton
        Me.SuspendLayout()
        '
        'ctlImgListRTF
        '
        Me.ctlImgListRTF.ImageSize = New System.Drawing.Size(16, 16)
        Me.ctlImgListRTF.ImageStream = CType(resources.GetObject("ctlImgListRTF.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ctlImgListRTF.TransparentColor = System.Drawing.Color.Transparent
        '
        'rtbBox
        '
        Me.rtbBox.AllowDrop = True
        Me.rtbBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rtbBox.Location = New System.Drawing.Point(0, 28)
        Me.rtbBox.Name = "rtbBox"
        Me.rtbBox.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.ForcedVertical
        Me.rtbBox.ShowSelectionMargin = True
        Me.rtbBox.Size = New System.Drawing.Size(408, 116)
        Me.rtbBox.TabIndex = 0
        Me.rtbBox.Text = "melreLia"
        '
        'dlgFontDialog
        '
        Me.dlgFontDialog.AllowVerticalFonts = False
        '
        'ctlToolBar
        '
        Me.ctlToolBar.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ctlToolBar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.btnFont, Me.btnBold, Me.btnItalic, Me.btnUnderline, Me.btnBullet, Me.btnIndent, Me.btnUndent})
        Me.ctlToolBar.ButtonSize = New System.Drawing.Size(24, 24)
        Me.ctlToolBar.DropDownArrows = True
        Me.ctlToolBar.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ctlToolBar.ImageList = Me.ctlImgListRTF
        Me.ctlToolBar.Location = New System.Drawing.Point(0, 0)
        Me.ctlToolBar.Name = "ctlToolBar"
        Me.ctlToolBar.ShowToolTips = True
        Me.ctlToolBar.Size = New System.Drawing.Size(408, 32)
        Me.ctlToolBar.TabIndex = 3
        '
        'btnFont
        '
        Me.btnFont.ImageIndex = 2
        Me.btnFont.Tag = "btnFont"
        Me.btnFont.Text = "Font"
        Me.btnFont.ToolTipText = "Font selection (Crtl-F)"
        '
        'btnBold
        '
        Me.btnBold.ImageIndex = 0
        Me.btnBold.Tag = "btnBold"
        Me.btnBold.Text = "B"
        Me.btnBold.ToolTipText = "Bold (Crtl-B)"
        '
        'btnItalic
        '
        Me.btnItalic.ImageIndex = 4
        Me.btnItalic.Tag = "btnItalic"
        Me.btnItalic.Text = "I"
        Me.btnItalic.ToolTipText = "Italic (Crtl-T)"
        '
        'btnUnderline
        '
        Me.btnUnderline.ImageIndex = 6
        Me.btnUnderline.Tag = "btnUnderline"
        Me.btnUnderline.Text = "U"
        Me.btnUnderline.ToolTipText = "Underline (Crtl-_)"
        '
        'btnBullet
        '
        Me.btnBullet.ImageIndex = 1
        Me.btnBullet.Tag = "btnBullet"
        Me.btnBullet.Text = "°"
        Me.btnBullet.ToolTipText = "Bullet (Crtl-L)"
        '
        'btnIndent
        '
        Me.btnIndent.ImageIndex = 3
        Me.btnIndent.Tag = "btnIndent"
        Me.btnIndent.Text = ">"
        Me.btnIndent.ToolTipText = "Indent (Crtl-+)"
        '
        'btnUndent
        '
        Me.btnUndent.ImageIndex = 5
        Me.btnUndent.Tag = "btnUndent"
        Me.btnUndent.Text = "<"
        Me.btnUndent.ToolTipText = "Undent"
        '
        'melreLia
        '
        Me.Controls.Add(Me.ctlToolBar)
        Me.Controls.Add(Me.rtbBox)
        Me.Name = "melreLia"
        Me.Size = New System.Drawing.Size(408, 144)
        Me.ResumeLayout(False)

    End Sub

End Class
