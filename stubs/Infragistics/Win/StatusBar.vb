' Small working stand-in for Infragistics.Win.UltraWinStatusBar, written for this project from its callers in 003: a StatusStrip with one label per panel; button panels raise ButtonClick.
Namespace Infragistics.Win.UltraWinStatusBar

    Public Enum PanelStyle
        Text
        Button
    End Enum

    Public Enum PanelSizingMode
        [Default]
        Spring = 3
    End Enum

    Public Enum ViewStyle
        [Default]
    End Enum

    Public Class PanelEventArgs
        Inherits EventArgs

        Public Sub New(panel As UltraStatusPanel)
            Me.Panel = panel
        End Sub

        Public ReadOnly Property Panel As UltraStatusPanel
    End Class

    ''' <summary>One panel; Text and Visible show at once, the rest when the panel is added to the bar.</summary>
    Public Class UltraStatusPanel
        Friend ReadOnly Item As New ToolStripStatusLabel()

        Public Property Key As String
        ''' <summary>
        ''' Width and MinWidth are kept, but Apply never hands them to the label. A panel is
        ''' therefore sized by its text or by Spring, not by these values as in the real status bar.
        ''' </summary>
        Public Property Width As Integer
        Public Property MinWidth As Integer
        Public Property SizingMode As PanelSizingMode
        Public Property Style As PanelStyle
        Public Property Appearance As Appearance

        Public Property Text As String
            Get
                Return Item.Text
            End Get
            Set(value As String)
                Item.Text = value
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return Item.Available
            End Get
            Set(value As Boolean)
                Item.Available = value
            End Set
        End Property

        Public Property ToolTipText As String
            Get
                Return Item.ToolTipText
            End Get
            Set(value As String)
                Item.ToolTipText = value
            End Set
        End Property

        Friend Sub Apply()
            Item.Spring = SizingMode = PanelSizingMode.Spring
            Item.TextAlign = If(Item.Spring, ContentAlignment.MiddleLeft, ContentAlignment.MiddleCenter)
            If Appearance IsNot Nothing Then Appearance.ApplyImage(Item)
            If Style = PanelStyle.Button Then
                Item.BorderSides = ToolStripStatusLabelBorderSides.All
                Item.BorderStyle = Border3DStyle.Raised
            End If
        End Sub
    End Class

    Public Class StatusPanelsCollection
        Private ReadOnly _items As New List(Of UltraStatusPanel)
        Private ReadOnly _bar As UltraStatusBar

        Friend Sub New(bar As UltraStatusBar)
            _bar = bar
        End Sub

        Default Public ReadOnly Property Item(key As String) As UltraStatusPanel
            Get
                Dim i As Integer = IndexOf(key)
                If i < 0 Then Throw New KeyNotFoundException("No status panel with key '" & key & "'.")
                Return _items(i)
            End Get
        End Property

        Public Function IndexOf(key As String) As Integer
            Return _items.FindIndex(Function(p) p.Key = key)
        End Function

        Public Sub AddRange(panels As UltraStatusPanel())
            For Each p As UltraStatusPanel In panels
                _items.Add(p)
                _bar.Items.Add(p.Item)
                p.Apply()
                AddHandler p.Item.Click, Sub() _bar.OnPanelClick(p)
            Next
        End Sub
    End Class

    Public Class UltraStatusBar
        Inherits StatusStrip
        Private ReadOnly _panelApp As New Appearance()

        Public Sub New()
            SizingGrip = False
            ShowItemToolTips = True
            Panels = New StatusPanelsCollection(Me)
        End Sub

        Public Event ButtonClick As EventHandler(Of PanelEventArgs)

        Public ReadOnly Property Panels As StatusPanelsCollection
        ''' <summary>
        ''' BorderStylePanel and ViewStyle are only stored and nothing reads them, so the strip
        ''' keeps its default look.
        ''' </summary>
        Public Property BorderStylePanel As UIElementBorderStyle
        Public Property ViewStyle As ViewStyle

        ' Reading it schedules a repaint, which applies its ForeColor.
        Public ReadOnly Property PanelAppearance As Appearance
            Get
                Invalidate()
                Return _panelApp
            End Get
        End Property

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            If Not _panelApp.ForeColor.IsEmpty AndAlso ForeColor <> _panelApp.ForeColor Then ForeColor = _panelApp.ForeColor
            MyBase.OnPaint(e)
        End Sub

        Friend Sub OnPanelClick(p As UltraStatusPanel)
            If p.Style = PanelStyle.Button AndAlso Enabled Then RaiseEvent ButtonClick(Me, New PanelEventArgs(p))
        End Sub
    End Class
End Namespace
