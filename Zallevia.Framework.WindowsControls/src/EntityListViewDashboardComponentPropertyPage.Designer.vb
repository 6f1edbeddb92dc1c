Partial Class EntityListViewDashboardComponentPropertyPage
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents txtCaption As Zallevia.Framework.WindowsControls.ZalleviaTextBox
    Friend WithEvents lnkEntity As Zallevia.Framework.WindowsControls.ZalleviaLinkBox
    Friend WithEvents tabProperties As Infragistics.Win.UltraWinTabControl.UltraTabControl
    Friend WithEvents tpGeneral As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents tpNewRecordParams As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents gbViewType As System.Windows.Forms.GroupBox
    Friend WithEvents rdoViewID As System.Windows.Forms.RadioButton
    Friend WithEvents rdoSQL As System.Windows.Forms.RadioButton
    Friend WithEvents lnkView As Zallevia.Framework.WindowsControls.ZalleviaLinkBox
    Friend WithEvents txtSQL As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtNewRecordParameters As System.Windows.Forms.TextBox
    Friend WithEvents UltraTabSharedControlsPage1 As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Control Designer
    ' It can be modified using the Control Designer.  Do not modify it
    ' using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim UltraTab1 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab2 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Me.txtCaption = New Zallevia.Framework.WindowsControls.ZalleviaTextBox
        Me.lnkEntity = New Zallevia.Framework.WindowsControls.ZalleviaLinkBox
        Me.gbViewType = New System.Windows.Forms.GroupBox
        Me.rdoSQL = New System.Windows.Forms.RadioButton
        Me.rdoViewID = New System.Windows.Forms.RadioButton
        Me.tabProperties = New Infragistics.Win.UltraWinTabControl.UltraTabControl
        Me.tpGeneral = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.lnkView = New Zallevia.Framework.WindowsControls.ZalleviaLinkBox
        Me.txtSQL = New System.Windows.Forms.TextBox
        Me.tpNewRecordParams = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.txtNewRecordParameters = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.UltraTabSharedControlsPage1 = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
        Me.gbViewType.SuspendLayout()
        CType(Me.tabProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabProperties.SuspendLayout()
        Me.tpGeneral.SuspendLayout()
        Me.tpNewRecordParams.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtCaption
        '
        Me.txtCaption.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCaption.BackColor = System.Drawing.Color.Transparent
        Me.txtCaption.DataControl = Nothing
        Me.txtCaption.DataField = Nothing
        Me.txtCaption.DisableGeDataTransfer = False
        Me.txtCaption.FormatString = ""
        Me.txtCaption.LabelAutoSize = False
        Me.txtCaption.LabelFont = New System.Drawing.Font(Global.StringLookup.Decode("ᒽᓊᓑᓘᓖᓊ"), 8.0!)
        Me.txtCaption.LabelRequiredFont = New System.Drawing.Font(Global.StringLookup.Decode("ᒽᓊᓑᓘᓖᓊ"), 8.25!)
        Me.txtCaption.LabelSize = New System.Drawing.Size(80, 18)
        Me.txtCaption.LabelText = Global.StringLookup.Decode("ᒬᓊᓙᓝᓒᓘᓗ")
        Me.txtCaption.LabelTextAlign = System.Drawing.ContentAlignment.TopRight
        Me.txtCaption.Location = New System.Drawing.Point(2, 2)
        Me.txtCaption.Margin = New System.Windows.Forms.Padding(2)
        Me.txtCaption.MaxLength = 32767
        Me.txtCaption.MultiLine = False
        Me.txtCaption.Name = Global.StringLookup.Decode("ᓝᓡᓝᒬᓊᓙᓝᓒᓘᓗ")
        Me.txtCaption.PasswordChar = Global.Microsoft.VisualBasic.ChrW(0)
        Me.txtCaption.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.txtCaption.ShowLabel = True
        Me.txtCaption.Size = New System.Drawing.Size(398, 21)
        Me.txtCaption.TabIndex = 0
        Me.txtCaption.TextAlign = System.Windows.Forms.HorizontalAlignment.Left
        Me.txtCaption.Value = Global.StringLookup.Decode("")
        '
        'lnkEntity
        '
        Me.lnkEntity.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lnkEntity.BackColor = System.Drawing.Color.Transparent
        Me.lnkEntity.DataControl = Nothing
        Me.lnkEntity.DataField = Nothing
        Me.lnkEntity.DisabledLinkColor = System.Drawing.SystemColors.ControlText
        Me.lnkEntity.DisabledLinkFont = New System.Drawing.Font(Global.StringLookup.Decode("ᒽᓊᓑᓘᓖᓊ"), 8.0!)
        Me.lnkEntity.DisableGeDataTransfer = True
        Me.lnkEntity.EntityID = CType(0, Long)
        Me.lnkEntity.EntityName = Global.StringLookup.Decode("ᒮᓗᓝᓒᓝᓒᓎᓜ")
        Me.lnkEntity.HiddenFilter = Nothing
        Me.lnkEntity.HyperlinkEnabled = True
        Me.lnkEntity.LabelAutoSize = False
        Me.lnkEntity.LabelFont = New System.Drawing.Font(Global.StringLookup.Decode("ᒽᓊᓑᓘᓖᓊ"), 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkEntity.LabelRequiredFont = New System.Drawing.Font(Global.StringLookup.Decode("ᒽᓊᓑᓘᓖᓊ"), 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkEntity.LabelSize = New System.Drawing.Size(80, 17)
        Me.lnkEntity.LabelText = Global.StringLookup.Decode("ᒮᓗᓝᓒᓝᓢ")
        Me.lnkEntity.LabelTextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lnkEntity.LinkBoxEnabled = True
        Me.lnkEntity.LinkColor = System.Drawing.SystemColors.HotTrack
        Me.lnkEntity.LinkCursor = System.Windows.Forms.Cursors.Hand
        Me.lnkEntity.LinkFont = New System.Drawing.Font(Global.StringLookup.Decode("ᒽᓊᓑᓘᓖᓊ"), 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkEntity.Location = New System.Drawing.Point(2, 27)
        Me.lnkEntity.LookupCursor = System.Windows.Forms.Cursors.WaitCursor
        Me.lnkEntity.Margin = New System.Windows.Forms.Padding(2)
        Me.lnkEntity.Name = Global.StringLookup.Decode("ᓕᓗᓔᒮᓗᓝᓒᓝᓢ")
        Me.lnkEntity.NewRecordParameterString = Nothing
        Me.lnkEntity.RecordID = -1
        Me.lnkEntity.RecordName = Nothing
        Me.lnkEntity.ShowLabel = True
        Me.lnkEntity.Size = New System.Drawing.Size(398, 20)
        Me.lnkEntity.TabIndex = 1
        Me.lnkEntity.Value = CType(-1, Long)
        Me.lnkEntity.ValueField = Zallevia.Framework.WindowsControls.BoundListBoxValueField.GetValueFromDB
        '
        'gbViewType
        '
        Me.gbViewType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbViewType.Controls.Add(Me.rdoSQL)
        Me.gbViewType.Controls.Add(Me.rdoViewID)
        Me.gbViewType.Location = New System.Drawing.Point(2, 52)
        Me.gbViewType.Name = Global.StringLookup.Decode("ᓐᓋᒿᓒᓎᓠᒽᓢᓙᓎ")
        Me.gbViewType.Size = New System.Drawing.Size(398, 40)
        Me.gbViewType.TabIndex = 2
        Me.gbViewType.TabStop = False
        Me.gbViewType.Text = Global.StringLookup.Decode("ᒿᓒᓎᓠᒉᒽᓢᓙᓎ")
        '
        'rdoSQL
        '
        Me.rdoSQL.Font = New System.Drawing.Font(Global.StringLookup.Decode("ᒽᓊᓑᓘᓖᓊ"), 8.0!)
        Me.rdoSQL.Location = New System.Drawing.Point(144, 17)
        Me.rdoSQL.Name = Global.StringLookup.Decode("ᓛᓍᓘᒼᒺᒵ")
        Me.rdoSQL.Size = New System.Drawing.Size(130, 16)
        Me.rdoSQL.TabIndex = 1
        Me.rdoSQL.Text = Global.StringLookup.Decode("ᒬᓞᓜᓝᓘᓖᒉᒿᓒᓎᓠᒉᒼᒺᒵ")
        '
        'rdoViewID
        '
        Me.rdoViewID.Checked = True
        Me.rdoViewID.Font = New System.Drawing.Font(Global.StringLookup.Decode("ᒽᓊᓑᓘᓖᓊ"), 8.0!)
        Me.rdoViewID.Location = New System.Drawing.Point(8, 17)
        Me.rdoViewID.Name = Global.StringLookup.Decode("ᓛᓍᓘᒿᓒᓎᓠᒲᒭ")
        Me.rdoViewID.Size = New System.Drawing.Size(130, 16)
        Me.rdoViewID.TabIndex = 0
        Me.rdoViewID.TabStop = True
        Me.rdoViewID.Text = Global.StringLookup.Decode("ᒵᓒᓗᓔᒉᓝᓘᒉᓎᓡᓒᓜᓝᓒᓗᓐᒉᒿᓒᓎᓠ")
        '
        'tabProperties
        '
        Me.tabProperties.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabProperties.Controls.Add(Me.tpGeneral)
        Me.tabProperties.Controls.Add(Me.tpNewRecordParams)
        Me.tabProperties.Controls.Add(Me.UltraTabSharedControlsPage1)
        Me.tabProperties.Location = New System.Drawing.Point(2, 96)
        Me.tabProperties.Name = Global.StringLookup.Decode("ᓝᓊᓋᒹᓛᓘᓙᓎᓛᓝᓒᓎᓜ")
        Me.tabProperties.SharedControlsPage = Me.UltraTabSharedControlsPage1
        Me.tabProperties.Size = New System.Drawing.Size(398, 176)
        Me.tabProperties.TabIndex = 3
        UltraTab1.Key = Global.StringLookup.Decode("ᓝᓙᒰᓎᓗᓎᓛᓊᓕ")
        UltraTab1.TabPage = Me.tpGeneral
        UltraTab1.Text = Global.StringLookup.Decode("ᒰᓎᓗᓎᓛᓊᓕ")
        UltraTab2.Key = Global.StringLookup.Decode("ᓝᓙᒷᓎᓠᒻᓎᓌᓘᓛᓍᒹᓊᓛᓊᓖᓜ")
        UltraTab2.TabPage = Me.tpNewRecordParams
        UltraTab2.Text = Global.StringLookup.Decode("ᒷᓎᓠᒉᒻᓎᓌᓘᓛᓍᒉᒹᓊᓛᓊᓖᓎᓝᓎᓛᓜ")
        Me.tabProperties.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab1, UltraTab2})
        '
        'tpGeneral
        '
        Me.tpGeneral.Controls.Add(Me.lnkView)
        Me.tpGeneral.Controls.Add(Me.txtSQL)
        Me.tpGeneral.Location = New System.Drawing.Point(2, 24)
        Me.tpGeneral.Name = Global.StringLookup.Decode("ᓝᓙᒰᓎᓗᓎᓛᓊᓕ")
        Me.tpGeneral.Size = New System.Drawing.Size(394, 150)
        '
        'lnkView
        '
        Me.lnkView.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lnkView.BackColor = System.Drawing.Color.Transparent
        Me.lnkView.DataControl = Nothing
        Me.lnkView.DataField = Nothing
        Me.lnkView.DisabledLinkColor = System.Drawing.SystemColors.ControlText
        Me.lnkView.DisabledLinkFont = New System.Drawing.Font(Global.StringLookup.Decode("ᒶᓒᓌᓛᓘᓜᓘᓏᓝᒉᒼᓊᓗᓜᒉᒼᓎᓛᓒᓏ"), 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkView.DisableGeDataTransfer = True
        Me.lnkView.EntityID = CType(0, Long)
        Me.lnkView.EntityName = Global.StringLookup.Decode("ᒿᓒᓎᓠᓜ")
        Me.lnkView.HiddenFilter = Nothing
        Me.lnkView.HyperlinkEnabled = True
        Me.lnkView.LabelAutoSize = True
        Me.lnkView.LabelFont = New System.Drawing.Font(Global.StringLookup.Decode("ᒶᓒᓌᓛᓘᓜᓘᓏᓝᒉᒼᓊᓗᓜᒉᒼᓎᓛᓒᓏ"), 8.25!, System.Drawing.FontStyle.Underline)
        Me.lnkView.LabelRequiredFont = New System.Drawing.Font(Global.StringLookup.Decode("ᒶᓒᓌᓛᓘᓜᓘᓏᓝᒉᒼᓊᓗᓜᒉᒼᓎᓛᓒᓏ"), 8.25!, System.Drawing.FontStyle.Underline)
        Me.lnkView.LabelSize = New System.Drawing.Size(67, 13)
        Me.lnkView.LabelText = Global.StringLookup.Decode("ᒾᓜᓎᓛᒐᓜᒉᒿᓒᓎᓠᓜ")
        Me.lnkView.LabelTextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lnkView.LinkBoxEnabled = True
        Me.lnkView.LinkColor = System.Drawing.SystemColors.HotTrack
        Me.lnkView.LinkCursor = System.Windows.Forms.Cursors.Hand
        Me.lnkView.LinkFont = New System.Drawing.Font(Global.StringLookup.Decode("ᒶᓒᓌᓛᓘᓜᓘᓏᓝᒉᒼᓊᓗᓜᒉᒼᓎᓛᓒᓏ"), 8.25!, System.Drawing.FontStyle.Underline)
        Me.lnkView.Location = New System.Drawing.Point(8, 8)
        Me.lnkView.LookupCursor = System.Windows.Forms.Cursors.WaitCursor
        Me.lnkView.Margin = New System.Windows.Forms.Padding(2)
        Me.lnkView.Name = Global.StringLookup.Decode("ᓕᓗᓔᒿᓒᓎᓠ")
        Me.lnkView.NewRecordParameterString = Nothing
        Me.lnkView.RecordID = -1
        Me.lnkView.RecordName = Nothing
        Me.lnkView.ShowLabel = True
        Me.lnkView.Size = New System.Drawing.Size(374, 20)
        Me.lnkView.TabIndex = 0
        Me.lnkView.Value = CType(-1, Long)
        Me.lnkView.ValueField = Zallevia.Framework.WindowsControls.BoundListBoxValueField.GetValueFromDB
        '
        'txtSQL
        '
        Me.txtSQL.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSQL.Location = New System.Drawing.Point(8, 8)
        Me.txtSQL.Multiline = True
        Me.txtSQL.Name = Global.StringLookup.Decode("ᓝᓡᓝᒼᒺᒵ")
        Me.txtSQL.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtSQL.Size = New System.Drawing.Size(374, 136)
        Me.txtSQL.TabIndex = 1
        '
        'tpNewRecordParams
        '
        Me.tpNewRecordParams.Controls.Add(Me.txtNewRecordParameters)
        Me.tpNewRecordParams.Controls.Add(Me.Label1)
        Me.tpNewRecordParams.Location = New System.Drawing.Point(-10000, -10000)
        Me.tpNewRecordParams.Name = Global.StringLookup.Decode("ᓝᓙᒷᓎᓠᒻᓎᓌᓘᓛᓍᒹᓊᓛᓊᓖᓜ")
        Me.tpNewRecordParams.Size = New System.Drawing.Size(394, 150)
        '
        'txtNewRecordParameters
        '
        Me.txtNewRecordParameters.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNewRecordParameters.Location = New System.Drawing.Point(7, 50)
        Me.txtNewRecordParameters.Multiline = True
        Me.txtNewRecordParameters.Name = Global.StringLookup.Decode("ᓝᓡᓝᒷᓎᓠᒻᓎᓌᓘᓛᓍᒹᓊᓛᓊᓖᓎᓝᓎᓛᓜ")
        Me.txtNewRecordParameters.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtNewRecordParameters.Size = New System.Drawing.Size(376, 96)
        Me.txtNewRecordParameters.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = Global.StringLookup.Decode("ᒵᓊᓋᓎᓕᒚ")
        Me.Label1.Size = New System.Drawing.Size(302, 40)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = Global.StringLookup.Decode("ᒮᓗᓝᓎᓛᒉᓊᒉᓙᓊᓛᓊᓖᒉᓜᓝᓛᓒᓗᓐᒉᓋᓎᓕᓘᓠᒗᒉᒮᓡᓊᓖᓙᓕᓎᒉᒹᓊᓛᓊᓖᒉᒼᓝᓛᓒᓗᓐᒉᒹᒪᒻᒪᒶᒼᒑᒯᓒᓎᓕᓍᒚᒦᒿᓊᓕᓞᓎᒚᓥᒯᓒᓎᓕᓍᒛᒦᒿᓊᓕᓞᓎᒛᒒ")
        '
        'UltraTabSharedControlsPage1
        '
        Me.UltraTabSharedControlsPage1.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabSharedControlsPage1.Name = Global.StringLookup.Decode("ᒾᓕᓝᓛᓊᒽᓊᓋᒼᓑᓊᓛᓎᓍᒬᓘᓗᓝᓛᓘᓕᓜᒹᓊᓐᓎᒚ")
        Me.UltraTabSharedControlsPage1.Size = New System.Drawing.Size(394, 150)
        '
        'EntityListViewDashboardComponentPropertyPage
        '
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.tabProperties)
        Me.Controls.Add(Me.gbViewType)
        Me.Controls.Add(Me.lnkEntity)
        Me.Controls.Add(Me.txtCaption)
        Me.Font = New System.Drawing.Font(Global.StringLookup.Decode("ᒽᓊᓑᓘᓖᓊ"), 8.0!)
        Me.Name = Global.StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒭᓊᓜᓑᓋᓘᓊᓛᓍᒬᓘᓖᓙᓘᓗᓎᓗᓝᒹᓛᓘᓙᓎᓛᓝᓢᒹᓊᓐᓎ")
        Me.Size = New System.Drawing.Size(408, 280)
        Me.gbViewType.ResumeLayout(False)
        CType(Me.tabProperties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabProperties.ResumeLayout(False)
        Me.tpGeneral.ResumeLayout(False)
        Me.tpGeneral.PerformLayout()
        Me.tpNewRecordParams.ResumeLayout(False)
        Me.tpNewRecordParams.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
