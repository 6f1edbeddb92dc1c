' Declares the supporting types of the EntityListView control: its option enums, event delegates,
' private holders for toolbar actions, row sorting and column state, and two of its key and menu
' handlers. Typed collections of columns, pending data changes and sub-views build on
' CollectionBase, and their hooks check that every item is exactly the element type. ELVColumn
' works out its display name, data type and field metadata on demand from a view or entity, and a
' value set on the column itself takes priority. GridInnerListHost ties an inner EntityListView to
' one C1FlexGrid row. SyncBoundsToRow moves or hides the inner list as the grid scrolls, and the
' inner control's InnerELVResize event feeds its height back into the row.
Imports C1.Win.C1FlexGrid
Imports Infragistics.Win.UltraWinToolbars
Imports Zallevia.Framework.Utility
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.ExceptionManagement


Partial Public Class EntityListView
    Inherits System.Windows.Forms.UserControl
#Region "Constants"
    ''' <summary>
    ''' No explicit values are given, so the members run from 0 (DoNew) to 11 (DoPreviewToggle) in
    ''' declared order. Inserting a member in the middle shifts every later value, including any
    ''' stored or compared elsewhere as a number.
    ''' </summary>
    Public Enum ELVToolbarEnum
        DoNew
        DoOpen
        DoInPlaceEdit
        DoDelete
        DoPropertiesDialog
        DoReportWizard
        DoFindDialog
        DoAddToList
        DoExcel
        DoBulkMessaging
        DoRefresh
        DoPreviewToggle
    End Enum
    ''' <summary>
    ''' NoPreviewMode is 0, so it is the value a field of this type holds before anything is
    ''' assigned.
    ''' </summary>
    Public Enum ELVPreviewToggleMode
        NoPreviewMode
        AllowPreviewMode
    End Enum
    ''' <summary>
    ''' NoEditMode is 0 and is the default. HandleEnterKeyDown acts only in this mode.
    ''' </summary>
    Public Enum ELVInPlaceEditMode
        NoEditMode
        AllowEditMode
    End Enum
    ''' <summary>
    ''' ResizeBoth is 3, after the single-direction options.
    ''' </summary>
    Public Enum ELVResize
        NoResize
        ResizeColumns
        ResizeRows
        ResizeBoth
    End Enum
#End Region
#Region "Variables"
#End Region
#Region "Cancel Ability and In Place Editing"
    ''' <summary>
    ''' When its conditions hold, Enter goes down the same open path as a mouse double-click on the
    ''' grid, so both gestures behave the same.
    ''' </summary>
    Private Sub HandleEnterKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles fgMain.KeyDown
        ' Enter opens the current record only when in-place editing is off, read access is
        ' AllowAccess and _allowOpenRecord is True. Otherwise the key goes on to the grid
        ' unhandled. The permission check is reached only after the editing check passes.
        If e.KeyCode = Keys.Enter AndAlso AllowInPlaceEditing = False AndAlso _entityPermissions.Read = EntityPermissionType.AllowAccess AndAlso _allowOpenRecord = True Then
            ' If we have a nonrich list control behavior for the spacebar (default is enter), enter will
            ' exhibit open behaviour.
            Select Case Me.InPlaceEditMode
                ' Only NoEditMode leads to the open path. AllowEditMode matches no case, so
                ' nothing happens even when the outer conditions passed.
                Case ELVInPlaceEditMode.NoEditMode
                    ' A new, empty EventArgs is passed because HandleDoubleClick takes only a
                    ' sender and plain args. e.Handled is never set, so the grid still gets the
                    ' key after this runs.
                    HandleDoubleClick(sender, New System.EventArgs)
            End Select
        End If
    End Sub
#End Region

#Region "Reset"
    ''' <summary>
    ''' The flag is set before Refresh so that the refresh pass already sees that auto-resize was
    ''' asked for. Calling Refresh first would redraw without it.
    ''' </summary>
    Private Sub HandleAutoResizeColumnClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAutoResizeColumn.Click
        _autoResizeColumns = True
        Refresh(False)
    End Sub
#End Region
    ''' <summary>
    ''' Holds one toolbar action. The underscored strings start as empty strings, but ObjectName,
    ''' AssemblyName and ClassName start as Nothing until assigned.
    ''' </summary>
    Private Class ActionItem
        Public _key As String = ""
        Public _caption As String = ""
        Public _hint As String = ""
        Public Tool As ToolBase
        Public ObjectName, AssemblyName, ClassName As String
    End Class
    ''' <summary>
    ''' Holds one record toolbar entry. The numeric fields (_sequence, _count, SourceEntityID,
    ''' WizardID) start at 0, and the three name strings declared on one line start as Nothing.
    ''' </summary>
    Private Class RecordToolData
        Public _key As String = ""
        Public _caption As String = ""
        Public _description As String = ""
        Public _sequence As Long = 0
        Public _count As Long = 0
        Public Tool As ToolBase
        Public ObjectName, AssemblyName, ClassName As String
        Public SourceEntityID, WizardID As Long
    End Class
    ''' <summary>
    ''' Orders grid rows by the text of one column, fixed when the comparer is built. Comparison is
    ''' by string, not by number or date.
    ''' </summary>
    Private Class RowColumnComparer
        Implements IComparer
        Private _sortColumnIndex As Integer
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim RowX As Row = DirectCast(x, Row)
            Dim RowY As Row = DirectCast(y, Row)
            ' Each cell is turned to its string form before comparing, so for cell values 10 and
            ' 9, "10" is compared with "9" and the row with 10 sorts first, since "1" comes before
            ' "9".
            If RowX([_sortColumnIndex]).ToString = RowY([_sortColumnIndex]).ToString Then
                Return 0
            ElseIf RowX([_sortColumnIndex]).ToString > RowY([_sortColumnIndex]).ToString Then
                Return 1
            Else
                Return -1
            End If
        End Function
        ''' <summary>
        ''' The column index is fixed for the comparer's lifetime. Sorting by another column needs a
        ''' new instance.
        ''' </summary>
        Public Sub New(ByVal SortColumnIndex As Integer)
            _sortColumnIndex = SortColumnIndex
        End Sub
    End Class

    ''' <summary>
    ''' The After* delegates only report that something happened. Those with no parameters carry no
    ''' data, so handlers must read the control's state themselves.
    ''' </summary>
    Public Delegate Sub AfterClickEventHandler()
    Public Delegate Sub AfterContextMenuEventHandler()
    Public Delegate Sub AfterDoubleClickEventHandler()
    ''' <summary>
    ''' The Ex variants pass the sender and an args object instead of bare values, so more data can
    ''' be added to the args without changing the delegate.
    ''' </summary>
    Public Delegate Sub AfterDoubleClickExEventHandler(ByVal Sender As Object, ByVal e As ELVEventArgs)
    Public Delegate Sub AfterLoadEventHandler()
    Public Delegate Sub AfterRefreshEventHandler()
    Public Delegate Sub AfterResizeColumnEventHandler(ByVal Col As Integer)
    Public Delegate Sub AfterResizeRowEventHandler(ByVal Row As Integer)
    ''' <summary>
    ''' Button is ByRef, so a handler can replace the item the raiser holds, not only read it.
    ''' </summary>
    Public Delegate Sub AfterToolBarButtonClickEventHandler(ByRef Button As System.Windows.Forms.ToolStripItem)
    Public Delegate Sub AfterUltraToolbarButtonClickEventHandler(ByRef Button As ToolBase)
    ''' <summary>
    ''' In every Before* delegate, Cancel is ByRef. A handler that sets it to True writes back into
    ''' the raiser's variable, which is how cancellation reaches the caller.
    ''' </summary>
    Public Delegate Sub BeforeClickEventHandler(ByRef Cancel As Boolean)
    ''' <summary>
    ''' The ByRef flag lets a handler switch the column currency formatting on or off before the
    ''' grid columns are configured.
    ''' </summary>
    Public Delegate Sub BeforeConfigureGridColumnsEventHandler(ByRef UseELVCurrencyTypeFormat As Boolean)
    Public Delegate Sub BeforeContextMenuEventHandler(ByRef Cancel As Boolean)
    Public Delegate Sub BeforeDoubleClickEventHandler(ByRef Cancel As Boolean)
    Public Delegate Sub BeforeDoubleClickExEventHandler(ByVal Sender As Object, ByVal e As ELVCancelEventArgs)
    Public Delegate Sub BeforeLoadEventHandler(ByRef Cancel As Boolean)
    Public Delegate Sub BeforeRefreshEventHandler(ByRef Cancel As Boolean)
    Public Delegate Sub BeforeResizeColumnEventHandler(ByRef Cancel As Boolean, ByVal Col As Integer)
    Public Delegate Sub BeforeResizeRowEventHandler(ByRef Cancel As Boolean, ByVal Row As Integer)
    Public Delegate Sub BeforeToolBarButtonClickEventHandler(ByRef Cancel As Boolean, ByRef Button As System.Windows.Forms.ToolStripItem)
    Public Delegate Sub BeforeUltraToolbarButtonClickEventHandler(ByRef Cancel As Boolean, ByRef Button As ToolBase)
    ''' <summary>
    ''' These two delegates are Protected, unlike the rest, and take the pushed state of a toggle
    ''' button.
    ''' </summary>
    Protected Delegate Sub ClickInPlaceEditModeDelegate(ByVal Pushed As Boolean)
    Protected Delegate Sub ClickTogglePreviewPaneDelegate(ByVal Pushed As Boolean)
    ''' <summary>
    ''' GridInnerListHost handles this event to copy the inner list's new height into the grid row
    ''' it covers.
    ''' </summary>
    Public Delegate Sub InnerELVResizeEventHandler(ByVal Width As Integer, ByVal Height As Integer)

    ''' <summary>
    ''' A value type, so reading one out of a collection gives a copy. Changing that copy's Sequence
    ''' or Width does not change the stored entry.
    ''' </summary>
    Private Structure ColumnState
        Public Sequence As Integer
        Public Width As Integer
    End Structure

