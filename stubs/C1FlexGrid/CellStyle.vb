' Small stand-in for the C1FlexGrid grid, written for this project from its callers: cell styles.
Public Class CellStyle
    Friend V As New Dictionary(Of String, Object)
    Friend Parent As CellStyle
    Friend G As C1FlexGrid
    Private _name As String
    Private _border As CellBorder

    Friend Sub New(g As C1FlexGrid, name As String, parent As CellStyle)
        Me.G = g : _name = name : Me.Parent = parent
    End Sub

    ' Own value if set, else the parent's.
    Friend Function [Get](k As String) As Object
        If V.ContainsKey(k) Then Return V(k)
        If Parent IsNot Nothing Then Return Parent.Get(k)
        If k = "Font" AndAlso G IsNot Nothing Then Return G.Font
        Return Nothing
    End Function
    Friend Sub [Set](k As String, value As Object)
        V(k) = value
        If G IsNot Nothing Then G.Repaint()
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return _name
        End Get
    End Property
    Public Property BackColor As Color
        Get
            Return CType([Get]("BackColor"), Color)
        End Get
        Set(v As Color)
            [Set]("BackColor", v)
        End Set
    End Property
    Public Property ForeColor As Color
        Get
            Return CType([Get]("ForeColor"), Color)
        End Get
        Set(v As Color)
            [Set]("ForeColor", v)
        End Set
    End Property
    Public Property Font As Font
        Get
            Return CType([Get]("Font"), Font)
        End Get
        Set(v As Font)
            [Set]("Font", v)
        End Set
    End Property
    Public Property Format As String
        Get
            Return CStr([Get]("Format"))
        End Get
        Set(v As String)
            [Set]("Format", v)
        End Set
    End Property
    Public Property TextAlign As TextAlignEnum
        Get
            Return CType([Get]("TextAlign"), TextAlignEnum)
        End Get
        Set(v As TextAlignEnum)
            [Set]("TextAlign", v)
        End Set
    End Property
    Public Property WordWrap As Boolean
        Get
            Return CBool([Get]("WordWrap"))
        End Get
        Set(v As Boolean)
            [Set]("WordWrap", v)
        End Set
    End Property
    Public Property UserData As Object
        Get
            Return [Get]("UserData")
        End Get
        Set(v As Object)
            [Set]("UserData", v)
        End Set
    End Property
    Public ReadOnly Property Border As CellBorder
        Get
            If _border Is Nothing Then _border = New CellBorder(Me)
            Return _border
        End Get
    End Property

    ' A detached copy holding the given value of every key, as seen through the layers (first wins).
    Friend Shared Function Merge(name As String, ParamArray layers() As CellStyle) As CellStyle
        Dim s As New CellStyle(Nothing, name, Nothing)
        For Each k In {"BackColor", "ForeColor", "Font", "Format", "TextAlign", "WordWrap", "UserData", "BStyle", "BColor", "BWidth"}
            For Each l In layers
                If l Is Nothing Then Continue For
                If l.V.ContainsKey(k) OrElse l Is layers(layers.Length - 1) Then s.V(k) = l.Get(k) : Exit For
            Next
        Next
        Return s
    End Function
End Class

Public Class CellBorder
    Private _s As CellStyle
    Friend Sub New(s As CellStyle)
        _s = s
    End Sub
    Public Property Style As BorderStyleEnum
        Get
            Return CType(_s.Get("BStyle"), BorderStyleEnum)
        End Get
        Set(v As BorderStyleEnum)
            _s.Set("BStyle", v)
        End Set
    End Property
    Public Property Color As Color
        Get
            Return CType(_s.Get("BColor"), Color)
        End Get
        Set(v As Color)
            _s.Set("BColor", v)
        End Set
    End Property
    Public Property Width As Integer
        Get
            Return CInt(_s.Get("BWidth"))
        End Get
        Set(v As Integer)
            _s.Set("BWidth", v)
        End Set
    End Property
End Class

Public Class CellStyleCollection
    Private _l As New Dictionary(Of String, CellStyle)(StringComparer.OrdinalIgnoreCase)
    Private _g As C1FlexGrid

    Friend Sub New(g As C1FlexGrid)
        _g = g
        Dim n = Add("Normal")
        n.V("BackColor") = SystemColors.Window : n.V("ForeColor") = SystemColors.WindowText
        n.V("TextAlign") = TextAlignEnum.LeftCenter : n.V("WordWrap") = False
        n.V("BStyle") = BorderStyleEnum.Flat : n.V("BColor") = Color.FromArgb(208, 215, 229) : n.V("BWidth") = 1
        Add("Alternate")
        Dim f = Add("Fixed")
        f.V("BackColor") = SystemColors.Control : f.V("ForeColor") = SystemColors.ControlText
        f.V("BColor") = SystemColors.ControlDark
        Dim h = Add("Highlight")
        h.V("BackColor") = SystemColors.Highlight : h.V("ForeColor") = SystemColors.HighlightText
        Add("Editor")
        Dim t = Add("Subtotal0")
        t.V("BackColor") = SystemColors.ControlDark : t.V("ForeColor") = SystemColors.HighlightText
    End Sub

    ' Returns the style of that name, made from Normal if there is none yet.
    Public Function Add(name As String) As CellStyle
        If Not _l.ContainsKey(name) Then _l(name) = New CellStyle(_g, name, If(_l.Count = 0, Nothing, Normal))
        Return _l(name)
    End Function
    ' The style of that name; one made from Normal (as Add does) when there is none.
    Default Public ReadOnly Property Item(name As String) As CellStyle
        Get
            ' A name with no style yet gets a new style here, based on Normal; C1FlexGrid's own
            ' indexer returns null for such a name.
            Return Add(name)
        End Get
    End Property
    Default Public ReadOnly Property Item(e As CellStyleEnum) As CellStyle
        Get
            Return Item(e.ToString())
        End Get
    End Property
    Public ReadOnly Property Normal As CellStyle
        Get
            Return Item("Normal")
        End Get
    End Property
    Public ReadOnly Property Alternate As CellStyle
        Get
            Return Item("Alternate")
        End Get
    End Property
    Public ReadOnly Property Fixed As CellStyle
        Get
            Return Item("Fixed")
        End Get
    End Property
    Public ReadOnly Property Highlight As CellStyle
        Get
            Return Item("Highlight")
        End Get
    End Property
    Public ReadOnly Property Editor As CellStyle
        Get
            Return Item("Editor")
        End Get
    End Property
End Class
