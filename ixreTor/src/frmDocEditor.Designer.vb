Partial Class frmDocEditor
	Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

	'INFO: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
	'Das Bearbeiten mit dem Windows Form-Designer ist möglich.  Das Bearbeiten mit dem Code-Editor ist nicht möglich.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmDocEditor))
        Me.tctrl_Edit = New System.Windows.Forms.TabControl
        Me.tpg_Enter = New System.Windows.Forms.TabPage
        Me.lst_Text = New System.Windows.Forms.ListBox
        Me.rteTexter = New melreLia.melreLia
        Me.tpg_Attachments = New System.Windows.Forms.TabPage
        Me.lbl_AttPathOrig = New System.Windows.Forms.Label
        Me.txt_AttPathOrig = New System.Windows.Forms.TextBox
        Me.btn_AttChange = New System.Windows.Forms.Button
        Me.lbl_AttTitle = New System.Windows.Forms.Label
        Me.lbl_AttPath = New System.Windows.Forms.Label
        Me.txt_AttTitle = New System.Windows.Forms.TextBox
        Me.btn_AttRemove = New System.Windows.Forms.Button
        Me.lst_Attachments = New System.Windows.Forms.ListBox
        Me.btn_AttAdd = New System.Windows.Forms.Button
        Me.btn_AttBrowse = New System.Windows.Forms.Button
        Me.txt_Attachment = New System.Windows.Forms.TextBox
        Me.tpg_Keywords = New System.Windows.Forms.TabPage
        Me.lblKwAssoc = New System.Windows.Forms.Label
        Me.lblKwAvail = New System.Windows.Forms.Label
        Me.tvw_Keywords = New System.Windows.Forms.TreeView
        Me.btn_KeywordAdd = New System.Windows.Forms.Button
        Me.btn_KeywordRemove = New System.Windows.Forms.Button
        Me.lbox_KeywordsDoc = New System.Windows.Forms.ListBox
        Me.tpg_Experts = New System.Windows.Forms.TabPage
        Me.grpbox_Debriefer = New System.Windows.Forms.GroupBox
        Me.lbox_OtherUserAssoc = New System.Windows.Forms.ListBox
        Me.grpbox_Expert = New System.Windows.Forms.GroupBox
        Me.lblExpertAssoc = New System.Windows.Forms.Label
        Me.lblExpertAvail = New System.Windows.Forms.Label
        Me.btn_ExpertAdd = New System.Windows.Forms.Button
        Me.btn_ExpertRemove = New System.Windows.Forms.Button
        Me.lbox_ExpertAssoc = New System.Windows.Forms.ListBox
        Me.lbox_ExpertAvail = New System.Windows.Forms.ListBox
        Me.imgList = New System.Windows.Forms.ImageList(Me.components)
        Me.btn_Cancel = New System.Windows.Forms.Button
        Me.btn_Ok = New System.Windows.Forms.Button
        Me.ckbApproved = New System.Windows.Forms.CheckBox
        Me.ckbCompleted = New System.Windows.Forms.CheckBox
        Me.lbl_Title = New System.Windows.Forms.Label
        Me.txt_Title = New System.Windows.Forms.TextBox
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider
        Me.stbDoc = New System.Windows.Forms.StatusBar
        Me.ContextMenuMaint = New System.Windows.Forms.ContextMenu
        Me.mnuDumpDoc = New System.Windows.Forms.MenuItem
        Me.stbP1 = New System.Windows.Forms.StatusBarPanel
        Me.stbP2 = New System.Windows.Forms.StatusBarPanel
        Me.stbP3 = New System.Windows.Forms.StatusBarPanel
        Me.stbP4 = New System.Windows.Forms.StatusBarPanel
        Me.lblStatus = New System.Windows.Forms.Label
        Me.ContextMenu1 = New System.Windows.Forms.ContextMenu
        Me.mnuCxActTexts = New System.Windows.Forms.MenuItem
        Me.mnuCxActAtt = New System.Windows.Forms.MenuItem
        Me.mnuCxActKw = New System.Windows.Forms.MenuItem
        Me.mnuCxActExperts = New System.Windows.Forms.MenuItem
        Me.tctrl_Edit.SuspendLayout()
        Me.tpg_Enter.SuspendLayout()
        Me.tpg_Attachments.SuspendLayout()
        Me.tpg_Keywords.SuspendLayout()
        Me.tpg_Experts.SuspendLayout()
        Me.grpbox_Debriefer.SuspendLayout()
        Me.grpbox_Expert.SuspendLayout()
        CType(Me.stbP1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.stbP2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.stbP3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.stbP4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tctrl_Edit
        '
        Me.tctrl_Edit.Anchor = (((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.tctrl_Edit.Controls.Add(Me.tpg_Enter)
        Me.tctrl_Edit.Controls.Add(Me.tpg_Attachments)
        Me.tctrl_Edit.Controls.Add(Me.tpg_Keywords)
        Me.tctrl_Edit.Controls.Add(Me.tpg_Experts)
        Me.tctrl_Edit.ImageList = Me.imgList
        Me.tctrl_Edit.Location = New System.Drawing.Point(8, 40)
        Me.tctrl_Edit.Name = "tctrl_Edit"
        Me.tctrl_Edit.SelectedIndex = 0
        Me.tctrl_Edit.Size = New System.Drawing.Size(592, 320)
        Me.tctrl_Edit.TabIndex = 5
        '
        'tpg_Enter
        '
        Me.tpg_Enter.Controls.Add(Me.lst_Text)
        Me.tpg_Enter.Controls.Add(Me.rteTexter)
        Me.tpg_Enter.ImageIndex = 0
        Me.tpg_Enter.Location = New System.Drawing.Point(4, 39)
        Me.tpg_Enter.Name = "tpg_Enter"
        Me.tpg_Enter.Size = New System.Drawing.Size(584, 277)
        Me.tpg_Enter.TabIndex = 0
        Me.tpg_Enter.Text = "My Structure "
        '
        'lst_Text
        '
        Me.lst_Text.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left)
        Me.lst_Text.HorizontalScrollbar = True
        Me.lst_Text.Location = New System.Drawing.Point(8, 8)
        Me.lst_Text.Name = "lst_Text"
        Me.lst_Text.Size = New System.Drawing.Size(128, 251)
        Me.lst_Text.TabIndex = 1
        '
        'rteTexter
        '
        Me.rteTexter.Anchor = (((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.rteTexter.Location = New System.Drawing.Point(144, 8)
        Me.rteTexter.Name = "rteTexter"
        Me.rteTexter.Size = New System.Drawing.Size(432, 256)
        Me.rteTexter.TabIndex = 2
        '
        'tpg_Attachments
        '
        Me.tpg_Attachments.Controls.Add(Me.lbl_AttPathOrig)
        Me.tpg_Attachments.Controls.Add(Me.txt_AttPathOrig)
        Me.tpg_Attachments.Controls.Add(Me.btn_AttChange)
        Me.tpg_Attachments.Controls.Add(Me.lbl_AttTitle)
        Me.tpg_Attachments.Controls.Add(Me.lbl_AttPath)
        Me.tpg_Attachments.Controls.Add(Me.txt_AttTitle)
        Me.tpg_Attachments.Controls.Add(Me.btn_AttRemove)
        Me.tpg_Attachments.Controls.Add(Me.lst_Attachments)
        Me.tpg_Attachments.Controls.Add(Me.btn_AttAdd)
        Me.tpg_Attachments.Controls.Add(Me.btn_AttBrowse)
        Me.tpg_Attachments.Controls.Add(Me.txt_Attachment)
        Me.tpg_Attachments.ImageIndex = 1
        Me.tpg_Attachments.Location = New System.Drawing.Point(4, 39)
        Me.tpg_Attachments.Name = "tpg_Attachments"
        Me.tpg_Attachments.Size = New System.Drawing.Size(584, 277)
        Me.tpg_Attachments.TabIndex = 2
        Me.tpg_Attachments.Text = "Attachments  "
        '
        'lbl_AttPathOrig
        '
        Me.lbl_AttPathOrig.Location = New System.Drawing.Point(216, 80)
        Me.lbl_AttPathOrig.Name = "lbl_AttPathOrig"
        Me.lbl_AttPathOrig.Size = New System.Drawing.Size(200, 16)
        Me.lbl_AttPathOrig.TabIndex = 10
        Me.lbl_AttPathOrig.Text = "Original path of attachment:"
        '
        'txt_AttPathOrig
        '
        Me.txt_AttPathOrig.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.txt_AttPathOrig.Location = New System.Drawing.Point(216, 96)
        Me.txt_AttPathOrig.Name = "txt_AttPathOrig"
        Me.txt_AttPathOrig.ReadOnly = True
        Me.txt_AttPathOrig.Size = New System.Drawing.Size(264, 20)
        Me.txt_AttPathOrig.TabIndex = 9
        Me.txt_AttPathOrig.Text = ""
        '
        'btn_AttChange
        '
        Me.btn_AttChange.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left)
        Me.btn_AttChange.Location = New System.Drawing.Point(360, 232)
        Me.btn_AttChange.Name = "btn_AttChange"
        Me.btn_AttChange.Size = New System.Drawing.Size(120, 23)
        Me.btn_AttChange.TabIndex = 8
        Me.btn_AttChange.Text = "Change Attachment"
        '
        'lbl_AttTitle
        '
        Me.lbl_AttTitle.Location = New System.Drawing.Point(216, 152)
        Me.lbl_AttTitle.Name = "lbl_AttTitle"
        Me.lbl_AttTitle.Size = New System.Drawing.Size(152, 16)
        Me.lbl_AttTitle.TabIndex = 7
        Me.lbl_AttTitle.Text = "Title of attachment:"
        '
        'lbl_AttPath
        '
        Me.lbl_AttPath.Location = New System.Drawing.Point(216, 24)
        Me.lbl_AttPath.Name = "lbl_AttPath"
        Me.lbl_AttPath.Size = New System.Drawing.Size(128, 16)
        Me.lbl_AttPath.TabIndex = 6
        Me.lbl_AttPath.Text = "Path of attachment:"
        '
        'txt_AttTitle
        '
        Me.txt_AttTitle.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.txt_AttTitle.Location = New System.Drawing.Point(216, 168)
        Me.txt_AttTitle.Name = "txt_AttTitle"
        Me.txt_AttTitle.Size = New System.Drawing.Size(264, 20)
        Me.txt_AttTitle.TabIndex = 2
        Me.txt_AttTitle.Text = ""
        '
        'btn_AttRemove
        '
        Me.btn_AttRemove.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left)
        Me.btn_AttRemove.Location = New System.Drawing.Point(16, 232)
        Me.btn_AttRemove.Name = "btn_AttRemove"
        Me.btn_AttRemove.Size = New System.Drawing.Size(168, 23)
        Me.btn_AttRemove.TabIndex = 5
        Me.btn_AttRemove.Text = "Remove Attachment"
        '
        'lst_Attachments
        '
        Me.lst_Attachments.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left)
        Me.lst_Attachments.Location = New System.Drawing.Point(16, 24)
        Me.lst_Attachments.Name = "lst_Attachments"
        Me.lst_Attachments.Size = New System.Drawing.Size(168, 199)
        Me.lst_Attachments.TabIndex = 0
        '
        'btn_AttAdd
        '
        Me.btn_AttAdd.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left)
        Me.btn_AttAdd.Location = New System.Drawing.Point(216, 232)
        Me.btn_AttAdd.Name = "btn_AttAdd"
        Me.btn_AttAdd.Size = New System.Drawing.Size(120, 23)
        Me.btn_AttAdd.TabIndex = 4
        Me.btn_AttAdd.Text = "Add Attachment"
        '
        'btn_AttBrowse
        '
        Me.btn_AttBrowse.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
        Me.btn_AttBrowse.Location = New System.Drawing.Point(488, 40)
        Me.btn_AttBrowse.Name = "btn_AttBrowse"
        Me.btn_AttBrowse.TabIndex = 3
        Me.btn_AttBrowse.Text = "&Browse"
        '
        'txt_Attachment
        '
        Me.txt_Attachment.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.txt_Attachment.Location = New System.Drawing.Point(216, 40)
        Me.txt_Attachment.Name = "txt_Attachment"
        Me.txt_Attachment.Size = New System.Drawing.Size(264, 20)
        Me.txt_Attachment.TabIndex = 1
        Me.txt_Attachment.Text = ""
        '
        'tpg_Keywords
        '
        Me.tpg_Keywords.Controls.Add(Me.lblKwAssoc)
        Me.tpg_Keywords.Controls.Add(Me.lblKwAvail)
        Me.tpg_Keywords.Controls.Add(Me.tvw_Keywords)
        Me.tpg_Keywords.Controls.Add(Me.btn_KeywordAdd)
        Me.tpg_Keywords.Controls.Add(Me.btn_KeywordRemove)
        Me.tpg_Keywords.Controls.Add(Me.lbox_KeywordsDoc)
        Me.tpg_Keywords.ImageIndex = 2
        Me.tpg_Keywords.Location = New System.Drawing.Point(4, 39)
        Me.tpg_Keywords.Name = "tpg_Keywords"
        Me.tpg_Keywords.Size = New System.Drawing.Size(584, 277)
        Me.tpg_Keywords.TabIndex = 3
        Me.tpg_Keywords.Text = "Keywords  "
        '
        'lblKwAssoc
        '
        Me.lblKwAssoc.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblKwAssoc.Location = New System.Drawing.Point(336, 24)
        Me.lblKwAssoc.Name = "lblKwAssoc"
        Me.lblKwAssoc.Size = New System.Drawing.Size(192, 16)
        Me.lblKwAssoc.TabIndex = 5
        Me.lblKwAssoc.Text = "Keywords associated:"

        '
        'lblKwAvail
        '
        Me.lblKwAvail.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblKwAvail.Location = New System.Drawing.Point(48, 24)
        Me.lblKwAvail.Name = "lblKwAvail"
        Me.lblKwAvail.Size = New System.Drawing.Size(128, 16)
        Me.lblKwAvail.TabIndex = 4
        Me.lblKwAvail.Text = "Keywords available:"
        '
        'tvw_Keywords
        '
        Me.tvw_Keywords.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom)
        Me.tvw_Keywords.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvw_Keywords.HideSelection = False
        Me.tvw_Keywords.ImageIndex = -1
        Me.tvw_Keywords.Location = New System.Drawing.Point(48, 40)
        Me.tvw_Keywords.Name = "tvw_Keywords"
        Me.tvw_Keywords.SelectedImageIndex = -1
        Me.tvw_Keywords.Size = New System.Drawing.Size(200, 216)
        Me.tvw_Keywords.Sorted = True
        Me.tvw_Keywords.TabIndex = 0
        '
        'btn_KeywordAdd
        '
        Me.btn_KeywordAdd.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.btn_KeywordAdd.Location = New System.Drawing.Point(272, 96)
        Me.btn_KeywordAdd.Name = "btn_KeywordAdd"
        Me.btn_KeywordAdd.Size = New System.Drawing.Size(40, 23)
        Me.btn_KeywordAdd.TabIndex = 2
        Me.btn_KeywordAdd.Text = "&>"
        '
        'btn_KeywordRemove
        '
        Me.btn_KeywordRemove.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.btn_KeywordRemove.Location = New System.Drawing.Point(272, 136)
        Me.btn_KeywordRemove.Name = "btn_KeywordRemove"
        Me.btn_KeywordRemove.Size = New System.Drawing.Size(40, 23)
        Me.btn_KeywordRemove.TabIndex = 1
        Me.btn_KeywordRemove.Text = "&<"
        '
        'lbox_KeywordsDoc
        '
        Me.lbox_KeywordsDoc.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom)
        Me.lbox_KeywordsDoc.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbox_KeywordsDoc.HorizontalScrollbar = True
        Me.lbox_KeywordsDoc.Location = New System.Drawing.Point(336, 40)
        Me.lbox_KeywordsDoc.Name = "lbox_KeywordsDoc"
        Me.lbox_KeywordsDoc.Size = New System.Drawing.Size(208, 212)
        Me.lbox_KeywordsDoc.TabIndex = 3
        '
        'tpg_Experts
        '
        Me.tpg_Experts.Controls.Add(Me.grpbox_Debriefer)
        Me.tpg_Experts.Controls.Add(Me.grpbox_Expert)
        Me.tpg_Experts.ImageIndex = 3
        Me.tpg_Experts.Location = New System.Drawing.Point(4, 39)
        Me.tpg_Experts.Name = "tpg_Experts"
        Me.tpg_Experts.Size = New System.Drawing.Size(584, 277)
        Me.tpg_Experts.TabIndex = 1
        Me.tpg_Experts.Text = "Experts  "
        '
        'grpbox_Debriefer
        '
        Me.grpbox_Debriefer.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom)
        Me.grpbox_Debriefer.Controls.Add(Me.lbox_OtherUserAssoc)
        Me.grpbox_Debriefer.Location = New System.Drawing.Point(400, 16)
        Me.grpbox_Debriefer.Name = "grpbox_Debriefer"
        Me.grpbox_Debriefer.Size = New System.Drawing.Size(168, 224)
        Me.grpbox_Debriefer.TabIndex = 28
        Me.grpbox_Debriefer.TabStop = False
        Me.grpbox_Debriefer.Text = "Other Users"
        '
        'lbox_OtherUserAssoc
        '
        Me.lbox_OtherUserAssoc.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom)
        Me.lbox_OtherUserAssoc.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbox_OtherUserAssoc.Location = New System.Drawing.Point(24, 42)
        Me.lbox_OtherUserAssoc.Name = "lbox_OtherUserAssoc"
        Me.lbox_OtherUserAssoc.Size = New System.Drawing.Size(128, 160)
        Me.lbox_OtherUserAssoc.TabIndex = 4
        '
        'grpbox_Expert
        '
        Me.grpbox_Expert.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom)
        Me.grpbox_Expert.Controls.Add(Me.lblExpertAssoc)
        Me.grpbox_Expert.Controls.Add(Me.lblExpertAvail)
        Me.grpbox_Expert.Controls.Add(Me.btn_ExpertAdd)
        Me.grpbox_Expert.Controls.Add(Me.btn_ExpertRemove)
        Me.grpbox_Expert.Controls.Add(Me.lbox_ExpertAssoc)
        Me.grpbox_Expert.Controls.Add(Me.lbox_ExpertAvail)
        Me.grpbox_Expert.Location = New System.Drawing.Point(8, 16)
        Me.grpbox_Expert.Name = "grpbox_Expert"
        Me.grpbox_Expert.Size = New System.Drawing.Size(344, 224)
        Me.grpbox_Expert.TabIndex = 27
        Me.grpbox_Expert.TabStop = False
        Me.grpbox_Expert.Text = "Experts"
        '
        'lblExpertAssoc
        '
        Me.lblExpertAssoc.Location = New System.Drawing.Point(192, 24)
        Me.lblExpertAssoc.Name = "lblExpertAssoc"
        Me.lblExpertAssoc.Size = New System.Drawing.Size(100, 14)
        Me.lblExpertAssoc.TabIndex = 5
        Me.lblExpertAssoc.Text = "associated:"
        '
        'lblExpertAvail
        '
        Me.lblExpertAvail.Location = New System.Drawing.Point(24, 24)
        Me.lblExpertAvail.Name = "lblExpertAvail"
        Me.lblExpertAvail.Size = New System.Drawing.Size(100, 16)
        Me.lblExpertAvail.TabIndex = 4
        Me.lblExpertAvail.Text = "available:"
        '
        'btn_ExpertAdd
        '
        Me.btn_ExpertAdd.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.btn_ExpertAdd.Location = New System.Drawing.Point(160, 88)
        Me.btn_ExpertAdd.Name = "btn_ExpertAdd"
        Me.btn_ExpertAdd.Size = New System.Drawing.Size(24, 23)
        Me.btn_ExpertAdd.TabIndex = 1
        Me.btn_ExpertAdd.Text = ">"
        '
        'btn_ExpertRemove
        '
        Me.btn_ExpertRemove.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.btn_ExpertRemove.Location = New System.Drawing.Point(160, 128)
        Me.btn_ExpertRemove.Name = "btn_ExpertRemove"
        Me.btn_ExpertRemove.Size = New System.Drawing.Size(24, 23)
        Me.btn_ExpertRemove.TabIndex = 2
        Me.btn_ExpertRemove.Text = "<"
        '
        'lbox_ExpertAssoc
        '
        Me.lbox_ExpertAssoc.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom)
        Me.lbox_ExpertAssoc.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbox_ExpertAssoc.Location = New System.Drawing.Point(192, 42)
        Me.lbox_ExpertAssoc.Name = "lbox_ExpertAssoc"
        Me.lbox_ExpertAssoc.Size = New System.Drawing.Size(128, 160)
        Me.lbox_ExpertAssoc.TabIndex = 3
        '
        'lbox_ExpertAvail
        '
        Me.lbox_ExpertAvail.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom)
        Me.lbox_ExpertAvail.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbox_ExpertAvail.Location = New System.Drawing.Point(24, 42)
        Me.lbox_ExpertAvail.Name = "lbox_ExpertAvail"
        Me.lbox_ExpertAvail.Size = New System.Drawing.Size(128, 160)
        Me.lbox_ExpertAvail.TabIndex = 0
        '
        'imgList
        '
        Me.imgList.ImageSize = New System.Drawing.Size(32, 32)
        Me.imgList.ImageStream = CType(resources.GetObject("imgList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgList.TransparentColor = System.Drawing.Color.Transparent
        '
        'btn_Cancel
        '
        Me.btn_Cancel.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
        Me.btn_Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btn_Cancel.Location = New System.Drawing.Point(526, 368)
        Me.btn_Cancel.Name = "btn_Cancel"
        Me.btn_Cancel.TabIndex = 21
        Me.btn_Cancel.Text = "&Cancel"
        '
        'btn_Ok
        '
        Me.btn_Ok.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
        Me.btn_Ok.Location = New System.Drawing.Point(432, 368)
        Me.btn_Ok.Name = "btn_Ok"
        Me.btn_Ok.TabIndex = 20
        Me.btn_Ok.Text = "&Ok"
        '
        'ckbApproved
        '
        Me.ckbApproved.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
        Me.ckbApproved.Location = New System.Drawing.Point(448, 8)
        Me.ckbApproved.Name = "ckbApproved"
        Me.ckbApproved.Size = New System.Drawing.Size(72, 16)
        Me.ckbApproved.TabIndex = 2
        Me.ckbApproved.Text = "Released"
        '
        'ckbCompleted
        '
        Me.ckbCompleted.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
        Me.ckbCompleted.Location = New System.Drawing.Point(528, 8)
        Me.ckbCompleted.Name = "ckbCompleted"
        Me.ckbCompleted.Size = New System.Drawing.Size(80, 16)
        Me.ckbCompleted.TabIndex = 3
        Me.ckbCompleted.Text = "Completed"
        '
        'lbl_Title
        '
        Me.lbl_Title.Location = New System.Drawing.Point(8, 10)
        Me.lbl_Title.Name = "lbl_Title"
        Me.lbl_Title.Size = New System.Drawing.Size(40, 23)
        Me.lbl_Title.TabIndex = 0
        Me.lbl_Title.Text = "&Title:"
        '
        'txt_Title
        '
        Me.txt_Title.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.txt_Title.Location = New System.Drawing.Point(48, 8)
        Me.txt_Title.Name = "txt_Title"
        Me.txt_Title.Size = New System.Drawing.Size(344, 20)
        Me.txt_Title.TabIndex = 1
        Me.txt_Title.Text = "New Document"
        '
        'HelpProvider1
        '
        '
        'stbDoc
        '
        Me.stbDoc.ContextMenu = Me.ContextMenuMaint
        Me.stbDoc.Location = New System.Drawing.Point(0, 398)
        Me.stbDoc.Name = "stbDoc"
        Me.stbDoc.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.stbP1, Me.stbP2, Me.stbP3, Me.stbP4})
        Me.stbDoc.ShowPanels = True
        Me.stbDoc.Size = New System.Drawing.Size(608, 22)
        Me.stbDoc.TabIndex = 22
        Me.stbDoc.Text = "StatusBar1"
        '
        'ContextMenuMaint
        '
        Me.ContextMenuMaint.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuDumpDoc})
        '
        'mnuDumpDoc
        '
        Me.mnuDumpDoc.Index = 0
        Me.mnuDumpDoc.Text = "Dump document"
        '
        'stbP1
        '
        Me.stbP1.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.stbP1.MinWidth = 50
        Me.stbP1.Width = 50
        '
        'stbP2
        '
        Me.stbP2.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.stbP2.MinWidth = 50
        Me.stbP2.Width = 50
        '
        'stbP3
        '
        Me.stbP3.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.stbP3.MinWidth = 50
        Me.stbP3.Width = 50
        '
        'stbP4
        '
        Me.stbP4.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.stbP4.Width = 442
        '
        'lblStatus
        '
        Me.lblStatus.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
        Me.lblStatus.Location = New System.Drawing.Point(408, 10)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(40, 16)
        Me.lblStatus.TabIndex = 23
        Me.lblStatus.Text = "Status:"
        '
        'ContextMenu1
        '
        Me.ContextMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuCxActTexts, Me.mnuCxActAtt, Me.mnuCxActKw, Me.mnuCxActExperts})
        '
        'mnuCxActTexts
        '
        Me.mnuCxActTexts.Index = 0
        Me.mnuCxActTexts.Shortcut = System.Windows.Forms.Shortcut.CtrlM
        Me.mnuCxActTexts.Text = "mnuCxActTexts"
        Me.mnuCxActTexts.Visible = False
        '
        'mnuCxActAtt
        '
        Me.mnuCxActAtt.Index = 1
        Me.mnuCxActAtt.Shortcut = System.Windows.Forms.Shortcut.CtrlA
        Me.mnuCxActAtt.Text = "mnuCxActAtt"
        Me.mnuCxActAtt.Visible = False
        '
        'mnuCxActKw
        '
        Me.mnuCxActKw.Index = 2
        Me.mnuCxActKw.Shortcut = System.Windows.Forms.Shortcut.CtrlK
        Me.mnuCxActKw.Text = "mnuCxActKw"
        Me.mnuCxActKw.Visible = False
        '
        'mnuCxActExperts
        '
        Me.mnuCxActExperts.Index = 3
        Me.mnuCxActExperts.Shortcut = System.Windows.Forms.Shortcut.CtrlE
        Me.mnuCxActExperts.Text = "mnuCxActExperts"
        Me.mnuCxActExperts.Visible = False
        '
        'frmDocEditor
        '
        Me.AllowDrop = True
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btn_Cancel
        Me.ClientSize = New System.Drawing.Size(608, 420)
        Me.ContextMenu = Me.ContextMenu1
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.btn_Cancel)
        Me.Controls.Add(Me.btn_Ok)
        Me.Controls.Add(Me.stbDoc)
        Me.Controls.Add(Me.txt_Title)
        Me.Controls.Add(Me.tctrl_Edit)
        Me.Controls.Add(Me.lbl_Title)
        Me.Controls.Add(Me.ckbApproved)
        Me.Controls.Add(Me.ckbCompleted)
        Me.HelpProvider1.SetHelpKeyword(Me, "frmDocEditor.html")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.MinimumSize = New System.Drawing.Size(500, 400)
        Me.Name = "frmDocEditor"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.ShowInTaskbar = False
        Me.Text = "Edit powerDOCUMENT"
        Me.tctrl_Edit.ResumeLayout(False)
        Me.tpg_Enter.ResumeLayout(False)
        Me.tpg_Attachments.ResumeLayout(False)
        Me.tpg_Keywords.ResumeLayout(False)
        Me.tpg_Experts.ResumeLayout(False)
        Me.grpbox_Debriefer.ResumeLayout(False)
        Me.grpbox_Expert.ResumeLayout(False)
        CType(Me.stbP1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.stbP2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.stbP3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.stbP4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
	Friend WithEvents tpg_Enter As System.Windows.Forms.TabPage
	Friend WithEvents tctrl_Edit As System.Windows.Forms.TabControl
	Friend WithEvents grpbox_Expert As System.Windows.Forms.GroupBox
	Friend WithEvents grpbox_Debriefer As System.Windows.Forms.GroupBox
	Friend WithEvents lst_Text As System.Windows.Forms.ListBox
	Friend WithEvents lbl_Title As System.Windows.Forms.Label
	Friend WithEvents tpg_Attachments As System.Windows.Forms.TabPage
	Friend WithEvents txt_Attachment As System.Windows.Forms.TextBox
	Friend WithEvents lst_Attachments As System.Windows.Forms.ListBox
	Friend WithEvents txt_Title As System.Windows.Forms.TextBox
	Friend WithEvents imgList As System.Windows.Forms.ImageList
	Friend WithEvents tpg_Experts As System.Windows.Forms.TabPage
	Friend WithEvents tpg_Keywords As System.Windows.Forms.TabPage
	Friend WithEvents tvw_Keywords As System.Windows.Forms.TreeView
	Friend WithEvents txt_AttTitle As System.Windows.Forms.TextBox
	Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
	Friend WithEvents ckbApproved As System.Windows.Forms.CheckBox
	Friend WithEvents ckbCompleted As System.Windows.Forms.CheckBox
	Friend WithEvents btn_Cancel As System.Windows.Forms.Button
	Friend WithEvents lblKwAvail As System.Windows.Forms.Label
	Friend WithEvents lblKwAssoc As System.Windows.Forms.Label
	Friend WithEvents lbox_KeywordsDoc As System.Windows.Forms.ListBox
	Friend WithEvents btn_KeywordAdd As System.Windows.Forms.Button
	Friend WithEvents btn_KeywordRemove As System.Windows.Forms.Button
	Friend WithEvents lbox_OtherUserAssoc As System.Windows.Forms.ListBox
	Friend WithEvents lbox_ExpertAssoc As System.Windows.Forms.ListBox
	Friend WithEvents lbox_ExpertAvail As System.Windows.Forms.ListBox
	Friend WithEvents btn_ExpertAdd As System.Windows.Forms.Button
	Friend WithEvents btn_ExpertRemove As System.Windows.Forms.Button
	Friend WithEvents lblExpertAvail As System.Windows.Forms.Label
	Friend WithEvents lblExpertAssoc As System.Windows.Forms.Label
	Friend WithEvents btn_AttRemove As System.Windows.Forms.Button
	Friend WithEvents btn_AttAdd As System.Windows.Forms.Button
	Friend WithEvents btn_AttBrowse As System.Windows.Forms.Button
	Friend WithEvents lbl_AttPath As System.Windows.Forms.Label
	Friend WithEvents lbl_AttTitle As System.Windows.Forms.Label
	Friend WithEvents btn_AttChange As System.Windows.Forms.Button
    Friend WithEvents stbDoc As System.Windows.Forms.StatusBar
    Friend WithEvents btn_Ok As System.Windows.Forms.Button
    Friend WithEvents stbP2 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents stbP3 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents txt_AttPathOrig As System.Windows.Forms.TextBox
    Friend WithEvents lbl_AttPathOrig As System.Windows.Forms.Label
    Friend WithEvents stbP4 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents ContextMenu1 As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuCxActAtt As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCxActTexts As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCxActKw As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCxActExperts As System.Windows.Forms.MenuItem
    Friend WithEvents rteTexter As melreLia.melreLia
    Friend WithEvents ContextMenuMaint As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuDumpDoc As System.Windows.Forms.MenuItem
    Friend WithEvents stbP1 As System.Windows.Forms.StatusBarPanel

End Class