End Class

''' <summary>
''' Records one field's edit as strings. Field is fixed at construction, and the old and new values
''' can be changed later.
''' </summary>
Public Class ELVPendingDataChange
    Private m_sField As String
    Private m_sOldValue As String
    Private m_sNewValue As String

    ''' <summary>
    ''' Both values stay Nothing until set through the properties.
    ''' </summary>
    Public Sub New(ByVal sField As String)
        m_sField = sField
    End Sub
    Public Sub New(ByVal sField As String, ByVal sNewValue As String)
        m_sField = sField
        m_sNewValue = sNewValue
    End Sub
    ''' <summary>
    ''' The argument order is field, new value, old value, so the new value comes before the old
    ''' one.
    ''' </summary>
    Public Sub New(ByVal sField As String, ByVal sNewValue As String, ByVal sOldValue As String)
        m_sField = sField
        m_sNewValue = sNewValue
        m_sOldValue = sOldValue
    End Sub
    Public ReadOnly Property Field() As String
        Get
            Return m_sField
        End Get
    End Property
    Public Property NewValue() As String
        Get
            Return m_sNewValue
        End Get
        Set(ByVal Value As String)
            m_sNewValue = Value
        End Set
    End Property

    Public Property OldValue() As String
        Get
            Return m_sOldValue
        End Get
        Set(ByVal Value As String)
            m_sOldValue = Value
        End Set
    End Property

End Class
''' <summary>
''' A typed list of pending changes. The typed members cast or pass straight through to the inner
''' List, and the overridden hooks below reject any other item type.
''' </summary>
Public Class ELVPendingDataChanges
    Inherits CollectionBase
    Default Public Property Item(ByVal index As Integer) As ELVPendingDataChange
        Get
            ' DirectCast throws for an item that is not an ELVPendingDataChange, but the hooks
            ' keep such items out.
            Return DirectCast(List(index), ELVPendingDataChange)
        End Get
        Set(ByVal Value As ELVPendingDataChange)
            List(index) = Value
        End Set
    End Property

    Public Function Add(ByVal value As ELVPendingDataChange) As Integer
        Return (List.Add(value))
    End Function 'Add

    Public Function IndexOf(ByVal value As ELVPendingDataChange) As Integer
        Return (List.IndexOf(value))
    End Function 'IndexOf

    Public Sub Insert(ByVal index As Integer, ByVal value As ELVPendingDataChange)
        List.Insert(index, value)
    End Sub 'Insert

    Public Sub Remove(ByVal value As ELVPendingDataChange)
        List.Remove(value)
    End Sub 'Remove

    Public Function Contains(ByVal value As ELVPendingDataChange) As Boolean
        Return (List.Contains(value))
    End Function 'Contains

    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
        ' The check compares exact Type identity, so even a subclass of ELVPendingDataChange is
        ' rejected. A Nothing value fails at GetType with a NullReferenceException, not an
        ' ArgumentException.
        If Not value.GetType() Is System.Type.GetType("Zallevia.Framework.WindowsControls.ELVPendingDataChange") Then
            Throw New ArgumentException("Only objects of type ELVPendingDataChange may be used.", "value")
        End If
    End Sub 'OnInsert

    ''' <summary>
    ''' The same check runs on removal, so removing an item of another type throws even though such
    ''' an item could never have been added.
    ''' </summary>
    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
        If Not value.GetType() Is System.Type.GetType("Zallevia.Framework.WindowsControls.ELVPendingDataChange") Then
            Throw New ArgumentException("Only objects of type ELVPendingDataChange may be used.", "value")
        End If
    End Sub 'OnRemove

    Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As [Object], ByVal newValue As [Object])
        If Not newValue.GetType() Is System.Type.GetType("Zallevia.Framework.WindowsControls.ELVPendingDataChange") Then
            Throw New ArgumentException("Only objects of type ELVPendingDataChange may be used.", "newValue")
        End If
    End Sub 'OnSet

    ''' <summary>
    ''' CollectionBase calls OnValidate before inserts, sets and removals, so this check runs ahead
    ''' of the more specific hooks. Its exception names no parameter.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByVal value As Object)
        If Not value.GetType() Is System.Type.GetType("Zallevia.Framework.WindowsControls.ELVPendingDataChange") Then
            Throw New ArgumentException("Only objects of type ELVPendingDataChange may be used.")
        End If
    End Sub 'OnValidate

