Imports Zallevia.Framework
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.DataServices

Partial Public Class EntityListView
    Inherits System.Windows.Forms.UserControl
    Implements Zallevia.Framework.DigitalDashboard.IDashboardComponent, IZalleviaViewPlugIn, IZalleviaViewExecuteNonUI, IFormComponent

#Region "Member Variables"

#End Region

#Region "Local Handled Events"
    ''' <summary>
    ''' Checks whether a matching record exists
    ''' </summary>
    Private Function EntityRecordExists(ByVal Table As String, ByVal KeyField As String, ByVal KeyValue As String) As Boolean
        Try
            ' Single quotes in the key values are doubled so each value stays inside its SQL
            ' string literal.
            Dim strSQL As String = "SELECT " _
                & Table _
                & ".* FROM " _
                & Table _
                & " WHERE KeyField = '" _
                & KeyField.Replace("'", "''") _
                & "' And KeyValue = '" _
                & KeyValue.Replace("'", "''") _
                & "'"
            Dim ds As New DataAction(UserCredentials)
            ' A numeric scalar counts as a match. No row, a non-numeric value or an exception
            ' gives False.
            If IsNumeric(ds.ExecuteScalar(strSQL)) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' Failures are published and reported as "not found" instead of reaching the
            ' caller.
            ExceptionManager.Publish(ex)
            Return False
        End Try

    End Function
#Region "Grid Handling - Check Mark, Check Box Drawing, and Mouse Movement"


    ''' <summary>
    ''' Event to handle when a new row is selected
    ''' </summary>
    ''' <param name="sender">Originator of the event</param>
    ''' <param name="e">Event arguments</param>
    ''' <remarks>When selecting a new row in hierarchical grid do not allow adding a record on levels greater then 2.</remarks>
    Private Sub UpdateRecordToolsState(ByVal sender As Object, ByVal e As System.EventArgs) Handles fgMain.RowColChange
        Try
            _findColumnIndex = fgMain.Col
            ' Row 0 and indexes outside the row collection disable all three tools. The -1 set
            ' by ClearRowSelection lands here.
            If (fgMain.Row > 0) AndAlso (fgMain.Row < fgMain.Rows.Count) Then
                Dim rowCur As C1.Win.C1FlexGrid.Row = fgMain.Rows(fgMain.Row)
                ' Child rows of a hierarchy never allow New, Open or Delete. Top-level rows
                ' allow them only when in-place editing is off.
                If rowCur.IsNode AndAlso rowCur.Node.Level > 0 Then
                    SetToolEnabled(StringLookup.Decode("ᒷᓎᓠ"), False)
                    SetToolEnabled(StringLookup.Decode("ᒸᓙᓎᓗ"), False)
                    SetToolEnabled(StringLookup.Decode("ᒭᓎᓕᓎᓝᓎ"), False)
                Else
                    SetToolEnabled(StringLookup.Decode("ᒷᓎᓠ"), InPlaceEditMode = ELVInPlaceEditMode.NoEditMode)
                    SetToolEnabled(StringLookup.Decode("ᒸᓙᓎᓗ"), InPlaceEditMode = ELVInPlaceEditMode.NoEditMode)
                    SetToolEnabled(StringLookup.Decode("ᒭᓎᓕᓎᓝᓎ"), InPlaceEditMode = ELVInPlaceEditMode.NoEditMode)
                End If
                rowCur = Nothing
            Else
                SetToolEnabled(StringLookup.Decode("ᒷᓎᓠ"), False)
                SetToolEnabled(StringLookup.Decode("ᒸᓙᓎᓗ"), False)
                SetToolEnabled(StringLookup.Decode("ᒭᓎᓕᓎᓝᓎ"), False)
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try
    End Sub

    Private Sub ResetMarkedCell(ByVal sender As Object, ByVal e As System.EventArgs) Handles fgMain.MouseLeave
        If HasSubViews() Then
            ' _expandedRowIndex is -1 when no row is marked, so the bounds check skips it.
            If (_expandedRowIndex >= 0) AndAlso (_expandedRowIndex < fgMain.Rows.Count) Then
                If Convert.ToString(fgMain(_expandedRowIndex, 0)) = "\" Then
                    fgMain(_expandedRowIndex, 0) = ""
                    fgMain.SetCellImage(_expandedRowIndex, 0, Nothing)
                    _expandedRowIndex = -1
                ElseIf Convert.ToString(fgMain(_expandedRowIndex, 0)) = "|" Then
                    fgMain.SetCellImage(_expandedRowIndex, 0, imgELV.Images("HEADR"))
                End If
            End If
            ' The last mouse cell is reset to -1 whenever the mouse leaves a grid that has sub-views.
            _lastMouseRow = -1
            _lastMouseCol = -1
        End If
    End Sub

    ''' <summary>
    ''' Clears the row selection
    ''' </summary>
    ''' <param name="sender">Originator of the event</param>
    ''' <param name="e">Event arguments</param>
    ''' <remarks>This is called when a context menu item was selected</remarks>
    Private Sub ClearRowSelection(ByVal sender As Object, ByVal e As System.EventArgs) Handles ClearRowSelectionMenu.Click
        Try
            ' set the current row so that the RowColChange event will surface
            fgMain.Row = -1
        Catch ex As Exception
            ' Errors here are shown to the user, unlike the grid event handlers, which only
            ' publish them.
            ExceptionManager.PublishAndDisplayException(Me, ex, Nothing, _userCredentials)
        End Try
    End Sub

    Private Sub OnReportWizardClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuReportWizard.Click
        ShowReportWizard()
    End Sub

    ''' <summary>
    '''  For InPlaceEdit Mode.
    ''' </summary>
    ''' <param name="sender">Originator of the event</param>
    ''' <param name="e">Event arguments</param>
    Private Sub OnSelectionRangeChanging(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs) Handles fgMain.BeforeRowColChange
        If InPlaceEditMode = ELVInPlaceEditMode.AllowEditMode Then
            Dim bStartEdit As Boolean = False
            If (e.NewRange.r1 <> e.OldRange.r1) Then
                ' When the row changes, the old row's edits are saved first. If that returns
                ' False, the move is cancelled and the cursor stays on the row that failed.
                bStartEdit = SavePendingChanges(fgMain, e.OldRange.r1)
                If Not bStartEdit Then
                    e.Cancel = True
                End If
            ElseIf e.NewRange.c1 <> e.OldRange.c1 Then
                If AllowInPlaceEditing Then
                    bStartEdit = True
                End If
            End If
            If bStartEdit AndAlso AllowInPlaceEditing Then
                Dim rowNew As C1.Win.C1FlexGrid.Row = fgMain.Rows(e.NewRange.r1)
                ' Editing starts only on top-level or non-node rows, and only in the first
                ' matching column that allows in-place edit.
                If Not rowNew.IsNode OrElse rowNew.Node.Level <= 0 Then
                    Dim strCurrentField As String = fgMain.Cols(e.NewRange.c1).Name
                    For Each cCol As ELVColumn In Columns
                        If Equality.Equals(strCurrentField, cCol.Name) Then
                            If cCol.AllowInPlaceEdit Then
                                fgMain.StartEditing()
                                Exit For
                            End If
                        End If
                    Next
                End If
                rowNew = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks if the row can change
    ''' </summary>
    ''' <param name="objfg">Flexgrid to operate on</param>
    ''' <param name="iRow">Index of the row to check</param>
    ''' <returns>True if the change was valid and saved, false if the change was invalid</returns>
    Private Function SavePendingChanges(ByVal objfg As C1.Win.C1FlexGrid.C1FlexGrid, ByVal iRow As Integer) As Boolean
        Dim bSaved As Boolean = True
        Dim lID As Long
        Dim entityObject As ZalleviaGenericEntityBase
        Dim childObject As ZalleviaGenericEntityBase
        Try
            If Me.InPlaceEditMode = ELVInPlaceEditMode.AllowEditMode Then
                If objfg.Editor IsNot Nothing Then
                    ' Committing the open editor first makes its AfterEdit run, so the cell
                    ' being typed in is added to PendingChanges before the count is checked.
                    objfg.FinishEditing()
                End If
                If Me.PendingChanges.Count > 0 Then
                    Dim sErrorText As String = ""
                    Cursor.Current = Cursors.WaitCursor
                    ' The grid must have a column named "ID". An empty or non-numeric ID
                    ' throws and goes to the Catch.
                    lID = CLng(objfg.GetData(iRow, objfg.Cols("ID").Index))
                    If _useSubTypes Then
                        ' Subtype records are reached through their parent. Values are set on
                        ' the child, but Save is called on the parent object, which holds the
                        ' child.
                        entityObject = _zalleviaApplication.GetEntityObject(_parentEntityName, _parentRecordId)
                        childObject = entityObject.SubTypes(Me.EntityName).Find("ID", lID)
                        ' A missing child throws here. The Catch below publishes it and
                        ' returns False, so the row change is cancelled.
                        If childObject Is Nothing Then
                            Throw New ApplicationException("Child Object " & entityObject.SubTypes(Me.EntityName).DisplayNameWithCulture & " with ID " & lID.ToString & " could not be found from parent " & entityObject.EntityDisplayNameWCulture & " with ID " & _parentRecordId.ToString & ".")
                        End If
                    Else
                        entityObject = _zalleviaApplication.GetEntityObject(_entityName, lID)
                        childObject = entityObject
                    End If
                    For Each field As ELVPendingDataChange In Me.PendingChanges
                        childObject.SetValue(field.Field, field.NewValue)
                    Next
                    If entityObject.Save(sErrorText) Then
                        Me.PendingChanges.Clear()
                    ElseIf Not String.IsNullOrEmpty(entityObject.LastError) Then
                        ZalleviaMessageBox.ShowMsgBox(entityObject.LastError, MsgBoxStyle.Information, ELVConstants.elvMessageCaption)
                        Me.PendingChanges.Clear()
                        Me.Refresh(False)
                        bSaved = False
                    ElseIf Not String.IsNullOrEmpty(sErrorText) Then
                        ZalleviaMessageBox.ShowMsgBox(sErrorText, MsgBoxStyle.Information, ELVConstants.elvMessageCaption)
                        Me.PendingChanges.Clear()
                        Me.Refresh(False)
                        bSaved = False
                    End If
                    ' The wait cursor set above is reset here only on the non-exception path.
                    Cursor.Current = Cursors.Default
                End If
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            bSaved = False
        End Try
        ' True when nothing was pending or the save succeeded. False after an error message or
        ' an exception.
        Return bSaved
    End Function


    Private Sub AddPendingCellChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles fgMain.AfterEdit
        Dim sNewEdit As String
        Try
            sNewEdit = CStr(fgMain.GetData(e.Row, e.Col))
            ' Only the value captured in BeforeEdit is compared, after trimming. An edit that
            ' changes nothing but surrounding spaces is not queued.
            If Trim(_valueBeforeEdit) <> Trim(sNewEdit) Then
                Dim sFieldName As String
                Dim vi As Zallevia.Framework.Application.ViewInfo = _zalleviaApplication.View(ViewID)
                ' Base views name their columns after entity fields. Other views map the
                ' column through the base view's field metadata to get the entity field to
                ' write.
                If vi.IsEntityBaseView Then
                    sFieldName = fgMain.Cols(e.Col).Name
                Else
                    sFieldName = _zalleviaApplication.Entity(_entityName).EntityMetaData.BaseViews(_baseViewName).Fields(fgMain.Cols(e.Col).Name).EntityField
                End If
                vi = Nothing

                ' Each edit adds its own entry, so editing one field twice in a row queues two
                ' changes. They are applied in this list's order.
                PendingChanges.Add(New ELVPendingDataChange(sFieldName, sNewEdit))
            End If

            ' Always cleared, so a stale captured value is never compared against the next
            ' edit.
            _valueBeforeEdit = ""
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Prevents an edit from starting on NODE rows.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub CaptureCellValueBeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles fgMain.BeforeEdit
        Dim fRow As C1.Win.C1FlexGrid.Row

        fRow = fgMain.Rows(e.Row)
        ' Child rows (node level above 0) are never edited. Only top-level or non-node rows
        ' reach the capture below.
        If fRow.IsNode AndAlso fRow.Node.Level > 0 Then
            e.Cancel = True
        Else
            ' Stores the value before the edit for AddPendingCellChange to compare with.
            _valueBeforeEdit = CStr(fgMain.GetData(e.Row, e.Col))
        End If
        fRow = Nothing

    End Sub
    ''' <summary>
    ''' Handles a click on the grid
    ''' </summary>
    ''' <param name="sender">Originator of the event</param>
    ''' <param name="e">Event arguments</param>
    Private Sub HandleGridClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles fgMain.Click
        Dim bCancel As Boolean = False

        ' allow clients to cancel this operation by implementing this event
        RaiseEvent BeforeClick(bCancel)
        ' A cancel from BeforeClick skips the invoker rebinding, the tool updates and
        ' AfterClick.
        If Not bCancel Then
            Dim currentTopLevelELV As EntityListView = GetTopLevelELV()
            ' The indexer replaces an existing entry, while Add would throw on a duplicate
            ' key, so each dictionary is checked before writing.
            If (_newRecordActions.ContainsKey(currentTopLevelELV)) Then
                ' Every click points the three shared invokers at this instance's methods.
                ' Nested grids share their top-level ELV as the key, so that entry always acts
                ' on the grid clicked last.
                _newRecordActions(currentTopLevelELV) = AddressOf DisplayNewEntityRecord
            Else
                _newRecordActions.Add(currentTopLevelELV, AddressOf DisplayNewEntityRecord)
            End If
            If (_openRecordActions.ContainsKey(currentTopLevelELV)) Then
                _openRecordActions(currentTopLevelELV) = AddressOf DisplayCurrentRecord
            Else
                _openRecordActions.Add(currentTopLevelELV, AddressOf DisplayCurrentRecord)
            End If
            If (_deleteRecordsActions.ContainsKey(currentTopLevelELV)) Then
                _deleteRecordsActions(currentTopLevelELV) = AddressOf DeleteSelectedRecords
            Else
                _deleteRecordsActions.Add(currentTopLevelELV, AddressOf DeleteSelectedRecords)
            End If
            Dim fRow As C1.Win.C1FlexGrid.Row
            Try
                If (fgMain.Row > 0) AndAlso (fgMain.Row < fgMain.Rows.Count) Then
                    fRow = fgMain.Rows(fgMain.Row)
                    If fRow.IsNode AndAlso fRow.Node.Level > 0 Then
                        SetToolEnabled(StringLookup.Decode("ᒷᓎᓠ"), False)
                        SetToolEnabled(StringLookup.Decode("ᒸᓙᓎᓗ"), False)
                        SetToolEnabled("mnuGotoParent", False)
                    ElseIf (fRow.Style IsNot Nothing) AndAlso (fRow.Style.Name.ToUpper = "SUMSTYLE") Then
                        ' Sum Row is clicked
                        SetToolEnabled(StringLookup.Decode("ᒷᓎᓠ"), False)
                        SetToolEnabled(StringLookup.Decode("ᒸᓙᓎᓗ"), False)
                        SetToolEnabled("mnuGotoParent", False)
                    Else
                        SetToolEnabled(StringLookup.Decode("ᒷᓎᓠ"), InPlaceEditMode = ELVInPlaceEditMode.NoEditMode)
                        SetToolEnabled(StringLookup.Decode("ᒸᓙᓎᓗ"), InPlaceEditMode = ELVInPlaceEditMode.NoEditMode)
                        SetToolEnabled("mnuGotoParent", InPlaceEditMode = ELVInPlaceEditMode.NoEditMode)
                    End If
                    fRow = Nothing
                Else
                    SetToolEnabled(StringLookup.Decode("ᒷᓎᓠ"), False)
                    SetToolEnabled(StringLookup.Decode("ᒸᓙᓎᓗ"), False)
                End If
            Catch ex As Exception
                ExceptionManager.Publish(ex)
            End Try

            RaiseEvent AfterClick()

        End If

    End Sub


    ''' <summary>
    ''' Event to handle the case when a column is being resized
    ''' </summary>
    ''' <param name="sender">Originator of the event</param>
    ''' <param name="e">Event arguments</param>
    Private Sub HandleBeforeColumnResize(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles fgMain.BeforeResizeColumn
        Dim bCancel As Boolean = False
        RaiseEvent BeforeResizeColumn(bCancel, e.Col)
        ' The host's answer is passed back to the grid, so a handler setting cancel stops the
        ' resize.
        e.Cancel = bCancel
    End Sub
    ''' <summary>
    ''' Event to handle the case when a row is being resized
    ''' </summary>
    ''' <param name="sender">Originator of the event</param>
    ''' <param name="e">Event arguments</param>
    Private Sub HandleBeforeRowResize(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles fgMain.BeforeResizeRow
        Dim bCancel As Boolean = False
        RaiseEvent BeforeResizeRow(bCancel, e.Row)
        e.Cancel = bCancel
    End Sub

    ''' <summary>
    ''' Called when a column was resized
    ''' </summary>
    ''' <param name="sender">Originator of the event</param>
    ''' <param name="e">Event arguments</param>
    Private Sub HandleAfterColumnResize(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles fgMain.AfterResizeColumn
        RaiseEvent AfterResizeColumn(e.Col)
        ' Cleared only after the host has handled AfterResizeColumn.
        _autoResizeColumns = False
    End Sub

    ''' <summary>
    ''' Called when the ELV's context menu was closed as part of a click event
    ''' </summary>
    ''' <param name="sender">Originator of the event</param>
    ''' <param name="e">Event arguments</param>
    Private Sub RaiseAfterContextMenu(ByVal sender As Object, ByVal e As System.EventArgs) Handles ELVContextMenu.Collapse
        RaiseEvent AfterContextMenu()
    End Sub

    Private Sub ClearStatusPanelText(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The panel text is cleared only while the status bar is visible.
        If sBar.Visible Then
            SetStatusPanelText(StringLookup.Decode("ᒼᓝᓊᓝᓞᓜ"), "")
        End If

    End Sub

    Private Sub OnMessagingClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuMessaging.Click
        ShowMessages()
    End Sub

    Public Sub ConfigViewPlugIn(ByVal ApplicationObject As Zallevia.Framework.Application.ZalleviaApplication, ByVal lViewTypeID As Long)
        ' Checked before any field is set, so a null application leaves the control unchanged.
        If ApplicationObject Is Nothing Then
            Throw New ArgumentNullException("ApplicationObject")
        End If

        ' set the view type ID for use in standard queries
        _viewTypeId = lViewTypeID
        _zalleviaApplication = ApplicationObject
        ' Credentials come from the application object and are used by later data access
        ' calls.
        Me.UserCredentials = ApplicationObject.UserCredentials
        'Set the default when control loads up
        Me.AlternateRowBackColor = System.Drawing.SystemColors.Info
        Me.EnablePaging = True
        Me.EnableHierarchy = True


        ' If in an Expl spawn, we want to show the child record in the same window thus saving screen real estate.
        If Not Me.Parent Is Nothing Then
            If Not Me.Parent.Parent Is Nothing Then
                ' Compared as text against the grandparent's ToString result, not by type.
                If String.Compare(Me.Parent.Parent.ToString, "Infragistics.Win.UltraWinExplorerBar.CustomUltraExplorerBarContainerControl") = 0 Then
                    Me.ShowStatusBar = False
                    Me.ShowCaption = False
                End If
            End If
        End If
        ApplyLocalizedText()
        ELVConstants.UserCredentials = ApplicationObject.UserCredentials
        ' Runs after the defaults and layout flags above have been set.
        ApplySkin()
    End Sub

    Private Sub IZalleviaViewPlugIn_Config(ByVal ApplicationObject As Zallevia.Framework.Application.ZalleviaApplication, ByVal lViewTypeID As Long) Implements IZalleviaViewPlugIn.Config
        ' The interface entry only forwards, so both paths share the same null check and
        ' setup.
        ConfigViewPlugIn(ApplicationObject, lViewTypeID)
    End Sub

    Public Event ViewAdded As IZalleviaViewPlugIn.ViewAddedEventHandler Implements IZalleviaViewPlugIn.ViewAdded
    Public Event ViewDeleted As IZalleviaViewPlugIn.ViewDeletedEventHandler Implements IZalleviaViewPlugIn.ViewDeleted
    Public Event ViewModified As IZalleviaViewPlugIn.ViewModifiedEventHandler Implements IZalleviaViewPlugIn.ViewModified
    Public Event ViewRefreshed As IZalleviaViewPlugIn.ViewRefreshedEventHandler Implements IZalleviaViewPlugIn.ViewRefreshed
    Public Event NodeSelected As IZalleviaViewPlugIn.NodeSelectedEventHandler Implements IZalleviaViewPlugIn.NodeSelected
    Public Event NodeChanged As IZalleviaViewPlugIn.NodeChangedEventHandler Implements IZalleviaViewPlugIn.NodeChanged
    Public Event NodeAdded As IZalleviaViewPlugIn.NodeAddedEventHandler Implements IZalleviaViewPlugIn.NodeAdded
    Public Event NodeRemoved As IZalleviaViewPlugIn.NodeRemovedEventHandler Implements IZalleviaViewPlugIn.NodeRemoved

    ''' <summary>
    ''' This method will initialize the report wizard and associate the persisted parameter for the ELV component. This allows us to view 
    ''' a report even though the ELV may not be visible.
    ''' </summary>
    ''' <param name="ViewID"></param>
    ''' <remarks>This method will be called when we have to load the report if the ELV is not visible.  
    ''' This method will only be called on the BaseView control of the ELV.  Add specific views cannot be called with this method unless 
    ''' they have the component defined above. </remarks>
    Public Sub ExecuteViewNonUI(ByVal ViewID As Long)
        Dim view As ZalleviaViewUtility = New ZalleviaViewUtility()
        ' store this for use when printing
        _viewId = ViewID
        ' Requires ConfigViewPlugIn to have run first, since _zalleviaApplication is only set
        ' there.
        view.HandleExecuteViewNonUI(ViewID, Me, _zalleviaApplication.View(_viewId))
    End Sub

    Private Sub IZalleviaViewExecuteNonUI_ExecuteView(ByVal ViewID As Long) Implements IZalleviaViewExecuteNonUI.ExecuteView
        ' Forwards to the public method so _viewId is stored on both paths.
        Me.ExecuteViewNonUI(ViewID)
    End Sub

#End Region
#End Region

End Class
