' Declares the events and private state of a Windows Forms user control that also implements the
' dashboard component, view plug-in, non-UI execute and form component interfaces. Most events
' come in Before/After pairs around loading, clicking, double-clicking, toolbar clicks, column and
' row resizing, the context menu and refreshing; InnerELVResize and BeforeConfigureGridColumns
' stand alone. Instance fields hold query text and positions, paging counters, find state, print
' settings and references to the application, credentials and form context. Fields marked Shared
' have one copy used by every instance of the control.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms.ControlBindingsCollection
Imports System.Drawing.Font
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D
Imports System.Text.RegularExpressions

Imports C1.win.C1FlexGrid
Imports System.Reflection
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinStatusBar
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.MessageDefs
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.DigitalDashboard
Imports Zallevia.Framework.DigitalDashboard.Interfaces
Imports Zallevia.Framework.ObjectRepository
Imports Zallevia.Framework.Utility


''' -----------------------------------------------------------------------------
''' <summary>
''' Summary of EntityListView.
''' </summary>
''' -----------------------------------------------------------------------------
Partial Public Class EntityListView
    Inherits System.Windows.Forms.UserControl
    Implements Zallevia.Framework.DigitalDashboard.IDashboardComponent, IZalleviaViewPlugIn, IZalleviaViewExecuteNonUI, IFormComponent


#Region "Declarations"

#Region "Event Delegates"

    'Events

    Public Event InnerELVResize As InnerELVResizeEventHandler

    Public Event BeforeLoad As BeforeLoadEventHandler
    Public Event AfterLoad As AfterLoadEventHandler

    Public Event BeforeClick As BeforeClickEventHandler
    Public Event AfterClick As AfterClickEventHandler

    Public Event BeforeDoubleClick As BeforeDoubleClickEventHandler
    ''' <summary>
    ''' The Ex variants are declared beside the plain double-click events rather than replacing
    ''' them, so a subscriber may attach to either or both.
    ''' </summary>
    Public Event BeforeDoubleClickEx As BeforeDoubleClickExEventHandler
    Public Event AfterDoubleClick As AfterDoubleClickEventHandler
    Public Event AfterDoubleClickEx As AfterDoubleClickExEventHandler

    ''' <summary>
    ''' The Obsolete attribute only causes a compiler warning where the event is referenced. The
    ''' event is still declared and can still be subscribed, and the message names the Ultra toolbar
    ''' event to use instead.
    ''' </summary>
    <Obsolete("BeforeToolBarButtonClick has been replaced with BeforeUltraToolbarButtonClick")> _
    Public Event BeforeToolBarButtonClick As BeforeToolBarButtonClickEventHandler
    Public Event BeforeUltraToolbarButtonClick As BeforeUltraToolbarButtonClickEventHandler
    <Obsolete("AfterToolBarButtonClick has been replaced with AfterUltraToolbarButtonClick")> _
    Public Event AfterToolBarButtonClick As AfterToolBarButtonClickEventHandler
    Public Event AfterUltraToolbarButtonClick As AfterUltraToolbarButtonClickEventHandler

    Public Event BeforeResizeColumn As BeforeResizeColumnEventHandler
    Public Event AfterResizeColumn As AfterResizeColumnEventHandler
    Public Event BeforeResizeRow As BeforeResizeRowEventHandler
    Public Event AfterResizeRow As AfterResizeRowEventHandler

    Public Event BeforeContextMenu As BeforeContextMenuEventHandler
    Public Event AfterContextMenu As AfterContextMenuEventHandler

    Public Event BeforeRefresh As BeforeRefreshEventHandler
    Public Event AfterRefresh As AfterRefreshEventHandler

    Public Event BeforeConfigureGridColumns As BeforeConfigureGridColumnsEventHandler