End Class
#Region "ELVColumns Class"
''' <summary>
''' A typed list of grid columns with the same exact-type guards as ELVPendingDataChanges. It adds a
''' lookup by column name.
''' </summary>
Public Class ELVColumns
    Inherits CollectionBase

    Default Public Property Item(ByVal index As Integer) As ELVColumn
        Get
            Return DirectCast(List(index), ELVColumn)
        End Get
        Set(ByVal Value As ELVColumn)
            List(index) = Value
        End Set
    End Property

    Public Function Add(ByVal value As ELVColumn) As Integer
        Return (List.Add(value))
    End Function 'Add

    Public Function IndexOf(ByVal value As ELVColumn) As Integer
        Return (List.IndexOf(value))
    End Function 'IndexOf

    Public Sub Insert(ByVal index As Integer, ByVal value As ELVColumn)
        List.Insert(index, value)
    End Sub 'Insert

    Public Sub Remove(ByVal value As ELVColumn)
        List.Remove(value)
    End Sub 'Remove

    Public Function Contains(ByVal value As ELVColumn) As Boolean
        Return (List.Contains(value))
    End Function 'Contains
    ''' <summary>
    ''' Looks up the name without regard to case: "Amount" matches a column named "AMOUNT". An empty
    ''' collection returns False. The first match returns at once, so duplicate names do not matter.
    ''' </summary>
    Public Function Contains(ByVal ColumnName As String) As Boolean
        For Each oCol As ELVColumn In List
            If String.Compare(ColumnName, oCol.Name, True) = 0 Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Exact Type identity is required, so a class derived from ELVColumn is refused here and in
    ''' the hooks below.
    ''' </summary>
    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
        If Not value.GetType() Is System.Type.GetType("Zallevia.Framework.WindowsControls.ELVColumn") Then
            Throw New ArgumentException("Only objects of type ELVColumn may be used.", "value")
        End If
    End Sub 'OnInsert

    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
        If Not value.GetType() Is System.Type.GetType("Zallevia.Framework.WindowsControls.ELVColumn") Then
            Throw New ArgumentException("Only objects of type ELVColumn may be used.", "value")
        End If
    End Sub 'OnRemove

    Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As [Object], ByVal newValue As [Object])
        If Not newValue.GetType() Is System.Type.GetType("Zallevia.Framework.WindowsControls.ELVColumn") Then
            Throw New ArgumentException("Only objects of type ELVColumn may be used.", "newValue")
        End If
    End Sub 'OnSet

    Protected Overrides Sub OnValidate(ByVal value As Object)
        If Not value.GetType() Is System.Type.GetType("Zallevia.Framework.WindowsControls.ELVColumn") Then
            Throw New ArgumentException("Only objects of type ELVColumn may be used.")
        End If
    End Sub 'OnValidate

