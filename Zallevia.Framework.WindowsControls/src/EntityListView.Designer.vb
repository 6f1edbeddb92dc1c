Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports C1.Win.C1FlexGrid
Imports Infragistics.Win
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinToolbars
Imports ZalleviaApplication
Imports ZalleviaFramework

Partial Public Class EntityListView
    Inherits System.Windows.Forms.UserControl
    Implements Zallevia.Framework.DigitalDashboard.IDashboardComponent, IZalleviaViewPlugIn, IZalleviaViewExecuteNonUI, IFormComponent


    Friend WithEvents imgListToolbar As System.Windows.Forms.ImageList
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents pnlWaiting As Infragistics.Win.Misc.UltraGroupBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblElapsed As System.Windows.Forms.Label
    Friend WithEvents txtElapsed As System.Windows.Forms.TextBox
    Friend WithEvents lblWaiting As System.Windows.Forms.Label
    Public WithEvents ELVContextMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuNew As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOpen As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDelete As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuViewExtension As System.Windows.Forms.MenuItem
    Friend WithEvents mnuViewExtensionSeparator As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMergeRecords As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAddToList As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuReportWizard As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPrintRecord As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPrintView As System.Windows.Forms.MenuItem
    Friend WithEvents MessagingSeperator As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMessaging As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRecordHistory As System.Windows.Forms.MenuItem
    Friend WithEvents mnuObjectViewer As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRefresh As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAutoResizeColumn As System.Windows.Forms.MenuItem
    Friend WithEvents mnuViewProperties As System.Windows.Forms.MenuItem
    Friend WithEvents ClearRowSelectionMenu As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSelectAll As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSendTo As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMailRecipient As System.Windows.Forms.MenuItem
    Friend WithEvents tmrWaiting As System.Windows.Forms.Timer
    Friend WithEvents fgMain As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents lblCaption As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents sBar As Infragistics.Win.UltraWinStatusBar.UltraStatusBar
    Friend WithEvents imgListStatusbar As System.Windows.Forms.ImageList
    Friend WithEvents EntityListView_Fill_Panel As System.Windows.Forms.Panel
    Friend WithEvents _EntityListView_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents uToolbar As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    Friend WithEvents _EntityListView_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _EntityListView_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _EntityListView_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents imgELV As System.Windows.Forms.ImageList
    Public WithEvents toolTip As System.Windows.Forms.ToolTip

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim Appearance1, Appearance2, Appearance3, Appearance4, Appearance5, Appearance6, Appearance7, Appearance8, Appearance9, Appearance10, Appearance11, Appearance12, Appearance13, Appearance14, Appearance15, Appearance16, Appearance17, Appearance18, Appearance19, Appearance20, Appearance21, Appearance22, Appearance23 As Infragistics.Win.Appearance
        Dim ButtonTool1, ButtonTool2, ButtonTool3, ButtonTool4, ButtonTool5, ButtonTool6, ButtonTool7, ButtonTool8, ButtonTool9, ButtonTool10, ButtonTool11, ButtonTool12, ButtonTool13, ButtonTool14, ButtonTool15, ButtonTool16, ButtonTool17, ButtonTool18, ButtonTool19, ButtonTool20, ButtonTool21, ButtonTool22, ButtonTool23, ButtonTool24, ButtonTool25, ButtonTool26 As Infragistics.Win.UltraWinToolbars.ButtonTool
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EntityListView))
        Appearance2 = New Infragistics.Win.Appearance()
        Dim StateButtonTool1, StateButtonTool2, StateButtonTool3, StateButtonTool4 As Infragistics.Win.UltraWinToolbars.StateButtonTool
        Dim UltraStatusPanel1 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
        Dim UltraStatusPanel2 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
        Appearance1 = New Infragistics.Win.Appearance()
        Dim UltraStatusPanel3 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
        Appearance11 = New Infragistics.Win.Appearance()
        Dim UltraStatusPanel4 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
        Appearance23 = New Infragistics.Win.Appearance()
        Dim UltraStatusPanel5 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
        Appearance18 = New Infragistics.Win.Appearance()
        Dim UltraStatusPanel6 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
        Appearance20 = New Infragistics.Win.Appearance()
        Dim UltraStatusPanel7 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
        Appearance21 = New Infragistics.Win.Appearance()
        Dim UltraStatusPanel8 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
        Appearance22 = New Infragistics.Win.Appearance()
        Dim UltraToolbar1 As Infragistics.Win.UltraWinToolbars.UltraToolbar = New Infragistics.Win.UltraWinToolbars.UltraToolbar(StringLookup.Decode("ᒮᒵᒿᒶᓊᓒᓗᒽᓘᓘᓕᓋᓊᓛ"))
        ButtonTool4 = New Infragistics.Win.UltraWinToolbars.ButtonTool(StringLookup.Decode("ᒷᓎᓠ"))
        ButtonTool5 = New Infragistics.Win.UltraWinToolbars.ButtonTool(StringLookup.Decode("ᒸᓙᓎᓗ"))
        ButtonTool16 = New Infragistics.Win.UltraWinToolbars.ButtonTool(StringLookup.Decode("ᒼᓊᓟᓎ"))
        ButtonTool6 = New Infragistics.Win.UltraWinToolbars.ButtonTool(StringLookup.Decode("ᒭᓎᓕᓎᓝᓎ"))
        StateButtonTool3 = New Infragistics.Win.UltraWinToolbars.StateButtonTool(StringLookup.Decode("ᒲᓗᒹᓕᓊᓌᓎᒮᓍᓒᓝ"), StringLookup.Decode(""))
        ButtonTool7 = New Infragistics.Win.UltraWinToolbars.ButtonTool(StringLookup.Decode("ᒹᓛᓘᓙᓎᓛᓝᓒᓎᓜ"))
        ButtonTool8 = New Infragistics.Win.UltraWinToolbars.ButtonTool(StringLookup.Decode("ᒱᓒᓎᓛᓊᓛᓌᓑᓢᒬᓕᓘᓜᓎ"))
        ButtonTool9 = New Infragistics.Win.UltraWinToolbars.ButtonTool(StringLookup.Decode("ᒻᓎᓙᓘᓛᓝ"))
        ButtonTool10 = New Infragistics.Win.UltraWinToolbars.ButtonTool(StringLookup.Decode("ᒯᓒᓗᓍ"))
        ButtonTool11 = New Infragistics.Win.UltraWinToolbars.ButtonTool(StringLookup.Decode("ᒪᓍᓍᒽᓘᒵᓒᓜᓝ"))
        ButtonTool13 = New Infragistics.Win.UltraWinToolbars.ButtonTool(StringLookup.Decode("ᒮᓡᓌᓎᓕ"))
        ButtonTool14 = New Infragistics.Win.UltraWinToolbars.ButtonTool(StringLookup.Decode("ᒶᓎᓜᓜᓊᓐᓒᓗᓐ"))
        ButtonTool15 = New Infragistics.Win.UltraWinToolbars.ButtonTool(StringLookup.Decode("ᒻᓎᓏᓛᓎᓜᓑ"))
        StateButtonTool4 = New Infragistics.Win.UltraWinToolbars.StateButtonTool(StringLookup.Decode("ᒹᓛᓎᓟᓒᓎᓠ"), StringLookup.Decode(""))
        ButtonTool18 = New Infragistics.Win.UltraWinToolbars.ButtonTool(StringLookup.Decode("ᒶᓊᓗᓊᓐᓎᒪᓕᓎᓛᓝᓜ"))
        ButtonTool1 = New Infragistics.Win.UltraWinToolbars.ButtonTool(StringLookup.Decode("ᒷᓎᓠ"))
        Appearance3 = New Infragistics.Win.Appearance()
        ButtonTool12 = New Infragistics.Win.UltraWinToolbars.ButtonTool(StringLookup.Decode("ᒸᓙᓎᓗ"))
        Appearance4 = New Infragistics.Win.Appearance()
        ButtonTool20 = New Infragistics.Win.UltraWinToolbars.ButtonTool(StringLookup.Decode("ᒭᓎᓕᓎᓝᓎ"))
        Appearance5 = New Infragistics.Win.Appearance()
        StateButtonTool1 = New Infragistics.Win.UltraWinToolbars.StateButtonTool(StringLookup.Decode("ᒲᓗᒹᓕᓊᓌᓎᒮᓍᓒᓝ"), StringLookup.Decode(""))
        Appearance16 = New Infragistics.Win.Appearance()
        ButtonTool21 = New Infragistics.Win.UltraWinToolbars.ButtonTool(StringLookup.Decode("ᒹᓛᓘᓙᓎᓛᓝᓒᓎᓜ"))
        Appearance6 = New Infragistics.Win.Appearance()
        ButtonTool22 = New Infragistics.Win.UltraWinToolbars.ButtonTool(StringLookup.Decode("ᒱᓒᓎᓛᓊᓛᓌᓑᓢᒬᓕᓘᓜᓎ"))
        Appearance7 = New Infragistics.Win.Appearance()
        ButtonTool23 = New Infragistics.Win.UltraWinToolbars.ButtonTool(StringLookup.Decode("ᒻᓎᓙᓘᓛᓝ"))
        Appearance8 = New Infragistics.Win.Appearance()
        ButtonTool24 = New Infragistics.Win.UltraWinToolbars.ButtonTool(StringLookup.Decode("ᒯᓒᓗᓍ"))
        Appearance9 = New Infragistics.Win.Appearance()
        ButtonTool25 = New Infragistics.Win.UltraWinToolbars.ButtonTool(StringLookup.Decode("ᒪᓍᓍᒽᓘᒵᓒᓜᓝ"))
        Appearance10 = New Infragistics.Win.Appearance()
        ButtonTool26 = New Infragistics.Win.UltraWinToolbars.ButtonTool(StringLookup.Decode("ᒮᓡᓌᓎᓕ"))
        Appearance12 = New Infragistics.Win.Appearance()
        ButtonTool2 = New Infragistics.Win.UltraWinToolbars.ButtonTool(StringLookup.Decode("ᒶᓎᓜᓜᓊᓐᓒᓗᓐ"))
        Appearance13 = New Infragistics.Win.Appearance()
        ButtonTool3 = New Infragistics.Win.UltraWinToolbars.ButtonTool(StringLookup.Decode("ᒻᓎᓏᓛᓎᓜᓑ"))
        Appearance14 = New Infragistics.Win.Appearance()
        StateButtonTool2 = New Infragistics.Win.UltraWinToolbars.StateButtonTool(StringLookup.Decode("ᒹᓛᓎᓟᓒᓎᓠ"), StringLookup.Decode(""))
        Appearance15 = New Infragistics.Win.Appearance()
        ButtonTool17 = New Infragistics.Win.UltraWinToolbars.ButtonTool(StringLookup.Decode("ᒼᓊᓟᓎ"))
        Appearance17 = New Infragistics.Win.Appearance()
        ButtonTool19 = New Infragistics.Win.UltraWinToolbars.ButtonTool(StringLookup.Decode("ᒶᓊᓗᓊᓐᓎᒪᓕᓎᓛᓝᓜ"))
        Appearance19 = New Infragistics.Win.Appearance()
        Me.imgListToolbar = New System.Windows.Forms.ImageList(Me._components)
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me._components)
        Me.pnlWaiting = New Infragistics.Win.Misc.UltraGroupBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblElapsed = New System.Windows.Forms.Label()
        Me.txtElapsed = New System.Windows.Forms.TextBox()
        Me.lblWaiting = New System.Windows.Forms.Label()
        Me.ELVContextMenu = New System.Windows.Forms.ContextMenu()
        Me.mnuNew = New System.Windows.Forms.MenuItem()
        Me.mnuOpen = New System.Windows.Forms.MenuItem()
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.mnuDelete = New System.Windows.Forms.MenuItem()
        Me.MenuItem2 = New System.Windows.Forms.MenuItem()
        Me.mnuViewExtension = New System.Windows.Forms.MenuItem()
        Me.mnuViewExtensionSeparator = New System.Windows.Forms.MenuItem()
        Me.mnuMergeRecords = New System.Windows.Forms.MenuItem()
        Me.mnuAddToList = New System.Windows.Forms.MenuItem()
        Me.MenuItem3 = New System.Windows.Forms.MenuItem()
        Me.mnuReportWizard = New System.Windows.Forms.MenuItem()
        Me.mnuPrintRecord = New System.Windows.Forms.MenuItem()
        Me.mnuPrintView = New System.Windows.Forms.MenuItem()
        Me.MessagingSeperator = New System.Windows.Forms.MenuItem()
        Me.mnuMessaging = New System.Windows.Forms.MenuItem()
        Me.MenuItem5 = New System.Windows.Forms.MenuItem()
        Me.mnuRecordHistory = New System.Windows.Forms.MenuItem()
        Me.mnuObjectViewer = New System.Windows.Forms.MenuItem()
        Me.mnuRefresh = New System.Windows.Forms.MenuItem()
        Me.mnuAutoResizeColumn = New System.Windows.Forms.MenuItem()
        Me.mnuViewProperties = New System.Windows.Forms.MenuItem()
        Me.ClearRowSelectionMenu = New System.Windows.Forms.MenuItem()
        Me.mnuSelectAll = New System.Windows.Forms.MenuItem()
        Me.mnuSendTo = New System.Windows.Forms.MenuItem()
        Me.mnuMailRecipient = New System.Windows.Forms.MenuItem()
        Me.tmrWaiting = New System.Windows.Forms.Timer(Me._components)
        Me.fgMain = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.lblCaption = New Infragistics.Win.Misc.UltraLabel()
        Me.sBar = New Infragistics.Win.UltraWinStatusBar.UltraStatusBar()
        Me.imgListStatusbar = New System.Windows.Forms.ImageList(Me._components)
        Me.EntityListView_Fill_Panel = New System.Windows.Forms.Panel()
        Me._EntityListView_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me.uToolbar = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me._components)
        Me._EntityListView_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._EntityListView_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._EntityListView_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me.imgELV = New System.Windows.Forms.ImageList(Me._components)
        Me.toolTip = New System.Windows.Forms.ToolTip(Me._components)
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlWaiting, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlWaiting.SuspendLayout()
        CType(Me.fgMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.EntityListView_Fill_Panel.SuspendLayout()
        CType(Me.uToolbar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'imgListToolbar
        '
        Me.imgListToolbar.ImageStream = CType(resources.GetObject(StringLookup.Decode("ᓒᓖᓐᒵᓒᓜᓝᒽᓘᓘᓕᓋᓊᓛᒗᒲᓖᓊᓐᓎᒼᓝᓛᓎᓊᓖ")), System.Windows.Forms.ImageListStreamer)
        Me.imgListToolbar.TransparentColor = System.Drawing.Color.Transparent
        Me.imgListToolbar.Images.SetKeyName(0, StringLookup.Decode("ᓗᓎᓠᓈᓎᓗᓊᓋᓕᓎᒗᓙᓗᓐ"))
        Me.imgListToolbar.Images.SetKeyName(1, StringLookup.Decode("ᓘᓙᓎᓗᓈᓎᓗᓊᓋᓕᓎᒗᓙᓗᓐ"))
        Me.imgListToolbar.Images.SetKeyName(2, StringLookup.Decode("ᓍᓎᓕᓎᓝᓎᓈᓎᓗᓊᓋᓕᓎᒗᓙᓗᓐ"))
        Me.imgListToolbar.Images.SetKeyName(3, StringLookup.Decode("ᓟᓒᓎᓠᓈᓙᓛᓘᓙᓎᓛᓝᓒᓎᓜᓈᓎᓗᓊᓋᓕᓎᒗᓙᓗᓐ"))
        Me.imgListToolbar.Images.SetKeyName(4, StringLookup.Decode("ᓛᓎᓙᓘᓛᓝᓈᓠᓒᓣᓊᓛᓍᓈᓎᓗᓊᓋᓕᓎᒗᓙᓗᓐ"))
        Me.imgListToolbar.Images.SetKeyName(5, StringLookup.Decode("ᓏᓒᓗᓍᓈᒚᒟᒗᓙᓗᓐ"))
        Me.imgListToolbar.Images.SetKeyName(6, StringLookup.Decode(""))
        Me.imgListToolbar.Images.SetKeyName(7, StringLookup.Decode("ᓒᓗᓝᓎᓐᓛᓊᓝᓎᓈᓠᓒᓝᓑᓈᓁᒵᓈᓎᓗᓊᓋᓕᓎᒗᓙᓗᓐ"))
        Me.imgListToolbar.Images.SetKeyName(8, StringLookup.Decode("ᒻᓎᓏᓛᓎᓜᓑᓈᒚᒟᒗᓙᓗᓐ"))
        Me.imgListToolbar.Images.SetKeyName(9, StringLookup.Decode("ᓖᓎᓜᓜᓊᓐᓒᓗᓐᓈᒚᒟᒗᓙᓗᓐ"))
        Me.imgListToolbar.Images.SetKeyName(10, StringLookup.Decode("ᓠᓒᓣᓊᓛᓍᓈᓎᓗᓊᓋᓕᓎᒗᓙᓗᓐ"))
        Me.imgListToolbar.Images.SetKeyName(11, StringLookup.Decode("ᒲᓗᓈᒹᓕᓊᓌᓎᓈᒮᓍᓒᓝᒗᓒᓌᓘ"))
        Me.imgListToolbar.Images.SetKeyName(12, StringLookup.Decode("ᓌᓕᓘᓜᓎᓈᓊᓕᓕᓈᓑᓒᓎᓛᓊᓛᓌᓑᓒᓎᓜᓈᒚᒟᒗᓙᓗᓐ"))
        Me.imgListToolbar.Images.SetKeyName(13, StringLookup.Decode("ᓑᓎᓕᓙᓈᒚᒟᒗᓙᓗᓐ"))
        Me.imgListToolbar.Images.SetKeyName(14, StringLookup.Decode("ᓙᓛᓎᓟᓒᓎᓠᓈᓘᓗᒗᓓᓙᓐ"))
        Me.imgListToolbar.Images.SetKeyName(15, StringLookup.Decode("ᓜᓊᓟᓎᓈᓗᓎᓠᒗᓒᓌᓘ"))
        Me.imgListToolbar.Images.SetKeyName(16, StringLookup.Decode("ᒼᓢᓖᓋᓘᓕᒉᓀᓊᓛᓗᓒᓗᓐᒉᒛᒗᓙᓗᓐ"))
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'pnlWaiting
        '
        Me.pnlWaiting.BackColorInternal = System.Drawing.Color.Transparent
        Me.pnlWaiting.Controls.Add(Me.cmdCancel)
        Me.pnlWaiting.Controls.Add(Me.Label1)
        Me.pnlWaiting.Controls.Add(Me.lblElapsed)
        Me.pnlWaiting.Controls.Add(Me.txtElapsed)
        Me.pnlWaiting.Controls.Add(Me.lblWaiting)
        Me.pnlWaiting.Location = New System.Drawing.Point(0, 3)
        Me.pnlWaiting.Name = StringLookup.Decode("ᓙᓗᓕᓀᓊᓒᓝᓒᓗᓐ")
        Me.pnlWaiting.Size = New System.Drawing.Size(691, 465)
        Me.pnlWaiting.TabIndex = 3
        Me.pnlWaiting.ViewStyle = CType(3, Infragistics.Win.Misc.GroupBoxViewStyle)
        Me.pnlWaiting.Visible = False
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.cmdCancel.Location = New System.Drawing.Point(5, 2)
        Me.cmdCancel.Name = StringLookup.Decode("ᓌᓖᓍᒬᓊᓗᓌᓎᓕ")
        Me.cmdCancel.Size = New System.Drawing.Size(80, 21)
        Me.cmdCancel.TabIndex = 6
        Me.cmdCancel.Text = StringLookup.Decode("ᒬᓊᓗᓌᓎᓕ")
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.Label1.Location = New System.Drawing.Point(1129, 5)
        Me.Label1.Name = StringLookup.Decode("ᒵᓊᓋᓎᓕᒚ")
        Me.Label1.Size = New System.Drawing.Size(49, 16)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = StringLookup.Decode("ᓜᓎᓌᓘᓗᓍᓜ")
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblElapsed
        '
        Me.lblElapsed.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.lblElapsed.Location = New System.Drawing.Point(940, 5)
        Me.lblElapsed.Name = StringLookup.Decode("ᓕᓋᓕᒮᓕᓊᓙᓜᓎᓍ")
        Me.lblElapsed.Size = New System.Drawing.Size(128, 16)
        Me.lblElapsed.TabIndex = 3
        Me.lblElapsed.Text = StringLookup.Decode("ᒮᓕᓊᓙᓜᓎᓍ")
        Me.lblElapsed.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtElapsed
        '
        Me.txtElapsed.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.txtElapsed.Enabled = False
        Me.txtElapsed.Location = New System.Drawing.Point(1071, 3)
        Me.txtElapsed.Name = StringLookup.Decode("ᓝᓡᓝᒮᓕᓊᓙᓜᓎᓍ")
        Me.txtElapsed.Size = New System.Drawing.Size(56, 20)
        Me.txtElapsed.TabIndex = 2
        Me.txtElapsed.Text = StringLookup.Decode("ᒽᓎᓡᓝᒫᓘᓡᒚ")
        Me.txtElapsed.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblWaiting
        '
        Me.lblWaiting.Location = New System.Drawing.Point(90, 6)
        Me.lblWaiting.Name = StringLookup.Decode("ᓕᓋᓕᓀᓊᓒᓝᓒᓗᓐ")
        Me.lblWaiting.Size = New System.Drawing.Size(352, 18)
        Me.lblWaiting.TabIndex = 0
        Me.lblWaiting.Text = StringLookup.Decode("ᒮᓡᓎᓌᓞᓝᓒᓗᓐᒉᒿᓒᓎᓠᒗᒗᒗ")
        '
        'ELVContextMenu
        '
        Me.ELVContextMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuNew, Me.mnuOpen, Me.MenuItem1, Me.mnuDelete, Me.MenuItem2, Me.mnuViewExtension, Me.mnuViewExtensionSeparator, Me.mnuMergeRecords, Me.mnuAddToList, Me.MenuItem3, Me.mnuReportWizard, Me.mnuPrintRecord, Me.mnuPrintView, Me.MessagingSeperator, Me.mnuMessaging, Me.MenuItem5, Me.mnuRecordHistory, Me.mnuObjectViewer, Me.mnuRefresh, Me.mnuAutoResizeColumn, Me.mnuViewProperties, Me.ClearRowSelectionMenu, Me.mnuSelectAll, Me.mnuSendTo})
        '
        'mnuNew
        '
        Me.mnuNew.Index = 0
        Me.mnuNew.Shortcut = System.Windows.Forms.Shortcut.CtrlN
        Me.mnuNew.Text = StringLookup.Decode("ᒏᒷᓎᓠᒉᒻᓎᓌᓘᓛᓍ")
        '
        'mnuOpen
        '
        Me.mnuOpen.DefaultItem = True
        Me.mnuOpen.Index = 1
        Me.mnuOpen.Shortcut = System.Windows.Forms.Shortcut.CtrlO
        Me.mnuOpen.Text = StringLookup.Decode("ᒏᒸᓙᓎᓗᒉᒻᓎᓌᓘᓛᓍ")
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 2
        Me.MenuItem1.Text = StringLookup.Decode("ᒖ")
        '
        'mnuDelete
        '
        Me.mnuDelete.Index = 3
        Me.mnuDelete.Shortcut = System.Windows.Forms.Shortcut.Del
        Me.mnuDelete.Text = StringLookup.Decode("ᒏᒭᓎᓕᓎᓝᓎ")
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 4
        Me.MenuItem2.Text = StringLookup.Decode("ᒖ")
        '
        'mnuViewExtension
        '
        Me.mnuViewExtension.Index = 5
        Me.mnuViewExtension.Text = StringLookup.Decode("ᒥᒎᒮᓗᓝᓒᓝᓢᒭᓒᓜᓙᓕᓊᓢᒷᓊᓖᓎᒎᒧᒉᒸᓙᓝᓒᓘᓗᓜ")
        Me.mnuViewExtension.Visible = False
        '
        'mnuViewExtensionSeparator
        '
        Me.mnuViewExtensionSeparator.Index = 6
        Me.mnuViewExtensionSeparator.Text = StringLookup.Decode("ᒖ")
        Me.mnuViewExtensionSeparator.Visible = False
        '
        'mnuMergeRecords
        '
        Me.mnuMergeRecords.Index = 7
        Me.mnuMergeRecords.Text = StringLookup.Decode("ᒶᓎᓛᒏᓐᓎᒉᒻᓎᓌᓘᓛᓍᓜ")
        '
        'mnuAddToList
        '
        Me.mnuAddToList.Index = 8
        Me.mnuAddToList.Shortcut = System.Windows.Forms.Shortcut.CtrlA
        Me.mnuAddToList.Text = StringLookup.Decode("ᒏᒪᓍᓍᒉᓝᓘᒉᒵᓒᓜᓝ")
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 9
        Me.MenuItem3.Text = StringLookup.Decode("ᒖ")
        '
        'mnuReportWizard
        '
        Me.mnuReportWizard.Index = 10
        Me.mnuReportWizard.Shortcut = System.Windows.Forms.Shortcut.CtrlR
        Me.mnuReportWizard.Text = StringLookup.Decode("ᒻᓎᓙᓘᓛᓝᒉᒏᓀᓒᓣᓊᓛᓍ")
        '
        'mnuPrintRecord
        '
        Me.mnuPrintRecord.Index = 11
        Me.mnuPrintRecord.Text = StringLookup.Decode("ᒹᓛᓒᓗᓝᒉᒻᓎᓌᓘᓛᓍ")
        '
        'mnuPrintView
        '
        Me.mnuPrintView.Index = 12
        Me.mnuPrintView.Text = StringLookup.Decode("ᒹᓛᓒᓗᓝᒉᒿᓒᓎᓠ")
        '
        'MessagingSeperator
        '
        Me.MessagingSeperator.Index = 13
        Me.MessagingSeperator.Text = StringLookup.Decode("ᒖ")
        '
        'mnuMessaging
        '
        Me.mnuMessaging.Index = 14
        Me.mnuMessaging.Shortcut = System.Windows.Forms.Shortcut.CtrlM
        Me.mnuMessaging.Text = StringLookup.Decode("ᒏᒶᓎᓜᓜᓊᓐᓒᓗᓐ")
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 15
        Me.MenuItem5.Text = StringLookup.Decode("ᒖ")
        '
        'mnuRecordHistory
        '
        Me.mnuRecordHistory.Index = 16
        Me.mnuRecordHistory.Shortcut = System.Windows.Forms.Shortcut.CtrlH
        Me.mnuRecordHistory.Text = StringLookup.Decode("ᒻᓎᓌᓘᓛᓍᒉᒏᒱᓒᓜᓝᓘᓛᓢ")
        '
        'mnuObjectViewer
        '
        Me.mnuObjectViewer.Index = 17
        Me.mnuObjectViewer.Text = StringLookup.Decode("ᒸᓋᓓᓎᓌᓝᒉᒿᓒᓎᓠᓎᓛ")
        '
        'mnuRefresh
        '
        Me.mnuRefresh.Index = 18
        Me.mnuRefresh.Shortcut = System.Windows.Forms.Shortcut.F5
        Me.mnuRefresh.Text = StringLookup.Decode("ᒏᒻᓎᓏᓛᓎᓜᓑ")
        '
        'mnuAutoResizeColumn
        '
        Me.mnuAutoResizeColumn.Index = 19
        Me.mnuAutoResizeColumn.Shortcut = System.Windows.Forms.Shortcut.ShiftF5
        Me.mnuAutoResizeColumn.Text = StringLookup.Decode("ᒪᓞᓝᓘᒉᒖᒉᒻᓎᓜᓒᓣᓎᒉᒬᓘᓕᓞᓖᓗ")
        '
        'mnuViewProperties
        '
        Me.mnuViewProperties.Index = 20
        Me.mnuViewProperties.Shortcut = System.Windows.Forms.Shortcut.F8
        Me.mnuViewProperties.Text = StringLookup.Decode("ᒏᒿᓒᓎᓠᒉᒹᓛᓘᓙᓎᓛᓝᓒᓎᓜ")
        '
        'ClearRowSelectionMenu
        '
        Me.ClearRowSelectionMenu.Index = 21
        Me.ClearRowSelectionMenu.Text = StringLookup.Decode("ᒬᓕᓎᓊᓛᒉᒻᓎᓌᓘᓛᓍᒉᒼᓎᓕᓎᓌᓝᓒᓘᓗ")
        '
        'mnuSelectAll
        '
        Me.mnuSelectAll.Index = 22
        Me.mnuSelectAll.Text = StringLookup.Decode("ᒏᒼᓎᓕᓎᓌᓝᒉᒪᓕᓕ")
        '
        'mnuSendTo
        '
        Me.mnuSendTo.Index = 23
        Me.mnuSendTo.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuMailRecipient})
        Me.mnuSendTo.Text = StringLookup.Decode("ᒼᓎᓗᓍᒉᒽᓘ")
        '
        'mnuMailRecipient
        '
        Me.mnuMailRecipient.Index = 0
        Me.mnuMailRecipient.Text = StringLookup.Decode("ᒶᓊᓒᓕᒉᒻᓎᓌᓒᓙᓒᓎᓗᓝ")
        '
        'fgMain
        '
        Me.fgMain.AllowEditing = False
        Me.fgMain.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.fgMain.AutoClipboard = True
        Me.fgMain.AutoSearch = C1.Win.C1FlexGrid.AutoSearchEnum.FromCursor
        Me.fgMain.ColumnInfo = StringLookup.Decode("ᒞᒕᒙᒕᒙᒕᒙᒕᒙᒕᒡᒞᒕᒬᓘᓕᓞᓖᓗᓜᒣ")
        Me.fgMain.ContextMenu = Me.ELVContextMenu
        Me.fgMain.ExtendLastCol = True
        Me.fgMain.Font = New System.Drawing.Font(StringLookup.Decode("ᒽᓊᓑᓘᓖᓊ"), 8.0!)
        Me.fgMain.Location = New System.Drawing.Point(0, 23)
        Me.fgMain.Name = StringLookup.Decode("ᓏᓐᒶᓊᓒᓗ")
        Me.fgMain.Rows.Count = 1
        Me.fgMain.Rows.DefaultSize = 17
        Me.fgMain.Rows.MinSize = 17
        Me.fgMain.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox
        Me.fgMain.ShowThemedHeaders = CType(1, C1.Win.C1FlexGrid.ShowThemedHeadersEnum)
        Me.fgMain.Size = New System.Drawing.Size(690, 180)
        Me.fgMain.StyleInfo = resources.GetString(StringLookup.Decode("ᓏᓐᒶᓊᓒᓗᒗᒼᓝᓢᓕᓎᒲᓗᓏᓘ"))
        Me.fgMain.TabIndex = 10
        Me.fgMain.VisualStyle = CType(1, C1.Win.C1FlexGrid.VisualStyle)
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = StringLookup.Decode("ᒼᓙᓕᓒᓝᒬᓘᓗᓝᓊᓒᓗᓎᓛᒚ")
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.BackColor = System.Drawing.Color.Transparent
        Me.SplitContainer1.Panel1.Controls.Add(Me.lblCaption)
        Me.SplitContainer1.Panel1.Controls.Add(Me.fgMain)
        Me.SplitContainer1.Panel1MinSize = 0
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.BackColor = System.Drawing.Color.MediumPurple
        Me.SplitContainer1.Panel2MinSize = 0
        Me.SplitContainer1.Size = New System.Drawing.Size(691, 420)
        Me.SplitContainer1.SplitterDistance = 264
        Me.SplitContainer1.TabIndex = 11
        '
        'lblCaption
        '
        Appearance2.BackColor = System.Drawing.Color.Silver
        Appearance2.BackColor2 = System.Drawing.Color.Transparent
        Appearance2.BackGradientStyle = CType(2, Infragistics.Win.GradientStyle)
        Appearance2.TextTrimming = CType(9, Infragistics.Win.TextTrimming)
        Me.lblCaption.Appearance = Appearance2
        Me.lblCaption.BorderStyleInner = CType(1, Infragistics.Win.UIElementBorderStyle)
        Me.lblCaption.BorderStyleOuter = CType(1, Infragistics.Win.UIElementBorderStyle)
        Me.lblCaption.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblCaption.Font = New System.Drawing.Font(StringLookup.Decode("ᒿᓎᓛᓍᓊᓗᓊ"), 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCaption.Location = New System.Drawing.Point(0, 0)
        Me.lblCaption.Name = StringLookup.Decode("ᓕᓋᓕᒬᓊᓙᓝᓒᓘᓗ")
        Me.lblCaption.Size = New System.Drawing.Size(691, 24)
        Me.lblCaption.TabIndex = 12
        '
        'sBar
        '
        Me.sBar.BorderStylePanel = CType(7, Infragistics.Win.UIElementBorderStyle)
        Me.sBar.ImageList = Me.imgListStatusbar
        Me.sBar.Location = New System.Drawing.Point(0, 446)
        Me.sBar.Name = StringLookup.Decode("ᓜᒫᓊᓛ")
        UltraStatusPanel1.Key = StringLookup.Decode("ᒼᓝᓊᓝᓞᓜ")
        UltraStatusPanel1.SizingMode = CType(3, Infragistics.Win.UltraWinStatusBar.PanelSizingMode)
        Appearance1.Image = StringLookup.Decode("ᓏᓒᓛᓜᓝᒗᓙᓗᓐ")
        UltraStatusPanel2.Appearance = Appearance1
        UltraStatusPanel2.Key = StringLookup.Decode("ᒯᓒᓛᓜᓝ")
        UltraStatusPanel2.SizingMode = CType(1, Infragistics.Win.UltraWinStatusBar.PanelSizingMode)
        UltraStatusPanel2.Style = CType(1, Infragistics.Win.UltraWinStatusBar.PanelStyle)
        UltraStatusPanel2.ToolTipText = StringLookup.Decode("ᒶᓘᓟᓎᒉᓝᓘᒉᒯᓒᓛᓜᓝᒉᒹᓊᓐᓎ")
        UltraStatusPanel2.Width = 25
        Appearance11.Image = StringLookup.Decode("ᓋᓊᓌᓔᒗᓙᓗᓐ")
        UltraStatusPanel3.Appearance = Appearance11
        UltraStatusPanel3.Key = StringLookup.Decode("ᒫᓊᓌᓔ")
        UltraStatusPanel3.SizingMode = CType(1, Infragistics.Win.UltraWinStatusBar.PanelSizingMode)
        UltraStatusPanel3.Style = CType(1, Infragistics.Win.UltraWinStatusBar.PanelStyle)
        UltraStatusPanel3.ToolTipText = StringLookup.Decode("ᒶᓘᓟᓎᒉᓝᓘᒉᒹᓛᓎᓟᓒᓘᓞᓜᒉᒹᓊᓐᓎ")
        UltraStatusPanel3.Width = 25
        Appearance23.TextHAlignAsString = StringLookup.Decode("ᒬᓎᓗᓝᓎᓛ")
        UltraStatusPanel4.Appearance = Appearance23
        UltraStatusPanel4.Key = StringLookup.Decode("ᒬᓞᓛᓛᓎᓗᓝᒹᓊᓐᓎ")
        UltraStatusPanel4.MinWidth = 40
        UltraStatusPanel4.SizingMode = CType(1, Infragistics.Win.UltraWinStatusBar.PanelSizingMode)
        UltraStatusPanel4.Style = CType(1, Infragistics.Win.UltraWinStatusBar.PanelStyle)
        UltraStatusPanel4.Text = StringLookup.Decode("ᒬᓞᓛᓛᓎᓗᓝᒉᒹᓊᓐᓎ")
        UltraStatusPanel4.ToolTipText = StringLookup.Decode("ᒬᓞᓛᓛᓎᓗᓝᒉᒹᓊᓐᓎᒗᒉᒬᓕᓒᓌᓔᒉᓝᓘᒉᒮᓗᓝᓎᓛᒉᒹᓊᓐᓎᒉᒷᓞᓖᓋᓎᓛ")
        UltraStatusPanel4.Width = 50
        Appearance18.Image = StringLookup.Decode("ᓗᓎᓡᓝᒗᓙᓗᓐ")
        UltraStatusPanel5.Appearance = Appearance18
        UltraStatusPanel5.Key = StringLookup.Decode("ᒷᓎᓡᓝ")
        UltraStatusPanel5.SizingMode = CType(1, Infragistics.Win.UltraWinStatusBar.PanelSizingMode)
        UltraStatusPanel5.Style = CType(1, Infragistics.Win.UltraWinStatusBar.PanelStyle)
        UltraStatusPanel5.ToolTipText = StringLookup.Decode("ᒶᓘᓟᓎᒉᓝᓘᒉᒷᓎᓡᓝᒉᒹᓊᓐᓎ")
        UltraStatusPanel5.Width = 25
        Appearance20.Image = StringLookup.Decode("ᓕᓊᓜᓝᒗᓙᓗᓐ")
        UltraStatusPanel6.Appearance = Appearance20
        UltraStatusPanel6.Key = StringLookup.Decode("ᒵᓊᓜᓝ")
        UltraStatusPanel6.SizingMode = CType(1, Infragistics.Win.UltraWinStatusBar.PanelSizingMode)
        UltraStatusPanel6.Style = CType(1, Infragistics.Win.UltraWinStatusBar.PanelStyle)
        UltraStatusPanel6.ToolTipText = StringLookup.Decode("ᒶᓘᓟᓎᒉᓝᓘᒉᒵᓊᓜᓝᒉᒹᓊᓐᓎ")
        UltraStatusPanel6.Width = 25
        Appearance21.TextHAlignAsString = StringLookup.Decode("ᒵᓎᓏᓝ")
        UltraStatusPanel7.Appearance = Appearance21
        UltraStatusPanel7.Key = StringLookup.Decode("ᒽᓘᓝᓊᓕᒹᓊᓐᓎᓜ")
        UltraStatusPanel7.MinWidth = 60
        UltraStatusPanel7.SizingMode = CType(1, Infragistics.Win.UltraWinStatusBar.PanelSizingMode)
        UltraStatusPanel7.Text = StringLookup.Decode("ᒷᓞᓖᓋᓎᓛᒉᓘᓏᒉᒹᓊᓐᓎᓜ")
        UltraStatusPanel7.ToolTipText = StringLookup.Decode("ᒷᓞᓖᓋᓎᓛᒉᓘᓏᒉᒹᓊᓐᓎᓜ")
        UltraStatusPanel7.Width = 75
        Appearance22.TextHAlignAsString = StringLookup.Decode("ᒬᓎᓗᓝᓎᓛ")
        UltraStatusPanel8.Appearance = Appearance22
        UltraStatusPanel8.Key = StringLookup.Decode("ᒻᓎᓌᓘᓛᓍᒬᓘᓞᓗᓝ")
        UltraStatusPanel8.MinWidth = 40
        UltraStatusPanel8.SizingMode = CType(1, Infragistics.Win.UltraWinStatusBar.PanelSizingMode)
        UltraStatusPanel8.Text = StringLookup.Decode("ᒷᓞᓖᓋᓎᓛᒉᓘᓏᒉᒻᓎᓌᓘᓛᓍᓜ")
        UltraStatusPanel8.ToolTipText = StringLookup.Decode("ᒷᓞᓖᓋᓎᓛᒉᓘᓏᒉᒻᓎᓌᓘᓛᓍᓜ")
        UltraStatusPanel8.Width = 75
        Me.sBar.Panels.AddRange(New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel() {UltraStatusPanel1, UltraStatusPanel2, UltraStatusPanel3, UltraStatusPanel4, UltraStatusPanel5, UltraStatusPanel6, UltraStatusPanel7, UltraStatusPanel8})
        Me.sBar.Size = New System.Drawing.Size(691, 25)
        Me.sBar.TabIndex = 13
        Me.sBar.Text = StringLookup.Decode("ᒾᓕᓝᓛᓊᒼᓝᓊᓝᓞᓜᒫᓊᓛᒚ")
        Me.sBar.ViewStyle = CType(4, Infragistics.Win.UltraWinStatusBar.ViewStyle)
        '
        'imgListStatusbar
        '
        Me.imgListStatusbar.ImageStream = CType(resources.GetObject(StringLookup.Decode("ᓒᓖᓐᒵᓒᓜᓝᒼᓝᓊᓝᓞᓜᓋᓊᓛᒗᒲᓖᓊᓐᓎᒼᓝᓛᓎᓊᓖ")), System.Windows.Forms.ImageListStreamer)
        Me.imgListStatusbar.TransparentColor = System.Drawing.Color.Transparent
        Me.imgListStatusbar.Images.SetKeyName(0, StringLookup.Decode("ᓏᓒᓛᓜᓝᒗᓙᓗᓐ"))
        Me.imgListStatusbar.Images.SetKeyName(1, StringLookup.Decode("ᓋᓊᓌᓔᒗᓙᓗᓐ"))
        Me.imgListStatusbar.Images.SetKeyName(2, StringLookup.Decode("ᓗᓎᓡᓝᒗᓙᓗᓐ"))
        Me.imgListStatusbar.Images.SetKeyName(3, StringLookup.Decode("ᓕᓊᓜᓝᒗᓙᓗᓐ"))
        '
        'EntityListView_Fill_Panel
        '
        Me.EntityListView_Fill_Panel.Controls.Add(Me.SplitContainer1)
        Me.EntityListView_Fill_Panel.Cursor = System.Windows.Forms.Cursors.Default
        Me.EntityListView_Fill_Panel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EntityListView_Fill_Panel.Location = New System.Drawing.Point(0, 26)
        Me.EntityListView_Fill_Panel.Name = StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᓈᒯᓒᓕᓕᓈᒹᓊᓗᓎᓕ")
        Me.EntityListView_Fill_Panel.Size = New System.Drawing.Size(691, 420)
        Me.EntityListView_Fill_Panel.TabIndex = 7
        '
        '_EntityListView_Toolbars_Dock_Area_Left
        '
        Me._EntityListView_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._EntityListView_Toolbars_Dock_Area_Left.BackColor = System.Drawing.Color.FromArgb(191, 219, 255)
        Me._EntityListView_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._EntityListView_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._EntityListView_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 26)
        Me._EntityListView_Toolbars_Dock_Area_Left.Name = StringLookup.Decode("ᓈᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᓈᒽᓘᓘᓕᓋᓊᓛᓜᓈᒭᓘᓌᓔᓈᒪᓛᓎᓊᓈᒵᓎᓏᓝ")
        Me._EntityListView_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 420)
        Me._EntityListView_Toolbars_Dock_Area_Left.ToolbarsManager = Me.uToolbar
        '
        'uToolbar
        '
        Me.uToolbar.DesignerFlags = 1
        Me.uToolbar.DockWithinContainer = Me
        Me.uToolbar.ImageListSmall = Me.imgListToolbar
        Me.uToolbar.LockToolbars = True
        Me.uToolbar.RuntimeCustomizationOptions = CType(0, Infragistics.Win.UltraWinToolbars.RuntimeCustomizationOptions)
        Me.uToolbar.ShowFullMenusDelay = 500
        Me.uToolbar.ShowQuickCustomizeButton = False
        Me.uToolbar.Style = CType(5, Infragistics.Win.UltraWinToolbars.ToolbarStyle)
        UltraToolbar1.DockedColumn = 0
        UltraToolbar1.DockedRow = 0
        ButtonTool16.InstanceProps.IsFirstInGroup = True
        ButtonTool6.InstanceProps.IsFirstInGroup = True
        StateButtonTool3.InstanceProps.IsFirstInGroup = True
        ButtonTool7.InstanceProps.IsFirstInGroup = True
        ButtonTool8.InstanceProps.IsFirstInGroup = True
        ButtonTool11.InstanceProps.IsFirstInGroup = True
        ButtonTool14.InstanceProps.IsFirstInGroup = True
        ButtonTool15.InstanceProps.IsFirstInGroup = True
        StateButtonTool4.InstanceProps.IsFirstInGroup = True
        ButtonTool18.InstanceProps.IsFirstInGroup = True
        UltraToolbar1.NonInheritedTools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool4, ButtonTool5, ButtonTool16, ButtonTool6, StateButtonTool3, ButtonTool7, ButtonTool8, ButtonTool9, ButtonTool10, ButtonTool11, ButtonTool13, ButtonTool14, ButtonTool15, StateButtonTool4, ButtonTool18})
        UltraToolbar1.Text = StringLookup.Decode("ᒵᓒᓜᓝᒉᒿᓒᓎᓠᒉᒖᒉᒶᓊᓒᓗ")
        Me.uToolbar.Toolbars.AddRange(New Infragistics.Win.UltraWinToolbars.UltraToolbar() {UltraToolbar1})
        Me.uToolbar.ToolbarSettings.AllowCustomize = Infragistics.Win.DefaultableBoolean.[False]
        Me.uToolbar.ToolbarSettings.AllowHiding = Infragistics.Win.DefaultableBoolean.[False]
        Me.uToolbar.ToolbarSettings.FillEntireRow = Infragistics.Win.DefaultableBoolean.[True]
        Appearance3.Image = 0
        ButtonTool1.SharedProps.AppearancesSmall.Appearance = Appearance3
        ButtonTool1.SharedProps.Caption = StringLookup.Decode("ᒷᓎᓠ")
        ButtonTool1.SharedProps.DisplayStyle = CType(1, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle)
        ButtonTool1.SharedProps.Shortcut = System.Windows.Forms.Shortcut.CtrlN
        Appearance4.Image = 1
        ButtonTool12.SharedProps.AppearancesSmall.Appearance = Appearance4
        ButtonTool12.SharedProps.Caption = StringLookup.Decode("ᒸᓙᓎᓗ")
        ButtonTool12.SharedProps.DisplayStyle = CType(1, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle)
        ButtonTool12.SharedProps.Shortcut = System.Windows.Forms.Shortcut.CtrlO
        Appearance5.Image = 2
        ButtonTool20.SharedProps.AppearancesSmall.Appearance = Appearance5
        ButtonTool20.SharedProps.Caption = StringLookup.Decode("ᒭᓎᓕᓎᓝᓎ")
        ButtonTool20.SharedProps.DisplayStyle = CType(1, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle)
        ButtonTool20.SharedProps.Shortcut = System.Windows.Forms.Shortcut.CtrlD
        Appearance16.Image = 11
        StateButtonTool1.SharedProps.AppearancesSmall.Appearance = Appearance16
        StateButtonTool1.SharedProps.Caption = StringLookup.Decode("ᒲᓗᒉᒹᓕᓊᓌᓎᒉᒮᓍᓒᓝ")
        StateButtonTool1.SharedProps.DisplayStyle = CType(4, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle)
        StateButtonTool1.SharedProps.Shortcut = System.Windows.Forms.Shortcut.CtrlE
        Appearance6.Image = 3
        ButtonTool21.SharedProps.AppearancesSmall.Appearance = Appearance6
        ButtonTool21.SharedProps.Caption = StringLookup.Decode("ᒹᓛᓘᓙᓎᓛᓝᓒᓎᓜ")
        ButtonTool21.SharedProps.Shortcut = System.Windows.Forms.Shortcut.F8
        Appearance7.Image = 12
        ButtonTool22.SharedProps.AppearancesSmall.Appearance = Appearance7
        ButtonTool22.SharedProps.Caption = StringLookup.Decode("ᒬᓕᓘᓜᓎᒉᒪᓕᓕᒉᒱᓒᓎᓛᓊᓛᓌᓑᓒᓎᓜ")
        Appearance8.Image = 4
        ButtonTool23.SharedProps.AppearancesSmall.Appearance = Appearance8
        ButtonTool23.SharedProps.Caption = StringLookup.Decode("ᒻᓎᓙᓘᓛᓝᓜ")
        ButtonTool23.SharedProps.DisplayStyle = CType(4, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle)
        ButtonTool23.SharedProps.Shortcut = System.Windows.Forms.Shortcut.CtrlR
        Appearance9.Image = 5
        ButtonTool24.SharedProps.AppearancesSmall.Appearance = Appearance9
        ButtonTool24.SharedProps.Caption = StringLookup.Decode("ᒯᓒᓗᓍ")
        ButtonTool24.SharedProps.Shortcut = System.Windows.Forms.Shortcut.CtrlF
        Appearance10.Image = 6
        ButtonTool25.SharedProps.AppearancesSmall.Appearance = Appearance10
        ButtonTool25.SharedProps.Caption = StringLookup.Decode("ᒪᓍᓍᒉᒽᓘᒉᒵᓒᓜᓝ")
        ButtonTool25.SharedProps.DisplayStyle = CType(4, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle)
        Appearance12.Image = 7
        ButtonTool26.SharedProps.AppearancesSmall.Appearance = Appearance12
        ButtonTool26.SharedProps.Caption = StringLookup.Decode("ᒮᓡᓌᓎᓕ")
        Appearance13.Image = 9
        ButtonTool2.SharedProps.AppearancesSmall.Appearance = Appearance13
        ButtonTool2.SharedProps.Caption = StringLookup.Decode("ᒶᓎᓜᓜᓊᓐᓒᓗᓐ")
        ButtonTool2.SharedProps.DisplayStyle = CType(1, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle)
        Appearance14.Image = 8
        ButtonTool3.SharedProps.AppearancesSmall.Appearance = Appearance14
        ButtonTool3.SharedProps.Caption = StringLookup.Decode("ᒻᓎᓏᓛᓎᓜᓑ")
        ButtonTool3.SharedProps.Shortcut = System.Windows.Forms.Shortcut.CtrlF5
        Appearance15.Image = 14
        StateButtonTool2.SharedProps.AppearancesSmall.Appearance = Appearance15
        StateButtonTool2.SharedProps.Caption = StringLookup.Decode("ᒹᓛᓎᓟᓒᓎᓠ")
        StateButtonTool2.SharedProps.DisplayStyle = CType(4, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle)
        Appearance17.Image = 15
        ButtonTool17.SharedProps.AppearancesSmall.Appearance = Appearance17
        ButtonTool17.SharedProps.Caption = StringLookup.Decode("ᒼᓊᓟᓎ")
        Appearance19.Image = 16
        ButtonTool19.SharedProps.AppearancesSmall.Appearance = Appearance19
        ButtonTool19.SharedProps.Caption = StringLookup.Decode("ᒶᓊᓗᓊᓐᓎᒉᒪᓕᓎᓛᓝᓜ")
        Me.uToolbar.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool1, ButtonTool12, ButtonTool20, StateButtonTool1, ButtonTool21, ButtonTool22, ButtonTool23, ButtonTool24, ButtonTool25, ButtonTool26, ButtonTool2, ButtonTool3, StateButtonTool2, ButtonTool17, ButtonTool19})
        ' Tools that the code enables or reads by name and that no toolbar shows.
        Me.uToolbar.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {New Infragistics.Win.UltraWinToolbars.ButtonTool("Undo"), New Infragistics.Win.UltraWinToolbars.ButtonTool("FilterDefault"), New Infragistics.Win.UltraWinToolbars.ButtonTool("PreviewSplitter"), New Infragistics.Win.UltraWinToolbars.StateButtonTool("RelatedDataMode", ""), New Infragistics.Win.UltraWinToolbars.ButtonTool("mnuGotoParent")})
        '
        '_EntityListView_Toolbars_Dock_Area_Right
        '
        Me._EntityListView_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._EntityListView_Toolbars_Dock_Area_Right.BackColor = System.Drawing.Color.FromArgb(191, 219, 255)
        Me._EntityListView_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._EntityListView_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        Me._EntityListView_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(691, 26)
        Me._EntityListView_Toolbars_Dock_Area_Right.Name = StringLookup.Decode("ᓈᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᓈᒽᓘᓘᓕᓋᓊᓛᓜᓈᒭᓘᓌᓔᓈᒪᓛᓎᓊᓈᒻᓒᓐᓑᓝ")
        Me._EntityListView_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 420)
        Me._EntityListView_Toolbars_Dock_Area_Right.ToolbarsManager = Me.uToolbar
        '
        '_EntityListView_Toolbars_Dock_Area_Top
        '
        Me._EntityListView_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._EntityListView_Toolbars_Dock_Area_Top.BackColor = System.Drawing.Color.FromArgb(191, 219, 255)
        Me._EntityListView_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._EntityListView_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
        Me._EntityListView_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
        Me._EntityListView_Toolbars_Dock_Area_Top.Name = StringLookup.Decode("ᓈᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᓈᒽᓘᓘᓕᓋᓊᓛᓜᓈᒭᓘᓌᓔᓈᒪᓛᓎᓊᓈᒽᓘᓙ")
        Me._EntityListView_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(691, 26)
        Me._EntityListView_Toolbars_Dock_Area_Top.ToolbarsManager = Me.uToolbar
        '
        '_EntityListView_Toolbars_Dock_Area_Bottom
        '
        Me._EntityListView_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._EntityListView_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.Color.FromArgb(191, 219, 255)
        Me._EntityListView_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._EntityListView_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me._EntityListView_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 446)
        Me._EntityListView_Toolbars_Dock_Area_Bottom.Name = StringLookup.Decode("ᓈᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᓈᒽᓘᓘᓕᓋᓊᓛᓜᓈᒭᓘᓌᓔᓈᒪᓛᓎᓊᓈᒫᓘᓝᓝᓘᓖ")
        Me._EntityListView_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(691, 0)
        Me._EntityListView_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.uToolbar
        '
        'imgELV
        '
        Me.imgELV.ImageStream = CType(resources.GetObject(StringLookup.Decode("ᓒᓖᓐᒮᒵᒿᒗᒲᓖᓊᓐᓎᒼᓝᓛᓎᓊᓖ")), System.Windows.Forms.ImageListStreamer)
        Me.imgELV.TransparentColor = System.Drawing.Color.Transparent
        Me.imgELV.Images.SetKeyName(0, StringLookup.Decode("ᓙᓕᓞᓜᒼᓒᓐᓗ"))
        Me.imgELV.Images.SetKeyName(1, StringLookup.Decode("ᓙᓕᓞᓜᒼᓒᓐᓗᒸᓗ"))
        Me.imgELV.Images.SetKeyName(2, StringLookup.Decode("ᓖᓒᓗᓞᓜᒼᓒᓐᓗ"))
        Me.imgELV.Images.SetKeyName(3, StringLookup.Decode("ᓖᓒᓗᓞᓜᒼᓒᓐᓗᒸᓗ"))
        Me.imgELV.Images.SetKeyName(4, StringLookup.Decode("ᒮᓛᓛᓘᓛᒛᒝ"))
        '
        'toolTip
        '
        Me.toolTip.AutomaticDelay = 250
        Me.toolTip.IsBalloon = True
        '
        'EntityListView
        '
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.pnlWaiting)
        Me.Controls.Add(Me.EntityListView_Fill_Panel)
        Me.Controls.Add(Me._EntityListView_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._EntityListView_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._EntityListView_Toolbars_Dock_Area_Top)
        Me.Controls.Add(Me._EntityListView_Toolbars_Dock_Area_Bottom)
        Me.Controls.Add(Me.sBar)
        Me.Font = New System.Drawing.Font(StringLookup.Decode("ᒽᓊᓑᓘᓖᓊ"), 8.0!)
        Me.Name = StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠ")
        Me.Size = New System.Drawing.Size(691, 471)
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlWaiting, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlWaiting.ResumeLayout(False)
        Me.pnlWaiting.PerformLayout()
        CType(Me.fgMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.EntityListView_Fill_Panel.ResumeLayout(False)
        CType(Me.uToolbar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub
End Class
