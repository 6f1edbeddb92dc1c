Imports System.ComponentModel

Imports System.Linq

Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.BusinessLogic.ProcessPipeline
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.WindowsControls
Imports Zallevia.Framework.WindowsForms
Imports Zallevia.Framework.ObjectRepository

''' <summary>
''' Generic Wizard Form for Windows Application
''' </summary>
Public Class GenericWizardForm
    Inherits System.Windows.Forms.Form


#Region "Initialization"

    ''' <summary>
    ''' Default Constructor
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()

    End Sub

#End Region

#Region "Properties"
    ''' <summary>
    ''' Passed to the processor with message-box handler calls.
    ''' </summary>
    Private _nViewID As Long = -1
    Private _SelectedIDs As Object()
    Private _lRecordID As Long
    Private _GE As ZalleviaGenericEntityBase
    Private _App As ZalleviaApplication
    Private _UserCredentials As DataServices.UserCredentials
    Private _dataaction As DataServices.DataAction
    Private _oWizard As Wizard
    Private _DataGE As ZalleviaGenericEntityBase
    Private _EntityName As String
    ''' <summary>
    ''' Set when the record picker is cancelled in ConfigAndShow; HandleClosing then skips the
    ''' cancel path.
    ''' </summary>
    Private _bRecordPickerCancelled As Boolean = False
    Private _evFire As ZalleviaEventFire
    Private m_oFTHost As IZalleviaFormTemplateHost
    Private WithEvents m_oProcessor As WizardProcessor
    Private m_sEntityBaseDatabase As String
    Private bLoading As Boolean
    Private bShown As Boolean

    ''' <summary>
    ''' The ID of the view being used to launch the wizard
    ''' </summary>        
    Public Property ViewID() As Long
        Get
            Return _nViewID
        End Get
        Set(ByVal value As Long)
            _nViewID = value
        End Set
    End Property

    ''' <summary>
    ''' The array of selected items from the view
    ''' </summary>        
    Public Property SelectedItems() As Object()
        Get
            Return _SelectedIDs
        End Get
        Set(ByVal value As Object())
            ' Must be set before ConfigAndShow to offer record selection.
            _SelectedIDs = value
        End Set
    End Property

    ''' <summary>
    ''' The ID of the current record.
    ''' </summary>
    Public Property RecordID() As Long
        Get
            Return _lRecordID
        End Get
        Set(ByVal value As Long)
            ' ConfigAndShow overwrites this unless the record picker is cancelled.
            _lRecordID = value
        End Set
    End Property

    ''' <summary>
    ''' The Zallevia Application object provided by the consumer
    ''' </summary>
    Public Overridable ReadOnly Property Application() As ZalleviaApplication
        Get
            Return _App
        End Get
    End Property

    ''' <summary>
    ''' The data action provided by the consumer
    ''' </summary>
    Public Overridable ReadOnly Property DataAction() As DataAction
        Get
            Return _dataaction
        End Get
    End Property

    ''' <summary>
    ''' The wizard being displayed
    ''' </summary>
    Public Overridable ReadOnly Property Wizard() As Wizard
        Get
            Return _oWizard
        End Get
    End Property

    ''' <summary>
    ''' The wizard processor for the wizard being displayed
    ''' </summary>
    Public Overridable ReadOnly Property WizardProcessor() As WizardProcessor
        Get
            Return m_oProcessor
        End Get
    End Property
#End Region

#Region "Routines"

    ''' <summary>
    ''' Called to initialize the form after the form is created.
    ''' </summary>
    ''' <param name="ApplicationObject"></param>
    ''' <param name="WizardID"></param>
    ''' <param name="EntityID"></param>
    ''' <param name="EntityName"></param>
    Public Overridable Sub ConfigAndShow(ByVal ApplicationObject As ZalleviaApplication, _
                                         ByVal WizardID As Long, ByVal EntityID As Long, _
                                         Optional ByVal EntityName As String = "")
        _App = ApplicationObject
        _UserCredentials = _App.UserCredentials
        If Not IsNothing(WizMain) AndAlso Not IsNothing(_UserCredentials) Then
            WizMain.DoLocalization(_UserCredentials)
        End If

        m_sEntityBaseDatabase = _App.GetEntityBaseDatabase("Wizards")
        _dataaction = New DataServices.DataAction(_UserCredentials)
        _GE = _App.GetEntityObject("Wizards", -1)

        ' An explicit entity name wins; otherwise the name is looked up from EntityID.
        If Not EntityName Is Nothing AndAlso EntityName.Trim.Length > 0 Then
            _EntityName = EntityName
        Else
            _EntityName = _App.GetEntityName(EntityID)
        End If


        ' The wizard metadata is looked up by this ID, so zero or negative IDs stop here with
        ' an exception.
        If WizardID <= 0 Then
            Throw New Exception("There is no ID for the wizard to display in a wizard form.  It is possible that the wizard was created incorrectly, please open the wizards entity and pick that the wizard be run directly from ZalleviaNet using Forms.")
        End If

        _oWizard = WizardMetadataCache.Instance(Me.Application).Wizards(WizardID, False)

        'Show record select page
        If _oWizard.AllowModify And _oWizard.ShowFirstStep AndAlso Not IsNothing(_SelectedIDs) AndAlso _SelectedIDs.Length > 0 Then
            ' The record picker appears only when modifying is allowed, the first step is
            ' enabled and the view passed a selection.
            Dim dlg As New SelectRecordPage

            ' Populating the Wizard Name Based on the Name's Culture ID
            If Not IsNothing(_UserCredentials) And _oWizard.NameCultureID > 0 Then
                Dim sWizardTitle As String = CultureUtility.GetCultureLocal(_oWizard.NameCultureID, _UserCredentials.CultureID, _UserCredentials)
                If String.IsNullOrEmpty(sWizardTitle) Then
                    dlg.WizardTitle = _oWizard.Name
                Else
                    dlg.WizardTitle = sWizardTitle
                End If
            Else
                dlg.WizardTitle = _oWizard.Name
            End If

            dlg.Config(_App, _App.GetEntityName(EntityID), _SelectedIDs)
            If Not IsNothing(_oWizard) AndAlso Not IsNothing(_oWizard.IconObject) AndAlso _oWizard.ShowIcon Then
                dlg.Icon = _oWizard.IconObject
            Else
                dlg.Icon = Me.Icon
            End If
            dlg.ShowDialog()
            If Not dlg.IsOk Then
                ' Cancelling the picker closes the form before any pages are built or the
                ' processor is created.
                _bRecordPickerCancelled = True
                Close()
                Exit Sub
            Else
                'Set record id
                _lRecordID = dlg.SelectedRecordID
            End If
        Else
            'Not showing step 1 - see if we can show an existing
            If _oWizard.AllowModify AndAlso Not IsNothing(_SelectedIDs) AndAlso _SelectedIDs.Length > 0 Then
                ' Without the picker, the first selected item is used; CLng throws if it
                ' cannot be converted.
                _lRecordID = CLng(_SelectedIDs(0))
            Else
                ' -1 means no selected record; GetNewDataGE passes it on to GetEntityObject.
                _lRecordID = -1
            End If
        End If
        ' The GE and the processor must exist before ShowDialog or Show, because Load builds
        ' the pages on DataGE and the button events call the processor.
        GetNewDataGE()
        ' Assigning the WithEvents field attaches HandleMessageAction to ProcessGUIEvent.
        m_oProcessor = _oWizard.GetProcessorObject()
        StepList1.Visible = _oWizard.ShowStepList

        'setup the size of the picture box if we have one.
        SetupPictureBoxSize()

        ' Size is set before the form is shown, because the Load handler sizes each page panel
        ' from ClientSize.
        SetupWizardSize()
        ShowHideHelpButton()
        'setup top and bottom buttons
        ShowHideButtons()
        ' By default wizard should be modal. If user has changed it in the wizard metadata record we should honor it.
        ShowInTaskbar = Wizard.ShowInTaskBar
        MaximizeBox = Wizard.ShowMaximizeButton
        MinimizeBox = Wizard.ShowMinimizeButton
        If Wizard.IsModal Then
            ' ShowDialog blocks, so for a modal wizard ConfigAndShow returns only after the
            ' form closes.
            ShowDialog()
        Else

            Me.Show()
        End If


    End Sub

    ''' <summary>
    ''' All four buttons are hidden first, so only buttons switched on in the wizard metadata
    ''' appear, whatever the designer set.
    ''' </summary>
    Private Sub ShowHideButtons()

        'Hide everything
        WizMain.ShowBack = False
        WizMain.ShowCancel = False
        WizMain.ShowFinish = False
        WizMain.ShowNext = False

        If _oWizard.ShowCancel Then
            WizMain.ShowCancel = True
        End If

        If _oWizard.ShowBack Then
            WizMain.ShowBack = True
        End If

        If _oWizard.ShowFinish Then
            WizMain.ShowFinish = True
        End If

        If _oWizard.ShowNext Then
            WizMain.ShowNext = True
        End If

    End Sub

    ''' <summary>
    ''' Only HelpEnabled follows the metadata; ShowHelp keeps its designer value.
    ''' </summary>
    Private Sub ShowHideHelpButton()

        If _oWizard.ShowHelp Then
            WizMain.HelpEnabled = True
        Else
            WizMain.HelpEnabled = False
        End If

    End Sub

    ''' <summary>
    ''' stepNumber is a step index. The image height is the form height less WizMain and 20 px of
    ''' border, less the step list height when the list is shown, capped at 250. For example,
    ''' 400 - 32 - 20 - 111 = 237.
    ''' </summary>
    Private Sub SetupPictureBoxSize(Optional ByVal stepNumber As Integer = 0)
        Dim nPictureHeight As Integer = 0, nMainWidth As Integer = 0
        Dim nFormHeight As Integer = _oWizard.Height
        ' Without a metadata height, the current form height is used.
        If nFormHeight <= 0 Then nFormHeight = Me.Height

        'Get the available height out of the total form height
        nPictureHeight = nFormHeight - WizMain.Height
        'Account for form border
        nPictureHeight -= 20

        If _oWizard.ShowStepList Then
            'Make room for the step list
            'this works in the list below but I need the main form width
            nPictureHeight -= StepList1.Height
        End If
        If nPictureHeight < 0 Then nPictureHeight = 0

        If Not IsNothing(_oWizard) AndAlso Not IsNothing(_oWizard.IconObject) AndAlso _oWizard.ShowIcon Then
            Me.Icon = _oWizard.IconObject
        End If

        If IsNothing(_oWizard.WizardImageObject) Then
            ' Hide the picture box and adjust the step list "StepList"
            StepList1.Top = 0
            GWPictureBox.Visible = False
        Else
            'limit size of picturebox
            If nPictureHeight > 250 Then nPictureHeight = 250

            If _oWizard.ImageDisplayMode = Wizard.WizardImageDisplayMode.AllPages Then
                GWPictureBox.Visible = True
                GWPictureBox.Image = _oWizard.WizardImageObject
                GWPictureBox.Height = nPictureHeight
                If _oWizard.ShowStepList Then
                    StepList1.Top = nPictureHeight + 10
                End If
            ElseIf _oWizard.ImageDisplayMode = Wizard.WizardImageDisplayMode.FirstPageOnly AndAlso _
                stepNumber <= 0 Then
                GWPictureBox.Visible = True
                GWPictureBox.Image = _oWizard.WizardImageObject
                GWPictureBox.Height = nPictureHeight
                If _oWizard.ShowStepList Then
                    StepList1.Top = nPictureHeight + 10
                End If
            Else
                ' Hide the picture box and adjust the step list "StepList"
                If _oWizard.ShowStepList Then
                    StepList1.Top = 0
                End If
                GWPictureBox.Visible = False
            End If
        End If


    End Sub
    ''' <summary>
    ''' The generic enitity for the current record.
    ''' </summary>
    Public Overridable ReadOnly Property DataGE() As ZalleviaGenericEntityBase
        Get
            Return _DataGE
        End Get
    End Property

    ''' <summary>
    ''' Get a new generic entity object
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub GetNewDataGE()
        _DataGE = Me.Application.GetEntityObject(_oWizard.TargetEntity, _lRecordID)


    End Sub
#Region "Wizard Step Routines"
    ''' <summary>
    ''' Get the width of the textbox taking into account all the wizard steps being displayed
    ''' </summary>
    ''' <returns></returns>
    Protected Overridable Function GetRecommendedStepListWidth() As Integer

        ' Measures Name, not the localized text the step list may show, and adds 30 px; a
        ' widest name of 95 px gives 125.
        Dim nWidth As Integer = 0, nTempWidth As Integer

        For Each wp As WizardPage In Wizard.Pages
            'we get the name only because we don't want to consider 
            'the code.
            nTempWidth = GetTextWidth(wp.Name)
            If nTempWidth > nWidth Then
                nWidth = nTempWidth
            End If
        Next

        Return nWidth + 30

    End Function

    ''' <summary>
    ''' Calculates and returns the width of displaying the given text on a Label/TextBox/StepList control with the specified font and font size
    ''' </summary>
    ''' <param name="Text">The text for which the width will be calculated</param>
    ''' <param name="FontName">The name of the font on which the text will be displayed</param>
    ''' <param name="FontSize">The size of the font on which the text will be displayed</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function GetTextWidth(ByVal Text As String, _
                                            Optional ByVal FontName As String = "Tahoma", _
                                            Optional ByVal FontSize As Single = 8.25, _
                                            Optional ByVal Bold As Boolean = False, _
                                            Optional ByVal Italic As Boolean = False) As Integer

        Dim nTextWidth As Integer
        ' The label font is replaced only when the name, size, bold or italic differ from the
        ' request.
        Try

            'change the font on lblHidden to the control's font.
            If lblHidden.Font.Name <> FontName OrElse lblHidden.Font.Size <> FontSize OrElse _
                lblHidden.Font.Bold <> Bold OrElse lblHidden.Font.Italic <> Italic Then

                Dim eFontStyle As FontStyle

                If Bold Then
                    eFontStyle = eFontStyle Or FontStyle.Bold
                End If

                If Italic Then
                    eFontStyle = eFontStyle Or FontStyle.Italic
                End If

                lblHidden.Font = New Font(FontName, FontSize, eFontStyle)
            End If

            'place text inthe lblhidden label so we can get size of the text
            lblHidden.Text = Text

            ' lblHidden is AutoSize and invisible, so its Width follows the text without
            ' showing it.
            nTextWidth = lblHidden.Width
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            ' Any failure is published and measured as 0 wide.
            nTextWidth = 0
        End Try
        Return nTextWidth

    End Function


    ''' <summary>
    ''' Sets the size of the form based on the information set up in the wizard metadata record
    ''' </summary>
    Protected Overridable Sub SetupWizardSize()

        If Wizard.Height > 0 Then
            Me.Height = Wizard.Height
        Else
            ' Height minus ClientSize.Height is the border and caption height; the tallest
            ' page, WizMain and 6 px are added to it. For example, 31 + 250 + 32 + 6 = 319.
            Me.Height = Me.Height - Me.ClientSize.Height + Wizard.PageMaxHeight + WizMain.Height + 6
        End If


        If Wizard.Width > 0 Then
            Me.Width = CType(Wizard.Width, Integer)
        Else
            ' Same rule as the height: border width plus the widest page plus 6 px.
            Me.Width = Me.Width - Me.ClientSize.Width + Wizard.PageMaxWidth + 6

        End If


        If Wizard.ShowStepList Then
            StepList1.Width = GetRecommendedStepListWidth()

            ' The step list width is added only when the metadata gives no width.
            If Wizard.Width <= 0 Then

                Me.Width = Me.Width + (StepList1.Width + 3)

            End If

        ElseIf (Wizard.ImageDisplayMode = Wizard.WizardImageDisplayMode.AllPages Or _
             Wizard.ImageDisplayMode = Wizard.WizardImageDisplayMode.FirstPageOnly) AndAlso _
            Wizard.Width <= 0 _
         Then

            ' The picture box width is added only when no step list is shown and no width is
            ' set.
            Me.Width = Me.Width + (GWPictureBox.Width + 3)
        End If

        If Wizard.Resizable Then
            FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
        End If

    End Sub
