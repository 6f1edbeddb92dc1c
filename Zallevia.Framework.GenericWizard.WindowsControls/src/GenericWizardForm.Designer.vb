Option Strict On
Option Explicit On 

Partial Class GenericWizardForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents WizMain As Zallevia.Framework.WindowsControls.WizardControl

    Friend WithEvents lblHidden As System.Windows.Forms.Label
    Friend WithEvents GWPictureBox As System.Windows.Forms.PictureBox

    Friend WithEvents StepList1 As Zallevia.Framework.WindowsControls.StepList

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GenericWizardForm))
        Me.WizMain = New Zallevia.Framework.WindowsControls.WizardControl
        Me.lblHidden = New System.Windows.Forms.Label
        Me.StepList1 = New Zallevia.Framework.WindowsControls.StepList
        Me.GWPictureBox = New System.Windows.Forms.PictureBox
        CType(Me.GWPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'WizMain
        '
        Me.WizMain.BackEnabled = True
        Me.WizMain.CancelEnabled = True
        Me.WizMain.CurrentStep = 0
        Me.WizMain.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.WizMain.FinishEnabled = True
        Me.WizMain.HelpEnabled = True
        Me.WizMain.Location = New System.Drawing.Point(0, 257)
        Me.WizMain.MinimumSize = New System.Drawing.Size(417, 28)
        Me.WizMain.Name = "WizMain"
        Me.WizMain.NextEnabled = True
        Me.WizMain.ShowBack = True
        Me.WizMain.ShowCancel = True
        Me.WizMain.ShowFinish = True
        Me.WizMain.ShowHelp = True
        Me.WizMain.ShowLine = True
        Me.WizMain.ShowNext = True
        Me.WizMain.Size = New System.Drawing.Size(542, 32)
        Me.WizMain.TabIndex = 0
        '
        'lblHidden
        '
        Me.lblHidden.AutoSize = True
        Me.lblHidden.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHidden.Location = New System.Drawing.Point(326, 241)
        Me.lblHidden.Name = "lblHidden"
        Me.lblHidden.Size = New System.Drawing.Size(204, 13)
        Me.lblHidden.TabIndex = 4
        Me.lblHidden.Text = "Hidden Label /n Short Text"
        Me.lblHidden.Visible = False
        '
        'StepList1
        '
        Me.StepList1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.StepList1.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StepList1.Location = New System.Drawing.Point(0, 140)
        Me.StepList1.Name = "StepList1"
        Me.StepList1.SelectedIndex = 0
        Me.StepList1.ShowHeader = False
        Me.StepList1.Size = New System.Drawing.Size(125, 111)
        Me.StepList1.TabIndex = 3
        '
        'GWPictureBox
        '
        Me.GWPictureBox.BackColor = System.Drawing.Color.Transparent
        Me.GWPictureBox.Location = New System.Drawing.Point(0, 2)
        Me.GWPictureBox.Name = "GWPictureBox"
        Me.GWPictureBox.Size = New System.Drawing.Size(125, 145)
        Me.GWPictureBox.TabIndex = 5
        Me.GWPictureBox.TabStop = False
        '
        'GenericWizardForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.ClientSize = New System.Drawing.Size(542, 289)
        Me.Controls.Add(Me.WizMain)
        Me.Controls.Add(Me.GWPictureBox)
        Me.Controls.Add(Me.lblHidden)
        Me.Controls.Add(Me.StepList1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "GenericWizardForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Generic Wizard"
        CType(Me.GWPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
