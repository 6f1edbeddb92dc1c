Imports System.Text
Imports C1.Win.C1FlexGrid
Imports Zallevia.Framework.ExceptionManagement
Imports Infragistics.Win.UltraWinToolbars
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.BusinessLogic.ProcessPipeline

Partial Public Class EntityListView
    Inherits UserControl

#Region "Private Variables"
    ' Variable to hold Data Reader

#End Region

#Region "Non UI Execute"
    ''' <summary>
    ''' This need to be added in the ELV, so loaderwizard check for the executenonui using reflaction.
    ''' </summary>
    ''' <param name="EntityID"></param>
    ''' <param name="SelectSQL"></param>
    ''' <param name="FromSQL"></param>
    ''' <param name="WhereSQL"></param>
    ''' <param name="OrderBySQL"></param>
    ''' <param name="Synchronous"></param>
    ''' <remarks></remarks>
    Public Sub ExecuteViewSQL(ByVal EntityID As Integer, ByVal SelectSQL As String, _
            ByVal FromSQL As String, ByVal WhereSQL As String, _
            ByVal OrderBySQL As String, ByVal Synchronous As Boolean) Implements IZalleviaViewExecuteNonUI.ExecuteViewSQL

        ' A missing UserCredentials throws a configuration exception here, before any field of the
        ' control is changed.
        If UserCredentials Is Nothing Then
            Throw New elvConfigurationException(UserCredentials, Me.EntityID)
        End If
        Dim strComparableSQLStatement As String
        Try
            ' If a previous load still has tmrWaiting running, WaitForLoadingTimer blocks for up
            ' to about 500 ms. If the timer is still running after that, it throws
            ' elvLoadingException. The catch cancels the earlier operation with False and does not
            ' rethrow, so the new request always continues.
            WaitForLoadingTimer()
        Catch lex As elvLoadingException
            CancelOperation(False)
        End Try

        If _bringToFrontOnExecute Then
            BringToFront()
        End If

        ' An EntityID of -1 keeps the entity already on the control, and any other value replaces
        ' it. For example, passing -1 when Me.EntityID is 12 keeps 12, while passing 0 stores 0
        ' and then fails the check below.
        If EntityID <> -1 Then Me.EntityID = EntityID

        ' Only AllowEditMode is lowered to NoEditMode for the new result set; any other edit mode
        ' is left as it is.
        If Me.InPlaceEditMode = ELVInPlaceEditMode.AllowEditMode Then
            InPlaceEditMode = ELVInPlaceEditMode.NoEditMode
        End If

        ' Make sure our entity exists
        If (Me.EntityID <= 0) Then
            Throw New elvConfigurationException(UserCredentials, Me.EntityID)
        End If

        ' Setting _viewId to -1 makes OnDataReaderCallback send the returned reader through
        ' ProcessReader, because that step runs only when _viewId is zero or less.
        _viewId = -1

        ' Is our call asynchronous?
        _synchronousMode = Synchronous
        ' The VB string = operator treats Nothing as "", so a Nothing select or from part is
        ' rejected as well. Where and order-by parts may be empty.
        If SelectSQL = "" Then
            Throw New ArgumentException(StringLookup.Decode("ᒼᓎᓕᓎᓌᓝᒼᒺᒵᒉᓌᓊᓗᒉᓗᓘᓝᒉᓋᓎᒉᓋᓕᓊᓗᓔᒗ"), "SelectSQL")
        End If

        If FromSQL = "" Then
            Throw New ArgumentException(StringLookup.Decode("ᒯᓛᓘᓖᒼᒺᒵᒉᓌᓊᓗᒉᓗᓘᓝᒉᓋᓎᒉᓋᓕᓊᓗᓔᒗ"), "FromSQL")
        End If

        ' set our module-level variables
        _selectSql = SelectSQL
        ' These fields keep the last statement parts, and the comparable statement below is built
        ' from them rather than from the parameters.
        _fromSql = FromSQL
        _whereSql = WhereSQL
        _orderByClause = OrderBySQL

        ' build our string, which will uniquely identify our SQL Statement
        strComparableSQLStatement = _selectSql & StringLookup.Decode("ᑶᑳ") & _
            _fromSql & CStr(IIf(_fromSql = "", "", StringLookup.Decode("ᑶᑳ"))) & _
            _whereSql & CStr(IIf(_whereSql = "", "", StringLookup.Decode("ᑶᑳ"))) & _orderByClause

        ' When the comparable statement is built, a separator follows the from and where parts
        ' only when each is non-empty. Existing columns are cleared only when the new statement
        ' differs from _viewSql, ignoring case. An identical statement in different letter case
        ' keeps the current column set.
        If (Columns.Count > 0) Then
            ' If the SQL statement has changed, clear the cols
            ' otherwise the old column structure will be used against the new statement
            If (String.Compare(_viewSql, strComparableSQLStatement, True) <> 0) Then
                Columns.Clear()
            End If
        End If
        ' _viewSql is updated only after the comparison, so the next call compares against this
        ' statement.
        _viewSql = strComparableSQLStatement
        ' This tool and the view properties menu are disabled for this load, and nothing in this
        ' method enables them again.
        uToolbar.Tools(StringLookup.Decode("ᒹᓛᓘᓙᓎᓛᓝᓒᓎᓜ")).SharedProps.Enabled = False
        mnuViewProperties.Enabled = False
        ' Setup our toolbar to match our settings
        UpdateToolbarVisibility()

        ' Marks the grid as not prepared for the new statement before the load starts.
        _gridPrepared = False

        ' Localized text is applied, and the credentials are copied to ELVConstants, only when the
        ' application and its credentials exist and CultureID is not negative. A CultureID of -1
        ' skips both steps.
        If Not (_zalleviaApplication Is Nothing) AndAlso Not (_zalleviaApplication.UserCredentials Is Nothing) AndAlso _zalleviaApplication.UserCredentials.CultureID > -1 Then
            ApplyLocalizedText()
            ELVConstants.UserCredentials = _zalleviaApplication.UserCredentials
        End If
        ' Now, start the delayed load
        LoadData(1)
    End Sub

    ''' <summary>
    ''' Polls tmrWaiting every 100 ms for at most about 500 ms. It returns normally when the timer
    ''' is off at the start or stops during the wait, and throws elvLoadingException when the timer
    ''' is still running after the wait.
    ''' </summary>
    Private Sub WaitForLoadingTimer()
        If tmrWaiting.Enabled Then
            ' Try to wait until loading is completed (up to 500 ms)
            ' This approach will eliminate the UI blinking between 2 quick consecutive refreshes
            Dim sw As Stopwatch = System.Diagnostics.Stopwatch.StartNew
            ' The elapsed time is checked before each sleep, so the last sleep can start near 400
            ' ms and end near 500 ms, giving at most five sleeps.
            While tmrWaiting.Enabled AndAlso sw.ElapsedMilliseconds < 500
                System.Threading.Thread.Sleep(100)
            End While
            sw.Stop()
            ' If the loading is still in progress, let the caller cancel loading
            If tmrWaiting.Enabled Then
                Throw New elvLoadingException()
            End If
        End If
    End Sub
#End Region

#Region "Update User Settings"
    ''' <summary>
    ''' Writes layout changes of the current saved view back as one batch of SQL statements
    ''' collected in sb. It also records a per-user value for the view. The column pass, row height,
    ''' top row, batch execution and process flow run only for a positive ViewID and a matching view
    ''' owner.
    ''' </summary>
    Public Sub UpdateUserSettings()
        ' 1024 is only the starting capacity; the builder grows if the batch is longer.
        Dim sb As New StringBuilder("", 1024)
        Dim strViewsDatabase As String
        ' ZalleviaApplicationInvalidViewException is ignored without publishing. Any other
        ' exception is published and swallowed, so callers never see a failure from this method.
        Try

            If ViewID > 0 Then

                strViewsDatabase = _zalleviaApplication.GetEntityBaseDatabase("Views")

                Dim view As ViewInfo = _zalleviaApplication.View(ViewID, True)
                ' The view's stored field and the SQL login are both trimmed and lower-cased
                ' before comparing, so " Abc" matches "abc". When they differ, no statements are
                ' written, but the user value at the end is still set.
                If Not view Is Nothing AndAlso UserCredentials.SQLLogin.Trim().ToLower() = CStr(view.Value(StringLookup.Decode("ᒸᓠᓗᓎᓛᒲᒭ"))).Trim().ToLower() Then
                    Dim blnIncludeSequenceNumber As Boolean = False
                    Dim iFirstVisibleColumnIndex As Integer = 1
                    Dim col As C1.Win.C1FlexGrid.Column
                    Dim iSaveIndex As Integer
                    ' check if the first column is visible column.  If it is
                    ' incement the initial value of sequence number
                    If fgMain.Cols.Count > 0 Then
                        ' The visibility and index of the ID column decide how grid indexes map to
                        ' saved sequence numbers.
                        If Not fgMain.Cols("ID") Is Nothing Then
                            With fgMain.Cols("ID")
                                blnIncludeSequenceNumber = .Visible
                                iFirstVisibleColumnIndex = .Index
                            End With
                        End If
                    End If
                    'Check first if there is any change in column order
                    Dim HasColumnOrderChanged As Boolean = False
                    ' The first pass only detects whether any column found in _columnInfo has a
                    ' mapped index different from its stored Sequence, and it stops at the first
                    ' difference. Column 0 is never considered.
                    For Each col In fgMain.Cols
                        If col.Index > 0 Then
                            If Not _columnInfo Is Nothing AndAlso _columnInfo.Contains(col.Name) Then
                                Dim cnfg As ColumnState = DirectCast(_columnInfo(col.Name), ColumnState)
                                ' With the ID column visible, the saved index equals the grid
                                ' index. Otherwise columns after the ID column shift down by one.
                                ' For example, with ID hidden at index 1, a column at grid index 4
                                ' saves as 3.
                                iSaveIndex = CInt(IIf(blnIncludeSequenceNumber, col.Index, IIf(col.Index > iFirstVisibleColumnIndex, col.Index - 1, col.Index)))
                                If iSaveIndex <> cnfg.Sequence Then
                                    HasColumnOrderChanged = True
                                    _layoutUnchanged = False
                                    Exit For
                                End If
                            End If
                        End If
                    Next

                    ' When the order changed, a statement is written for every known column.
                    ' Otherwise a column is written only if its sequence differs or its width
                    ' differs by more than 1. For example, a stored width of 100 and a grid width
                    ' of 101 writes nothing, but 102 writes a statement.
                    For Each col In fgMain.Cols
                        If col.Index > 0 Then
                            If Not _columnInfo Is Nothing AndAlso _columnInfo.Contains(col.Name) Then
                                Dim cnfg As ColumnState = DirectCast(_columnInfo(col.Name), ColumnState)
                                iSaveIndex = CInt(IIf(blnIncludeSequenceNumber, col.Index, IIf(col.Index > iFirstVisibleColumnIndex, col.Index - 1, col.Index)))
                                'Case 1- Column Order changed
                                'Case 2- Column Order or Column size changed for this column
                                If (HasColumnOrderChanged OrElse ((iSaveIndex <> cnfg.Sequence) OrElse (Math.Abs(cnfg.Width - col.Width) > 1))) Then
                                    ' The format is filled with the database, ViewID, stored
                                    ' sequence, column name and width. The new sequence is then
                                    ' appended directly after the formatted text.
                                    sb.AppendFormat(StringLookup.Decode("ᓎᓡᓎᓌᒉᓤᒙᓦᒗᓍᓋᓘᒗᓜᓙᒾᓙᓍᓊᓝᓎᒿᓒᓎᓠᒯᓒᓎᓕᓍᒉᒩᒿᓒᓎᓠᒲᒭᒦᓤᒚᓦᒕᒩᒼᓎᓚᓞᓎᓗᓌᓎᒦᓤᒛᓦᒕᒩᒷᓊᓖᓎᒦᒐᓤᒜᓦᒐᒕᒩᓀᓒᓍᓝᓑᒦᓤᒝᓦᒕᒩᒷᓎᓠᒼᓎᓚᒦ"), _
                                        strViewsDatabase, ViewID, cnfg.Sequence, col.Name, col.Width)
                                    _layoutUnchanged = False
                                    ' After an order change, the appended sequence is offset by
                                    ' the number of stored columns. For example, with 5 entries in
                                    ' _columnInfo, mapped index 2 is written as 7. The extra
                                    ' statement added after this loop runs later in the same
                                    ' batch.
                                    If HasColumnOrderChanged Then
                                        sb.Append(iSaveIndex + _columnInfo.Count)
                                    Else
                                        sb.Append(iSaveIndex)
                                    End If
                                    sb.Append(Environment.NewLine)
                                End If
                            End If
                        End If
                    Next

                    If HasColumnOrderChanged Then
                        sb.Append(String.Concat(StringLookup.Decode("ᓎᓡᓎᓌᒉ"), strViewsDatabase, _
                            StringLookup.Decode("ᒗᓍᓋᓘᒗᓜᓙᒿᓒᓎᓠᒯᓒᓎᓕᓍᓜᒻᓎᓜᓎᓚᓞᓎᓗᓌᓎᒉᒩᒿᓒᓎᓠᒲᒭᒦ"), ViewID, Environment.NewLine))
                    End If

                    ' The row height flag is cleared as soon as its statement is added to the
                    ' batch, before the batch runs.
                    If _rowHeightChanged Then
                        sb.AppendFormat(StringLookup.Decode("ᓎᓡᓎᓌᒉᓤᒙᓦᒗᓍᓋᓘᒗᓜᓙᒾᓙᓍᓊᓝᓎᒿᓒᓎᓠᒉᒩᒲᒭᒦᓤᒚᓦᒕᒩᒻᓘᓠᒱᓎᓒᓐᓑᓝᒦᓤᒛᓦ") & Environment.NewLine, _
                            strViewsDatabase, ViewID, _rowHeight)
                        _rowHeightChanged = False
                        _layoutUnchanged = False
                    End If

                    ' The top row is saved only when an ID column exists, TopRow is above 0 and
                    ' TopRow is within the row count. For a node row below level 0, the ID of its
                    ' root node is used instead. A statement is added only when that ID differs
                    ' from the view's stored value.
                    If fgMain.Cols("ID") IsNot Nothing AndAlso fgMain.TopRow > 0 AndAlso fgMain.Rows.Count > fgMain.TopRow Then
                        Dim topRowId As Long = CLng(fgMain.Rows(fgMain.TopRow)("ID"))
                        If fgMain.Rows(fgMain.TopRow).IsNode AndAlso fgMain.Rows(fgMain.TopRow).Node.Level > 0 Then
                            topRowId = CLng(fgMain.Rows(fgMain.TopRow).Node.GetNode(C1.Win.C1FlexGrid.NodeTypeEnum.Root).Row("ID"))
                        End If
                        If topRowId <> CLng(view.Value(StringLookup.Decode("ᒽᓘᓙᒻᓘᓠ"))) Then
                            'Store the top row ID
                            sb.AppendFormat(StringLookup.Decode("ᓎᓡᓎᓌᒉᓤᒙᓦᒗᓍᓋᓘᒗᓜᓙᒾᓙᓍᓊᓝᓎᒿᓒᓎᓠᒉᒩᒲᒭᒦᓤᒚᓦᒕᒩᒽᓘᓙᒻᓘᓠᒦᓤᒛᓦ") & Environment.NewLine, _
                                strViewsDatabase, ViewID, topRowId)
                        End If
                    End If
                    '
                    ' Save our changes to the user settings.
                    '
                    If sb.Length > 0 Then
                        ' The cursor is reset in Finally even when the batch or the process flow
                        ' throws. The exception then reaches the outer catch.
                        Try
                            Cursor = Cursors.WaitCursor
                            ' The whole batch runs as a single ExecuteNonQuery call, with
                            ' statements separated by new lines.
                            GetDataAction().ExecuteNonQuery(sb.ToString)

                            _zalleviaApplication.View(ViewID, True).ToString()
                            'Execute Process flow for Save Preference  
                            Dim lProcessFlowID As Long = _zalleviaApplication.GetEntityRecordIDFromRecordName(StringLookup.Decode("ᒹᓛᓘᓌᓎᓜᓜᒉᒯᓕᓘᓠᓜ"), StringLookup.Decode("ᒰᓎᓗᓎᓛᓊᓝᓎᒉᒿᓒᓎᓠᒉᒶᓎᓝᓊᓍᓊᓝᓊ"))
                            ' The process flow runs only when its record ID is positive and its
                            ' info can be loaded. The context passes ViewID as one of its two
                            ' properties.
                            If lProcessFlowID > 0 Then
                                Dim flowinfo As ProcessFlowInfo = DirectCast(InfoCache.ItemInfo(GetType(ProcessFlowInfo), lProcessFlowID, True, _zalleviaApplication), ProcessFlowInfo)
                                If Not (flowinfo Is Nothing) Then
                                    Dim oContext As New ZalleviaContext
                                    oContext.Properties.AddProperty(StringLookup.Decode("ᒿᓒᓎᓠᓜᒽᓘᒰᓎᓗᓎᓛᓊᓝᓎᒼᓎᓕᓎᓌᓝᓒᓘᓗᒽᓢᓙᓎ"), StringLookup.Decode("ᒿᓒᓎᓠᒲᒭ"))
                                    oContext.Properties.AddProperty(StringLookup.Decode("ᒿᓒᓎᓠᒲᒭᓜᒽᓘᒰᓎᓗᓎᓛᓊᓝᓎ"), ViewID)
                                    Dim result As String = ProcessFlowEngine.ExecuteProcessFlow(_zalleviaApplication, lProcessFlowID, oContext).ResultCode.ToString()
                                End If
                            End If

                        Finally
                            Cursor = Cursors.Default
                        End Try
                    End If
                End If
            End If

            ' Record the fact that we have updated our user setting for
            ' this instance, so that we don't do it more than once,
            ' and don't do it at all in the case of an error.

            If (Not (Me._layoutUnchanged) AndAlso Not (Me._autoResizeColumns)) Then
                ' When the layout changed and auto-resize is off, a user value keyed by a prefix,
                ' the SQL login and ViewID is stored, and _layoutUnchanged is set back to True.
                ' With auto-resize on, the same key gets a different value. When the layout is
                ' unchanged and auto-resize is off, nothing is stored.
                _zalleviaApplication.SetUserValue(-1, -1, _
                    StringLookup.Decode("ᒪᒾᒽᒸᒻᒮᒼᒲᓃᒮᒿᒲᒮᓀᓈ") & UserCredentials.SQLLogin.ToString & StringLookup.Decode("ᓈ") & CStr(Me.ViewID), StringLookup.Decode("ᒯᒪᒵᒼᒮ"))
                Me._layoutUnchanged = True
                Return
            Else
                If (Me._autoResizeColumns) Then
                    _zalleviaApplication.SetUserValue(-1, -1, _
                        StringLookup.Decode("ᒪᒾᒽᒸᒻᒮᒼᒲᓃᒮᒿᒲᒮᓀᓈ") & UserCredentials.SQLLogin.ToString & StringLookup.Decode("ᓈ") & CStr(Me.ViewID), StringLookup.Decode("ᒽᒻᒾᒮ"))
                End If
            End If

        Catch vex As ZalleviaApplicationInvalidViewException
            ' Swallow this exception.
        Catch ex As Exception
            ' Swallow this exception.
            ExceptionManager.Publish(ex)
        End Try
    End Sub
#End Region

#Region "Grid internals"
    ' Handle our DataReader
    Private Sub QueueDataReader(ByVal nState As Integer, ByVal datareader As IDataReader, ByVal strAdditionalErrorInfo As String)
        ' Stores the state, reader and error text in fields that OnDataReaderCallback reads. With
        ' a window handle, Invoke runs the callback on the UI thread and waits for it to finish.
        ' Without a handle, it only sets _callbackPending to True. Failures are published and
        ' swallowed.
        Try
            _callbackState = nState
            _dataReader = datareader
            _readerError = strAdditionalErrorInfo
            ' Are we a window?
            If Me.IsHandleCreated Then
                _callbackPending = False
                Me.Invoke(New System.Windows.Forms.MethodInvoker(AddressOf OnDataReaderCallback))
            Else
                _callbackPending = True
            End If
        Catch ex As Exception
            ' Swallow this exception.
            ExceptionManager.Publish(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A Nothing reader with an empty error returns at once, but the Finally block still stops the
    ''' timer, applies the layout, clears _asyncLoadStarted and restores the cursor. A Nothing
    ''' _readerError makes the Length check throw, and that exception is published the same way.
    ''' </summary>
    Protected Overridable Sub OnDataReaderCallback()
        Dim reader As IDataReader
        reader = _dataReader
        Dim strError As String = _readerError
        Try
            If reader Is Nothing AndAlso strError.Length = 0 Then
                Return
            End If
            ' On an error, the waiting timer and panel are stopped and hidden and the async flag
            ' is cleared. The error text is then shown as a message argument. After the Return,
            ' Finally still disposes the reader.
            If strError.Length > 0 Then
                If tmrWaiting.Enabled Then
                    tmrWaiting.Stop()
                End If
                If pnlWaiting.Visible Then
                    pnlWaiting.Visible = False
                End If
                _asyncLoadStarted = False
                ZalleviaMessageBox.CultureMsgBox(StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒸᓗᒭᓊᓝᓊᒻᓎᓊᓍᓎᓛᒬᓊᓕᓕᓋᓊᓌᓔᒗᒮᓛᓛᓘᓛᒲᓗᒼᓚᓕᒼᓝᓊᓝᓎᓖᓎᓗᓝ"), _
                    StringLookup.Decode("ᒪᓗᒉᓎᓛᓛᓘᓛᒉᓘᓌᓌᓞᓛᓛᓎᓍᒉᓠᓑᓒᓕᓎᒉᓎᓡᓎᓌᓞᓝᓒᓗᓐᒉᓝᓑᓎᒉᒼᒺᒵᒉᓜᓝᓊᓝᓎᓖᓎᓗᓝᒗᓤᓋᓛᓦᒮᓛᓛᓘᓛᒣᒉᓤᒙᓦ"), _
                    UserCredentials, MsgBoxStyle.OkOnly, StringLookup.Decode("ᒪᓙᓝᓒᓏᓢᒉᒮᒵᒿᒖ") & Caption, "", New String() {strError})
                Return
            End If
            ' ProcessReader runs only for loads started with no saved view (_viewId of zero or
            ' less). PopulateGrid runs only if the reader is still open after that step.
            If _viewId <= 0 Then
                ProcessReader(reader)
            End If
            If Not reader.IsClosed Then
                PopulateGrid(reader)
            End If
        Catch ex As Exception
            ' Swallow this exception.
            ExceptionManager.Publish(ex)
        Finally
            If tmrWaiting.Enabled Then
                tmrWaiting.Stop()
            End If
            ' The callback disposes the reader it was given. Clearing the local variable leaves
            ' the _dataReader field pointing at the disposed reader.
            If Not reader Is Nothing Then
                reader.Dispose()
                reader = Nothing
            End If
            ApplyViewLayout(False)
            _asyncLoadStarted = False
            If _growToFitPending Then
                FitSizeToGrid()
            End If
            Cursor = Cursors.Default
        End Try
    End Sub

    ' Setup our toolbar to match our settings
    Private Sub UpdateToolbarVisibility()
        ' The messaging tool is shown only when an entity field has one of two extended types
        ' (compared after trimming and upper-casing) and the query for EntityID returns rows.
        Dim blnHasMessagingField As Boolean = False
        Dim strDatabase As String
        Dim field As EntityFieldMetaData
        Dim dtResult As DataTable
        Dim strSQL As String
        Try
            For Each field In _zalleviaApplication.Entity(EntityName).EntityMetaData.Fields
                If Trim(UCase(field.ExtendedType)) = StringLookup.Decode("ᒮᒶᒪᒲᒵ") OrElse Trim(UCase(field.ExtendedType)) = StringLookup.Decode("ᒯᒪᓁ") Then
                    blnHasMessagingField = True
                    Exit For
                End If
            Next

            If blnHasMessagingField Then
                strDatabase = _zalleviaApplication.GetEntityBaseDatabase(StringLookup.Decode("ᒶᓎᓜᓜᓊᓐᓎᒉᒼᓘᓞᓛᓌᓎᓜ"))
                strSQL = StringLookup.Decode("ᒮᓁᒮᒬᒉ") & strDatabase & StringLookup.Decode("ᒗᒗᓜᓙᒰᓎᓝᒶᓎᓜᓜᓊᓐᓎᒼᓘᓞᓛᓌᓎᓜᒫᓢᒮᓗᓝᓒᓝᓢᒲᒭᒉᒩᒮᓗᓝᓒᓝᓢᒲᒭᒦ") & EntityID.ToString()
                ' The query appends EntityID to the SQL text and uses the UseCache setting. An
                ' empty or Nothing result hides the tool.
                dtResult = GetDataAction().GetDataTable(strSQL, IZalleviaDataAction.DSLCacheSetting.UseCache)
                If dtResult Is Nothing OrElse dtResult.Rows.Count = 0 Then
                    uToolbar.Tools(StringLookup.Decode("ᒶᓎᓜᓜᓊᓐᓒᓗᓐ")).SharedProps.Visible = False
                Else
                    uToolbar.Tools(StringLookup.Decode("ᒶᓎᓜᓜᓊᓐᓒᓗᓐ")).SharedProps.Visible = True
                End If
            Else
                uToolbar.Tools(StringLookup.Decode("ᒶᓎᓜᓜᓊᓐᓒᓗᓐ")).SharedProps.Visible = False
            End If
            ' These two loaders come after the tool check in the same Try. If anything earlier
            ' throws, they are skipped and the messaging tool is hidden.
            LoadEntityActionTools()
            LoadRecordTools()
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            uToolbar.Tools(StringLookup.Decode("ᒶᓎᓜᓜᓊᓐᓒᓗᓐ")).SharedProps.Visible = False
        End Try
    End Sub

    ''' <summary>
    ''' Always passes False as the second argument of LoadPage; ExecuteViewSQL calls this with page
    ''' 1.
    ''' </summary>
    Private Sub LoadData(ByVal nPage As Integer)
        LoadPage(nPage, False)
    End Sub
#End Region

End Class