#End Region
#End Region

    ''' <summary>
    ''' Set when the user cancels record reselection, so the later cancel asks for no
    ''' confirmation.
    ''' </summary>
    Private _bCancelDecided As Boolean = False
    ''' <summary>
    ''' Only when this is True may the form close and a CancelWizard result pass on to WizMain.
    ''' </summary>
    Private _CancelOk As Boolean = False

    ''' <summary>
    ''' The form closes only once _CancelOk is True. Any other user close runs the wizard's
    ''' cancel path through WizMain.DoCancel and is then refused unless that path set _CancelOk.
    ''' </summary>
    Private Sub HandleClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If Not _CancelOk AndAlso e.CloseReason = Windows.Forms.CloseReason.UserClosing Then
            ' When _bRecordPickerCancelled is set, the cancel path is skipped, but the
            ' _CancelOk check below still decides whether the form closes.
            If Not _bRecordPickerCancelled Then 'Closing as a result of the cancelled record picker
                WizMain.DoCancel()
            End If

            If Not _CancelOk Then
                e.Cancel = True
            End If


        End If

    End Sub

    ''' <summary>
    ''' True fills the step list, which happens only here on Load.
    ''' </summary>
    Protected Overridable Sub GenericWizard_FormLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        SetupWizardSteps(True)
    End Sub


