Partial Class DeleteFailureDialog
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
    Friend WithEvents flexErrors As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents lblInstructions As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DeleteFailureDialog))
        Me.flexErrors = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.btnClose = New System.Windows.Forms.Button
        Me.lblInstructions = New System.Windows.Forms.Label
        CType(Me.flexErrors, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'flexErrors
        '
        Me.flexErrors.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.flexErrors.AllowEditing = False
        resources.ApplyResources(Me.flexErrors, "flexErrors")
        Me.flexErrors.ExtendLastCol = True
        Me.flexErrors.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None
        Me.flexErrors.KeyActionEnter = C1.Win.C1FlexGrid.KeyActionEnum.None
        Me.flexErrors.Name = "flexErrors"
        Me.flexErrors.Rows.Count = 1
        Me.flexErrors.Rows.DefaultSize = 17
        Me.flexErrors.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.flexErrors.StyleInfo = resources.GetString("flexErrors.StyleInfo")
        Me.flexErrors.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2007Silver
        '
        'btnClose
        '
        resources.ApplyResources(Me.btnClose, "btnClose")
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnClose.Name = "btnClose"
        '
        'lblInstructions
        '
        resources.ApplyResources(Me.lblInstructions, "lblInstructions")
        Me.lblInstructions.Name = "lblInstructions"
        '
        'DeleteFailureDialog
        '
        Me.AcceptButton = Me.btnClose
        resources.ApplyResources(Me, "$this")
        Me.CancelButton = Me.btnClose
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.flexErrors)
        Me.Controls.Add(Me.lblInstructions)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DeleteFailureDialog"
        CType(Me.flexErrors, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
