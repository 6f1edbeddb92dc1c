#Region "Namespace Imports"

Imports System.IO

Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.BusinessLogic.Security
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic.GenericEntity.BaseClasses
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.Utility
Imports Zallevia.Framework.BusinessLogic.Reporting
Imports Zallevia.Framework.BusinessLogic.Schema
Imports Zallevia.Framework.DataServices.DataAccess
Imports System.ComponentModel
Imports C1.Win.C1FlexGrid

#End Region

Partial Public Class EntityListView
    Inherits System.Windows.Forms.UserControl
    Implements Zallevia.Framework.DigitalDashboard.IDashboardComponent, IZalleviaViewPlugIn, IZalleviaViewExecuteNonUI, Zallevia.Framework.WindowsControls.IFormComponent

#Region "Fields"
#End Region

#Region "ViewExecutionPlugIn Interface Members"

    ''' <summary>
    ''' Save the contents of the View to a file
    ''' Saves the data from the View into the requested file type
    ''' </summary>
    ''' <param name="ViewID">ID of the View to print</param>
    ''' <param name="DirectoryName">Directory where to put the file</param>
    ''' <param name="FileName">The name of the file to use.</param>
    ''' <param name="OutputType">Type of file to create.</param>
    ''' <param name="AppendDateTimeToFileName">If True, the current date and time are added to the file name</param>
    ''' <remarks>This method can be executed from a View as an event response.  For example, suppose a button on one
    ''' View will, in turn, invoke another View.  The event response for clicking this button can exeute this method.</remarks>
    Public Sub SaveViewToFile(ByVal ViewID As Long, ByVal DirectoryName As DirectoryInfo, ByVal FileName As FileInfo, ByVal OutputType As Zallevia.Framework.Application.ViewInfo.ViewOutputType, ByVal AppendDateTimeToFileName As Boolean) Implements IZalleviaViewExecuteNonUI.SaveViewToFile
        Dim f As FileInfo
        Dim util As New ZalleviaViewUtility

        ' The view is loaded into the grid first because every export branch below reads from
        ' fgMain.
        ExecuteView(ViewID, True, True, "")

        If DirectoryName.Exists = False Then
            ' create the directory if it doesn't exist already
            DirectoryName.Create()
        End If

        ' Only the name part of FileName is used. The folder always comes from DirectoryName.
        f = util.CreateOutputFileName(DirectoryName.FullName, FileName.Name, "Proc", OutputType, AppendDateTimeToFileName)

        ' remove the file if it already exists
        If f.Exists Then f.Delete()

        Select Case OutputType
            Case ViewInfo.ViewOutputType.ExcelData
                ' Make the fixed cells transparent in the Excel export
                fgMain.Styles(CellStyleEnum.Fixed).BackColor = Color.Transparent
                ' Set the grid's colors to transparent to remove the built-in alternating rows functionality from
                ' the grid.  The Excel export will handle the alternating rows instead.
                For Each col As C1.Win.C1FlexGrid.Column In fgMain.Cols
                    ' Alpha 0 keeps each column's red, green and blue values but makes the
                    ' display background fully transparent, so the grid's own row colours do
                    ' not reach the Excel file.
                    col.StyleDisplay.BackColor = Color.FromArgb(0, col.StyleDisplay.BackColor.R, col.StyleDisplay.BackColor.G, col.StyleDisplay.BackColor.B)
                Next
                ' hide the first column, so as not to have a blank row when exported to Office
                fgMain.Cols(0).Visible = False
                fgMain.SaveGrid(f.FullName, FileFormatEnum.Excel, FileFlags.IncludeFixedCells)
                fgMain.Cols(0).Visible = True
            Case ViewInfo.ViewOutputType.DataOnly
                fgMain.Cols(0).Visible = False
                ' VisibleOnly leaves hidden rows and columns out of the CSV, including column
                ' 0, which is hidden just above.
                fgMain.SaveGrid(f.FullName, FileFormatEnum.TextComma, FileFlags.VisibleOnly Or FileFlags.IncludeFixedCells)
                fgMain.Cols(0).Visible = True
            Case ViewInfo.ViewOutputType.PDF
                ' This starts as Nothing so the Finally block can tell whether creation
                ' succeeded. Once the exporter exists, it is disposed even when the report
                ' lookup throws.
                Dim exporter As IReportExporter = Nothing
                Try
                    exporter = CType(Zallevia.Framework.Application.InstanceCreator.CreateInstanceFromName("Zallevia.Framework.BusinessLogic.GenericEntity.ZalleviaEntityReportExporter", "Zallevia.Framework.BusinessLogic.GenericEntity.ZalleviaEntityReportExporter"), IReportExporter)
                    Dim lRecordID As Long
                    lRecordID = _zalleviaApplication.GetEntityRecordIDFromRecordName("Reports", ReportName)
                    ' An ID below 1 means no 'Reports' record matches ReportName, so the
                    ' export is stopped before any file is written.
                    If lRecordID < 1 Then
                        Dim exc As New ViewExecutionException(CultureUtility.GetCultureLocal("'Reports' record was not found to print the View", "Invalid Report Property specified in General Controls server file.", _userCredentials))
                        exc.AdditionalInformation.Add("ReportName", ReportName)
                        Throw exc
                    End If
                    exporter.Export(_zalleviaApplication, ViewID, lRecordID, 0, f.FullName)
                Finally
                    If Not (exporter Is Nothing) Then
                        exporter.Dispose()
                    End If
                End Try
        End Select

    End Sub

#Region "PrintView Methods"

    Private Sub PrintWithFlags(ByVal ViewID As Long, ByVal PrinterName As String, ByVal OutputType As Zallevia.Framework.Application.ViewInfo.ViewOutputType, ByVal ShowPrinterDialog As Boolean)
        ' now, print the view
        If ShowPrinterDialog Then
            ' The preview bit is stored on fgMain.PrintParameters and ORed into the flags
            ' passed to PrintGrid, so it stays in effect until the next call changes it.
            fgMain.PrintParameters.PrintGridFlags = fgMain.PrintParameters.PrintGridFlags Or PrintGridFlags.ShowPreviewDialog
        Else
            ' And Not clears only the preview bit and leaves any other stored print flags as
            ' they are.
            fgMain.PrintParameters.PrintGridFlags = fgMain.PrintParameters.PrintGridFlags And Not PrintGridFlags.ShowPreviewDialog
        End If
        PrintView(ViewID, PrinterName, OutputType)
    End Sub

    ''' <summary>
    ''' This is private, so callers reach it only through IZalleviaViewExecuteNonUI. The public
    ''' overloads always pass DataOnly, so they never take the PDF branch.
    ''' </summary>
    Private Sub PrintView(ByVal ViewID As Long, ByVal PrinterName As String, ByVal OutputType As Zallevia.Framework.Application.ViewInfo.ViewOutputType) Implements IZalleviaViewExecuteNonUI.PrintView
        Dim v As ViewInfo

        v = _zalleviaApplication.View(ViewID, False)

        ExecuteView(ViewID, True, True, "")
        Select Case OutputType
            Case ViewInfo.ViewOutputType.ExcelData, ViewInfo.ViewOutputType.DataOnly
                fgMain.PrintParameters.PrintDocument.DefaultPageSettings = PageSettings
                fgMain.PrintParameters.PrintDocument.PrinterSettings = PrinterSettings
                ' An empty or blank printer name keeps the printer that came with
                ' PrinterSettings.
                If Not PrinterName Is Nothing AndAlso PrinterName.Trim.Length > 0 Then
                    ' This is set after the PrinterSettings assignment above so that
                    ' assignment cannot override the chosen printer.
                    fgMain.PrintParameters.PrintDocument.PrinterSettings.PrinterName = PrinterName
                End If
                fgMain.PrintParameters.HeaderFont = New Font("Tahoma", 14, FontStyle.Bold)
                fgMain.PrintParameters.FooterFont = New Font("Tahoma", 8, FontStyle.Italic)
                fgMain.PrintParameters.Header = v.ViewName
                fgMain.PrintParameters.Footer = "Printed by:  <USERNAME>"
                fgMain.PrintGrid("Zallevia.Framework.BusinessLogic.Grid.C1FlexGridExtensions.dll", PrintGridFlags.ActualSize Or fgMain.PrintParameters.PrintGridFlags Or PrintGridFlags.ShowHighlight)

            ' PDF output goes through the report named by ReportName and does not use the grid
            ' print settings above.
            Case ViewInfo.ViewOutputType.PDF
                Me.PrintReport(ViewID, ReportName, PrinterName)
        End Select


    End Sub

    ''' <summary>
    ''' Prints the view to the default printer.
    ''' </summary>
    Public Sub PrintView()
        ' This passes True, so the preview dialog is shown.
        Me.PrintWithFlags(_viewId, "", ViewInfo.ViewOutputType.DataOnly, True)
    End Sub

    ''' <summary>
    ''' Prints the view to the default printer, with an option to show the Windows Print dialog.
    ''' </summary>
    ''' <param name="ShowPrinterDialog">If True, the Windows Print dialog is displayed.</param>
    ''' <remarks>The Print dialog is displayed if <em>ShowPrinterDialog</em> is True.</remarks>
    Public Sub PrintView(ByVal ShowPrinterDialog As Boolean)
        ' An empty printer name keeps the printer from PrinterSettings.
        PrintView("", ShowPrinterDialog)
    End Sub

    ''' <summary>
    ''' Prints the view to the printer specified by <em>PrinterName</em>.
    ''' </summary>
    ''' <param name="PrinterName">Name of the specific printer to print to.</param>
    ''' <remarks>The printer name specified must be the name of one of those listed by the Windows Print dialog.
    ''' If not, an empty printer is sent, and you will generate printed output that is unreadable.  Therefore it
    ''' is highly recommended to use the other overload <c>PrintView(String, Boolean)</c> and display the Print
    ''' dialog.</remarks>
    Public Sub PrintView(ByVal PrinterName As String)
        ' ShowPrinterDialog is always True here, so the dialog still gives a chance to correct
        ' a bad printer name.
        Me.PrintWithFlags(_viewId, PrinterName, ViewInfo.ViewOutputType.DataOnly, True)
    End Sub

    ''' <summary>
    ''' Prints the view to the printer specified by <em>PrinterName</em>.  If <em>ShowPrintDialog</em> is True,
    ''' displays the Windows Print dialog. Otherwise, automatically prints to the printer in <em>PrinterName</em>.
    ''' </summary>
    ''' <param name="PrinterName">Name of the specific printer to print to.</param>
    ''' <param name="ShowPrinterDialog">If True, the Windows Print dialog is displayed.</param>
    ''' <remarks>The printer name specified must be the name of one of those listed by the Windows Print dialog.
    ''' If not, an empty printer is sent, and you will generate printed output that is unreadable.  Therefore it
    ''' is highly recommended to use the other overload <c>PrintView(String, Boolean)</c> and display the Print
    ''' dialog.</remarks>
    Public Sub PrintView(ByVal PrinterName As String, ByVal ShowPrinterDialog As Boolean)
        Me.PrintWithFlags(_viewId, PrinterName, ViewInfo.ViewOutputType.DataOnly, ShowPrinterDialog)
    End Sub

#End Region

#End Region

#Region "ConfirmPendingChanges Method"
    Private Sub ConfirmPendingChanges(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave
        Dim msg As String = CultureUtility.GetCultureLocal("You are going to lose any changes you made to this record.  Are you Sure to continue?", ELVConstants.GetResourceString("cnfDeleteConfirmation"), _userCredentials)
        Dim errTitle As String = CultureUtility.GetCultureLocal("errTitle", ELVConstants.GetResourceString("errTitle"), _userCredentials)

        If Me.InPlaceEditMode = ELVInPlaceEditMode.AllowEditMode Then

            If ZalleviaMessageBox.ShowMsgBox(msg, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, errTitle) = MsgBoxResult.Yes Then
                ' The open cell editor is committed first so SavePendingChanges reads the
                ' edited value of the current row.
                fgMain.FinishEditing()
                SavePendingChanges(fgMain, fgMain.Row)
                InPlaceEditMode = ELVInPlaceEditMode.NoEditMode
            Else
                ' Either answer leaves edit mode. Answering No refreshes instead of saving.
                InPlaceEditMode = ELVInPlaceEditMode.NoEditMode
                Me.Refresh(False)
            End If
        End If
        ' Bug 9803: Check if Related Data Mode is on for a topmost level ELV. If it is on, check if the related data needs update.
        Dim topELV As EntityListView = GetTopLevelELV()
        Dim tempView As Zallevia.Framework.Application.ViewInfo
        Try
            ' Only the top-level list checks related data. If topELV is Nothing, or any named
            ' child control is missing, the exception is published below and leaving the
            ' control still completes.
            If ViewID > 0 AndAlso topELV.ViewID = ViewID Then
                tempView = _zalleviaApplication.View(ViewID, True)
                'Check if Related Data Mode is on
                If CType(topELV.uToolbar.Tools("RelatedDataMode"), Infragistics.Win.UltraWinToolbars.StateButtonTool).Checked AndAlso _previewTemplateId > 0 AndAlso Not IsNothing(Me.Controls("TableControl").Controls("SplitControl").Controls(1)) AndAlso Me.Controls("TableControl").Controls("SplitControl").Controls(1).Controls.Count > 0 Then
                    'taken the object from the SplitControl of Related Data Mode
                    Dim FTLayout As FormTemplateLayout = TryCast(Me.Controls("TableControl").Controls("SplitControl").Controls(1).Controls(0), FormTemplateLayout)
                    Dim comp As IFormComponent
                    comp = FTLayout
                    ' comp is Nothing when the first child of the split panel is not a
                    ' FormTemplateLayout, because the TryCast above returns Nothing.
                    If Not IsNothing(comp) Then
                        ' Editor values are pushed into GE before IsDirty is read, so unsaved
                        ' typing counts as a change. The Cancel result is not inspected.
                        comp.TransferDataToObject(False)
                        If Not IsNothing(comp.FormTemplateContext) AndAlso Not IsNothing(comp.FormTemplateContext.GE) Then
                            If comp.FormTemplateContext.GE.IsDirty Then
                                If ZalleviaMessageBox.CultureMsgBox("EntityListView.AskUserIfSaveRelatedFormWhenChange", "The related record has changed. Do you want to save the changes?", UserCredentials, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "", "", Nothing) = MsgBoxResult.Yes Then
                                    ' A failed save ends the handler here, which skips the
                                    ' refresh and leaves _fitSplitterToTemplate unchanged.
                                    If Not comp.FormTemplateContext.GE.Save(True) Then
                                        Exit Sub
                                    End If
                                Else
                                    ' Declining drops the edited entity from the context
                                    ' instead of saving it.
                                    comp.FormTemplateContext.GE = Nothing
                                End If
                                Me.Refresh(False)
                            End If
                        End If
                    End If
                    comp = Nothing
                    FTLayout = Nothing
                End If
            End If
            ' This is reached only when no exception occurred and no save failed.
            Me._fitSplitterToTemplate = True

        Catch ex As Exception
            ExceptionManager.Publish(ex)
        Finally
            tempView = Nothing
        End Try

    End Sub
#End Region

#Region "Events"
    ''' <summary>
    ''' These events are private, so hosts can subscribe only through the IFormComponent
    ''' interface.
    ''' </summary>
    Private Event ComponentClick As IFormComponent.ClickEventHandler Implements IFormComponent.Click
    Private Event ComponentDoubleClick As IFormComponent.DoubleClickEventHandler Implements IFormComponent.DoubleClick
    Private Event ComponentGotFocus As IFormComponent.GotFocusEventHandler Implements IFormComponent.GotFocus
    Private Event ComponentLostFocus As IFormComponent.LostFocusEventHandler Implements IFormComponent.LostFocus
    Public Event ValueChanged As IFormComponent.ValueChangedEventHandler Implements Zallevia.Framework.WindowsControls.IFormComponent.ValueChanged

#End Region

#Region "Form Component Routines"

    Public ReadOnly Property Control() As System.Windows.Forms.Control Implements Zallevia.Framework.WindowsControls.IFormComponent.Control
        Get
            Return Me
        End Get
    End Property

    Public Sub FormComponentConfig(ByVal FormTemplateContext As Zallevia.Framework.WindowsControls.ZalleviaFormTemplateContext) Implements Zallevia.Framework.WindowsControls.IFormComponent.FormComponentConfig

        If FormTemplateContext Is Nothing Then
            Throw New ArgumentNullException("FormTemplateContext")
        End If

        Me._updateMruList = False
        Me._activeTemplateContext = FormTemplateContext
        ' FormTemplateContext.GE must not be Nothing, because its credentials are read here.
        _zalleviaApplication = New Zallevia.Framework.Application.ZalleviaApplication(FormTemplateContext.GE.UserCredentials)
        Me.UserCredentials = FormTemplateContext.GE.UserCredentials

        With FormTemplateContext.Properties
            ' A missing or blank viewTitle falls back to the "name" property.
            If Not .GetProperty("viewTitle") Is Nothing AndAlso .GetProperty("viewTitle").ToString.Trim.Length > 0 Then
                Me.Caption = CStr(.GetProperty("viewTitle"))
            Else
                Me.Caption = CStr(.GetProperty("name"))
            End If
        End With


        Me._captionLocked = True

        ' Convert.ToString turns a missing property into an empty string, not Nothing.
        Me.NewRecordParameters = Convert.ToString(FormTemplateContext.Properties.Item("AddRecordPresetValues"))
        Me.EntityName = Convert.ToString(FormTemplateContext.Properties.Item("Entity"))
        Me.ExtraFilterSQL = Convert.ToString(FormTemplateContext.Properties.Item("SQLFilter"))
        Me.EnableHierarchy = True

        '-- Related Entities Enhancement
        '-- set the Enable Paging setting to the value set in the Form properties window
        If Not IsNothing(FormTemplateContext.Properties.Item("Enable Paging")) Then
            Me.EnablePaging = CBool(FormTemplateContext.Properties.Item("Enable Paging"))
        Else
            ' Paging defaults to on when the property is absent.
            Me.EnablePaging = True
        End If

        ' When Page Size is absent, the current PageSize is kept.
        If Not IsNothing(FormTemplateContext.Properties.Item("Page Size")) Then
            Me.PageSize = CInt(FormTemplateContext.Properties.Item("Page Size"))
        End If

        Dim sPopupFormOnNew As String
        'NOTE :: Bug #7236 put in a check to make anything that !=0 into a form template show as a a popup
        sPopupFormOnNew = Convert.ToString(FormTemplateContext.Properties.Item("PopupFormOnNew"))
        ' Any nonzero number, such as "1" or "-1", makes the record open modally, but "0" does
        ' not. No branch sets the value back to False, so an earlier True is kept.
        If IsNumeric(sPopupFormOnNew) AndAlso CDbl(sPopupFormOnNew) <> 0 Then
            Me.DisplayEntityRecordAsModal = True
        Else
            'do this for backward compatability.
            If String.Compare(sPopupFormOnNew, "True", True) = 0 OrElse String.Compare(sPopupFormOnNew, "On", True) = 0 OrElse String.Compare(sPopupFormOnNew, "Yes", True) = 0 Then
                Me.DisplayEntityRecordAsModal = True
            End If
        End If

        Me.AlternateRowBackColor = SystemColors.Info

        'Issue 13544 In an ELV control, perform a design time rebuild if the columns are set
        'in the property page and viewID is not set
        If (String.Compare(Convert.ToString(FormTemplateContext.Properties.Item("ViewType")), "View", True) = 0) Then

            ' The ViewType match is case-insensitive. A missing View property gives 0.
            _viewId = Convert.ToInt32(FormTemplateContext.Properties.Item("View"))
        Else

            Dim strNewElvColumnsProperty As String = Convert.ToString(FormTemplateContext.Properties.Item("ELVColumns"))

            If (Me.Columns.Count > 0) Then

                ' Columns are cleared only when the ELVColumns text differs from the last one,
                ' ignoring case, so reconfiguring with the same text keeps the existing
                ' columns.
                If (String.Compare(_viewSql, strNewElvColumnsProperty, True) <> 0) Then
                    Me.Columns.Clear()
                End If
            End If

            ' This is stored for the comparison on the next configuration.
            _viewSql = strNewElvColumnsProperty
        End If
        ApplySkin()
    End Sub

    Public Sub Hide() Implements Zallevia.Framework.WindowsControls.IFormComponent.Hide
        MyBase.Hide()
    End Sub

    Public ReadOnly Property FormTemplateContext() As Zallevia.Framework.WindowsControls.ZalleviaFormTemplateContext Implements Zallevia.Framework.WindowsControls.IFormComponent.FormTemplateContext
        Get
            Return Me._activeTemplateContext
        End Get
    End Property

    Public Sub Refresh() Implements Zallevia.Framework.WindowsControls.IFormComponent.Refresh
        ' Don't bother refreshing if the record is clean
        Dim cntxt As ZalleviaGenericEntityBase
        Dim bIsClean As Boolean

        bIsClean = False
        Try
            If Not Me.FormTemplateContext Is Nothing AndAlso Not Me.FormTemplateContext.GE Is Nothing Then
                cntxt = Me.FormTemplateContext.GE
                ' A missing or empty __IsClean value counts as not clean, so the control
                ' refreshes. A value CBool cannot convert is published below and also leads to
                ' a refresh.
                If Convert.ToString(cntxt.GetValue("__IsClean")) <> "" Then
                    bIsClean = CBool(cntxt.GetValue("__IsClean"))
                End If
                cntxt = Nothing
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try

        If bIsClean = False Then
            Refresh(True)
            ' The data refresh runs first, then the control repaints.
            MyBase.Refresh()
        End If

    End Sub

    Public Overloads Sub Show() Implements Zallevia.Framework.WindowsControls.IFormComponent.Show
        Show(True)
    End Sub

    Public Overloads Sub Show(ByVal Refresh As Boolean) Implements Zallevia.Framework.WindowsControls.IFormComponent.Show
        If Refresh Then
            ' The parameter named Refresh hides the method name, so Me.Refresh() is needed to
            ' call the method.
            Me.Refresh()
        End If
        MyBase.Show()
    End Sub

    Public Sub TransferDataToObject(ByRef Cancel As Boolean) Implements Zallevia.Framework.WindowsControls.IFormComponent.TransferDataToObject

    End Sub

    Private Sub HandleDataReady(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.HandleCreated
        Try
            If Me._callbackPending Then
                ' Invoke needs a window handle, so a callback requested before the handle
                ' existed is run from here. If the callback throws, the flag stays set.
                MyBase.Invoke(New MethodInvoker(AddressOf OnDataReaderCallback))
                Me._callbackPending = False
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try


    End Sub

#End Region

#Region "Form Focus Events"
    Private Sub RaiseGotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus
        RaiseEvent ComponentGotFocus(Me, e)
    End Sub
#End Region

#Region "OnForm Click Events"
    Private Sub RaiseClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        RaiseEvent ComponentClick(Me, e)
    End Sub
#End Region

#Region "OnLocalFormDoubleClick"
    Private Sub RaiseDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DoubleClick
        RaiseEvent ComponentDoubleClick(Me, e)
    End Sub
#End Region

#Region "Grid Style Changed"
    ''' <summary>
    ''' Every StyleChanged event from the grid shows a message box that needs a click.
    ''' </summary>
    Private Sub ShowInfoMessage(ByVal sender As Object, ByVal e As System.EventArgs) Handles fgMain.StyleChanged
        ZalleviaMessageBox.CultureMsgBox("EntityListView.StyleChanged", "Style changed", UserCredentials, MsgBoxStyle.OkOnly, "", "", Nothing)
    End Sub
#End Region

    ' Puts the user's culture texts on the context menu and the waiting panel; each text is its own key.
    Private Sub ApplyLocalizedText()
        Dim uc As UserCredentials = _zalleviaApplication.UserCredentials
        For Each mi As MenuItem In ELVContextMenu.MenuItems
            mi.Text = CultureUtility.GetCultureLocal(mi.Text, mi.Text, uc)
            For Each si As MenuItem In mi.MenuItems
                si.Text = CultureUtility.GetCultureLocal(si.Text, si.Text, uc)
            Next
        Next
        For Each c As Control In New Control() {cmdCancel, Label1, lblElapsed, lblWaiting}
            c.Text = CultureUtility.GetCultureLocal(c.Text, c.Text, uc)
        Next
    End Sub

End Class
