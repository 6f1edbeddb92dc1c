#Region " Imports "

Imports System.ComponentModel

#End Region

Partial Public Class EntityListView
    Inherits System.Windows.Forms.UserControl
    Implements Zallevia.Framework.DigitalDashboard.IDashboardComponent, IZalleviaViewPlugIn, IZalleviaViewExecuteNonUI, IFormComponent

#Region "Private Member Variables"

#End Region


#Region "Public Properties"

    ''' <summary>
    ''' Gets or sets the <see cref="UserCredentials">user credentials </see>for this form.
    ''' </summary>
    ''' <value>The <see cref="UserCredentials">UserCredentials</see> for this form.</value>
    ''' <remarks>The user credentials for the system allow access to the appropriate databases
    ''' within Zallevia.  A value for UserCredentials must be present before the control can be used.</remarks>
    <Browsable(False), Category("Zallevia"), [ReadOnly](True)> _
    Public Property UserCredentials() As Zallevia.Framework.DataServices.UserCredentials
        Get
            Return _userCredentials
        End Get
        Set(ByVal Value As Zallevia.Framework.DataServices.UserCredentials)
            _userCredentials = Value
            ' Assigning Nothing keeps the previous application and repository objects. Each
            ' non-Nothing assignment creates new ones before the skin is applied.
            If Not _userCredentials Is Nothing Then
                _zalleviaApplication = New Zallevia.Framework.Application.ZalleviaApplication(_userCredentials)
                _objectRepository = New Zallevia.Framework.ObjectRepository.ZalleviaObjectRepository(Value)
                ApplySkin()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets or gets the entity ID. The base view and database of the entity
    ''' are used unless a view is specified.
    ''' </summary>
    ''' <value>The ID of the entity.</value>
    ''' <remarks></remarks>
    <Category("Zallevia"), Browsable(True)> _
    Public Property EntityID() As Long
        Set(ByVal Value As Long)
            ' Needs UserCredentials to be set first, because every lookup goes through
            ' _zalleviaApplication. Reassigning the same ID does nothing.
            If _entityId <> Value Then
                ' The name and entity details are read before _entityId changes.
                _entityName = _zalleviaApplication.GetEntityName(Value)
                _entityId = Value
                Dim entity As Framework.Application.EntityInfo
                entity = _zalleviaApplication.Entity(_entityName)
                _baseView = entity.BaseView
                _baseDatabase = entity.BaseDatabase
                _useSubTypes = entity.IsSubType
                entity = Nothing
                ' When a view is set, its base view and database replace the entity's.
                If Me.ViewID > 0 Then
                    Dim oViewInfo As Framework.Application.ViewInfo
                    oViewInfo = _zalleviaApplication.View(Me.ViewID, False)
                    _baseView = oViewInfo.BaseView
                    _baseDatabase = oViewInfo.BaseDatabase
                    oViewInfo = Nothing
                End If
                ' Runs only after the base view, database and subtype flag have all been
                ' settled.
                RefreshEntityState(False)
            End If
        End Set
        Get
            Return _entityId
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the entity name.  The entity name is used to determine which
    ''' view is tied to this control including what rows and columns are displayed.
    ''' </summary>
    ''' <value>The entity name.</value>
    ''' <remarks></remarks>
    <Browsable(True), Category("Zallevia")> _
    Public Property EntityName() As String
        Get
            Return _entityName
        End Get
        Set(ByVal Value As String)
            ' An empty name or the current name is ignored, so the entity cannot be cleared
            ' through this property.
            If Not (Value = Me._entityName OrElse Value = String.Empty) Then
                _entityId = _zalleviaApplication.GetEntityID(Value)
                _entityName = Value
                Dim entity As Framework.Application.EntityInfo
                entity = _zalleviaApplication.Entity(_entityName)
                _baseView = entity.BaseView
                _baseDatabase = entity.BaseDatabase
                _useSubTypes = entity.IsSubType
                entity = Nothing
                ' As with EntityID, a set view overrides the entity's base view and database.
                If Me.ViewID > 0 Then
                    Dim oViewInfo As Framework.Application.ViewInfo
                    oViewInfo = _zalleviaApplication.View(Me.ViewID, False)
                    _baseView = oViewInfo.BaseView
                    _baseDatabase = oViewInfo.BaseDatabase
                    oViewInfo = Nothing
                End If
                RefreshEntityState(False)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the parent entity name.  If a parent entity name and parent record id
    ''' are specified, the control will only display records related to that parent record.
    ''' </summary>
    ''' <value>The parent entity name.</value>
    ''' <remarks></remarks>
    <Category("Zallevia"), [ReadOnly](True), Browsable(False)> _
    Public Property ParentEntityName() As String
        Set(ByVal Value As String)
            _parentEntityName = Value
        End Set
        Get
            Return _parentEntityName
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the parent record ID.  If a parent entity name and parent record id
    ''' are specified, the control will only display records related to that parent record.
    ''' </summary>
    ''' <value>The parent record ID.</value>
    ''' <remarks></remarks>
    <[ReadOnly](True), Category("Zallevia"), Browsable(False)> _
    Public Property ParentRecordID() As Long
        Set(ByVal value As Long)
            _parentRecordId = value
        End Set
        Get
            Return _parentRecordId
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the Zallevia View ID.  If a view is specified, the underlying View will
    ''' determine which rows are displayed in the control.
    ''' </summary>
    ''' <value>The View ID.</value>
    ''' <remarks></remarks>
    <Browsable(False), Category("Zallevia"), [ReadOnly](True)> _
    Public Property ViewID() As Long Implements IZalleviaViewExecuteNonUI.ViewID
        Set(ByVal Value As Long)
            If Value = 0 Or Value < (-1) Then
                Throw New EntityListViewException(StringLookup.Decode("ᒿᓒᓎᓠᒲᒭᒉᓌᓊᓗᒉᓘᓗᓕᓢᒉᓋᓎᒉᓜᓎᓝᒉᓝᓘᒉᓊᓗᒉᓒᓗᓝᓎᓐᓎᓛᒉᓟᓊᓕᓞᓎᒉᓐᓛᓎᓊᓝᓎᓛᒉᓝᓑᓊᓗᒉᒙᒉᓘᓛᒉᓎᓚᓞᓊᓕᒉᓝᓘᒉᒖᒚᒉᒑᒷᓘᒉᒿᓒᓎᓠᒒᒗᒉ"))
            ElseIf _viewId <> Value Then
                _viewId = Value
                ' A positive ID takes the base view and database from the view. Any other
                ' value falls back to the entity, so EntityName must already be set.
                If _viewId > 0 Then
                    Dim oViewInfo As Framework.Application.ViewInfo

                    ' This needs _zalleviaApplication, so UserCredentials must be assigned
                    ' before ViewID.
                    oViewInfo = _zalleviaApplication.View(ViewID, False)
                    _baseView = oViewInfo.BaseView
                    _baseDatabase = oViewInfo.BaseDatabase
                    ' _baseViewName is kept only when the view is not built on the entity's
                    ' own base view. Otherwise it is cleared.
                    If Not oViewInfo.IsEntityBaseView Then
                        _baseViewName = oViewInfo.EntityBaseViewName
                    Else
                        _baseViewName = String.Empty
                    End If
                    oViewInfo = Nothing
                Else
                    Dim oEntInfo As Framework.Application.EntityInfo
                    oEntInfo = _zalleviaApplication.Entity(EntityName)
                    _baseView = oEntInfo.BaseView
                    _baseDatabase = oEntInfo.BaseDatabase
                    _useSubTypes = oEntInfo.IsSubType
                    oEntInfo = Nothing
                End If
            End If
        End Set

        Get
            Return _viewId
        End Get
    End Property

    ''' <summary>
    ''' A string representing the SQL select statement from which the 
    ''' view is constructed.  Setting ViewSQL takes precedence over any 
    ''' ViewID value.  If you set a ViewId and then set a view select SQL statement, 
    ''' the control will use the select SQL statement to generate data. 
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ViewSQL() As String Implements IZalleviaViewExecuteNonUI.ViewSQL
        Set(ByVal Value As String)
            ' Existing columns are discarded only when the SQL text really changes. The
            ' comparison ignores case.
            If Me.Columns.Count > 0 AndAlso String.Compare(_viewSql, Value, True) <> 0 Then
                Me.Columns.Clear()
            End If
            _viewSql = Value
            ' -1 marks this control as SQL-driven rather than view-driven. The field is
            ' written directly, so the ViewID setter's view lookup does not run.
            _viewId = -1
            ' Forces the columns to be rebuilt from the new SQL.
            _columnsLoaded = False
        End Set
        Get
            Return _viewSql
        End Get
    End Property

    <Browsable(False)> Public ReadOnly Property ViewExtension() As IZalleviaViewExtension
        Get
            ' The plug-in lookup runs only while ObjectTypeID is 0.
            If _entityPlugIn.ObjectTypeID = 0 Then
                _entityPlugIn = _zalleviaApplication.Entity(EntityName).GetEntityPlugIn(Framework.Application.EntityPlugInType.View, True)
                ' An empty class name means the entity has no view extension, and Nothing is
                ' returned.
                If Not _entityPlugIn.ClassName.Length = 0 Then
                    _viewExtension = Zallevia.Framework.Application.InstanceCreator.CreateInstanceFromName(_entityPlugIn.AssemblyName, _entityPlugIn.ClassName)
                    _viewExtension.Config(_zalleviaApplication, Me)
                    mnuViewExtension.Text = ELVConstants.elvViewExtensionMenuText(_zalleviaApplication.Entity(EntityName).DisplayNameWCulture)
                    _viewExtension.Attach(mnuViewExtension)
                    ' The extension menu is shown only for view- or entity-driven grids (not
                    ' the -1 SQL mode), and only if the extension added items.
                    If _viewId > -1 Then
                        If mnuViewExtension.MenuItems.Count > 0 Then
                            mnuViewExtension.Visible = True
                            mnuViewExtensionSeparator.Visible = True
                        End If
                    Else
                        mnuViewExtension.Visible = False
                        mnuViewExtensionSeparator.Visible = False
                    End If
                Else
                    _viewExtension = Nothing
                End If
            End If
            Return _viewExtension
        End Get
    End Property
    ''' <summary>
    ''' Gets the list of <see cref="ELVColumn">columns</see> for this control.
    ''' </summary>
    ''' <value>An <see cref="ELVColumns">ELVColumns</see> collection.</value>
    ''' <remarks></remarks>
    <[ReadOnly](True), Category("Zallevia"), Browsable(False)> _
    Public ReadOnly Property Columns() As ELVColumns Implements IZalleviaViewExecuteNonUI.Columns
        Get
            ' Created on first access, so Columns never returns Nothing.
            If _columnStore Is Nothing Then
                _columnStore = New ELVColumns()
            End If
            Return _columnStore
        End Get
    End Property

    ''' <summary>
    ''' Gets the list pending <see cref="ELVDataChange">data changes</see> for this control.
    ''' </summary>
    ''' <value>An <see cref="ELVPendingDataChanges"/> collection.</value>
    ''' <remarks></remarks>
    <[ReadOnly](True), Category("Zallevia"), Browsable(False)> _
    Public ReadOnly Property PendingChanges() As ELVPendingDataChanges
        Get
            ' Created on first access, so PendingChanges never returns Nothing.
            If _pendingChangeStore Is Nothing Then
                _pendingChangeStore = New ELVPendingDataChanges()
            End If
            Return _pendingChangeStore
        End Get
    End Property

    ''' <summary>
    ''' Gets the <see cref="ELVSubViews">subview</see> collections for this control.
    ''' </summary>
    ''' <value>An <see cref="ELVSubViews">EVLSubView</see> collection.</value>
    ''' <remarks></remarks>
    <[ReadOnly](True), Category("Zallevia"), Browsable(False)> _
    Public ReadOnly Property SubViews() As ELVSubViews
        Get
            If _subViewStore Is Nothing Then
                _subViewStore = New ELVSubViews()
                ' Credentials are copied only when the collection is first created. Set
                ' UserCredentials before first reading SubViews.
                _subViewStore.UserCredential = Me._userCredentials
            End If
            Return _subViewStore
        End Get
    End Property

    ''' <summary>
    ''' Allows setting the caption for this control.  Note that the setting of a Caption value is intended
    ''' to be run-time only and does not get saved as a control property in form designer.
    ''' </summary>
    ''' <value>The caption.</value>
    ''' <remarks></remarks>
    Public Property Caption() As String Implements IZalleviaViewExecuteNonUI.Caption
        Set(ByVal Value As String)
            _caption = Value

            ' A Nothing caption leaves the label text unchanged, but _caption is still set to
            ' Nothing.
            If Not _caption Is Nothing Then
                lblCaption.Text = _caption.Replace(StringLookup.Decode("ᒏ"), StringLookup.Decode("ᒏᒏ"))

            End If
            ' The page suffix appears only with paging on and at least two pages.
            If EnablePaging AndAlso (TotalPages > 1) Then
                lblCaption.Text = lblCaption.Text & StringLookup.Decode("ᒉ") & String.Format(BusinessLogic.CultureUtility.GetCultureLocal(StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒱᓎᓊᓍᓎᓛᒹᓊᓐᓎᒬᓘᓞᓗᓝ"), StringLookup.Decode("ᒑᒹᓊᓐᓎᒉᓤᒙᓦᒉᓘᓏᒉᓤᒚᓦᒒ"), Me.UserCredentials), CurrentPage.ToString, TotalPages.ToString)
            End If
        End Set
        Get
            Return _caption
        End Get
    End Property

    ''' <summary>
    ''' Specifies the format string used for currency fields within the
    ''' grid.  The format string is a standard data binding format string.
    ''' Examples include 'C' for currency 'N' for number with 2 decimals, etc.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Browsable(True), Category("Zallevia")> _
    Public Property CurrencyFormatString() As String
        Get
            Return _currencyFormatString
        End Get
        Set(ByVal Value As String)
            If Value <> _currencyFormatString Then
                _currencyFormatString = Value
                ' More than one grid column is taken as the sign that data columns exist.
                ' Otherwise the new format is only stored.
                If Me.fgMain.Cols.Count > 1 Then
                    Me.ApplyCurrencyFormat()
                End If
            End If
        End Set
    End Property
    Public ReadOnly Property EntityBaseViewName() As String
        Get
            Return _baseViewName
        End Get
    End Property

    ''' <summary>
    ''' Sets the <see cref="EntityID">Entity ID</see> and optionally the EntityBaseView for the ListView Control
    ''' </summary>
    ''' <param name="EntityID">The Entity ID of the Entity to display records from.</param>
    ''' <param name="BaseViewName">Specifies the EntityBaseView Name when displaying a subType based grid.
    ''' Use an empty string to specify no EntityBaseView.</param>
    Public Sub SetEntityBaseView(ByVal EntityID As Long, ByVal BaseViewName As String)
        'Sets the EntityID
        Me.EntityID = EntityID
        Dim entity As Framework.Application.EntityInfo
        entity = _zalleviaApplication.Entity(EntityID)
        ' A named entity base view replaces _baseView even when a ViewID is set. An empty name
        ' restores the entity's own base view and clears _baseViewName.
        If BaseViewName <> String.Empty Then
            Dim ebv As BusinessLogic.EntityBaseViewMetaData
            _baseViewName = BaseViewName
            ebv = entity.EntityMetaData.BaseViews(BaseViewName)
            _baseView = ebv.BaseView
            ebv = Nothing
        Else
            _baseView = entity.BaseView
            _baseViewName = String.Empty
        End If
        entity = Nothing
    End Sub

    ''' <summary>
    ''' This function goes through all the currency columns and applies the grid formatting.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub ApplyCurrencyFormat()
        Dim i As Integer
        Dim c As ELVColumn
        Dim blnApplyFormat As Boolean
        Dim oViewInfo As Framework.Application.ViewInfo
        For i = 0 To Columns.Count - 1
            c = Columns(i)
            ' Only columns whose SQL data type contains the marker text are formatted. Nothing
            ' columns are skipped.
            If Not (c Is Nothing) AndAlso c.SQLDataType.Trim.ToLower.IndexOf(StringLookup.Decode("ᓖᓘᓗᓎᓢ")) <> -1 Then
                blnApplyFormat = True
                If _viewId > 0 Then
                    oViewInfo = _zalleviaApplication.View(_viewId, False)
                    ' A view with custom formatting keeps its own format on fields that use
                    ' view formatting.
                    If oViewInfo.CustomFormatting AndAlso c.ViewField.UseViewFormatting Then
                        blnApplyFormat = False
                    End If
                End If
                If blnApplyFormat Then
                    ' The grid column is looked up by the ELVColumn name, so the two names
                    ' must match.
                    Me.fgMain.Cols(c.Name).Format = Me.CurrencyFormatString
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' The new record parameters for new inserts into the entity.
    ''' </summary>
    ''' <value>The new record parameters.</value>
    ''' <remarks></remarks>
    Public Property NewRecordParameters() As String Implements IZalleviaViewExecuteNonUI.NewRecordParameters
        Set(ByVal Value As String)
            _newRecordParameters = Value
            ' Template IDs are added only when the value is empty, the current view is
            ' unchanged and _viewInfo is present.
            If (Me.ViewID = _currentViewId AndAlso _newRecordParameters = String.Empty) AndAlso
               Not _viewInfo Is Nothing Then
                Dim strParameters As String

                ' The form template ID comes first and the record template ID follows, both
                ' from the cached _viewInfo.
                strParameters = StringLookup.Decode("ᒥᒎᒯᓘᓛᓖᒽᓎᓖᓙᓕᓊᓝᓎᒲᒭᒎᒧᒉᒦᒉ") & CStr(_viewInfo.FormTemplateID)
                strParameters = strParameters & StringLookup.Decode("ᓥᒥᒎᒻᓎᓌᓘᓛᓍᒽᓎᓖᓙᓕᓊᓝᓎᒲᒭᒎᒧᒉᒦ") & CStr(_viewInfo.RecordTemplateID)
                If _newRecordParameters = String.Empty Then
                    _newRecordParameters = StringLookup.Decode("ᒹᒪᒻᒪᒶᒼᒑ") & strParameters & StringLookup.Decode("ᒒ")
                Else
                    If _newRecordParameters.Contains(StringLookup.Decode("ᒹᒪᒻᒪᒶᒼ")) Then
                        If _newRecordParameters.Contains(StringLookup.Decode("ᒥᒎᒯᓘᓛᓖᒽᓎᓖᓙᓕᓊᓝᓎᒲᒭᒎᒧ")) Then
                            _newRecordParameters = StringLookup.Decode("ᒹᒪᒻᒪᒶᒼᒑ") & strParameters & StringLookup.Decode("ᒒ")
                        ElseIf _newRecordParameters.IndexOf(StringLookup.Decode("ᒒ")) > 0 Then
                            _newRecordParameters.Replace(StringLookup.Decode("ᒒ"), StringLookup.Decode("ᓥ") & strParameters & StringLookup.Decode("ᒒ"))
                        End If
                    End If
                End If
            End If
        End Set
        Get
            Return _newRecordParameters
        End Get
    End Property


    ''' <summary>
    ''' This property allows additional filter SQL criteria to be applied to the grid.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Category("Zallevia"), Browsable(True)> _
    Public Property ExtraFilterSQL() As String
        Get
            Return _extraFilterSql
        End Get
        Set(ByVal Value As String)
            _extraFilterSql = Value
        End Set
    End Property

#Region "Grid Style Properties"
    ''' <summary>
    ''' Sets or gets the background color for the grid.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Browsable(True), Category("Zallevia")> _
    Public Property RowBackColor() As Color
        Set(ByVal Value As Color)
            Me.fgMain.BackColor = Value
        End Set
        Get
            Return Me.fgMain.BackColor
        End Get
    End Property
    ''' <summary>
    ''' Sets and gets the alternate row back color to create a banded effect based 
    ''' on odd/even rows.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Browsable(True), Category("Zallevia")> _
    Public Property AlternateRowBackColor() As Color
        Set(ByVal Value As Color)
            Me.fgMain.Styles.Alternate.BackColor = Value
        End Set
        Get
            Return Me.fgMain.Styles.Alternate.BackColor
        End Get
    End Property
    ''' <summary>
    ''' Sets or gets the default forecolor for the grid.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Browsable(True), Category("Zallevia")> _
    Public Overrides Property ForeColor() As Color
        Set(ByVal Value As Color)
            Me.fgMain.ForeColor = Value
        End Set
        Get
            Return Me.fgMain.ForeColor
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Gets or sets the <see cref="ELVResize">resizing</see> behavior for this control.
    ''' </summary>
    ''' <value>The resizing behavior.</value>
    ''' <remarks></remarks>
    <Category("Zallevia"), Browsable(True)> _
    Public Property AutoResize() As ELVResize
        Get
            Return _resizeMode
        End Get
        Set(ByVal Value As ELVResize)
            _resizeMode = Value
        End Set
    End Property

    ''' <summary>
    ''' Set or gets whether or not the toolbar is displayed on the control
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Category("Zallevia"), Browsable(True)> _
    Public Property ShowToolbar() As Boolean
        Get
            Return _showToolbar
        End Get
        Set(ByVal Value As Boolean)
            ' Backed by _showToolbar. The layout is re-applied on every set, even when the
            ' value does not change.
            _showToolbar = Value
            ApplyViewLayout(False)
        End Set
    End Property

    ''' <summary>
    ''' Set or gets whether or not the caption is displayed on the control.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Browsable(True), Category("Zallevia")> _
    Public Property ShowCaption() As Boolean
        Get
            Return (_showCaption)
        End Get
        Set(ByVal Value As Boolean)
            ' Backed by _showCaption. The layout is re-applied on every set.
            _showCaption = Value
            ApplyViewLayout(False)
        End Set
    End Property

    ''' <summary>
    ''' Set or gets whether or not the statusbar is displayed on the control.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Browsable(True), Category("Zallevia")> _
    Public Property ShowStatusBar() As Boolean
        Get
            Return (_statusBarVisible)
        End Get
        Set(ByVal Value As Boolean)
            ' The layout is re-applied on every set, even when the value does not change.
            _statusBarVisible = Value
            ApplyViewLayout(False)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets whether to allow sorting of the grid or not. 
    ''' </summary>
    '''	<value>Configures whether sorting is allowed.</value>
    ''' <remarks>Gets or sets whether to allow sorting of the grid or not.</remarks>
    <Browsable(True), Category("Zallevia")> _
    Public Property AllowSorting() As Boolean Implements IZalleviaViewExecuteNonUI.AllowSorting
        Set(ByVal Value As Boolean)
            _allowSorting = Value
            If _allowSorting Then
                ' Only single-column sorting is offered when sorting is allowed.
                Me.fgMain.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.SingleColumn
            Else
                Me.fgMain.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
            End If
        End Set
        Get
            Return _allowSorting
        End Get
    End Property

#Region "Edit Record"

    '''	<summary>Allows new records to be added to the grid.</summary>
    '''	<value>Gets or sets whether new records are allowed.</value>
    ''' <remarks></remarks>
    <Browsable(True), Category("Zallevia")> _
    Public Property AllowNewRecord() As Boolean Implements IZalleviaViewExecuteNonUI.AllowNewRecord
        Set(ByVal Value As Boolean)
            ' Backed by _allowNewRecord.
            _allowNewRecord = Value
        End Set
        Get
            Return _allowNewRecord
        End Get
    End Property

    ''' <summary>
    ''' Allows new records to be opened from the grid
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Browsable(True), Category("Zallevia")> _
    Public Property AllowOpenRecord() As Boolean Implements IZalleviaViewExecuteNonUI.AllowOpenRecord
        Set(ByVal Value As Boolean)
            ' Backed by _allowOpenRecord.
            _allowOpenRecord = Value
        End Set
        Get
            Return _allowOpenRecord
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets whether the user can edit data directly on the grid.
    ''' </summary>
    '''	<value>Gets or sets whether in-place editing is allowed.</value>
    ''' <remarks></remarks>
    <Browsable(True), Category("Zallevia")> _
    Public Property AllowInPlaceEditing() As Boolean
        Get
            Return _allowInPlaceEditing
        End Get
        Set(ByVal Value As Boolean)
            ' The value actually applied, not the requested one, decides the edit button's
            ' visibility below.
            If ViewID < 1 AndAlso ParentRecordID < 1 Then
                ' This ELV is not tied to a view or parentid/parentname combination.
                ' Must be base view.  Never allow editing.
                Value = False
            End If
            ' Backed by _allowInPlaceEditing.
            _allowInPlaceEditing = Value
            ToggleInPlaceEditingButtonVisible(Value, AddressOf Me.HandleInPlaceEditClick)
        End Set
    End Property

    ''' <summary>
    ''' Allows a users to remove individual records on the grid.
    ''' </summary>
    ''' <value>Gets or sets whether records may be deleted.</value>
    ''' <remarks>When this value is set to true, the row and record
    ''' can be marked for deletion from the grid.</remarks>
    <Browsable(True), Category("Zallevia")> _
    Public Property AllowDeleteRecord() As Boolean
        Get
            Return (_allowDeleteRecords)
        End Get
        Set(ByVal Value As Boolean)
            _allowDeleteRecords = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Sets or gets whether bulk loading of data is enabled.  Paging is used
    ''' to speed view retrieval of views with a large number of records.  If this
    ''' value is true, the grid will only load a certain number of records at a 
    ''' time based on the PageSize.
    ''' </summary>
    '''	<value>Gets or sets whether paging is enabled.</value>
    ''' <remarks></remarks>
    <Browsable(True), Category("Zallevia")> _
    Public Property EnablePaging() As Boolean
        Get
            Return _pagingEnabled
        End Get
        Set(ByVal Value As Boolean)
            _pagingEnabled = Value
        End Set
    End Property

    '''	<summary>
    ''' Sets or gets the page size.
    ''' </summary>
    '''	<value>The number of records per page.</value>
    ''' <remarks></remarks>
    <Category("Zallevia"), Browsable(True)> _
    Public Property PageSize() As Integer
        Get
            Return _pageRowCount
        End Get
        Set(ByVal Value As Integer)
            If Value <= 0 Then
                Throw New ArgumentOutOfRangeException(StringLookup.Decode("ᒹᓊᓐᓎᒼᓒᓣᓎ"), Value, ELVConstants.ArgumentOutOfRangeException(StringLookup.Decode("ᒹᓊᓐᓎᒼᓒᓣᓎ")))
            End If
            _pageRowCount = Value
        End Set
    End Property

    ''' <summary>
    ''' Sets or gets the current page.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <[ReadOnly](True), Browsable(False), Category("Zallevia")> _
    Public Property CurrentPage() As Integer
        Get
            Return _currentPage
        End Get
        Set(ByVal Value As Integer)
            ' Setting the page that is already current does nothing, so no reload happens.
            If Not (_currentPage = Value) Then
                ' Pages are 1-based and must lie in 1..TotalPages. When TotalPages is 0, every
                ' value throws.
                If Value <= 0 Or Value > Me.TotalPages Then
                    Throw New EntityListViewException(StringLookup.Decode("ᒬᓞᓛᓛᓎᓗᓝᒹᓊᓐᓎᒉᓖᓞᓜᓝᒉᓋᓎᒉᓊᓗᒉᓒᓗᓝᓎᓐᓎᓛᒉᓋᓎᓝᓠᓎᓎᓗᒉᒚᒉᓊᓗᓍᒉ") & CStr(Me.TotalPages) & StringLookup.Decode("ᒗ"))
                End If
                ' Expanded hierarchy rows are collapsed before the grid is reloaded with
                ' another page.
                Me.CollapseExpandedNodes()
                Try
                    LoadData(Value)
                Catch ex As elvLoadingException
                    Framework.Application.ZalleviaMessageBox.ShowMsgBox(ELVConstants.ELVBusyMessage, MsgBoxStyle.Information, ELVConstants.elvMessageCaption)
                    Exit Property
                End Try
                ' The page is stored only after LoadData, and before Caption is reassigned,
                ' because the caption text reads CurrentPage.
                _currentPage = Value

                ' Reassigning the same value rebuilds the label so the "page x of y" suffix
                ' shows the new page number.
                Caption = Caption
            End If
        End Set
    End Property

    ''' <summary>
    ''' Allows hierarchical views of your records.
    ''' </summary>
    ''' <value>Gets or sets whether hierarchy is enabled.</value>
    ''' <remarks></remarks>
    <Browsable(True), Category("Zallevia")> _
    Public Property EnableHierarchy() As Boolean
        Get
            Return _hierarchyEnabled
        End Get
        Set(ByVal Value As Boolean)
            _hierarchyEnabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Display the Entity Record UI as a modal if this is TRUE.
    ''' </summary>
    '''	<value>Gets or sets whether the Form should be modal.</value>
    ''' <remarks></remarks>
    <Category("Zallevia"), DefaultValue(False), Browsable(True)> _
    Public Property DisplayEntityRecordAsModal() As Boolean
        Get
            Return _displayRecordAsModal
        End Get
        Set(ByVal Value As Boolean)
            ' Backed by _displayRecordAsModal.
            _displayRecordAsModal = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets whether drop down grids should be synchronized.  This value is only
    ''' of interest if the parent of this control is a ELVColumnDropDown object.
    ''' </summary>
    '''	<value>Gets or sets whether dropdown grids should be synchronized.</value>
    ''' <remarks>This value only applies when the parent of this control
    ''' is an ELVColumnDropDown</remarks>
    <Browsable(False), Category("Zallevia")> _
    Public Property Synchronous() As Boolean
        Get
            Return _synchronousMode
        End Get
        Set(ByVal Value As Boolean)
            _synchronousMode = Value
        End Set
    End Property

    '''	<summary>
    ''' Gets the record count.
    ''' </summary>
    '''	<value>Integer value</value>
    ''' <remarks></remarks>
    <Browsable(False), [ReadOnly](True), Category("Zallevia")> _
    Public ReadOnly Property RecordCount() As Integer
        Get
            Return _totalRecordCount
        End Get
    End Property

    ''' <summary>
    ''' Gets the total number of pages.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <[ReadOnly](True), Browsable(False), Category("Zallevia")> _
    Public ReadOnly Property TotalPages() As Integer
        Get
            ' No records always gives 0 pages, even with paging on. With paging off, any
            ' non-empty result is 1 page.
            If _totalRecordCount = 0 Then
                Return 0
            ElseIf EnablePaging Then
                ' Page count is a ceiling division, for example 45 records at a page size of
                ' 20 gives 45 \ 20 = 2, and 45 Mod 20 = 5 is not zero, so 3 pages. With
                ' records present and paging on, _pageRowCount must be positive or the integer
                ' division throws DivideByZeroException.
                Dim value As Integer = _totalRecordCount \ _pageRowCount

                If (_totalRecordCount Mod _pageRowCount) <> 0 Then
                    value += 1
                End If

                Return value
            Else
                Return 1
            End If
        End Get
    End Property

    ''' <summary>
    ''' This property returns the value used by the filling thread to determine
    ''' if the grid is currently busy loading.
    ''' </summary>
    ''' <value></value>
    ''' <remarks>This value is not available for setting by the outside.</remarks>
    Public ReadOnly Property Busy() As Boolean Implements IZalleviaViewExecuteNonUI.Busy
        Get
            ' The control counts as busy for as long as tmrWaiting is running.
            Return tmrWaiting.Enabled
        End Get
    End Property


    '''	<summary>
    ''' Gets or sets the current In-Place Edit Mode.  Valid values are "ELVInPlaceEditMode.AllowEditMode"
    ''' and "ELVInPlaceEditMode.NoEditMode."
    ''' </summary>
    '''	<value>The current In-Place Edit Mode.</value>
    '''	<remarks>This property is intended for developer access and is not displayed in the form designer.
    '''	The current in-place edit mode determines the in-place edit capabilities of the control
    '''	but will not override the "AllowInPlaceEditing" property.</remarks>
    ''' <example>This sample demonstrates how to put the control in edit mode.
    '''		<code>myELV.InPlaceEditMode = ELVInPlaceEditMode.AllowEditMode</code></example>
    <Category("Zallevia")> _
    Public Property InPlaceEditMode() As ELVInPlaceEditMode
        Set(ByVal Value As ELVInPlaceEditMode)
            Try
                ' Don't allow editing while in designer.  Don't allow editing at all if the control is 
                ' tied to base view. 
                If Me.AllowInPlaceEditing AndAlso (Me.ViewID > 0 OrElse Me.ParentRecordID > 0) Then
                    ' The stored mode becomes AllowEditMode only if in-place editing is
                    ' allowed and a view or parent record is set. The grid, toolbar and menu
                    ' settings below follow the requested Value either way.
                    _inPlaceEditMode = Value
                Else
                    _inPlaceEditMode = ELVInPlaceEditMode.NoEditMode
                End If
                InPlaceEditingButtonPushed = CBool(IIf(Value = ELVInPlaceEditMode.AllowEditMode, True, False))
                If Value = ELVInPlaceEditMode.AllowEditMode Then
                    InPlaceEditingButtonPushed = True
                    With fgMain
                        .SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Cell
                        .KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcrossOut
                        .KeyActionEnter = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
                        .AllowEditing = True
                        .FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.Inset
                        .HighLight = C1.Win.C1FlexGrid.HighLightEnum.Never
                        .AutoSearch = C1.Win.C1FlexGrid.AutoSearchEnum.None
                    End With
                    With Me.uToolbar.Tools
                        ' Open, Delete and New are disabled while cells are editable, and
                        ' re-enabled in the branch below.
                        .Item(StringLookup.Decode("ᒸᓙᓎᓗ")).SharedProps.Enabled = False
                        .Item(StringLookup.Decode("ᒭᓎᓕᓎᓝᓎ")).SharedProps.Enabled = False
                        .Item(StringLookup.Decode("ᒷᓎᓠ")).SharedProps.Enabled = False
                    End With
                    mnuDelete.Enabled = False
                    mnuOpen.Enabled = False
                    mnuNew.Enabled = False

                Else
                    InPlaceEditingButtonPushed = False
                    With fgMain
                        .FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None
                        .HighLight = C1.Win.C1FlexGrid.HighLightEnum.Always
                        .SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox
                        If .AllowEditing Then
                            ' Any open cell editor is committed before editing is switched
                            ' off, so the typed value is not lost.
                            .FinishEditing()
                            .Select(Me.fgMain.Row, -1) ' calling .Select can affect AllowEditing, BeforeRowColChange, and even SelectionMode so it must be called before setting those items afterwards.
                        End If
                        .AllowEditing = False
                        .KeyActionEnter = C1.Win.C1FlexGrid.KeyActionEnum.None
                        .KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.None
                        .AutoSearch = C1.Win.C1FlexGrid.AutoSearchEnum.FromCursor
                    End With
                    With Me.uToolbar.Tools
                        .Item(StringLookup.Decode("ᒸᓙᓎᓗ")).SharedProps.Enabled = True
                        .Item(StringLookup.Decode("ᒭᓎᓕᓎᓝᓎ")).SharedProps.Enabled = True
                        .Item(StringLookup.Decode("ᒷᓎᓠ")).SharedProps.Enabled = True
                    End With
                    mnuDelete.Enabled = True
                    mnuOpen.Enabled = True
                    mnuNew.Enabled = True
                End If
                ' The Del shortcut is decided by the master grid only, after this grid's own
                ' settings are applied.
                PropagateInPlaceEditMode(Value)
            Catch oEx As Exception
                ' Failures are published and swallowed, so this setter never throws to the
                ' caller.
                ExceptionManagement.ExceptionManager.Publish(oEx)
            End Try
        End Set
        Get
            Return _inPlaceEditMode
        End Get
    End Property

    Private Sub PropagateInPlaceEditMode(ByVal value As ELVInPlaceEditMode)
        Dim ctl As Control = Me
        ' we only want the "master" to apply the mode
        ' The "master" is the highest level ELV so look for a VC, and
        ' while going up to the parent, see if the parent is an ELV
        ' Once we find the top-most ELV, the call is handed on to it.
        While ctl.Parent IsNot Nothing
            ' The first EntityListView found directly under a ViewContainer, walking up from
            ' this control, is the master. If that is this control, the loop stops and this
            ' control applies the mode itself. Otherwise the call is handed to the master and
            ' this control does nothing more.
            If TypeOf (ctl.Parent) Is ViewContainer AndAlso TypeOf (ctl) Is EntityListView Then
                If ctl Is Me Then
                    Exit While
                End If
                CType(ctl, EntityListView).PropagateInPlaceEditMode(value)
                Return
            End If
            ' If no such pairing exists anywhere above, the walk ends at the top-level control
            ' and this control acts as master.
            ctl = ctl.Parent
        End While
        ' only the master reaches this point
        If value = ELVInPlaceEditMode.AllowEditMode Then
            ' While cells are editable, the Del key must not trigger the Delete menu item. The
            ' shortcut is restored when edit mode ends.
            mnuDelete.Shortcut = Shortcut.None
        Else
            mnuDelete.Shortcut = Shortcut.Del
        End If
    End Sub
#End Region


#Region "New ES Controls"

    ''' <summary>
    ''' Gets the toolbar that is used in the Search control. This property is supported for WinForms only.
    ''' </summary>
    <Obsolete("Toolbar has been replaced with UltraToolbarManager property."), Category("Zallevia")> _
    Public ReadOnly Property ToolBar() As System.Windows.Forms.ToolStrip
        Get
            ' Always returns Nothing. Use UltraToolbarManager instead.
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Gets Infragistics UltraToolbarManager object of a search control. 
    ''' This property is supported for WinForms only.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Category("Zallevia")> _
    Public ReadOnly Property UltraToolbarManager() As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager Implements IZalleviaViewExecuteNonUI.UltraToolbarManager
        Get
            Return Me.uToolbar
        End Get
    End Property

    <Category("Zallevia")> _
    Public Property Col() As Integer
        Get
            Return Me.fgMain.Col
        End Get
        Set(ByVal value As Integer)
            Me.fgMain.Col = value
        End Set
    End Property
    <Category("Zallevia")> _
    Public Property Row() As Integer
        Get
            Return Me.fgMain.Row
        End Get
        Set(ByVal value As Integer)
            Me.fgMain.Row = value
        End Set
    End Property
    <Category("Zallevia")> _
    Public ReadOnly Property Rows() As Integer
        Get
            ' C1FlexGrid's row count includes fixed header rows, so this is not the record
            ' count. Use RecordCount for that.
            Return Me.fgMain.Rows.Count
        End Get
    End Property
    <Category("Zallevia")> _
    Public ReadOnly Property InnerContextMenu() As ContextMenu Implements IZalleviaViewExecuteNonUI.InnerContextMenu
        Get
            Return Me.ELVContextMenu
        End Get
    End Property

    Public Overridable Function GetData(ByVal row As Integer, ByVal col As Integer) As Object Implements IZalleviaViewExecuteNonUI.GetData
        Return Me.fgMain.GetData(row, col)
    End Function

    Public Overridable Function GetData(ByVal row As Integer, ByVal ColumnName As String) As Object Implements IZalleviaViewExecuteNonUI.GetData
        Return Me.fgMain.GetData(row, ColumnName)
    End Function

    Private Sub HandleInPlaceEditClick(ByVal blnAllowEditMode As Boolean)

        If Me.InPlaceEditMode = ELVInPlaceEditMode.AllowEditMode Then
            ' Pending edits on the current row are saved before the mode changes, whether
            ' editing is being switched on or off.
            SavePendingChanges(Me.fgMain, Me.fgMain.Row)
        End If

        'Actually Allow the In Place Edit
        If blnAllowEditMode Then
            ' Auto-refresh is suspended while in-place editing is on and resumed when it is
            ' switched off.
            OnDisableAutoRefresh(EventArgs.Empty)
            Me.InPlaceEditMode = ELVInPlaceEditMode.AllowEditMode
            SetToolEnabled(StringLookup.Decode("ᒸᓙᓎᓗ"), False)
            SetToolEnabled(StringLookup.Decode("ᒭᓎᓕᓎᓝᓎ"), False)
            SetToolEnabled(StringLookup.Decode("ᒷᓎᓠ"), False)
        Else
            OnEnableAutoRefresh(EventArgs.Empty)
            Me.InPlaceEditMode = ELVInPlaceEditMode.NoEditMode
            SetToolEnabled(StringLookup.Decode("ᒸᓙᓎᓗ"), True)
            SetToolEnabled(StringLookup.Decode("ᒭᓎᓕᓎᓝᓎ"), True)
            SetToolEnabled(StringLookup.Decode("ᒷᓎᓠ"), True)
        End If
    End Sub

#End Region

End Class
