' Holds the state of the entity list view control and sets it up. The fields cover display
' options, the entity, view and parent record ids, paging, editing and preview settings, and flags
' used during loading, sorting and row layout. The constructor runs the designer setup, appends
' find commands to the context menu, and builds the case-insensitive clause regexes from the
' pattern constants. ApplySkin maps the user's colour scheme onto the grid, caption, waiting
' panel, splitter panel and status bar. Dispose clears the message filters before it releases the
' designer components.
Imports System.Math
Imports System.Web.HttpUtility
Imports System.Text.RegularExpressions
Imports C1.Win.C1FlexGrid
Imports Microsoft.Office.Interop.Outlook
Imports Zallevia.Framework


Imports Infragistics.Win.UltraWinToolbars

Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.Data.Reliability
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.Data
Imports Zallevia.Framework.Utility
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.WindowsControls.GenericWizardGUI
Imports Zallevia.Framework.Application.MDITabbedChildWindow

Partial Public Class EntityListView
    Inherits System.Windows.Forms.UserControl
    Implements IZalleviaViewPlugIn, DigitalDashboard.IDashboardComponent, IZalleviaViewExecuteNonUI, IFormComponent

#Region "Class Level Variables"
    ' SplitSqlParts finds the clauses of the view SQL with these: select, from, where, order by, brackets.
    Private Const SelectClausePattern As String = "\bSELECT\b"
    ''' <summary>
    ''' Because of the \b word boundaries, a column named FROM_DATE does not count as a FROM clause,
    ''' since the underscore is a word character. The IgnoreCase option set in the constructor lets
    ''' lowercase "from" match.
    ''' </summary>
    Private Const FromClausePattern As String = "\bFROM\b"
    ''' <summary>
    ''' With the word boundaries, WHEREAS or SOMEWHERE in a string does not match, but "where" on
    ''' its own does.
    ''' </summary>
    Private Const WhereClausePattern As String = "\bWHERE\b"
    ''' <summary>
    ''' The \s+ allows any run of spaces, tabs or line breaks between ORDER and BY, so "order" then
    ''' a line break then "  by" is found as one clause.
    ''' </summary>
    Private Const OrderByClausePattern As String = "\bORDER\s+BY\b"
    ''' <summary>
    ''' Matches one opening or closing parenthesis per match, so any nesting depth has to come from
    ''' counting the matches rather than from the pattern.
    ''' </summary>
    Private Const BracketPattern As String = "[()]"
    Private _fitSplitterToTemplate As Boolean = True
    Private _layoutUnchanged As Boolean = True
    Private _autoResizeColumns As Boolean = False
    Private _caption As String = String.Empty

    ''' <summary>
    ''' -1 is the starting value for this id and the other id fields below until a real id is
    ''' assigned.
    ''' </summary>
    Private _entityId As Long = -1


    Private _entityName As String = String.Empty

    Private _baseView As String = String.Empty


    Private _baseDatabase As String = String.Empty


    Private _useSubTypes As Boolean = False
    Private _recordsetLimitEnabled As Boolean = False

    ''' <summary>
    ''' Starts at 0 with the limit flag above switched off.
    ''' </summary>
    Private _recordsetQueryLimit As Integer = 0

    Private _synchronousMode As Boolean = False

    Private _columnsLoaded As Boolean = False

    Private _viewId As Long = -1

    Private _viewSql As String = String.Empty


    Private _showToolbar As Boolean = True


    Private _showCaption As Boolean = True
    Private _statusBarVisible As Boolean = True

    Private _allowSorting As Boolean = True
    Private _allowNewRecord As Boolean = True




    Private _allowOpenRecord As Boolean = True
    Private _allowDeleteRecords As Boolean = True

    Private _inPlaceEditMode As ELVInPlaceEditMode = ELVInPlaceEditMode.NoEditMode
    Private _previewToggleMode As ELVPreviewToggleMode = ELVPreviewToggleMode.NoPreviewMode
    Private _lastPreviewMode As ELVPreviewToggleMode = ELVPreviewToggleMode.NoPreviewMode
    Private _initialized As Boolean = False

    Private _pagingEnabled As Boolean = False


    ''' <summary>
    ''' Default page size of 1000 rows, used only as a starting value, since paging itself starts
    ''' disabled.
    ''' </summary>
    Private _pageRowCount As Integer = 1000

    Private _hierarchyEnabled As Boolean = False

