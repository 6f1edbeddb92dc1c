Partial Friend Class EntityListForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents elvView As Zallevia.Framework.WindowsControls.EntityListView
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(EntityListForm))
        Me.elvView = New Zallevia.Framework.WindowsControls.EntityListView
        Me.SuspendLayout()
        '
        'elvView
        '
        Me.elvView.AllowDeleteRecord = True
        Me.elvView.AllowNewRecord = True
        Me.elvView.AllowOpenRecord = True
        Me.elvView.AllowSorting = True
        Me.elvView.AlternateRowBackColor = System.Drawing.SystemColors.Info
        Me.elvView.AutoResize = Zallevia.Framework.WindowsControls.EntityListView.ELVResize.NoResize
        Me.elvView.Caption = ""
        Me.elvView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.elvView.EnableHierarchy = True
        Me.elvView.EnablePaging = True
        Me.elvView.EntityID = -1
        Me.elvView.EntityName = ""
        Me.elvView.Location = New System.Drawing.Point(0, 0)
        Me.elvView.Mode = CType(-1, Zallevia.Framework.DigitalDashboard.DashboardMode)
        Me.elvView.Name = "elvView"
        Me.elvView.NewRecordParameters = ""
        Me.elvView.PageSize = 1000
        Me.elvView.RowBackColor = System.Drawing.SystemColors.Window
        Me.elvView.ShowCaption = True
        Me.elvView.ShowStatusBar = True
        Me.elvView.ShowToolbar = True
        Me.elvView.Size = New System.Drawing.Size(544, 357)
        Me.elvView.State = CType(-1, Zallevia.Framework.DigitalDashboard.ComponentState)
        Me.elvView.TabIndex = 0
        Me.elvView.ViewID = -1
        Me.elvView.ViewSQL = ""
        '
        'EntityListForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(544, 357)
        Me.Controls.Add(Me.elvView)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "ELVComponentTestForm"
        Me.Text = "ELV Component Test Form"
        Me.ResumeLayout(False)

    End Sub

End Class