#Region "Layout Functions - Wizard Page Layouts"
    ''' <summary>
    ''' Retrieves the Form Template to be used as wizard page corresponding to the form template ID parameter passed
    ''' </summary>
    ''' <param name="EntityName">The Entity Name for which the base template ID will be retrieved</param>
    ''' <returns>The ID of the base template found for the Entity Name parameter passed</returns>
    ''' <remarks></remarks>
    Public Overridable Function GetBaseTemplateID(ByVal EntityName As String) As Long
        Dim oFTHost As New ZalleviaFormTemplateHost()
        Return oFTHost.GetEntityFormTemplateID(EntityName)
    End Function
    ''' <summary>
    ''' Retrieves the corresponding Form Template layout control corresponding to the wizard page (the ID that is being passed)
    ''' </summary>
    ''' <param name="PageID">The ID corresponding to the wizard page</param>
    ''' <returns>The corresponding Form Template layout control corresponding to the wizard page whose ID is passed</returns>
    ''' <remarks></remarks>
    Public Overridable Function GetWizardPageFormTemplateLayout(ByVal PageID As Long) As FormTemplateLayout
        ' Only panels directly on the form that hold exactly one FormTemplateLayout are
        ' matched. Returns Nothing when no panel has the page's name.
        For Each ctl As Control In Me.Controls
            If TypeOf ctl Is Panel Then
                If ctl.Controls.Count = 1 AndAlso TypeOf ctl.Controls(0) Is FormTemplateLayout Then
                    If ctl.Name = "FormTemplate_" & PageID Then
                        Return CType(ctl.Controls(0), FormTemplateLayout)
                    End If
                End If
            End If

        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Retrieves the wizard page ID corresponding to the step number parameter that is passed
    ''' </summary>
    ''' <param name="StepNumber">The step number corresponding to the wizard page which is to be returned</param>
    ''' <returns>The wizard page ID</returns>
    ''' <remarks></remarks>
    Public Overridable Function GetWizardPageIDFromStepNumber(ByVal StepNumber As Integer) As Long
        ' An out-of-range step gives -1.
        If StepNumber >= 0 AndAlso Wizard.Pages.Count > StepNumber Then Return Wizard.Pages(StepNumber).ID
        Return -1
    End Function
    ''' <summary>
    ''' Retrieves the wizard page code corresponding to the step number that is passed
    ''' </summary>
    ''' <param name="StepNumber">The step number which is used as a reference to find the code of the corresponding wizard page</param>
    ''' <returns>The page code of the wizard page which is found by the step number passed as a parameter</returns>
    ''' <remarks></remarks>
    Public Overridable Function GetWizardPageCodeFromStepNumber(ByVal StepNumber As Integer) As String
        If StepNumber >= 0 AndAlso Wizard.Pages.Count > StepNumber Then Return Wizard.Pages(StepNumber).Code
        Return ""
    End Function
    ''' <summary>
    ''' Retrieves the step number corresponding to a wizard page code that is being passed
    ''' </summary>
    ''' <param name="PageCode">The page code which is to be used as reference to find the corresponding step number</param>
    ''' <returns>The step number corresponding to the wizard page code passed as parameter</returns>
    ''' <remarks></remarks>
    Public Overridable Function GetWizardStepNumberFromPageCode(ByVal PageCode As String) As Integer
        For x As Integer = 0 To Wizard.Pages.Count - 1
            ' Codes compare case-insensitively, and the first match wins.
            If String.Compare(Wizard.Pages(x).Code, PageCode, True) = 0 Then Return x
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Retrieves the step number corresponding to a wizard page ID that is passed
    ''' </summary>
    ''' <param name="PageID">The page ID corresponding to which the step number will be retrieved</param>
    ''' <returns>The step number corresponding to the page ID passed</returns>
    ''' <remarks></remarks>
    Public Overridable Function GetWizardStepNumberFromPageID(ByVal PageID As Long) As Integer

        ' An ID not found in Pages falls off the end and returns 0, the first step. The
        ' page-code lookup returns -1 instead.
        Dim x As Integer = 0
        For Each p As WizardPage In Wizard.Pages
            If p.ID = PageID Then
                Return x
            End If
            x += 1
        Next

    End Function

    ''' <summary>
    ''' Transfer the current page data to the associated GE
    ''' </summary>
    Protected Overridable Function TransferCurrentPageData(ByVal Type As WizardPage.PageMovementType, ByRef Cancel As Boolean) As Boolean
        Return TransferPageData(Type, GetWizardPageIDFromStepNumber(WizMain.CurrentStep), Cancel)

    End Function

    ''' <summary>
    ''' Transfers the data from the given page to the associated GE
    ''' </summary>
    ''' <param name="Page">The page for which the data will be transferred to the GE</param>
    ''' <returns>True or false depending on whether the data transfer was successful or not</returns>
    ''' <remarks></remarks>
    Protected Overridable Function TransferPageData(ByVal Type As WizardPage.PageMovementType, ByVal Page As WizardPage, ByRef Cancel As Boolean) As Boolean
        Return TransferPageData(Type, Page.ID, Cancel)

    End Function

    ''' <summary>
    ''' Transfers the data from the given page to the associated GE
    ''' </summary>
    ''' <param name="PageID">The page ID corresponding to which the data will be transferred to GE</param>
    ''' <returns>True or false depending on whether the data transfer was successful or not</returns>
    ''' <remarks></remarks>
    Protected Overridable Function TransferPageData(ByVal Type As WizardPage.PageMovementType, ByVal PageID As Long, ByRef Cancel As Boolean) As Boolean
        Try
            Dim ftLayout As FormTemplateLayout = GetWizardPageFormTemplateLayout(PageID)
            ' With no layout for the page, the function falls off the end and returns False.
            If Not ftLayout Is Nothing Then

                ' Page values are copied into the GE before validation, so they stay in the GE
                ' even when validation then cancels the move.
                CType(ftLayout, IFormComponent).TransferDataToObject(Cancel)


                ' Only Next and Finish validate; Back, Cancel and Help transfer the data
                ' without checks.
                If Type = WizardPage.PageMovementType.[Next] OrElse Type = WizardPage.PageMovementType.Finish Then
                    Dim strValidationMsg As String = ""

                    ' Only direct children of the layout are checked; field controls inside
                    ' nested containers are not visited.
                    For Each ctrl As Control In ftLayout.Controls
                        Dim strFieldName As String

                        If TypeOf ctrl Is ZalleviaDataFieldControlBase Then
                            strFieldName = DirectCast(ctrl, ZalleviaDataFieldControlBase).DataField

                            ' Controls bound to a field the GE does not have are skipped.
                            If Not _DataGE.Fields(strFieldName) Is Nothing Then
                                If Not _DataGE.Fields(strFieldName).Validate Then
                                    Dim strMessage As String

                                    ' An empty required field gets the required message; every
                                    ' other failure gets the invalid message.
                                    If Len(_DataGE.GetValue(strFieldName)) = 0 AndAlso _DataGE.Fields(strFieldName).IsRequired Then
                                        strMessage = _DataGE.Fields(strFieldName).DisplayNameWCulture & " " & CultureUtility.GetCultureLocal("ValueIsRequired", _
                                            "Zallevia.Framework.WindowControls.MissingFields.ValueReq", _UserCredentials)
                                    Else
                                        strMessage = _DataGE.Fields(strFieldName).DisplayNameWCulture & " " & _
                                            CultureUtility.GetCultureLocal("IsInvalid", "Zallevia.Framework.WindowControls.MissingFields.Invalid", _UserCredentials)
                                    End If

                                    ' Messages are joined one per line, with no break before
                                    ' the first.
                                    strValidationMsg = CStr(IIf(Len(strValidationMsg) = 0, "", strValidationMsg & vbCrLf)) & strMessage
                                End If
                            End If
                        End If
                    Next

                    If Len(strValidationMsg) > 0 Then
                        Dim strMessage As String
                        Dim strCaption As String = CultureUtility.GetCultureLocal("StrZallevia", "Generic Wizard", _UserCredentials)
                        strMessage = String.Format(CultureUtility.GetCultureLocal("FieldValidationMsgUI", _
                            "Zallevia.Framework.WindowsControls.MissingFields.ParamUI{0}", _UserCredentials), strValidationMsg)
                        ZalleviaMessageBox.ShowMsgBox(strMessage, MsgBoxStyle.Exclamation, strCaption)

                        ' Re-show the current page so the user can correct the fields.
                        SetCurrentStep(WizMain.CurrentStep)

                        Cancel = True
                        Return False
                    Else
                        Return True
                    End If
                Else
                    Return True
                End If
            End If

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Refresh the current page from the associated GE
    ''' </summary>
    Protected Overridable Function RefreshCurrentPageData() As Boolean
        Return RefreshPageData(GetWizardPageIDFromStepNumber(WizMain.CurrentStep))
    End Function

    ''' <summary>
    ''' Refresh the given page from the associated GE
    ''' </summary>
    Protected Overridable Function RefreshPageData(ByVal Page As WizardPage) As Boolean
        Return RefreshPageData(Page.ID)
    End Function

    ''' <summary>
    ''' Refresh the page with the given ID from the associated GE
    ''' </summary>
    Protected Overridable Function RefreshPageData(ByVal PageID As Long) As Boolean
        Try
            Dim ftLayout As FormTemplateLayout = GetWizardPageFormTemplateLayout(PageID)
            ' With no layout for the page, the function falls off the end and returns False.
            If Not ftLayout Is Nothing Then
                CType(ftLayout, IFormComponent).Refresh()
                Return True
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Refresh all the pages of the wizard from the associated GE
    ''' </summary>
    Public Overridable Sub RefreshAllPages()
        For Each wp As WizardPage In Wizard.Pages
            RefreshPageData(wp)
        Next
    End Sub

    ''' <summary>
    ''' This function refreshes all the form template layout controls corresponding to the wizard
    ''' pages that have been added in the wizard.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub HandleWizard_AfterBack() Handles WizMain.AfterBack
        ' Refresh all relevant wizard page form template layouts to display the new values
        RefreshCurrentPageData()

    End Sub
    ''' <summary>
    ''' This function refreshes all the form template layout controls corresponding to the wizard
    ''' pages that have been added in the wizard after the cancel operation has been carried out successfully.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub HandleWizard_AfterCancel() Handles WizMain.AfterCancel
        ' Refresh all relevant wizard page form template layouts to display the new values
        RefreshCurrentPageData()
    End Sub
    ''' <summary>
    ''' This function refreshes all the form template layout controls corresponding to the wizard
    ''' pages that have been added in the wizard after the finish operation has been carried out successfully.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub HandleWizard_AfterFinish() Handles WizMain.AfterFinish
        ' Refreshes the page because the processor may have changed values in the GE.
        RefreshCurrentPageData()

    End Sub
    ''' <summary>
    ''' This function refreshes all the form template layout controls corresponding to the wizard
    ''' pages that have been added in the wizard after the next operation has been carried out successfully.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub HandleWizard_AfterNext() Handles WizMain.AfterNext

        ' Refresh all relevant wizard page form template layouts to display the new values
        RefreshCurrentPageData()

    End Sub
    ''' <summary>
    ''' Occurs before the back button is clicked. This function handles the wizard events.
    ''' The cancel variable is dealt according to the current event type. 
    ''' </summary>
    ''' <param name="cancel">If set to True, the operation chosen by the use on the wizard 
    ''' will be canceled automatically otherwise not</param>
    ''' <remarks></remarks>
    Protected Overridable Sub HandleWizard_BeforeBack(ByRef Cancel As Boolean) Handles WizMain.BeforeBack
        HandleEvent(WizardPage.PageMovementType.Back, Cancel)
    End Sub
    ''' <summary>
    ''' Sets the current step of the wizard with the step number specified in the parameter passed
    ''' </summary>
    ''' <param name="StepNum">The step number specifying the wizard page for which the current step 
    ''' will be set to</param>
    Protected Overridable Sub SetCurrentStep(ByVal StepNum As Integer)
        ' StepNum must map to a page that has a layout panel, because ftLayoutTemp is used
        ' without a null check. GetWizardStepNumberFromPageCode returns -1 for an unknown
        ' code.
        Dim ftLayoutTemp As FormTemplateLayout = GetWizardPageFormTemplateLayout(GetWizardPageIDFromStepNumber(StepNum))

        ' The page is refreshed from the GE before it becomes the current step.
        ftLayoutTemp.Refresh()
        WizMain.CurrentStep = StepNum
        StepList1.SelectedIndex = WizMain.CurrentStep
        ftLayoutTemp.Focus()
        ' The step index is passed as stepNumber, so FirstPageOnly shows the image only
        ' on step 0.
        SetupPictureBoxSize(WizMain.CurrentStep)
        ftLayoutTemp = Nothing
    End Sub

    ''' <summary>
    ''' Handle an event from the wizard buttons / pages
    ''' </summary>
    Protected Overridable Sub HandleEvent(ByVal Type As WizardPage.PageMovementType, ByRef Cancel As Boolean)

        Dim oResult As WizardPageResult = Nothing
        Dim oNextPage As WizardPage

        ' TransferCurrentPageData returns False on a validation failure, on an exception, and
        ' when the page has no layout. In those cases the processor is not consulted.
        If TransferCurrentPageData(Type, Cancel) Then
            ' make sure the wizard i.e. the calling routine does not do anything
            Cancel = True

            ' oResult starts as Nothing, and HandlePageResult reads its properties without a
            ' check, so HandlePageChange must supply a result.
            oNextPage = WizardProcessor.HandlePageChange(Wizard, _
                                                GetWizardPageIDFromStepNumber(WizMain.CurrentStep), _
                                                DataGE, Type, oResult, _SelectedIDs)

            HandlePageResult(oResult, oNextPage, Type, Cancel)

        End If
    End Sub


    ''' <summary>
    ''' Cancel arrives as True from HandleEvent. Only a CancelWizard result after _CancelOk, or
    ''' a declined repeat in HandleResultFinishWizard, sets it back to False and lets WizMain
    ''' carry out its own action.
    ''' </summary>
    Protected Overridable Sub HandlePageResult(ByVal Result As WizardPageResult, ByVal GoToPage As WizardPage, ByVal MovementType As WizardPage.PageMovementType, ByRef Cancel As Boolean)
        ' handle the result of the process
        Dim bDisplayUserMsg As Boolean = False
        Dim bDisplayEntity As Boolean = False
        bDisplayUserMsg = Result.DisplayUserMessage
        bDisplayEntity = Result.DisplayEntityRecord

        ' Codes not listed here act only through the display flags below.
        Select Case Result.Result
            Case ResultCode.ContinueToSpecifiedPage
                ' make sure we're not just in the process of setting everything up
                If Not GoToPage Is Nothing Then
                    ' directly go to the page specified, regardless of anything else.
                    ' this assumes that the handler object knows what is happening
                    SetCurrentStep(GetWizardStepNumberFromPageID(GoToPage.ID))
                ElseIf Not String.IsNullOrEmpty(Result.GoToPageCode) Then
                    SetCurrentStep(GetWizardStepNumberFromPageCode(Result.GoToPageCode))
                End If

            Case ResultCode.CancelWizard
                If _CancelOk Then
                    ' don't let wizard do anything, we're in the process of force closing the form
                    Cancel = False
                Else
                    Cancel = True
                End If


            Case ResultCode.ShowHelp
                WizMain.DoHelp()

            Case ResultCode.FinishWizard
                HandleResultFinishWizard(Result, MovementType, Cancel)
            ' FinishWizardAndDisplayEntityRecord and FinishWizardAndDisplayUserMessage differ from FinishWizard only in
            ' forcing the entity display or the user message.
            Case ResultCode.FinishWizardAndDisplayEntityRecord
                HandleResultFinishWizard(Result, MovementType, Cancel)
                bDisplayEntity = True
            Case ResultCode.FinishWizardAndDisplayUserMessage
                HandleResultFinishWizard(Result, MovementType, Cancel)
                bDisplayUserMsg = True
            Case ResultCode.DisplayUserMessage
                bDisplayUserMsg = True
            Case ResultCode.DisplayEntityRecord
                bDisplayEntity = True
            Case ResultCode.InternalError
                ZalleviaMessageBox.CultureMsgBox("WizardProcessingErrorUI", "An error occurred while processing this wizard step." & vbCrLf & vbCrLf & Result.UserMessage, _
                                               _UserCredentials, MsgBoxStyle.Information, "Generic Wizard", "StrZallevia")


        End Select

        ' now check to see if we need to do anything else
        If bDisplayUserMsg Then
            ' A user message takes precedence: when both flags are set, the entity record is
            ' not displayed.
            HandleDisplayUserMessage(Result, MovementType, Cancel)
        ElseIf bDisplayEntity Then
            HandleDisplayEntityRecord(Result)
        End If

    End Sub

    ''' <summary>
    ''' Handles the three finish results. A finish reached through Finish offers to start over
    ''' on a newly selected record; one reached through Next hands over to WizMain's finish
    ''' action.
    ''' </summary>
    Private Sub HandleResultFinishWizard(ByVal objResult As WizardPageResult, _
                                         ByVal MovementType As WizardPage.PageMovementType, _
                                         ByRef Cancel As Boolean)
        If MovementType = WizardPage.PageMovementType.Finish Then
            ' user clicked finish, something went wrong
            ' make sure we don't close the form, simulate clicking Next

            If _oWizard.AskUserToRepeat AndAlso MsgBoxResult.Yes = _
               ZalleviaMessageBox.CultureMsgBox("StepListIncorrectMsgUI", "Zallevia.Framework.BaseStrings.StepListIncorrectMsg", _UserCredentials, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Generic Wizard", "StrZallevia") Then
                _SelectedIDs = Nothing ''to force re-selection
                If _oWizard.AllowModify Then
                    Dim dlg As New SelectRecordPage
                    dlg.WizardTitle = _oWizard.Name
                    dlg.Config(_App, _App.GetEntityName(_oWizard.EntityID), _SelectedIDs)
                    dlg.ShowDialog(Me)
                    If Not dlg.IsOk Then
                        ' Marks the cancel as already decided, so HandleMessageAction lets the
                        ' close go ahead without asking again.
                        _bCancelDecided = True
                        Me.Close()
                        Exit Sub
                    Else
                        'Set record id
                        _lRecordID = dlg.SelectedRecordID
                    End If
                End If
                ' The GE must be replaced before the pages are rebuilt, because
                ' SetupWizardSteps binds each page to _DataGE.
                GetNewDataGE()
                ' False keeps the existing step list entries instead of adding them again.
                SetupWizardSteps(False)
                SetCurrentStep(0)
            Else
                ' Declining a repeat allows the close and lets WizMain complete its finish.
                _CancelOk = True
                Cancel = False
            End If
        Else
            ' user clicked next, do Finish
            WizMain.DoFinish()

        End If

    End Sub

    Protected Overridable Sub HandleDisplayUserMessage(ByVal ResultCode As WizardPageResult, _
                                                       ByVal MovementType As WizardPage.PageMovementType, _
                                                       ByRef Cancel As Boolean)

        Dim objUserMessageParameters As UserMessageParameters = ResultCode.UserMessageParameters
        Dim sCaption As String = objUserMessageParameters.Caption
        Dim mboxStyle As MsgBoxStyle = MsgBoxStyle.OkOnly
        Dim wmboxButtonClicked As WizardMessageBoxButton
        Dim mBoxReply As MsgBoxResult

        ' With no caption supplied, the localized wizard caption is used.
        If String.IsNullOrEmpty(sCaption) Then
            sCaption = CultureUtility.GetCultureLocal("StrZallevia", "Generic Wizard", Me.Application.UserCredentials)
        End If

        Select Case objUserMessageParameters.MessageBoxStyle
            Case UserMessageBoxStyle.OkOnly
                mboxStyle = MsgBoxStyle.OkOnly
            Case UserMessageBoxStyle.OkCancel
                mboxStyle = MsgBoxStyle.OkCancel
            Case UserMessageBoxStyle.YesNo
                mboxStyle = MsgBoxStyle.YesNo
            Case UserMessageBoxStyle.YesNoCancel
                mboxStyle = MsgBoxStyle.YesNoCancel
        End Select

        ' Only the info and question icons are mapped; any other value shows no icon.
        Select Case objUserMessageParameters.MessageBoxIcon
            Case UserMessageBoxIcon.Information
                mboxStyle = mboxStyle Or MsgBoxStyle.Information
            Case UserMessageBoxIcon.Confirmation
                mboxStyle = mboxStyle Or MsgBoxStyle.Question
        End Select

        mBoxReply = ZalleviaMessageBox.CultureMsgBox(ResultCode.UserMessage, Me.Application.UserCredentials, mboxStyle, sCaption)

        ' A reply outside the four mapped ones leaves wmboxButtonClicked at the enum's default
        ' value.
        Select Case mBoxReply
            Case MsgBoxResult.Ok
                wmboxButtonClicked = WizardMessageBoxButton.Ok
            Case MsgBoxResult.Cancel
                wmboxButtonClicked = WizardMessageBoxButton.Cancel
            Case MsgBoxResult.Yes
                wmboxButtonClicked = WizardMessageBoxButton.Yes
            Case MsgBoxResult.No
                wmboxButtonClicked = WizardMessageBoxButton.No
        End Select

        HandleMessageBoxButtonClick(objUserMessageParameters.Actions, MovementType, wmboxButtonClicked, Cancel)

    End Sub


    ''' <summary>
    ''' Calls the Wizard processor's appropriate Handler for the button clicked
    ''' </summary>
    ''' <param name="Actions">Dictionary of WizardMessageBoxButtons and user message actions</param>
    ''' <param name="MovementType">Movement type</param>
    ''' <param name="ClickedButton">Button that was clicked</param>
    ''' <param name="Cancel">Whether or not to cancel the wizards event (False to pass onto wizards event)</param>
    ''' <remarks>
    ''' Calls Me.WizardProcessor.HandleMessageBoxButtonClickEx when the Action's ResultCode is CallHandler and
    ''' calls HandlePageResult with its result; otherwise, calls HandlePageResult with the given Action.
    ''' </remarks>
    Protected Overridable Sub HandleMessageBoxButtonClick(ByVal Actions As Dictionary(Of WizardMessageBoxButton, UserMessageAction), _
                                                          ByVal MovementType As WizardPage.PageMovementType, _
                                                          ByVal ClickedButton As WizardMessageBoxButton, _
                                                          ByRef Cancel As Boolean)
        If Actions IsNot Nothing Then
            Dim Result As WizardPageResult
            Dim sSelectedItems() As String 'primarily used for the Exports wizard
            Dim lSelectedItems() As Long

            ' Only the action for the clicked button runs; a button with no entry in Actions
            ' does nothing.
            For Each Key As WizardMessageBoxButton In Actions.Keys
                If Key = ClickedButton Then
                    Dim action As UserMessageAction = Actions(ClickedButton)
                    Select Case action.Action.Result

                        Case ResultCode.RunProcessFlow

                            'Send Selected items if there are any to process
                            If (SelectedItems IsNot Nothing) Then
                                ' Cast(Of Long) unboxes without converting, so every selected
                                ' item must be a boxed Long. A boxed Integer or String throws
                                ' InvalidCastException.
                                lSelectedItems = SelectedItems.Cast(Of Long)().ToArray()
                            End If

                            Result = New WizardPageResult
                            ' A fresh result object goes to the processor, together with the
                            ' clicked button, the view ID and the current page code.
                            m_oProcessor.HandleMessageBoxButtonClickEx(_oWizard.ID, GetWizardPageCodeFromStepNumber(WizMain.CurrentStep), _
                                                                            DataGE, MovementType, ClickedButton, Result, True, _
                                                                            _nViewID, sSelectedItems, lSelectedItems)

                        Case Else
                            Result = action.Action
                    End Select

                    ' GoToPage is Nothing here, so a GoToPage action must name its target
                    ' through GoToPageCode.
                    HandlePageResult(Result, Nothing, MovementType, Cancel)

                    Exit Sub
                End If
            Next
        End If
    End Sub

    Protected Overridable Sub HandleDisplayEntityRecord(ByVal ResultCode As WizardPageResult)
        ' Records open modally only when this form itself is modal.
        Dim bModal As Boolean = Modal


        Select Case ResultCode.Result
            Case ResultCode.Result.FinishWizard, ResultCode.Result.CancelWizard
                ' don't want the entity showing up modally on top of the current one
                bModal = False
        End Select

        ' handle showing entity record(s)
        ' display entity record, generic entities passed in have precedence over raw display
        Dim gen As ZalleviaGenericEntityBase
        ' gen starts as Nothing, so without UseEntityGE the record comes from Entity and
        ' RecordID. A modal display always needs a GE object, so one is loaded; a non-modal
        ' display can open the record by entity and ID.
        If Not ResultCode.DisplayEntityRecordParameters Is Nothing Then
            With ResultCode.DisplayEntityRecordParameters
                If .UseEntityGE Then
                    gen = .EntityGE
                    If gen Is Nothing Then
                        gen = Me.DataGE
                    End If
                End If
                If bModal Then
                    If gen Is Nothing Then
                        gen = Me.Application.GetEntityObject(.Entity, .RecordID)
                    End If
                    Me.Application.DisplayEntityRecordDialog(gen, False, Me)
                ElseIf Not gen Is Nothing Then
                    Me.Application.DisplayEntityRecord(gen)
                Else
                    Me.Application.DisplayEntityRecord(.Entity, .RecordID)
                End If
            End With
        End If

    End Sub

#End Region

#Region "Setup Wizard Steps"

    Protected Overridable Sub HandleWizard_BeforeCancel(ByRef Cancel As Boolean) Handles WizMain.BeforeCancel
        HandleEvent(WizardPage.PageMovementType.Cancel, Cancel)
    End Sub
    Protected Overridable Sub HandleWizard_BeforeFinish(ByRef Cancel As Boolean) Handles WizMain.BeforeFinish
        HandleEvent(WizardPage.PageMovementType.Finish, Cancel)
    End Sub
    Protected Overridable Sub HandleWizard_BeforeNext(ByRef Cancel As Boolean) Handles WizMain.BeforeNext
        HandleEvent(WizardPage.PageMovementType.[Next], Cancel)

    End Sub

    Protected Overridable Sub HandleWizard_HelpClicked() Handles WizMain.HelpClicked
        ' Help has nothing to cancel, so the Cancel result is discarded.
        Dim bCancel As Boolean = False
        HandleEvent(WizardPage.PageMovementType.Help, bCancel)
    End Sub

    ''' <summary>
    ''' Builds one panel with a form template layout for each wizard page, in page order, so a
    ''' page's step number is its index in Pages.
    ''' </summary>
    Private Sub SetupWizardSteps(ByVal bFillStepList As Boolean)

        Dim i As Integer = 0

        Dim ftLayout As FormTemplateLayout
        Dim myPanel As Panel
        Dim ftContext As ZalleviaFormTemplateContext
        Dim oRepository As ZalleviaObjectRepository
        Dim fcForm As IFormComponent
        Dim bFirstImage As Boolean = False
        Dim sCultureValue As String
        'Reset the wizard. Typically, back and next will clear everything..
        'except if you call setupwizard steps again, which will be most likely when you are 
        'checking to see if there are no results. If there no results, typically you call back
        'but if you call setupwizardsteps, it will have both the back steps and additional steps.
        'that is we need to clearout all regular panels but not the summary panel
        WizMain.ClearPanels()
        For Each wp As WizardPage In _oWizard.Pages

            ' Step list entries are added only on the first setup, from Load. A rerun from
            ' HandleResultFinishWizard rebuilds the panels but leaves the list as it is.
            If _oWizard.ShowStepList And bFillStepList Then

                If Not IsNothing(_UserCredentials) AndAlso Not IsNothing(wp.DisplayCultureString) AndAlso wp.DisplayCultureString > 0 Then

                    sCultureValue = CultureUtility.GetCultureLocal(wp.DisplayCultureString, _UserCredentials.CultureID, _UserCredentials)

                    If String.IsNullOrEmpty(sCultureValue) Then
                        StepList1.AddItem(wp.Name)
                    Else
                        StepList1.AddItem(sCultureValue)
                    End If
                Else
                    StepList1.AddItem(wp.Name)
                End If
            End If

            myPanel = New Panel
            myPanel.TabIndex = i
            ' GetWizardPageFormTemplateLayout finds the page by this name, so both must use
            ' the "FormTemplate_" prefix followed by the page ID.
            myPanel.Name = "FormTemplate_" & wp.ID

            'Required because of the stuff at top of form
            myPanel.Top = 3
            If _oWizard.ShowStepList Then
                myPanel.Left = StepList1.Left + StepList1.Width + 3
            Else
                If _oWizard.ImageDisplayMode = Wizard.WizardImageDisplayMode.AllPages Then 'Add the Picture box capability to this branch
                    myPanel.Left = GWPictureBox.Right + 3
                ElseIf _oWizard.ImageDisplayMode = Wizard.WizardImageDisplayMode.FirstPageOnly AndAlso Not bFirstImage Then
                    'we only want to set the left=GWpicturebox.right for the first time thru. afterwards 
                    'the left of the picturebox will be changing but no the panel. We needed the right of the
                    'picturebox to calculate the width of the "StepList1" so we have space 
                    'underneath the picturebox
                    myPanel.Left = GWPictureBox.Right + 3
                    bFirstImage = True
                Else 'NOimage display
                    myPanel.Left = 3
                End If
            End If

            ' Top doubles as the margin: the width leaves 3 px at the right, and the height
            ' leaves 9 px above WizMain. For example, with a client area of 542 x 289, WizMain
            ' 32 high and Left 131, the panel is 408 x 248.
            myPanel.Width = Me.ClientSize.Width - myPanel.Left - myPanel.Top
            myPanel.Height = Me.ClientSize.Height - WizMain.Height - myPanel.Top * 3

            ' A new Panel is anchored Top Or Left (5); adding Bottom (2) and Right (8) gives
            ' 15. "+" acts as Or here only because neither bit is set yet.
            myPanel.Anchor = myPanel.Anchor + AnchorStyles.Bottom
            myPanel.Anchor = myPanel.Anchor + AnchorStyles.Right
            myPanel.BorderStyle = BorderStyle.None

            'Remove the control if it exists
            Me.Controls.Remove(Me.Controls(myPanel.Name))
            'now add it
            Me.Controls.Add(myPanel)

            'lets create the layout control.
            ftLayout = New FormTemplateLayout()

            oRepository = New ZalleviaObjectRepository(_App.UserCredentials)

            ' bind to the form template from the wizard
            ftLayout = FormTemplateLayoutGlobals.GetLayoutControl(_dataaction, wp.FormTemplateID, oRepository)

            ftLayout.Name = "FormTemplateLayout_" & wp.ID
            ' now add it to the panel
            myPanel.Controls.Add(ftLayout)
            ftLayout.Dock = DockStyle.Fill

            ftLayout.RecievesFormTemplateLoadedEvent = True

            WizMain.AddPanel(myPanel, False)

            ftLayout.Visible = True
            ' The context binds every page to _DataGE, so GetNewDataGE must run before this
            ' method.
            ftContext = New ZalleviaFormTemplateContext(_DataGE)
            ftContext.Properties.AddProperty("FormTemplateID", wp.FormTemplateID)
            fcForm = ftLayout
            fcForm.FormComponentConfig(ftContext)
            'setup the form template layout control.
            fcForm.Show()
            i += 1
        Next
        WizMain.TabIndex = i

        WizMain.CurrentStep = 0

        ' setup the form caption from the wizard object if it exists
        If Not IsNothing(_UserCredentials) AndAlso Wizard.NameCultureID > 0 Then
            Me.Text = CultureUtility.GetCultureLocal(Wizard.NameCultureID, _UserCredentials.CultureID, _UserCredentials)

            If String.IsNullOrEmpty(Me.Text) Then
                Me.Text = Wizard.Name
            End If
        Else
            Me.Text = Wizard.Name
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Raised by the processor while it handles a page event. For MoveCancel it decides whether
    ''' the close may go ahead by setting _CancelOk. When _bCancelDecided is set, the user has
    ''' already declined record reselection, so no confirmation is asked.
    ''' </summary>
    Private Sub HandleMessageAction(ByVal pmt As WizardPage.PageMovementType, ByRef Cancel As Boolean) Handles m_oProcessor.ProcessGUIEvent

        Select Case pmt
            Case WizardPage.PageMovementType.Cancel
                'If the flag is clear, confirm the cancel action from the end user
                If Me._bCancelDecided Then
                    Me._CancelOk = True
                    Cancel = False
                Else
                    ' Confirming sets _CancelOk, which both HandleClosing and the CancelWizard
                    ' result check.
                    If MsgBoxResult.Ok = ZalleviaMessageBox.CultureMsgBox("RecordAsNotCompleteUI", "Zallevia.Framework.BaseStrings.RecordAsNotComplete", Me._UserCredentials, MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, "Generic Wizard", "StrZallevia") Then
                        Me._CancelOk = True
                        Cancel = True
                    Else
                        Cancel = False
                    End If
                End If

            Case WizardPage.PageMovementType.Help
                _oWizard.DisplayHelp(Me)

        End Select

    End Sub
End Class
