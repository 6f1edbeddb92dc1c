' Small stand-in for the C1FlexGrid grid, written for this project from its callers: the enums they use.
Public Enum AggregateEnum
    None
    Clear
    Sum
    Count
    Average
    Max
    Min
End Enum
Public Enum AllowDraggingEnum
    None
    Columns
End Enum
Public Enum AllowMergingEnum
    None
    Spill
    RestrictCols
    FixedOnly
End Enum
<Flags> Public Enum AllowResizingEnum
    None = 0
    Columns = 1
    Rows = 2
    Both = 3
End Enum
Public Enum AllowSortingEnum
    None
    SingleColumn
End Enum
Public Enum AutoSearchEnum
    None
    FromCursor
End Enum
Public Enum BorderStyleEnum
    Flat
    None
    [Double]
    Raised
    Inset
    Groove
    Fillet
    Dotted
End Enum
Public Enum CellStyleEnum
    Normal
    Alternate
    Fixed
    Highlight
    Editor
    Subtotal0
End Enum
<Flags> Public Enum FileFlags
    None = 0
    IncludeFixedCells = 1
    VisibleOnly = 2
End Enum
Public Enum FileFormatEnum
    TextComma
    Excel
End Enum
Public Enum FocusRectEnum
    Inset
    None
End Enum
Public Enum HighLightEnum
    Always
    Never
End Enum
Public Enum ImageAlignEnum
    LeftCenter
    CenterCenter
End Enum
Public Enum KeyActionEnum
    None
    MoveDown
    MoveAcrossOut
End Enum
Public Enum NodeTypeEnum
    Root
    Parent
End Enum
<Flags> Public Enum PrintGridFlags
    None = 0
    ActualSize = 1
    ShowPreviewDialog = 2
    ShowHighlight = 4
End Enum
''' <summary>
''' C1FlexGrid's SelectionModeEnum also has Default, CellRange, RowRange, Column, ColumnRange and
''' MultiRange; only these three are here.
''' </summary>
Public Enum SelectionModeEnum
    Cell
    Row
    ListBox
End Enum
Public Enum ShowThemedHeadersEnum
    None
    Both
End Enum
<Flags> Public Enum SortFlags
    None = 0
    Ascending = 1
    Descending = 2
End Enum
Public Enum SubtotalPositionEnum
    AboveData
    BelowData
End Enum
Public Enum TextAlignEnum
    LeftCenter
    CenterCenter
    RightCenter
End Enum
Public Enum VisualStyle
    Custom
    Office2007Blue
    Office2007Silver
    Office2007Black
End Enum