#End Region

    ''' <summary>
    ''' WithEvents lets methods of this class handle this object's events through Handles clauses.
    ''' Assigning a new object to the field moves those handlers to it.
    ''' </summary>
    Private WithEvents m_EntityMessageObject As ZalleviaMessage

    Private _zalleviaApplication As ZalleviaApplication
    Private _userCredentials As UserCredentials
    Private _columnStore As ELVColumns
    Private _subViewStore As ELVSubViews
    Private _pendingChangeStore As ELVPendingDataChanges
    Private _newRecordParameters As String
    Private _viewTypeId As Long
    Private _entityPermissions As EntityPermissions
    Private _forcePreviewReload As Boolean
    Private _allowInPlaceEditing As Boolean
    Private _allowTogglePreview As Boolean
    Private _valueBeforeEdit As String
    Private _highlightColor As System.Drawing.Color
    Private _totalRecordCount As Integer
    Private _currentPage As Integer
    Private _dataAction As DataAction
    Private _asyncRetrieveData As AsyncRetrieveData
    Private _selectSql As String
    ''' <summary>
    ''' The query is held as separate select, from and where text and an order by clause, each with
    ''' an integer position field, plus a separate count query; _extraFilterSql is held apart from
    ''' all of these.
    ''' </summary>
    Private _fromSql As String
    Private _whereSql As String
    Private _orderByClause As String
    Private _countQuery As String
    Private _selectPosition As Integer
    Private _fromIndex As Integer
    Private _wherePosition As Integer
    Private _orderByPosition As Integer
    Private _loadStartTicks As Long
    ''' <summary>
    ''' The Hashtable is untyped, so keys and values come back as Object and need casting when read.
    ''' </summary>
    Private _columnInfo As System.Collections.Hashtable
    ''' <summary>
    ''' A Public Const is copied into other assemblies at compile time, so a change to 18 reaches
    ''' them only when they are recompiled.
    ''' </summary>
    Public Const DEFAULT_ROW_Height As Integer = 18
    ''' <summary>
    ''' These menu items are WithEvents for the same reason as the message object: their Click
    ''' handlers can be wired with Handles clauses.
    ''' </summary>
    Private WithEvents m_mnuFindFirst As System.Windows.Forms.MenuItem
    Private WithEvents m_mnuFindNext As System.Windows.Forms.MenuItem
    Private _findPattern As String
    Private _findStartRow As Integer
    Private _findColumnIndex As Integer
    Private _lastMouseRow As Integer
    Private _lastMouseCol As Integer
    Private _sortFlags As SortFlags
    ''' <summary>
    ''' Being Shared, each of these Regex fields is one object used by every EntityListView.
    ''' Matching with a single Regex instance from several threads is supported by the framework.
    ''' </summary>
    Private Shared _selectRegex As Regex
    Private Shared _fromRegex As Regex
    Private Shared _whereRegex As Regex
    Private Shared _orderByRegex As Regex
    Private Shared _bracketRegex As Regex
    Private _objectRepository As ZalleviaObjectRepository
    Private _captionLocked As Boolean
    Private _currencyType As CurrencyTypeData
    Private _entityPlugIn As EntityPlugIn
    Private _viewExtension As IZalleviaViewExtension
    Private _previewRowIndex As Integer
    Private _currentRowIndex As Integer
    ''' <summary>
    ''' The ArrayList is untyped, so its items are read back as Object and need casting.
    ''' </summary>
    Private _recordKeys As System.Collections.ArrayList
    Private _viewInfo As ViewInfo
    Private _genericEntity As ZalleviaGenericEntityBase
    Private _formTemplate As FormTemplateLayout
    Private _formComponent As IFormComponent
    Private _formContext As ZalleviaFormTemplateContext
    Private _partId As Long
    Private _dashboardArea As IDashboardArea
    Private _componentOrientation As ComponentOrientation
    Private _components As System.ComponentModel.IContainer
    Private _extraFilterSql As String
    Private _callbackState As Integer
    Private _dataReader As System.Data.IDataReader
    Private _isAutoSizing As Boolean
    Private _isAddingSubViewRows As Boolean
    Private _clickInPlaceEditDelegate As ClickInPlaceEditModeDelegate
    Private _clickTogglePreviewPane As ClickTogglePreviewPaneDelegate
    Private _activeTemplateContext As ZalleviaFormTemplateContext
    Private _reportName As String
    Private _pageSettings As PageSettings
    Private _printerSettings As PrinterSettings
    ''' <summary>
    ''' These three dictionaries are Shared across all instances and keyed by the control instance,
    ''' so each EntityListView finds its own MethodInvoker. The argument 8 is only the initial
    ''' capacity; each dictionary grows past it as more controls add entries.
    ''' </summary>
    Private Shared _newRecordActions As New Dictionary(Of EntityListView, System.Windows.Forms.MethodInvoker)(8)
    Private Shared _openRecordActions As New Dictionary(Of EntityListView, System.Windows.Forms.MethodInvoker)(8)
    Private Shared _deleteRecordsActions As New Dictionary(Of EntityListView, System.Windows.Forms.MethodInvoker)(8)

#End Region

End Class