End Class
#End Region

#Region "ELV Column class"
''' <summary>
''' Describes one grid column: its name, its appearance and formatting, and links to its view field
''' and entity metadata. Display name, SQL type and metadata are looked up again on each read, in a
''' fixed order of priority.
''' </summary>
Public Class ELVColumn
    Private m_sColumn As String
    Private m_sDisplayName As String
    ''' <summary>
    ''' Set to True by the DisplayName setter and never set back. After that, DisplayName ignores
    ''' the view and entity metadata.
    ''' </summary>
    Private m_bDisplayNameSet As Boolean = False
    Private m_sSQLDataType As String = ""
    Private m_bVisible As Boolean = True
    Private m_iWidth As Integer
    ''' <summary>
    ''' Most appearance fields start at plain system defaults: window colours, visible, resizable,
    ''' word-wrapped and editable in place.
    ''' </summary>
    Private m_nAlignment As Zallevia.Framework.Application.ViewFieldAlignment = ViewFieldAlignment.ViewField_Default
    Private m_bAllowResizing As Boolean = True
    Private m_nBackColor As Color = SystemColors.Window
    Private m_nTextColor As Color = SystemColors.WindowText
    Private m_bWordWrap As Boolean = True
    Private m_bAllowInPlaceEdit As Boolean = True
    Private m_EntityInfo As Zallevia.Framework.Application.EntityInfo
    Private m_fld As Zallevia.Framework.Application.ViewField
    Private m_VInfo As Zallevia.Framework.Application.ViewInfo
    Private m_bIsEmbeddedVirtualField As Boolean = False
    Private m_EmbeddedVirtualGE As ZalleviaGenericEntityBase
    Private m_sFontName As String
    Private m_nFontSize As Single
    Private m_bFontBold As Boolean
    Private m_bFontItalic As Boolean
    Private m_bFontUnderline As Boolean
    Private m_nFormatCategory As ViewFieldFormatCategory
    ''' <summary>
    ''' Defaults to two decimal places. The other format settings start at their type defaults.
    ''' </summary>
    Private m_nFormatDecimalPlaces As Integer = 2
    Private m_bFormatUse1000Separator As Boolean
    Private m_nFormatNegativeNumType As ViewFieldFormatNegativeNum
    Private m_sFormatString As String
    Private m_nBorderStyle As ViewFieldBorderStyle
    ''' <summary>
    ''' Stored as an ARGB integer, not a Color. The default 0 reads back through BorderColor as
    ''' Color.FromArgb(0).
    ''' </summary>
    Private m_nBorderColor As Integer
    Private m_nBorderWidth As Integer
    Private m_entityFieldInfo As EntityFieldMetaData
    Private m_sLinkedCurrencyTypeID As String = ""

    ''' <summary>
    ''' Allows developer to specify linking currency type
    ''' </summary>
    ''' <remarks></remarks>
    Public Property LinkedCurrencyTypeID() As String
        Get
            Return m_sLinkedCurrencyTypeID
        End Get
        Set(ByVal value As String)
            m_sLinkedCurrencyTypeID = value
        End Set
    End Property

    ''' <summary>
    ''' Looked up on every read: the view field's metadata comes first. Without a view field, the
    ''' entity metadata is searched by Name. The result is written into m_entityFieldInfo each time,
    ''' so that field only holds the last value read.
    ''' </summary>
    Public ReadOnly Property EntityField() As Zallevia.Framework.BusinessLogic.EntityFieldMetaData
        Get
            If ViewField IsNot Nothing Then
                m_entityFieldInfo = ViewField.EntityFieldMetadata
            Else
                ' This branch reads m_EntityInfo, so it depends on the EntityInfo given to the
                ' constructor.
                m_entityFieldInfo = m_EntityInfo.EntityMetaData.Fields(Name)
            End If
            Return m_entityFieldInfo
        End Get
    End Property
    ''' <summary>
    ''' Found lazily. The first read with a view but no field assigned looks the column name up in
    ''' the view's fields and keeps the result. A field assigned through the setter is used as is.
    ''' </summary>
    Public Property ViewField() As Zallevia.Framework.Application.ViewField
        Get
            ' m_VInfo is set only by the view-ID constructor with an ID above 0. Columns built any
            ' other way return Nothing here unless a field is assigned.
            If m_fld Is Nothing And Not (m_VInfo Is Nothing) Then
                m_fld = m_VInfo.ViewFields(m_sColumn)
            End If
            Return m_fld
        End Get
        Set(ByVal Value As ViewField)
            m_fld = Value
        End Set
    End Property
    ''' <summary>
    ''' An ID of 0 or less leaves the column with no view, so ViewField, DisplayName and SQLDataType
    ''' fall back to entity metadata.
    ''' </summary>
    Public Sub New(ByVal oEntity As EntityInfo, ByVal lViewID As Long)
        If lViewID > 0 Then
            m_VInfo = oEntity.Application.GetViewByID(lViewID)
        End If
        m_EntityInfo = oEntity
    End Sub

    ''' <summary>
    ''' Used when there is no view. The given SQL type is returned by SQLDataType only when neither
    ''' a view field nor entity metadata gives one.
    ''' </summary>
    Public Sub New(ByVal oEntity As EntityInfo, ByVal sSQLDataType As String)
        m_EntityInfo = oEntity
        m_sSQLDataType = sSQLDataType
    End Sub
    Public Property Name() As String
        Get
            Return m_sColumn
        End Get
        Set(ByVal Value As String)
            m_sColumn = Value
        End Set
    End Property
    Public Overridable ReadOnly Property DisplayNameSet() As Boolean
        Get
            Return m_bDisplayNameSet
        End Get
    End Property
    ''' <summary>
    ''' Priority order is an explicit value, then the view field, then the entity field, then Name.
    ''' For example, a column named "amt" with no view and no entity field shows "amt" until a
    ''' display name is assigned.
    ''' </summary>
    Public Property DisplayName() As String

        Get
            If Not m_bDisplayNameSet Then
                If Not ViewField Is Nothing Then
                    Return ViewField.DisplayName
                Else
                    If Not Me.EntityField Is Nothing Then
                        Return EntityField.DisplayName
                    Else
                        Return Name
                    End If
                End If
            Else
                Return m_sDisplayName
            End If
        End Get
        Set(ByVal Value As String)
            ' Assigning any value, even an empty string, sets the flag, so the metadata lookups
            ' are skipped from then on.
            m_sDisplayName = Value
            m_bDisplayNameSet = True
        End Set
    End Property

    ''' <summary>
    ''' The view field comes first, then entity metadata, then the type passed to the constructor.
    ''' When all three give nothing, it returns "varchar".
    ''' </summary>
    Public ReadOnly Property SQLDataType() As String
        Get
            If ViewField IsNot Nothing Then
                Return ViewField.SQLDataType
            ElseIf Me.EntityField IsNot Nothing Then
                Return Me.EntityField.SQLDataType
            Else
                ' Both Nothing and an empty string count as not given, so either leads to the
                ' "varchar" default.
                If m_sSQLDataType IsNot Nothing AndAlso m_sSQLDataType.Length > 0 Then
                    Return m_sSQLDataType
                Else
                    'Default 
                    Return "varchar"
                End If
            End If
        End Get
    End Property
    Public Property Visible() As Boolean
        Get
            Return m_bVisible
        End Get
        Set(ByVal Value As Boolean)
            m_bVisible = Value
        End Set
    End Property
    Public Property Width() As Integer
        Get
            Return m_iWidth
        End Get
        Set(ByVal Value As Integer)
            m_iWidth = Value
        End Set
    End Property
    Public Property Alignment() As Zallevia.Framework.Application.ViewFieldAlignment
        Get
            Return m_nAlignment
        End Get
        Set(ByVal Value As Zallevia.Framework.Application.ViewFieldAlignment)
            m_nAlignment = Value
        End Set
    End Property
    Public Property AllowResizing() As Boolean
        Get
            Return m_bAllowResizing
        End Get
        Set(ByVal Value As Boolean)
            m_bAllowResizing = Value
        End Set
    End Property
    Public Property WordWrap() As Boolean
        Get
            Return m_bWordWrap
        End Get
        Set(ByVal Value As Boolean)
            m_bWordWrap = Value
        End Set
    End Property
    Public Property BackColor() As Color
        Get
            Return m_nBackColor
        End Get
        Set(ByVal Value As Color)
            m_nBackColor = Value
        End Set
    End Property
    Public Property TextColor() As Color
        Get
            Return m_nTextColor
        End Get
        Set(ByVal Value As Color)
            m_nTextColor = Value
        End Set
    End Property
    Public Property FontName() As String
        Get
            Return m_sFontName
        End Get
        Set(ByVal value As String)
            m_sFontName = value
        End Set
    End Property
    Public Property FontSize() As Single
        Get
            Return m_nFontSize
        End Get
        Set(ByVal value As Single)
            m_nFontSize = value
        End Set
    End Property
    Public Property FontBold() As Boolean
        Get
            Return m_bFontBold
        End Get
        Set(ByVal value As Boolean)
            m_bFontBold = value
        End Set
    End Property
    Public Property FontItalic() As Boolean
        Get
            Return m_bFontItalic
        End Get
        Set(ByVal value As Boolean)
            m_bFontItalic = value
        End Set
    End Property
    Public Property FontUnderline() As Boolean
        Get
            Return m_bFontUnderline
        End Get
        Set(ByVal value As Boolean)
            m_bFontUnderline = value
        End Set
    End Property
    Public Property FormatCategory() As Zallevia.Framework.Application.ViewFieldFormatCategory
        Get
            Return m_nFormatCategory
        End Get
        Set(ByVal value As Zallevia.Framework.Application.ViewFieldFormatCategory)
            m_nFormatCategory = value
        End Set
    End Property
    Public Property FormatDecimalPlaces() As Integer
        Get
            Return m_nFormatDecimalPlaces
        End Get
        Set(ByVal value As Integer)
            m_nFormatDecimalPlaces = value
        End Set
    End Property
    Public Property FormatUse1000Separator() As Boolean
        Get
            Return m_bFormatUse1000Separator
        End Get
        Set(ByVal value As Boolean)
            m_bFormatUse1000Separator = value
        End Set
    End Property
    Public Property FormatNegativeNumType() As Zallevia.Framework.Application.ViewFieldFormatNegativeNum
        Get
            Return m_nFormatNegativeNumType
        End Get
        Set(ByVal value As Zallevia.Framework.Application.ViewFieldFormatNegativeNum)
            m_nFormatNegativeNumType = value
        End Set
    End Property
    Public Property FormatString() As String
        Get
            Return m_sFormatString
        End Get
        Set(ByVal value As String)
            m_sFormatString = value
        End Set
    End Property
    Public Property BorderStyle() As Zallevia.Framework.Application.ViewFieldBorderStyle
        Get
            Return m_nBorderStyle
        End Get
        Set(ByVal value As Zallevia.Framework.Application.ViewFieldBorderStyle)
            m_nBorderStyle = value
        End Set
    End Property
    ''' <summary>
    ''' The colour is turned to and from an ARGB integer. A named colour such as Color.Red comes
    ''' back as an unnamed colour with the same ARGB value.
    ''' </summary>
    Public Property BorderColor() As Color
        Get
            Return Color.FromArgb(m_nBorderColor)
        End Get
        Set(ByVal value As Color)
            m_nBorderColor = value.ToArgb()
        End Set
    End Property
    Public Property BorderWidth() As Integer
        Get
            Return m_nBorderWidth
        End Get
        Set(ByVal value As Integer)
            m_nBorderWidth = value
        End Set
    End Property

    Public Property AllowInPlaceEdit() As Boolean
        Get
            Return m_bAllowInPlaceEdit
        End Get
        Set(ByVal Value As Boolean)
            m_bAllowInPlaceEdit = Value
        End Set
    End Property
    Public Property IsEmbeddedVirtualField() As Boolean
        Get
            Return m_bIsEmbeddedVirtualField
        End Get
        Set(ByVal Value As Boolean)
            m_bIsEmbeddedVirtualField = Value
        End Set
    End Property
    Public Property EmbeddedVirtualTargetGE() As ZalleviaGenericEntityBase
        Get
            Return m_EmbeddedVirtualGE
        End Get
        Set(ByVal Value As ZalleviaGenericEntityBase)
            m_EmbeddedVirtualGE = Value
        End Set
    End Property


