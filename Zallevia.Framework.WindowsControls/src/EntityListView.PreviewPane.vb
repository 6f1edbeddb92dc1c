' Manages the preview pane of the list view, which is a form template shown in the split
' container's second panel for the grid's selected row. ApplyPreviewToggle is registered as the
' toolbar toggle's click handler through AllowTogglePreview. It sets PreviewToggleMode, stores the
' pane state on the view record, and expands or collapses the pane. OnBeforeSelChange runs before
' each grid selection change: it syncs the toggle button with the stored view setting, offers to
' save a dirty record in the pane, and loads the newly selected row. These methods share
' _previewTemplateId, _currentRowIndex, _previewRowIndex and _lastPreviewMode.
Imports System.ComponentModel
Imports C1.Win.C1FlexGrid
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.DigitalDashboard
Imports Zallevia.Framework.ExceptionManagement
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars

Partial Public Class EntityListView
    Inherits System.Windows.Forms.UserControl
    Implements IDashboardComponent, IZalleviaViewPlugIn, IZalleviaViewExecuteNonUI, IFormComponent

    ''' <summary>
    ''' Wrapper for preparing to save a preview pane form.
    ''' </summary>
    Private Sub SaveFormTemplate()
        Try
            ' Nothing is saved unless the selection starts at row 1 or later.
            If Me.fgMain.Selection.r1 <= 0 Then Exit Sub
            If SplitContainer1.Panel2.Controls.Count > 0 Then
                ' The pane's first control is taken as the form layout. TryCast gives Nothing for
                ' any other control type, and the Nothing checks below then skip both the transfer
                ' and the save.
                Dim vLayout As FormTemplateLayout = TryCast(SplitContainer1.Panel2.Controls(0), FormTemplateLayout)
                Dim iFormComponent As IFormComponent = vLayout
                If IsNothing(iFormComponent) = False Then
                    ' Pushes the edited field values into the bound entity first, so the save
                    ' includes the user's pending edits.
                    iFormComponent.TransferDataToObject(False)
                End If
                If IsNothing(iFormComponent) = False AndAlso IsNothing(iFormComponent.FormTemplateContext) = False AndAlso IsNothing(iFormComponent.FormTemplateContext.GE) = False Then
                    iFormComponent.FormTemplateContext.GE.Save(True)
                End If
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try
    End Sub

    Private Sub SavePreviewPaneState(ByVal previewPaneOn As Boolean)
        Try
            If Me.ViewID > 0 Then
                Dim Info As ViewInfo = _zalleviaApplication.View(Me.ViewID, False)
                ' The setting is stored only when the current login matches the view's trimmed
                ' UserID, compared case-insensitively. Toggles made by other users are not
                ' persisted.
                If String.Compare(_zalleviaApplication.UserCredentials.SQLLogin, Info.Value("UserID").ToString.Trim, True) = 0 Then
                    ' The _genericEntity field is replaced here with the view's own record.
                    _genericEntity = _zalleviaApplication.GetEntityObject("Views", Me.ViewID)
                    _genericEntity.SetValue("ShowPreviewPane", previewPaneOn)
                    _genericEntity.Save()
                End If
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try

    End Sub

    Private Sub ApplyPreviewToggle(ByVal previewPaneOn As Boolean)
        Dim elv As EntityListView = GetTopLevelELV()
        ' When the toolbar's toggle button is hidden, the toggle request is ignored.
        If TryCast(elv.uToolbar.Tools(StringLookup.Decode("ᒹᓛᓎᓟᓒᓎᓠ")), StateButtonTool).SharedProps.Visible = False Then Exit Sub
        If previewPaneOn Then
            ' Auto refresh is turned off while the preview is on, and back on when it is off.
            OnDisableAutoRefresh(EventArgs.Empty)
            ' The setter forces NoPreviewMode when AllowTogglePreview is False, so the mode read
            ' below can differ from the one requested.
            Me.PreviewToggleMode = ELVPreviewToggleMode.AllowPreviewMode
        Else
            OnEnableAutoRefresh(EventArgs.Empty)
            Me.PreviewToggleMode = ELVPreviewToggleMode.NoPreviewMode
        End If
        ' A request for the mode already in effect returns here, so the view record is not saved
        ' again and the pane is not reloaded.
        If PreviewToggleMode.ToString() = _lastPreviewMode.ToString() Then
            Exit Sub
        End If
        _lastPreviewMode = Me.PreviewToggleMode
        If Me.PreviewToggleMode = ELVPreviewToggleMode.AllowPreviewMode Then
            Try
                SavePreviewPaneState(True)
                ' If the selection index is past the last grid row, the state is saved but the
                ' pane is left unchanged.
                If Me.fgMain.Rows.Count <= Me.fgMain.Selection.r1 Then
                    Exit Sub
                End If

                ' Only the top-level list view showing this same view drives the pane.
                If (Me.ViewID > 0) AndAlso (elv.ViewID = Me.ViewID) Then

                    _currentRowIndex = fgMain.Selection.r1
                    ' The pane opens only when the selected row is really marked selected.
                    ' Otherwise execution falls through to the collapse below.
                    If (fgMain.Selection.r1 > -1) AndAlso fgMain.Rows(fgMain.Selection.r1).Selected Then
                        SplitContainer1.Panel2Collapsed = False
                        'Set Preview Pane layout
                        If SplitContainer1.Panel2Collapsed = False Then
                            If _previewTemplateId > 0 Then
                                ' Loads the preview template with the row's "ID" column as the
                                ' record. With _previewTemplateId at 0, the pane opens without a
                                ' template.
                                ShowFormTemplate(CInt(_previewTemplateId), _
                                                 CInt(fgMain.Rows(fgMain.Selection.r1)("ID")))

                            End If
                        End If
                        ' _previewRowIndex holds the row shown in the pane; -2 below marks that no row
                        ' is shown.
                        _previewRowIndex = _currentRowIndex
                        Exit Sub
                    End If
                    SplitContainer1.Panel2Collapsed = True
                End If
            Catch ex As Exception
                ' On failure, the stored state, the pane and _lastPreviewMode all revert to off.
                ' This way the next request to turn preview on is not swallowed by the same-mode
                ' check.
                SavePreviewPaneState(False)
                SplitContainer1.Panel2Collapsed = True
                _lastPreviewMode = ELVPreviewToggleMode.NoPreviewMode
                ExceptionManager.Publish(ex)
            End Try
        Else
            ' -2 marks that no row is shown in the pane.
            _previewRowIndex = -2
            SavePreviewPaneState(False)
            SplitContainer1.Panel2Collapsed = True
        End If
    End Sub

    ''' <summary>
    ''' Define if the preview pane is allowed to be toggled
    ''' </summary>
    <Browsable(True), Category("Zallevia")> Public Property AllowTogglePreview() As Boolean
        Get
            Return _allowTogglePreview
        End Get
        Set(ByVal value As Boolean)
            ' Toggling is refused when there is neither a view nor a parent record; for example,
            ' ViewID 0 with ParentRecordID 0 forces False.
            If Me.ViewID < 1 AndAlso Me.ParentRecordID < 1 Then
                value = False
            End If
            _allowTogglePreview = value
            ' Shows or hides the toolbar button according to the value and wires
            ' ApplyPreviewToggle as its click handler.
            TogglePreviewPaneButtonVisible(value, New ClickTogglePreviewPaneDelegate(AddressOf ApplyPreviewToggle))
        End Set
    End Property
    ''' <summary>
    ''' The current preview toggle mode
    ''' </summary>
    <Category("Zallevia")> Public Property PreviewToggleMode() As ELVPreviewToggleMode
        Get
            Return _previewToggleMode
        End Get
        Set(ByVal value As ELVPreviewToggleMode)
            Try
                ' While toggling is disallowed, any assignment stores NoPreviewMode.
                If Me.AllowTogglePreview = True Then
                    _previewToggleMode = value
                Else
                    _previewToggleMode = ELVPreviewToggleMode.NoPreviewMode
                End If

            Catch ex As Exception
                ExceptionManager.Publish(ex)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Runs after every selection change so the count label reflects the new selection.
    ''' </summary>
    Private Sub UpdateCountOnRangeChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs) Handles fgMain.AfterSelChange
        'Display record count based on selection
        UpdateRecordCountLabel()
    End Sub

    Private Sub OnBeforeSelChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs) Handles fgMain.BeforeSelChange
        Dim elv As EntityListView = GetTopLevelELV()
        Dim viewInfo As ViewInfo

        Try
            If (Me.ViewID > 0) AndAlso (elv.ViewID = Me.ViewID) Then
                viewInfo = _zalleviaApplication.View(Me.ViewID, True)
                If (viewInfo.ShowPreviewPane) Then
                    ' The toggle button's checked state is re-read from the view's stored
                    ' ShowPreviewPane value on every selection change.
                    DirectCast(elv.uToolbar.Tools(StringLookup.Decode("ᒹᓛᓎᓟᓒᓎᓠ")), StateButtonTool).Checked = True
                Else
                    DirectCast(elv.uToolbar.Tools(StringLookup.Decode("ᒹᓛᓎᓟᓒᓎᓠ")), StateButtonTool).Checked = False
                End If


                ' Reselecting the same row while the pane is open with a template leaves the pane
                ' as it is, without reloading.
                If e.NewRange.r1 = e.OldRange.r1 And _
                (SplitContainer1.Panel2Collapsed = False AndAlso _
                _previewTemplateId > 0) Then
                    Exit Sub
                End If

                If e.NewRange.r1 > 0 Then

                    ' Pane work happens only when the toggle is checked and a template is
                    ' configured.
                    If DirectCast(elv.uToolbar.Tools(StringLookup.Decode("ᒹᓛᓎᓟᓒᓎᓠ")), StateButtonTool).Checked AndAlso _
                    _previewTemplateId > 0 Then 'If the preview pane is expanded
                        'Check Dirty
                        If SplitContainer1.Panel2.Controls.Count > 0 Then
                            Dim vLayout As FormTemplateLayout = TryCast(SplitContainer1.Panel2.Controls(0), FormTemplateLayout)
                            Dim iFormComponent As IFormComponent = vLayout
                            If IsNothing(iFormComponent) = False Then
                                ' Edits are pushed into the entity before IsDirty is read, so
                                ' unsaved field changes count as dirty.
                                iFormComponent.TransferDataToObject(False)
                            End If
                            If e.OldRange.r1 <> e.NewRange.r1 Then
                                ' A save is offered only when moving to a different row, and only
                                ' for an existing record (RecordID above 0) that has changes.
                                If IsNothing(iFormComponent) = False AndAlso IsNothing(iFormComponent.FormTemplateContext) = False AndAlso IsNothing(iFormComponent.FormTemplateContext.GE) = False AndAlso iFormComponent.FormTemplateContext.GE.IsDirty AndAlso iFormComponent.FormTemplateContext.GE.RecordID > 0 Then
                                    If ZalleviaMessageBox.CultureMsgBox("<<identifier>><<RecTypElement>><<csRecName-GenrlEntty-Value>><<csHelper5-Data>>", "<<csHelper1-SeePrced>><<no1>><<csSpace-Sqre>><<RecTypElement>><<csRecName-GenrlEntty-Value>><<csSpace-Sqre>><<csHelper2-Happened>><<RecTypElement>><<identifier>><<unknown>><<csRecName-GenrlEntty-Value>><<csErr4-CntSave>><<csHelper3-Invld>>><<csSpace-Sqre>><<RecTypElement>><<unknown>><<csRecName-GenrlEntty-Value>><<csErr4-CntSave>><<csHelper4-Saving>><<csHelper6-DSave>>", UserCredentials, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "", "", Nothing) = MsgBoxResult.Yes Then
                                        ' A failed save cancels the selection change, which keeps
                                        ' the user on the dirty row. Answering No moves on without
                                        ' saving.
                                        If iFormComponent.FormTemplateContext.GE.Save(True) = False Then
                                            e.Cancel = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                            iFormComponent = Nothing
                            vLayout = Nothing

                        End If

                        ' The new row index is recorded before the template loads.
                        ' _previewRowIndex is updated only after ShowFormTemplate returns, so a
                        ' failed load leaves it on the previous row.
                        Me._currentRowIndex = e.NewRange.r1
                        ShowFormTemplate(CInt(_previewTemplateId), _
                                         CInt(fgMain.Rows(e.NewRange.r1)("ID")))
                        Me._previewRowIndex = e.NewRange.r1
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any failure collapses the pane, while the selection change itself is not cancelled.
            SplitContainer1.Panel2Collapsed = True
            ExceptionManager.Publish(ex)
        Finally
            viewInfo = Nothing
        End Try

    End Sub

End Class
