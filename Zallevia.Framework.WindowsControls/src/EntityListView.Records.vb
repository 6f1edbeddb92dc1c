' Handles the record actions of the entity list grid: opening new or existing records, deleting
' selected or single records, building image cells from stored bytes, and inserting sub-view rows
' under a parent row. Each record action forks on _useSubTypes. When it is set, records live as
' sub-type items in a parent entity fetched by _parentEntityName and _parentRecordId, are changed
' in that parent's collection and are persisted by saving the parent. Otherwise the work goes to
' _zalleviaApplication per record, by _entityName and ID. Grid rows are tied to records through a
' column named ID, and grid cells are refreshed from record fields whose names equal column names.
Imports System.IO
Imports C1.Win.C1FlexGrid
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.ExceptionManagement

Partial Public Class EntityListView
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Display a new entity record
    ''' </summary>
    ''' <remarks>This is a convenience method to display a new record</remarks>
    Protected Overridable Sub DisplayNewEntityRecord()
        Try
            Cursor.Current = Cursors.WaitCursor
            ' With sub-types, the new record is built against the parent entity's collection for
            ' EntityName and is stored only by saving the parent; otherwise the application shows
            ' its own new-record form.
            If _useSubTypes Then
                ' The entity may be a SubType entity, so call
                ' DisplaySubTypeEntityRecordDialog in this case, else call
                ' DisplayNewEntityRecord to display the new record
                Dim paEntity As ZalleviaGenericEntityBase = _zalleviaApplication.GetEntityObject(_parentEntityName, _parentRecordId)
                ' The record is added to the collection explicitly below, and only once the dialog
                ' returns OK, so a cancelled dialog doesn't go through Add or Save.
                Dim theSubType As ZalleviaGenericEntityBase = paEntity.SubTypes(EntityName).NewSubTypeRecord()

                If _zalleviaApplication.DisplaySubTypeEntityRecordDialog(theSubType, "New " & theSubType.EntityDisplayNameWCulture & StringLookup.Decode("ᒉᒻᓎᓌᓘᓛᓍ"), Me.ParentForm) = DialogResult.OK Then
                    paEntity.SubTypes(EntityName).Add(theSubType)
                    ' Persisting goes through the parent's Save; when it returns False, a
                    ' culture-specific message is shown with the parent's LastError passed as its
                    ' argument.
                    If Not paEntity.Save(False) Then
                        ZalleviaMessageBox.CultureMsgBox(StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒭᓒᓜᓙᓕᓊᓢᒷᓎᓠᒮᓗᓝᓒᓝᓢᒻᓎᓌᓘᓛᓍᒗᒮᓛᓛᓘᓛᒲᓗᒼᓞᓋᒽᓢᓙᓎᒻᓎᓌᓘᓛᓍ"), StringLookup.Decode("ᒾᓗᓊᓋᓕᓎᒉᓝᓘᒉᓜᓊᓟᓎᒉᓗᓎᓠᒉᒼᓞᓋᒖᒽᓢᓙᓎᒉᓛᓎᓌᓘᓛᓍᒗᒉᓤᓋᓛᓦᒮᓛᓛᓘᓛᒣᒉᓤᒙᓦ"), UserCredentials, MsgBoxStyle.Exclamation, "", "", New String() {paEntity.LastError})
                    End If
                    ' A new grid row is appended. Each column whose name is one of the sub-type's
                    ' field names gets that field's value, and a column named ID in any letter
                    ' case gets the RecordID.
                    Dim r As Row
                    r = fgMain.Rows.Add()
                    For i As Integer = 0 To fgMain.Cols.Count - 1
                        ' Fields.IndexOf gives -1 for a name that isn't a field, so the ID branch
                        ' is used only when ID isn't itself a field name.
                        If theSubType.Fields.IndexOf(fgMain.Cols(i).Name) <> -1 Then
                            r(i) = theSubType.GetValue(fgMain.Cols(i).Name)
                        ElseIf String.Compare(fgMain.Cols(i).Name, "ID", True) = 0 Then
                            ' set the ID field if it exists
                            r(i) = theSubType.RecordID
                        End If
                    Next
                    r = Nothing
                    Exit Sub
                End If
            Else
                ' Non-sub-type path: the application opens the new-record form for _entityName
                ' with NewRecordParameters, modal or not according to DisplayEntityRecordAsModal.
                _zalleviaApplication.DisplayNewEntityRecord(_entityName, NewRecordParameters, False, Me.ParentForm, DisplayEntityRecordAsModal)
            End If
        Catch ex As Exception
            ' Any exception is published to the exception manager and its message shown, so
            ' nothing escapes to the caller.
            ExceptionManager.Publish(ex)
            ZalleviaMessageBox.ShowMsgBox(ex.Message, MsgBoxStyle.Exclamation, ELVConstants.elvMessageCaption)
        End Try
    End Sub


    ''' <summary>
    ''' Opens the record behind one grid row. Its ID is read from the ID column and must be numeric,
    ''' or nothing happens. With sub-types, the matching item of the parent's collection is edited
    ''' in a dialog, the parent is saved, and on success the row's cells are rewritten in place;
    ''' otherwise the application displays the record, through the object viewer when
    ''' UseObjectViewer is True.
    ''' </summary>
    Protected Overridable Sub DisplayEntityRecord(ByVal Row As Integer, ByVal UseObjectViewer As Boolean)
        '----------------------------------------------------------------------------------
        ' displays the entity record
        ' row is the 1 based row being requested
        '----------------------------------------------------------------------------------
        Dim lngSelectedID As Long
        Dim paEntity As ZalleviaGenericEntityBase, theSubType As ZalleviaGenericEntityBase = Nothing
        Try
            Cursor.Current = Cursors.WaitCursor
            ' And evaluates both sides; row 0 is excluded, so with Rows.Count = 10 only rows 1 to
            ' 9 open a record and any other value does nothing.
            If Row > 0 And Row < fgMain.Rows.Count Then
                If IsNumeric(fgMain.Item(Row, "ID")) Then
                    lngSelectedID = CLng(fgMain.Item(Row, "ID"))
                Else
                    ' We do not have a valid ID value for the selected row in the grid. This could happen if the grid's key column configured in the view was not found among the columns in the view. 
                    Exit Sub
                End If
                If _useSubTypes Then

                    'load subtypes
                    paEntity = _zalleviaApplication.GetEntityObject(_parentEntityName, _parentRecordId)
                    ' Linear search of the parent's collection by its ID value. The first match
                    ' wins, and when no ID matches, theSubType stays Nothing and no dialog is
                    ' shown.
                    With paEntity.SubTypes(EntityName)
                        For i As Integer = 0 To .Count - 1
                            ' CLng throws on an ID that can't be converted, and the Catch below
                            ' then reports it.
                            If CLng(.GetValue(i, "ID")) = lngSelectedID Then
                                theSubType = .Item(i)
                                Exit For
                            End If
                        Next
                    End With

                    If Not (theSubType Is Nothing) Then
                        ' The dialog title joins the entity's display name, a fixed separator and
                        ' the RecordID.
                        If _zalleviaApplication.DisplaySubTypeEntityRecordDialog(theSubType, theSubType.EntityDisplayNameWCulture & StringLookup.Decode("ᒉᒲᒭᒣᒉ") & CStr(theSubType.RecordID), Me.ParentForm) = DialogResult.OK Then
                            ' On a failed save the message appears and the grid row keeps its old
                            ' values.
                            If Not paEntity.Save(False) Then
                                ZalleviaMessageBox.CultureMsgBox(StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒭᓒᓜᓙᓕᓊᓢᒷᓎᓠᒮᓗᓝᓒᓝᓢᒻᓎᓌᓘᓛᓍᒗᒼᓊᓟᓎᒲᓗᒼᓞᓋᒽᓢᓙᓎᒻᓎᓌᓘᓛᓍ"), StringLookup.Decode("ᒾᓗᓊᓋᓕᓎᒉᓝᓘᒉᓜᓊᓟᓎᒉᒼᓞᓋᒖᒽᓢᓙᓎᒉᓞᓙᓍᓊᓝᓎᒗᒉᓤᓋᓛᓦᒮᓛᓛᓘᓛᒣᒉᓤᒙᓦ"), UserCredentials, MsgBoxStyle.Exclamation, "", "", New String() {paEntity.LastError})
                            Else
                                ' update the row
                                Dim i As Integer
                                ' Only columns named after sub-type fields are refreshed; unlike
                                ' the new-record path, there is no separate branch that sets the
                                ' ID column.
                                For i = 0 To fgMain.Cols.Count - 1
                                    If theSubType.Fields.IndexOf(fgMain.Cols(i).Name) <> -1 Then
                                        fgMain.Item(Row, i) = theSubType.GetValue(fgMain.Cols(i).Name)
                                    End If
                                Next
                            End If
                        End If
                    End If
                Else
                    If IsNumeric(fgMain.Item(Row, "ID")) Then
                        ' The application opens the existing record by ID, passing
                        ' NewRecordParameters, the viewer choice and the modal flag.
                        _zalleviaApplication.DisplayEntityRecord(_entityName, lngSelectedID, NewRecordParameters, UseObjectViewer, Me.ParentForm, DisplayEntityRecordAsModal)
                    End If
                End If
            End If
        Catch ex As System.Exception
            ExceptionManager.Publish(ex)
            ZalleviaMessageBox.ShowMsgBox(ex.Message, MsgBoxStyle.Exclamation, ELVConstants.elvMessageCaption)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every selected grid row after one Yes/No confirmation, provided the application
    ''' exists, EntityName is not empty and delete permission is Allow. With sub-types, the matching
    ''' items are removed from the parent's collection and the parent is saved once. Otherwise each
    ''' record is deleted on its own: successes leave the grid at once, and failures are gathered
    ''' and reported after the loop.
    ''' </summary>
    Private Sub DeleteSelectedRecords()
        '----------------------------------------------------------------------------------
        ' this prepares for deleting 
        '----------------------------------------------------------------------------------
        Try
            ' disable timer refresh if its on
            OnDisableAutoRefresh(EventArgs.Empty)
            ' If the application is Nothing or EntityName is empty, nothing is deleted, but the
            ' Finally still turns auto refresh back on.
            If Not _zalleviaApplication Is Nothing AndAlso Not (EntityName = "") Then
                If _zalleviaApplication.GetEntityPermissions(EntityName).Delete = EntityPermissionType.Allow Then
                    ' With no selected rows, nCount is 0 and no confirmation appears.
                    Dim nCount As Integer = fgMain.Rows.Selected.Count
                    If nCount > 0 Then
                        ' The confirmation text is built from the number of selected rows.
                        Dim strMsg As String = ELVConstants.GetELVDeleteConfirmationMessage(nCount)
                        Dim strCapt As String = ELVConstants.DeleteConfirmationCaption
                        If ZalleviaMessageBox.ShowMsgBox(strMsg, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, strCapt) = MsgBoxResult.Yes Then
                            If _useSubTypes Then
                                Try
                                    Cursor.Current = Cursors.WaitCursor
                                    fgMain.Redraw = False
                                    Dim lngDeleteID As Long
                                    Dim paEntity As ZalleviaGenericEntityBase = _zalleviaApplication.GetEntityObject(_parentEntityName, _parentRecordId)
                                    Dim theSubTypes As ZalleviaSubTypeBase = paEntity.SubTypes(EntityName)
                                    ' Rows are only collected here and are removed after the save,
                                    ' so the grid keeps them when the save fails.
                                    Dim deletedRows As List(Of Row) = New List(Of Row)()
                                    'traverse the rows list backward
                                    For i As Integer = fgMain.Rows.Selected.Count - 1 To 0 Step -1
                                        ' Rows whose ID isn't numeric are skipped. A numeric ID
                                        ' with no matching item in the collection is skipped too,
                                        ' and its row stays in the grid.
                                        If IsNumeric(fgMain.Rows.Selected(i)("ID")) Then
                                            lngDeleteID = CLng(fgMain.Rows.Selected(i)("ID"))
                                            Dim bRemoved As Boolean = False
                                            ' Exit For right after Remove ends the For Each, so
                                            ' the collection isn't enumerated further after it has
                                            ' changed.
                                            For Each st As ZalleviaGenericEntityBase In theSubTypes
                                                If st.RecordID = lngDeleteID Then
                                                    'remove from collection
                                                    theSubTypes.Remove(st)
                                                    bRemoved = True
                                                    Exit For
                                                End If
                                            Next
                                            If bRemoved Then
                                                'add row to delete list
                                                deletedRows.Add(fgMain.Rows.Selected(i))
                                            End If
                                        End If
                                    Next
                                    ' Save(True) runs once for all removals, and only a True
                                    ' result removes the collected rows from the grid.
                                    If paEntity.Save(True) Then
                                        ' deletedRows is walked from its end, so removing each
                                        ' entry doesn't shift the entries still to be visited.
                                        For i As Integer = deletedRows.Count - 1 To 0 Step -1
                                            fgMain.Rows.Remove(deletedRows(i))
                                            deletedRows.Remove(deletedRows(i))
                                        Next
                                    End If
                                Finally
                                    ' Redraw is restored even when the save throws; such an
                                    ' exception passes up to the caller after the outer Finally
                                    ' re-enables auto refresh.
                                    fgMain.Redraw = True
                                End Try
                                ' Exit Sub still runs the outer Finally, so auto refresh comes
                                ' back on.
                                Exit Sub
                            End If

                            ' Holds one entry per failed record: its ID, the error text and, when
                            ' the application refused the delete, the record's dependencies.
                            Dim DeleteErrors As New DeleteErrors()

                            Try
                                Cursor.Current = Cursors.WaitCursor
                                fgMain.Redraw = False
                                'traverse the rows list backward
                                For i As Integer = fgMain.Rows.Selected.Count - 1 To 0 Step -1
                                    ' Rows with a non-numeric ID are skipped and count as neither
                                    ' success nor failure.
                                    If IsNumeric(fgMain.Rows.Selected(i)("ID")) Then
                                        Dim lngDeleteID As Long = CLng(fgMain.Rows.Selected(i)("ID"))
                                        Try
                                            Dim strError As String = ""
                                            ' A False return means the application refused the
                                            ' delete; the dependencies are then fetched so they
                                            ' can be offered to the user afterwards.
                                            If Not _zalleviaApplication.DeleteEntityRecord(_entityName, lngDeleteID, strError) Then
                                                Dim dependencies As EntityDependenciesBase = _zalleviaApplication.GetEntityDependencies(_entityName, lngDeleteID)
                                                DeleteErrors.Add(lngDeleteID, strError, dependencies)
                                                ' Continue For moves on to the next selected row and
                                                ' leaves this one in the grid.
                                                Continue For
                                            Else
                                                ' find the row that has the delete id
                                                For Each r As Row In fgMain.Rows.Selected
                                                    If CLng(r("ID")) = lngDeleteID Then
                                                        ' found the row, delete it
                                                        fgMain.Rows.Remove(r)
                                                        Exit For
                                                    End If
                                                Next

                                                ' The record count is only kept in step while the
                                                ' status bar is visible; for example, 120 records
                                                ' with 3 successful deletes shows 117.
                                                If sBar.Visible Then
                                                    ' decrement the record count and update the status bar when a record delete is successful
                                                    _totalRecordCount = _totalRecordCount - 1
                                                    UpdateRecordCountLabel()
                                                End If

                                            End If
                                        Catch ex As System.Exception
                                            ' An exception while deleting one record is published
                                            ' and stored with Nothing for dependencies, and the
                                            ' loop goes on with the remaining rows.
                                            ExceptionManager.Publish(ex)
                                            Dim sError As String = ex.Message
                                            If Not ex.InnerException Is Nothing Then
                                                ' The inner exception's message is appended after a
                                                ' fixed separator.
                                                sError &= StringLookup.Decode("ᑶᑳᒉᒉ") & ex.InnerException.Message
                                            End If
                                            DeleteErrors.Add(lngDeleteID, sError, Nothing)
                                        End Try
                                    End If
                                Next

                            Finally
                                ' Redraw is switched back on before any failure message appears.
                                fgMain.Redraw = True
                            End Try

                            ' One failure gets a message box, and when it has dependencies the
                            ' user is asked whether to see them. Two or more failures go to
                            ' DeleteFailureDialog. With zero failures nothing is shown.
                            If DeleteErrors.Count = 1 Then
                                ' delete failed for selected record
                                If DeleteErrors(0).HasDependencies Then
                                    ' failed due to dependencies
                                    If ZalleviaMessageBox.ShowMsgBox(ELVConstants.ELVDeleteFailedSingleRecordWithDependencies(_zalleviaApplication.Entity(_entityName).DisplayNameWCulture, DeleteErrors(0).RecordID), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, ELVConstants.ELVDeleteFailedCaption) = MsgBoxResult.Yes Then
                                        ' display the dependencies
                                        _zalleviaApplication.ShowEntityDependencies(DeleteErrors(0).Dependencies, Me.ParentForm)
                                    End If
                                Else
                                    ' failed due to some error in the object
                                    ZalleviaMessageBox.ShowMsgBox(ELVConstants.ELVDeleteFailedSingleRecord(_zalleviaApplication.Entity(_entityName).DisplayNameWCulture, DeleteErrors(0).RecordID, DeleteErrors(0).ErrorDescription), MsgBoxStyle.Information, ELVConstants.ELVDeleteFailedCaption)

                                End If
                            ElseIf DeleteErrors.Count > 1 Then
                                ' we may have failures for many – show the DeleteFailure dialog                     
                                Dim dlFailure As New DeleteFailureDialog(_zalleviaApplication, _zalleviaApplication.Entity(_entityName).DisplayNameWCulture, DeleteErrors)
                                ' The failure dialog is shown modally, owned by this control.
                                dlFailure.ShowDialog(Me)
                            End If
                        End If
                    End If
                Else
                    ' Any permission other than Allow shows the permission-denied message for the
                    ' Delete action.
                    ZalleviaMessageBox.Show(Zallevia.Framework.Application.Constants.RecordPermissionDeniedMessage(EntityName, "Delete"))
                End If
            End If
        Finally
            ' Runs on every exit path, including early exits and exceptions.
            OnEnableAutoRefresh(EventArgs.Empty)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the specified record
    ''' </summary>
    ''' <param name="recordid"></param>
    Private Sub DeleteRecord(ByVal recordid As Long)
        ' Deletes the single record recordid after a Yes/No confirmation. With sub-types, the item
        ' is removed from the parent's collection, the details panel is collapsed when something
        ' was removed, and the parent is saved. Otherwise the application deletes the record, a
        ' failure is reported in the same way as in the multi-row delete, and success collapses
        ' the details panel. No grid row is removed by this method.
        Try
            '----------------------------------------------------------------------------------
            ' this prepares for deleting 
            '----------------------------------------------------------------------------------
            OnDisableAutoRefresh(EventArgs.Empty)

            ' nCount is fixed at 1, so the confirmation always speaks of a single record.
            Dim nCount As Integer = 1
            If nCount > 0 Then

                Dim strMsg As String = ELVConstants.GetELVDeleteConfirmationMessage(nCount)
                Dim strCapt As String = ELVConstants.DeleteConfirmationCaption
                If ZalleviaMessageBox.ShowMsgBox(strMsg, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, strCapt) = MsgBoxResult.Yes Then

                    Dim lngDeleteID As Long = recordid
                    If _useSubTypes Then
                        Try
                            Cursor.Current = Cursors.WaitCursor
                            fgMain.Redraw = False

                            Dim paEntity As ZalleviaGenericEntityBase = _zalleviaApplication.GetEntityObject(_parentEntityName, _parentRecordId)
                            Dim theSubTypes As ZalleviaSubTypeBase = paEntity.SubTypes(EntityName)
                            lngDeleteID = recordid

                            Dim bRemoved As Boolean = False
                            For Each st As ZalleviaGenericEntityBase In theSubTypes
                                If st.RecordID = lngDeleteID Then
                                    'remove from collection
                                    theSubTypes.Remove(st)
                                    bRemoved = True
                                    Exit For
                                End If
                            Next
                            If bRemoved Then
                                ' The second panel of SplitContainer1 is collapsed as soon as the
                                ' item is removed, before the save runs.
                                SplitContainer1.Panel2Collapsed = True
                            End If

                            ' Save's Boolean result isn't read here, so the collapsed panel is the
                            ' only visible change on this path.
                            paEntity.Save(True)

                        Finally
                            fgMain.Redraw = True
                        End Try
                        ' Exit Sub still runs the outer Finally, which re-enables auto refresh.
                        Exit Sub
                    End If
                    Dim DeleteErrors As New DeleteErrors()

                    Try
                        Cursor.Current = Cursors.WaitCursor
                        fgMain.Redraw = False

                        lngDeleteID = recordid
                        Try
                            Dim strError As String = ""
                            If Not _zalleviaApplication.DeleteEntityRecord(_entityName, lngDeleteID, strError) Then
                                Dim dependencies As EntityDependenciesBase = _zalleviaApplication.GetEntityDependencies(_entityName, lngDeleteID)
                                DeleteErrors.Add(lngDeleteID, strError, dependencies)
                                ' Exit Try leaves the inner Try right after the failure is
                                ' recorded, skipping the status bar update.
                                Exit Try
                            Else

                                ' On success the status bar count drops by one, but only while the
                                ' status bar is visible.
                                If sBar.Visible Then
                                    ' decrement the record count and update the status bar when a record delete is successful
                                    _totalRecordCount = _totalRecordCount - 1
                                    UpdateRecordCountLabel()
                                End If

                            End If
                        Catch ex As System.Exception
                            ' An exception is published and stored as this record's failure, with
                            ' no dependencies.
                            ExceptionManager.Publish(ex)
                            Dim sError As String = ex.Message
                            If Not ex.InnerException Is Nothing Then
                                sError &= StringLookup.Decode("ᑶᑳᒉᒉ") & ex.InnerException.Message
                            End If
                            DeleteErrors.Add(lngDeleteID, sError, Nothing)
                        End Try


                    Finally
                        fgMain.Redraw = True
                    End Try

                    ' The captions here are looked up through CultureUtility, with the literal
                    ' Delete Failure also passed, instead of using ELVConstants as the multi-row
                    ' delete does.
                    If DeleteErrors.Count = 1 Then
                        ' delete failed for selected record
                        If DeleteErrors(0).HasDependencies Then
                            ' failed due to dependencies
                            If ZalleviaMessageBox.ShowMsgBox(ELVConstants.ELVDeleteFailedSingleRecordWithDependencies(_zalleviaApplication.Entity(_entityName).DisplayNameWCulture, DeleteErrors(0).RecordID), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, CultureUtility.GetCultureLocal(StringLookup.Decode("ᒮᒵᒿᒬᓘᓗᓜᓝᓊᓗᓝᓜᒗᒮᒵᒿᒭᓎᓕᓎᓝᓎᒯᓊᓒᓕᓎᓍᒬᓊᓙᓝᓒᓘᓗ"), "Delete Failure", _userCredentials)) = MsgBoxResult.Yes Then
                                ' display the dependencies
                                _zalleviaApplication.ShowEntityDependencies(DeleteErrors(0).Dependencies, Me.ParentForm)
                            End If
                        Else
                            ' failed due to some error in the object
                            ZalleviaMessageBox.ShowMsgBox(ELVConstants.ELVDeleteFailedSingleRecord(_zalleviaApplication.Entity(_entityName).DisplayNameWCulture, DeleteErrors(0).RecordID, DeleteErrors(0).ErrorDescription), MsgBoxStyle.Information, CultureUtility.GetCultureLocal(StringLookup.Decode("ᒮᒵᒿᒬᓘᓗᓜᓝᓊᓗᓝᓜᒗᒮᒵᒿᒭᓎᓕᓎᓝᓎᒯᓊᓒᓕᓎᓍᒬᓊᓙᓝᓒᓘᓗ"), "Delete Failure", _userCredentials))

                        End If
                    ElseIf DeleteErrors.Count > 1 Then
                        ' we may have failures for many – show the DeleteFailure dialog                     
                        Dim dlFailure As New DeleteFailureDialog(_zalleviaApplication, _zalleviaApplication.Entity(_entityName).DisplayNameWCulture, DeleteErrors)
                        ' Shown modally, owned by this control.
                        dlFailure.ShowDialog(Me)
                    Else
                        'no errors, so Delete succeeded - Hide the details view
                        SplitContainer1.Panel2Collapsed = True
                    End If

                End If

            End If
        Finally
            ' Auto refresh is re-enabled on every exit path.
            OnEnableAutoRefresh(EventArgs.Empty)
        End Try

    End Sub

    ''' <summary>
    ''' The Delete menu item always routes to the multi-row delete of the current selection.
    ''' </summary>
    Private Sub HandleDeleteRequest(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDelete.Click
        DeleteSelectedRecords()
    End Sub

    ''' <summary>
    ''' Returns true if we can create new sub-views, false otherwise
    ''' </summary>
    Private ReadOnly Property HasSubViews() As Boolean
        Get
            ' True only when the hierarchy is enabled and at least one sub-view exists; thanks to
            ' AndAlso, SubViews isn't read when the hierarchy is off.
            If _hierarchyEnabled AndAlso SubViews.Count > 0 Then
                Return True
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Turns stored image bytes into an Image and reports the row height needed to show it through
    ''' iImageRowSize; load failures come back as a fallback image plus an error text in
    ''' sErrorString instead of an exception.
    ''' </summary>
    Public Function byteArrayToImage(ByVal blobData As Byte(), ByRef iImageRowSize As Integer, ByRef sErrorString As String) As System.Drawing.Image
        Dim returnImage As Image
        Dim ms As MemoryStream
        ' Cleared first, so an empty sErrorString after the call means no load error.
        sErrorString = ""
        Try
            ' A Nothing array makes the MemoryStream constructor throw, which lands in the Catch.
            ms = New System.IO.MemoryStream(blobData)
            If ms.Length > 0 Then
                ' The stream is left open, as Image.FromStream needs its stream for the image's
                ' lifetime.
                returnImage = Image.FromStream(ms)
                ' The row size is the image height plus 2; a 40-pixel image gives 42.
                iImageRowSize = returnImage.Height + 2
            Else
                returnImage = Nothing
                ' An empty array yields no image and a row size of 1.
                iImageRowSize = 1
            End If
        Catch ex As Exception
            ' For unreadable data, the image comes from the imgELV list and the error text is
            ' localized; iImageRowSize keeps whatever value the caller passed in.
            returnImage = imgELV.Images(StringLookup.Decode("ᒮᓛᓛᓘᓛᒛᒝ"))
            sErrorString = CultureUtility.GetCultureLocal(StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒲᓖᓊᓐᓎᒵᓘᓊᓍᒮᓛᓛᓘᓛ"), StringLookup.Decode("ᒮᓛᓛᓘᓛᒉᒵᓘᓊᓍᓒᓗᓐᒉᒲᓖᓊᓐᓎ"), UserCredentials)
        End Try
        Return returnImage
    End Function


    ''' <summary>
    ''' Loop thru the subviews and add rows for each it
    ''' </summary>
    ''' <param name="parentRow">starting row</param>
    Private Sub AddSubViewRows(ByVal parentRow As C1.Win.C1FlexGrid.Row)
        ' For each sub-view k, adds two node rows under parentRow: a level-1 header at
        ' parentRow.Index + 1 + 2k and a level-2 placeholder at parentRow.Index + 2 + 2k. For
        ' example, a parent at row 5 with two sub-views gets rows 6 and 7 for the first sub-view
        ' and rows 8 and 9 for the second. The flag and Redraw are set for the whole insertion and
        ' reset at the end.
        _isAddingSubViewRows = True
        fgMain.Redraw = False
        ' The parent row's first column is set to a fixed marker.
        parentRow.Item(0) = StringLookup.Decode("ᒖ")
        Dim subView As ELVSubView
        Dim nodeRow As C1.Win.C1FlexGrid.Row
        Dim index As Integer = 0
        For index = 0 To SubViews.Count - 1
            subView = SubViews(index)
            ' When the target index equals Rows.Count the row is appended and made a level-1 node
            ' by hand; otherwise a level-1 node is inserted at that index.
            If ((parentRow.Index + 1 + index * 2) = fgMain.Rows.Count) Then
                fgMain.Rows.Add()
                fgMain.Rows(fgMain.Rows.Count - 1).IsNode = True
                fgMain.Rows(fgMain.Rows.Count - 1).Node.Level = 1
            Else
                fgMain.Rows.InsertNode(parentRow.Index + 1 + index * 2, 1)
            End If
            nodeRow = fgMain.Rows(parentRow.Index + 1 + index * 2)

            ' the header column is kept visible with zero width
            If Not fgMain.Cols.Contains(StringLookup.Decode("ᓧᒼᓞᓋᒿᓒᓎᓠᒬᓊᓙᓝᓒᓘᓗ")) Then
                ' The header column is created only once, at column index 1, and later calls reuse
                ' it.
                Dim c As C1.Win.C1FlexGrid.Column = fgMain.Cols.Insert(1)
                c.Name = StringLookup.Decode("ᓧᒼᓞᓋᒿᓒᓎᓠᒬᓊᓙᓝᓒᓘᓗ")
                c.Visible = True
                c.Width = 0
                c.DataType = GetType(String)
                c.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
                c = Nothing
            End If
            ' The header text is formatted from the sub-view's Name and EntityName.
            nodeRow(StringLookup.Decode("ᓧᒼᓞᓋᒿᓒᓎᓠᒬᓊᓙᓝᓒᓘᓗ")) = String.Format(StringLookup.Decode("ᒉᒉᒉᓤᒙᓦᒉᒑᓤᒚᓦᒒ"), subView.Name, subView.EntityName)
            ' UserData holds the sub-view's index in SubViews, tying the header row back to its
            ' sub-view.
            nodeRow.UserData = index
            nodeRow.AllowResizing = False
            nodeRow.IsNode = True
            nodeRow.Node.Level = 1
            nodeRow.AllowMerging = True
            nodeRow.Height = _rowHeight
            ' StyleNew gives this row its own style, so the accent colours don't change other
            ' rows.
            Dim s As C1.Win.C1FlexGrid.CellStyle = nodeRow.StyleNew
            s.Border.Color = _accentColor
            s.BackColor = _accentColor
            s.ForeColor = fgMain.Styles.Fixed.ForeColor
            s.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
            s = Nothing


            ' The placeholder row directly below the header is appended or inserted as a level-2
            ' node by the same rule as the header.
            If ((parentRow.Index + 2 + index * 2) = fgMain.Rows.Count) Then
                fgMain.Rows.Add()
                fgMain.Rows(fgMain.Rows.Count - 1).IsNode = True
                fgMain.Rows(fgMain.Rows.Count - 1).Node.Level = 2
            Else
                fgMain.Rows.InsertNode(parentRow.Index + 2 + index * 2, 2)
            End If
            'We need  to place a special  marker in the column that will be
            ' empty on this row
            ' later when it is expanded, this special token will be consumed and
            ' replaced with the actual text
            fgMain.SetData(parentRow.Index + 2 + index * 2, StringLookup.Decode("ᓧᒼᓞᓋᒿᓒᓎᓠᒬᓊᓙᓝᓒᓘᓗ"), StringLookup.Decode("ᒵᓘᓊᓍᓒᓗᓐᒗᒗᒗ"), False)

            'we have a node,  collapsed by default
            fgMain.Rows(parentRow.Index + 2 + index * 2).AllowResizing = True
            ' The header node starts collapsed, which hides its placeholder row until it is
            ' expanded.
            fgMain.Rows(parentRow.Index + 1 + index * 2).Node.Expanded = False
        Next

        ' Redraw is switched back on and the adding flag cleared only after every sub-view's rows
        ' exist.
        fgMain.Redraw = True
        _isAddingSubViewRows = False
    End Sub

End Class