End Class
#End Region

#Region "ELVSubViews Class"
''' <summary>
''' A typed list of sub-views. Its exact-type guards build the error message through
''' CultureUtility.GetCultureLocal with the credentials held in UserCredential.
''' </summary>
Public Class ELVSubViews
    Inherits CollectionBase
    ''' <summary>
    ''' Only used when building error messages. It may be Nothing if UserCredential was never
    ''' assigned.
    ''' </summary>
    Private m_oUserCred As Zallevia.Framework.DataServices.UserCredentials

    Public Property UserCredential() As Zallevia.Framework.DataServices.UserCredentials
        Get
            Return m_oUserCred
        End Get
        Set(ByVal Value As Zallevia.Framework.DataServices.UserCredentials)
            m_oUserCred = Value
        End Set
    End Property

    Default Public Property Item(ByVal index As Integer) As ELVSubView
        Get
            Return DirectCast(List(index), ELVSubView)
        End Get
        Set(ByVal Value As ELVSubView)
            List(index) = Value
        End Set
    End Property
    Public Function Add(ByVal value As ELVSubView) As Integer
        Return (List.Add(value))
    End Function 'Add
    Public Function IndexOf(ByVal value As ELVSubView) As Integer
        Return (List.IndexOf(value))
    End Function 'IndexOf

    Public Sub Insert(ByVal index As Integer, ByVal value As ELVSubView)
        List.Insert(index, value)
    End Sub 'Insert
    Public Sub Remove(ByVal value As ELVSubView)
        List.Remove(value)
    End Sub 'Remove
    Public Function Contains(ByVal value As ELVSubView) As Boolean
        Return (List.Contains(value))
    End Function 'Contains
    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
        ' Exact Type identity is required here too. OnSet and OnValidate below pass no parameter
        ' name to the exception.
        If value.GetType IsNot Type.GetType("Zallevia.Framework.WindowsControls.ELVSubView") Then
            Throw New ArgumentException(CultureUtility.GetCultureLocal("Only objects of type ", "Only objects of type ELVSubView may be used.", m_oUserCred), "value")
        End If
    End Sub

    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
        If value.GetType() IsNot Type.GetType("Zallevia.Framework.WindowsControls.ELVSubView") Then
            Throw New ArgumentException(CultureUtility.GetCultureLocal("Only objects of type ", "Only objects of type ELVSubView may be used.", m_oUserCred), "value")
        End If
    End Sub
    Protected Overrides Sub OnSet(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
        If Not newValue.GetType() Is Type.GetType("Zallevia.Framework.WindowsControls.ELVSubView") Then
            Throw New ArgumentException(CultureUtility.GetCultureLocal("Only objects of type ", "Only objects of type ELVSubView may be used.", m_oUserCred))
        End If
    End Sub
    Protected Overrides Sub OnValidate(ByVal value As Object)
        If value.GetType() IsNot Type.GetType("Zallevia.Framework.WindowsControls.ELVSubView") Then
            Throw New ArgumentException(CultureUtility.GetCultureLocal("Only objects of type ", "Only objects of type ELVSubView may be used.", m_oUserCred))
        End If

    End Sub
End Class
#End Region
#Region "ELVSubViews Class"
''' <summary>
''' Describes one sub-view linked to an entity. Its IDs start at -1 and its strings start empty. It
''' is generated by default, and editing and deleting are off until enabled.
''' </summary>
Public Class ELVSubView
    Private m_sName As String = ""
    Private m_sDesc As String = ""
    ''' <summary>
    ''' -1 here and in m_lSubViewID marks an ID that has not been assigned.
    ''' </summary>
    Private m_lEntityID As Long = -1
    Private m_sEntityName As String = ""

    Private m_sParentLink As String = ""
    Private m_sChildLink As String = ""
    Private m_bIsGenerated As Boolean = True
    Private m_bAllowEdit As Boolean = False
    Private m_bAllowDelete As Boolean = False
    Private m_sSQL As String = ""
    Private m_lSubViewID As Long = -1
    Property Name() As String
        Get
            Return m_sName
        End Get
        Set(ByVal value As String)
            m_sName = value
        End Set
    End Property
    Property Description() As String
        Get
            Return m_sDesc
        End Get
        Set(ByVal value As String)
            m_sDesc = value
        End Set
    End Property
    Property EntityID() As Long
        Get
            Return m_lEntityID
        End Get
        Set(ByVal value As Long)
            m_lEntityID = value
        End Set
    End Property
    Property EntityName() As String
        Get
            Return m_sEntityName
        End Get
        Set(ByVal value As String)
            m_sEntityName = value
        End Set
    End Property
    Property ParentLink() As String
        Get
            Return m_sParentLink
        End Get
        Set(ByVal value As String)
            m_sParentLink = value
        End Set
    End Property
    Property ChildLink() As String
        Get
            Return m_sChildLink
        End Get
        Set(ByVal value As String)
            m_sChildLink = value
        End Set
    End Property
    Property IsGenerated() As Boolean
        Get
            Return m_bIsGenerated
        End Get
        Set(ByVal value As Boolean)
            m_bIsGenerated = value
        End Set
    End Property
    Property AllowEdit() As Boolean
        Get
            Return m_bAllowEdit
        End Get
        Set(ByVal value As Boolean)
            m_bAllowEdit = value
        End Set
    End Property
    Property AllowDelete() As Boolean
        Get
            Return m_bAllowDelete
        End Get
        Set(ByVal value As Boolean)
            m_bAllowDelete = value
        End Set
    End Property
    Property SQL() As String
        Get
            Return m_sSQL
        End Get
        Set(ByVal value As String)
            m_sSQL = value
        End Set
    End Property
    Property SubViewID() As Long
        Get
            Return m_lSubViewID
        End Get
        Set(ByVal value As Long)
            m_lSubViewID = value
        End Set
    End Property
End Class
#End Region

''' <summary>
''' Keeps an inner EntityListView laid over one row of the main grid. It moves or hides the inner
''' list from the row's position and copies the inner list's height back into the row.
''' </summary>
Friend Class GridInnerListHost
    Private m_mainFG As C1.Win.C1FlexGrid.C1FlexGrid
    Private WithEvents m_InnerELV As Zallevia.Framework.WindowsControls.EntityListView
    Private m_rowHolder As C1.Win.C1FlexGrid.Row
    Friend Sub New(ByVal mainFG As C1.Win.C1FlexGrid.C1FlexGrid, ByVal InnerELV As Zallevia.Framework.WindowsControls.EntityListView, _
              ByVal Row As C1.Win.C1FlexGrid.Row)

        ' Initialize.
        m_mainFG = mainFG

        m_InnerELV = InnerELV
        m_rowHolder = Row
        ' Adding the inner list to the grid's own Controls makes it a child of the grid, so its
        ' Bounds are in grid client coordinates, which is what SyncBoundsToRow sets.
        m_mainFG.Controls.Add(m_InnerELV)
    End Sub

    ''' <summary>
    ''' Returns False only when the row has left the grid. In every other case it returns True, with
    ''' the inner list either placed over the row or hidden.
    ''' </summary>
    Friend Function SyncBoundsToRow() As Boolean
        Dim nRowIndex As Integer = m_rowHolder.Index
        ' A negative index means the row no longer belongs to the grid.
        If nRowIndex < 0 Then
            Return False
        End If
        ' The row counts as out of view when it is hidden or when its index falls outside the
        ' grid's TopRow to BottomRow range. In that case the inner list is hidden but kept.
        If Not m_rowHolder.Visible OrElse _
        nRowIndex < m_mainFG.TopRow OrElse _
        nRowIndex > m_mainFG.BottomRow Then
            ' Row is not visible, so the inner list is hidden until the row
            ' scrolls back into view.
            If m_InnerELV.Visible Then m_InnerELV.Visible = False
            Return True
        End If

        ' Place the inner list over the row, right of the fixed columns.
        Dim nRect As Rectangle = m_mainFG.ClientRectangle
        ' Cols.Fixed is the number of fixed columns, so this index is the first scrolling column.
        ' Its Left edge becomes the inner list's left edge.
        nRect.X = m_mainFG.Cols(m_mainFG.Cols.Fixed).Left
        ' Only the vertical position is taken from the row's cell in column 1. The height comes
        ' from the row itself.
        Dim nCellRect As Rectangle = m_mainFG.GetCellRect(m_rowHolder.Index, 1)
        nRect.Y = nCellRect.Y
        ' The inner list stretches from X to the grid's right client edge. For example, a client
        ' width of 800 and X of 20 give a width of 780.
        nRect.Width = nRect.Width - nRect.X
        nRect.Height = m_rowHolder.Height
        ' Make sure position has changed before changing it.
        nCellRect = m_InnerELV.Bounds
        ' Bounds are only set on a real change, because each assignment can cause the inner list
        ' to lay itself out and resize again.
        If nCellRect.X <> nRect.X OrElse nCellRect.Y <> nRect.Y OrElse _
         m_InnerELV.Bounds.Width <> nRect.Width OrElse m_InnerELV.Bounds.Height <> nRect.Height Then
            m_InnerELV.Bounds = nRect
        End If
        If Not m_InnerELV.Visible Then m_InnerELV.Visible = True
        Return True
    End Function

    ''' <summary>
    ''' Row height follows the inner list's reported height, so the next SyncBoundsToRow sizes the
    ''' inner list from this value.
    ''' </summary>
    Private Sub m_InnerELV_InnerELVResize(ByVal Width As Integer, ByVal Height As Integer) Handles m_InnerELV.InnerELVResize
        m_rowHolder.Height = Height
    End Sub


End Class