#End Region


    Private _displayRecordAsModal As Boolean = False
    Private _gridPrepared As Boolean = False

    Private _cancelRequested As Boolean = False

    Private _resizeMode As ELVResize = ELVResize.NoResize

    ''' <summary>
    ''' This is an untyped ArrayList, so its items are stored as Object and need a cast when they
    ''' are read back.
    ''' </summary>
    Private _paintItems As New ArrayList


    Private _parentEntityName As String = String.Empty

    Private _parentRecordId As Long = -1


    Private _lastClickOnDataRow As Boolean = False

    Private _rowHeightChanged As Boolean = False

    Private _ignoreNextMouseUp As Boolean = False

    Private _highlightedRecordId As Long = -1

    Private _rowHeight As Integer = DEFAULT_ROW_Height


    Private _expandedRowIndex As Integer = -1

    Private _isApplyingSort As Boolean = False


    Private _sortColumn As Integer = -1


    Private _growToFitPending As Boolean = False


    Private _asyncLoadStarted As Boolean = False


    Private _previewTemplateId As Long = -1

    Private _informUserOnCancel As Boolean = True
    ''' <summary>
    ''' These are two separate objects, so code that SyncLocks on one does not block code that
    ''' SyncLocks on the other.
    ''' </summary>
    Private _loadLock As Object = New Object()
    Private _refreshLock As Object = New Object()

    Private _currencyFormatString As String = String.Empty

    Private _currencyTypeId As Integer = -1


    Private _bringToFrontOnExecute As Boolean = True


    Private _updateMruList As Boolean = True

    Private _isReadOnly As Boolean = False


    Private _currentViewId As Long = -1

    ''' <summary>
    ''' Starts as the raw value -1 cast to the enum, not as one of its named members.
    ''' </summary>
    Private _dashboardMode As DigitalDashboard.DashboardMode = CType(-1, DigitalDashboard.DashboardMode)

    Private _appProperties As ZalleviaProperties = New ZalleviaProperties()

    Private _componentState As DigitalDashboard.ComponentState = DigitalDashboard.ComponentState.Unknown
    Private _accentColor As Color = SystemColors.Control
    Private _baseViewName As String = String.Empty

    Private _readerError As String = String.Empty

    Private _callbackPending As Boolean = False

    Private _cellPadding As Integer = 4


    Private _savedViewId As Long = -1



    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The find items are created after InitializeComponent, which has already built
        ' ELVContextMenu. Only their shortcuts are set here, and their captions are not assigned
        ' in this constructor.
        m_mnuFindFirst = New MenuItem()
        m_mnuFindFirst.Shortcut = Shortcut.CtrlF
        m_mnuFindFirst.ShowShortcut = True
        m_mnuFindNext = New MenuItem()
        m_mnuFindNext.Shortcut = Shortcut.F3
        m_mnuFindNext.ShowShortcut = True
        ' WinForms draws a MenuItem whose text is "-" as a separator, so the two find items appear
        ' below a divider after the designer's own items.
        ELVContextMenu.MenuItems.Add(New MenuItem("-"))
        ELVContextMenu.MenuItems.Add(m_mnuFindFirst)
        ELVContextMenu.MenuItems.Add(m_mnuFindNext)

        ' Compile UI regex only once
        If _selectRegex Is Nothing Then
            ' Each regex is built only while its field is Nothing. The Compiled option makes
            ' construction slower the first time in exchange for faster matching later.
            _selectRegex = New Regex(SelectClausePattern, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
        End If
        If _fromRegex Is Nothing Then
            ' _fromRegex holds the FromClausePattern pattern.
            _fromRegex = New Regex(FromClausePattern, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
        End If
        If _whereRegex Is Nothing Then
            ' _whereRegex holds the WhereClausePattern pattern.
            _whereRegex = New Regex(WhereClausePattern, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
        End If
        If _orderByRegex Is Nothing Then
            _orderByRegex = New Regex(OrderByClausePattern, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
        End If

        If _bracketRegex Is Nothing Then
            ' IgnoreCase changes nothing for this pattern, because brackets have no case.
            _bracketRegex = New Regex(BracketPattern, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
        End If

    End Sub

    ''' <summary>
    ''' Each scheme sets the grid visual style, _accentColor and matching gradients. A scheme with
    ''' no Case here leaves every control unchanged. Any exception is caught and discarded, so a
    ''' failure partway through leaves some controls restyled and others not.
    ''' </summary>
    Protected Overridable Sub ApplySkin()
        Try
            Select Case _userCredentials.UI.ColorScheme
                Case ZalleviaColorScheme.OfficeXP
                    fgMain.VisualStyle = VisualStyle.Office2007Blue
                    ' For OfficeXP the accent colour is the same light blue (227, 239, 255) that
                    ' the waiting panel and splitter panel use below.
                    _accentColor = Color.FromArgb(227, 239, 255)
                    With lblCaption.Appearance
                        .BackColor = Color.LightSkyBlue
                        .BackColor2 = Color.MidnightBlue
                        .BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
                        .ForeColor = SystemColors.HighlightText
                    End With

                    With pnlWaiting.Appearance
                        .BackColor = Color.FromArgb(227, 239, 255)
                        .BackColor2 = Color.White
                        .BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
                    End With
                    SplitContainer1.Panel2.BackColor = Color.FromArgb(227, 239, 255)
                Case ZalleviaColorScheme.WindowsXP
                    fgMain.VisualStyle = VisualStyle.Office2007Silver
                    _accentColor = Color.Gainsboro
                    With lblCaption.Appearance
                        .BackColor = Color.Gainsboro
                        .BackColor2 = Color.White
                        .BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
                    End With

                    With pnlWaiting.Appearance
                        .BackColor = Color.Gainsboro
                        .BackColor2 = Color.White
                        .BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
                    End With
                    SplitContainer1.Panel2.BackColor = Color.Gainsboro
                Case ZalleviaColorScheme.OfficeSilver
                    ' OfficeSilver uses the grid's Black style. It is the only scheme that sets
                    ' the status bar text colour, so moving from it to another scheme in the same
                    ' session keeps the white status text.
                    fgMain.VisualStyle = VisualStyle.Office2007Black
                    _accentColor = Color.Silver
                    With lblCaption.Appearance
                        .BackColor = Color.Silver
                        ' Using Transparent as the second gradient colour lets whatever is behind
                        ' the caption show through toward the bottom of the gradient.
                        .BackColor2 = Color.Transparent
                        .BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
                    End With
                    With pnlWaiting.Appearance
                        .BackColor = Color.Silver
                        .BackColor2 = Color.White
                        .BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
                    End With
                    SplitContainer1.Panel2.BackColor = Color.Silver
                    sBar.PanelAppearance.ForeColor = Color.White
            End Select

        Catch ex As System.Exception

        End Try
    End Sub

    ' UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' This runs only when disposing, so the message filters are not touched on the
        ' finalizer path. It runs before the components are disposed.
        If disposing AndAlso Not m_EntityMessageObject Is Nothing Then
            m_EntityMessageObject.ClearFilters()
        End If
        If disposing Then
            If Not (_components Is Nothing) Then
                _components.Dispose()
            End If
        End If
        ' Base disposal runs last on both the disposing and finalizer paths, after the filters and
        ' components have been handled.
        MyBase.Dispose(disposing)
    End Sub

End Class
