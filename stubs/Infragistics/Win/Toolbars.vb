' Small working stand-in for Infragistics.Win.UltraWinToolbars, written for this project from its callers in 003: each toolbar shows as a ToolStrip in the top dock area and a click raises ToolClick.
Namespace Infragistics.Win.UltraWinToolbars

    Public Enum DockedPosition
        Top
        Bottom
        Left
        Right
    End Enum

    Public Enum ToolDisplayStyle
        [Default]
        ImageAndText
    End Enum

    Public Enum ToolbarStyle
        [Default]
    End Enum

    Public Enum RuntimeCustomizationOptions
        None
    End Enum

    Public Class AppearancesHolder
        Private _app As Appearance
        Public Property Appearance As Appearance
            Get
                If _app Is Nothing Then _app = New Appearance()
                Return _app
            End Get
            Set(value As Appearance)
                _app = value
            End Set
        End Property
    End Class

    ''' <summary>Properties shared by every instance of a tool key.</summary>
    Public Class SharedProps
        Inherits Infragistics.Shared.SubObjectBase
        Public Property Caption As String = ""
        Public Property ToolTipText As String = ""
        Public Property CustomizerCaption As String = ""
        Public Property Visible As Boolean = True
        Public Property Enabled As Boolean = True
        Public Property DisplayStyle As ToolDisplayStyle
        ''' <summary>
        ''' The value is only stored, and nothing here reacts to the key, whereas the real manager
        ''' runs the tool when its shortcut is pressed.
        ''' </summary>
        Public Property Shortcut As Shortcut
        Public ReadOnly Property AppearancesSmall As New AppearancesHolder()
    End Class

    Public Class InstanceProps
        Public Property IsFirstInGroup As Boolean
    End Class

    Public Class ToolBase
        Friend ReadOnly _sp As New SharedProps()
        Friend ReadOnly _ip As New InstanceProps()
        Friend Manager As UltraToolbarsManager

        Friend Sub New(key As String)
            Me.Key = key
        End Sub

        Public ReadOnly Property Key As String

        ' Every change goes through these getters, so reading one schedules a redraw of the toolbars.
        Public ReadOnly Property SharedProps As SharedProps
            Get
                If Manager IsNot Nothing Then Manager.Dirty()
                Return _sp
            End Get
        End Property

        Public ReadOnly Property InstanceProps As InstanceProps
            Get
                If Manager IsNot Nothing Then Manager.Dirty()
                Return _ip
            End Get
        End Property
    End Class

    Public Class ButtonTool
        Inherits ToolBase
        Public Sub New(key As String)
            MyBase.New(key)
        End Sub
    End Class

    Public Class StateButtonTool
        Inherits ToolBase
        Friend _checked As Boolean

        ''' <summary>
        ''' The option set key is ignored, so state buttons here are never grouped, whereas in the
        ''' real library only one button of an option set can be checked at a time.
        ''' </summary>
        Public Sub New(key As String, optionSetKey As String)
            MyBase.New(key)
        End Sub

        ''' <summary>
        ''' Setting this raises no ToolClick here, just like InitializeChecked, whereas the real
        ''' Checked setter fires the tool's events.
        ''' </summary>
        Public Property Checked As Boolean
            Get
                Return _checked
            End Get
            Set(value As Boolean)
                InitializeChecked(value)
            End Set
        End Property

        ''' <summary>Sets the state without a ToolClick.</summary>
        Public Sub InitializeChecked(value As Boolean)
            _checked = value
            If Manager IsNot Nothing Then Manager.Dirty()
        End Sub
    End Class

    Friend Module ToolKeys
        Function Find(list As List(Of ToolBase), key As String) As Integer
            Return list.FindIndex(Function(t) t.Key = key)
        End Function

        Function Lookup(list As List(Of ToolBase), key As String) As ToolBase
            Dim i As Integer = Find(list, key)
            If i < 0 Then Throw New KeyNotFoundException("No tool with key '" & key & "'.")
            Return list(i)
        End Function
    End Module

    ''' <summary>The manager's tools, one per key; toolbars hold instances of them.</summary>
    Public Class RootToolsCollection
        Friend ReadOnly Items As New List(Of ToolBase)
        Private ReadOnly _mgr As UltraToolbarsManager

        Friend Sub New(mgr As UltraToolbarsManager)
            _mgr = mgr
        End Sub

        Default Public ReadOnly Property Item(key As String) As ToolBase
            Get
                Return ToolKeys.Lookup(Items, key)
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As ToolBase
            Get
                Return Items(index)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Public Function IndexOf(key As String) As Integer
            Return ToolKeys.Find(Items, key)
        End Function

        Public Function Add(tool As ToolBase) As Integer
            If IndexOf(tool.Key) >= 0 Then Throw New ArgumentException("Key already exists: " & tool.Key)
            tool.Manager = _mgr
            Items.Add(tool)
            _mgr.Dirty()
            Return Items.Count - 1
        End Function

        Public Sub AddRange(tools As ToolBase())
            For Each t As ToolBase In tools
                Add(t)
            Next
        End Sub

        ''' <summary>Removes the tool and its instances on every toolbar.</summary>
        Public Sub RemoveAt(index As Integer)
            Dim key As String = Items(index).Key
            Items(index).Manager = Nothing
            Items.RemoveAt(index)
            For Each tb As UltraToolbar In _mgr.Toolbars.Items
                tb.Tools.Items.RemoveAll(Function(t) t.Key = key)
            Next
            _mgr.Dirty()
        End Sub
    End Class

    ''' <summary>The tool instances on one toolbar.</summary>
    Public Class ToolsCollection
        Friend ReadOnly Items As New List(Of ToolBase)
        Private ReadOnly _bar As UltraToolbar

        Friend Sub New(bar As UltraToolbar)
            _bar = bar
        End Sub

        Default Public ReadOnly Property Item(key As String) As ToolBase
            Get
                Return ToolKeys.Lookup(Items, key)
            End Get
        End Property

        ''' <summary>
        ''' The objects passed in are stored as they are rather than as new instances of the root
        ''' tool with the same key. Their own SharedProps are therefore not shared, and BuildStrips
        ''' draws from the root tool's properties only.
        ''' </summary>
        Public Sub AddRange(tools As ToolBase())
            For Each t As ToolBase In tools
                t.Manager = _bar.Manager
                Items.Add(t)
            Next
            If _bar.Manager IsNot Nothing Then _bar.Manager.Dirty()
        End Sub

        Public Function AddTool(key As String) As ToolBase
            Dim t As New ToolBase(key)
            AddRange({t})
            Return t
        End Function
    End Class

    Public Class UltraToolbar
        Friend Manager As UltraToolbarsManager

        Public Sub New(key As String)
            Me.Key = key
            Tools = New ToolsCollection(Me)
        End Sub

        Public ReadOnly Property Key As String
        Public Property Text As String
        Public Property DockedColumn As Integer
        Public Property DockedRow As Integer
        Public ReadOnly Property Tools As ToolsCollection

        Public ReadOnly Property NonInheritedTools As ToolsCollection
            Get
                Return Tools
            End Get
        End Property
    End Class

    Public Class ToolbarsCollection
        Friend ReadOnly Items As New List(Of UltraToolbar)
        Private ReadOnly _mgr As UltraToolbarsManager

        Friend Sub New(mgr As UltraToolbarsManager)
            _mgr = mgr
        End Sub

        Default Public ReadOnly Property Item(key As String) As UltraToolbar
            Get
                Dim tb As UltraToolbar = Items.Find(Function(t) t.Key = key)
                If tb Is Nothing Then Throw New KeyNotFoundException("No toolbar with key '" & key & "'.")
                Return tb
            End Get
        End Property

        Public Sub AddRange(bars As UltraToolbar())
            For Each tb As UltraToolbar In bars
                tb.Manager = _mgr
                For Each t As ToolBase In tb.Tools.Items
                    t.Manager = _mgr
                Next
                Items.Add(tb)
            Next
            _mgr.Dirty()
        End Sub
    End Class

    Public Class ToolbarSettings
        Public Property AllowCustomize As DefaultableBoolean
        Public Property AllowHiding As DefaultableBoolean
        Public Property FillEntireRow As DefaultableBoolean
    End Class

    Public Class ToolClickEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' The list tool item is dropped, so these args have no ListToolItem, unlike the real
        ''' ToolClickEventArgs.
        ''' </summary>
        Public Sub New(tool As ToolBase, listToolItem As Object)
            Me.Tool = tool
        End Sub

        Public ReadOnly Property Tool As ToolBase
    End Class

    ''' <summary>Holds the tools and toolbars; the dock areas that name it show them.</summary>
    Public Class UltraToolbarsManager
        Inherits Component
        Implements ISupportInitialize

        Friend ReadOnly Areas As New List(Of UltraToolbarsDockArea)
        Private _enabled As Boolean = True
        Private _visible As Boolean = True

        Public Sub New(container As IContainer)
            Tools = New RootToolsCollection(Me)
            Toolbars = New ToolbarsCollection(Me)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public Event ToolClick As EventHandler(Of ToolClickEventArgs)

        Public ReadOnly Property Tools As RootToolsCollection
        Public ReadOnly Property Toolbars As ToolbarsCollection
        Public ReadOnly Property ToolbarSettings As New ToolbarSettings()
        Public Property DesignerFlags As Integer
        Public Property DockWithinContainer As Control
        Public Property LockToolbars As Boolean
        Public Property RuntimeCustomizationOptions As RuntimeCustomizationOptions
        Public Property ShowFullMenusDelay As Integer
        Public Property ShowQuickCustomizeButton As Boolean
        Public Property Style As ToolbarStyle

        Public Property ImageListSmall As ImageList
            Get
                Return _images
            End Get
            Set(value As ImageList)
                _images = value
                Dirty()
            End Set
        End Property
        Private _images As ImageList

        Public Property Enabled As Boolean
            Get
                Return _enabled
            End Get
            Set(value As Boolean)
                _enabled = value
                Dirty()
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                _visible = value
                Dirty()
            End Set
        End Property

        Friend Sub Dirty()
            For Each a As UltraToolbarsDockArea In Areas
                a.Dirty()
            Next
        End Sub

        ' A click on a state button flips Checked first.
        Friend Sub OnClicked(tool As ToolBase)
            Dim sb As StateButtonTool = TryCast(tool, StateButtonTool)
            If sb IsNot Nothing Then sb.InitializeChecked(Not sb._checked)
            RaiseEvent ToolClick(Me, New ToolClickEventArgs(tool, Nothing))
        End Sub

        ''' <summary>One ToolStrip per toolbar, built from the root tools' shared properties.</summary>
        Friend Function BuildStrips() As List(Of ToolStrip)
            Dim strips As New List(Of ToolStrip)
            If Not _visible Then Return strips
            For Each tb As UltraToolbar In Toolbars.Items
                Dim ts As New ToolStrip With {.Dock = DockStyle.Top, .GripStyle = ToolStripGripStyle.Hidden,
                    .ImageList = _images, .Enabled = _enabled, .Text = tb.Text, .CanOverflow = True}
                For Each inst As ToolBase In tb.Tools.Items
                    Dim i As Integer = ToolKeys.Find(Tools.Items, inst.Key)
                    If i < 0 Then Continue For
                    Dim root As ToolBase = Tools.Items(i)
                    Dim sp As SharedProps = root._sp
                    If Not sp.Visible Then Continue For
                    If inst._ip.IsFirstInGroup AndAlso ts.Items.Count > 0 Then ts.Items.Add(New ToolStripSeparator())
                    Dim b As New ToolStripButton(sp.Caption) With {.Enabled = sp.Enabled, .AutoToolTip = False,
                        .ToolTipText = If(String.IsNullOrEmpty(sp.ToolTipText), sp.Caption, sp.ToolTipText)}
                    ts.Items.Add(b)
                    sp.AppearancesSmall.Appearance.ApplyImage(b)
                    If sp.DisplayStyle = ToolDisplayStyle.ImageAndText OrElse b.Image Is Nothing Then
                        b.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                    Else
                        b.DisplayStyle = ToolStripItemDisplayStyle.Image
                    End If
                    If TypeOf root Is StateButtonTool Then b.Checked = CType(root, StateButtonTool)._checked
                    AddHandler b.Click, Sub() OnClicked(root)
                Next
                strips.Add(ts)
            Next
            Return strips
        End Function

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            Dirty()
        End Sub
    End Class

    ''' <summary>The strip along one side of the container; the top one shows the toolbars.</summary>
    Public Class UltraToolbarsDockArea
        Inherits Control
        Private _mgr As UltraToolbarsManager
        Private _pos As DockedPosition
        Private _dirty As Boolean
        Private _extent As Integer

        Public Property DockedPosition As DockedPosition
            Get
                Return _pos
            End Get
            Set(value As DockedPosition)
                _pos = value
                Dock = CType(CInt(value) + 1, DockStyle) ' same order as DockStyle.Top .. Right
                Dirty()
            End Set
        End Property

        Public Property ToolbarsManager As UltraToolbarsManager
            Get
                Return _mgr
            End Get
            Set(value As UltraToolbarsManager)
                If _mgr IsNot Nothing Then _mgr.Areas.Remove(Me)
                _mgr = value
                If _mgr IsNot Nothing Then _mgr.Areas.Add(Me)
                Dirty()
            End Set
        End Property

        ' Rebuilds after the current message, so a run of changes is drawn once and a click handler never loses its button.
        Friend Sub Dirty()
            If _dirty Then Return
            _dirty = True
            If IsHandleCreated Then BeginInvoke(New MethodInvoker(AddressOf Rebuild))
        End Sub

        ' The top area is as high as its toolbars, whatever height the layout or the window system gives it.
        Protected Overrides Sub SetBoundsCore(x As Integer, y As Integer, width As Integer, height As Integer, specified As BoundsSpecified)
            If _pos = DockedPosition.Top Then height = _extent
            MyBase.SetBoundsCore(x, y, width, height, specified)
        End Sub

        Protected Overrides Sub OnHandleCreated(e As EventArgs)
            MyBase.OnHandleCreated(e)
            If _dirty Then Rebuild()
        End Sub

        Private Sub Rebuild()
            _dirty = False
            If IsDisposed Then Return
            SuspendLayout()
            For Each c As Control In Controls.Cast(Of Control)().ToList()
                c.Dispose()
            Next
            Dim extent As Integer = 0
            ' Only the top area ever shows toolbars, and DockedRow and DockedColumn are ignored,
            ' whereas the real manager places each toolbar in the dock area and at the position it
            ' names.
            If _mgr IsNot Nothing AndAlso _pos = DockedPosition.Top Then
                For Each ts As ToolStrip In _mgr.BuildStrips()
                    Controls.Add(ts)
                    extent += ts.Height
                Next
            End If
            _extent = extent
            Height = extent
            ResumeLayout()
        End Sub
    End Class
End Namespace
