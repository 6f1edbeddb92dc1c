' Small working stand-in for Infragistics.Win.UltraWinTabControl, written for this project from its callers in 003: a strip of tab buttons over the page of the selected tab.
Namespace Infragistics.Win.UltraWinTabControl

    Public Class UltraTabPageControl
        Inherits Panel

        Public Property Tab As UltraTab
            Get
                Return _tab
            End Get
            Friend Set(value As UltraTab)
                _tab = value
            End Set
        End Property
        Private _tab As UltraTab
    End Class

    Public Class UltraTabSharedControlsPage
        Inherits Panel
    End Class

    Public Class UltraTab
        Friend ReadOnly Button As New ToolStripButton()
        Public Property Key As String

        Public Property Text As String
            Get
                Return Button.Text
            End Get
            Set(value As String)
                Button.Text = value
            End Set
        End Property

        Public Property TabPage As UltraTabPageControl
            Get
                Return _page
            End Get
            Set(value As UltraTabPageControl)
                _page = value
                If value IsNot Nothing Then value.Tab = Me
            End Set
        End Property
        Private _page As UltraTabPageControl
    End Class

    Public Class UltraTabsCollection
        Friend ReadOnly Items As New List(Of UltraTab)
        Private ReadOnly _owner As UltraTabControl

        Friend Sub New(owner As UltraTabControl)
            _owner = owner
        End Sub

        Public Sub AddRange(tabs As UltraTab())
            For Each t As UltraTab In tabs
                Items.Add(t)
                _owner.Strip.Items.Add(t.Button)
                AddHandler t.Button.Click, Sub() _owner.SelectTab(t)
            Next
            _owner.SelectTab(If(_owner.Selected, Items.FirstOrDefault()))
        End Sub
    End Class

    Public Class UltraTabControl
        Inherits Control
        Implements ISupportInitialize
        Friend ReadOnly Strip As New ToolStrip() With {.Dock = DockStyle.None, .GripStyle = ToolStripGripStyle.Hidden}
        Friend Selected As UltraTab

        Public Sub New()
            Tabs = New UltraTabsCollection(Me)
            Controls.Add(Strip)
        End Sub

        Public ReadOnly Property Tabs As UltraTabsCollection

        Public Property SharedControlsPage As UltraTabSharedControlsPage

        Friend Sub SelectTab(tab As UltraTab)
            Selected = tab
            For Each t As UltraTab In Tabs.Items
                t.Button.Checked = t Is tab
                If t.TabPage IsNot Nothing Then t.TabPage.Visible = t Is tab
            Next
            ' The shared page is always hidden here, while in the real control the controls on the
            ' shared controls page appear on every tab.
            If SharedControlsPage IsNot Nothing Then SharedControlsPage.Visible = False
            PerformLayout()
        End Sub

        Protected Overrides Sub OnLayout(e As LayoutEventArgs)
            MyBase.OnLayout(e)
            Dim h As Integer = Strip.PreferredSize.Height
            Strip.SetBounds(0, 0, Width, h)
            If Selected IsNot Nothing AndAlso Selected.TabPage IsNot Nothing Then
                Selected.TabPage.SetBounds(2, h + 2, Math.Max(0, Width - 4), Math.Max(0, Height - h - 4))
            End If
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace
