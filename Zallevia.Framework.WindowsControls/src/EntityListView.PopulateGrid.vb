Option Strict On
Option Explicit On

Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.BusinessLogic.EntityAttributes
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.Metadata
Imports Zallevia.Windows


Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.BusinessLogic.Definitions

Imports Zallevia.Framework.Utility
Imports RelationshipDefinition = Zallevia.Framework.BusinessLogic.Definitions.RelationshipDefinition
Imports System.Threading
Imports System.Web
Imports System.Drawing
Imports System.Reflection
Imports Zallevia.Framework.Security.Policy

Imports C1.Win.C1FlexGrid
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Microsoft.Office.Interop


Partial Public Class EntityListView
Inherits UserControl
Implements Zallevia.Framework.DigitalDashboard.IDashboardComponent, IZalleviaViewPlugIn, IZalleviaViewExecuteNonUI, IFormComponent

#Region " Component Designer generated code "

#End Region
Private Sub ResetViewExtension()

    ' clear the extension options on this entity
    _entityPlugIn.AssemblyName = ""
    _entityPlugIn.ClassName = ""
    _entityPlugIn.ObjectName = ""
    _entityPlugIn.ObjectTypeID = 0
    _viewExtension = Nothing
    ' The menu and its separator are hidden together, so no empty entry or stray separator
    ' remains.
    Me.mnuViewExtension.MenuItems.Clear()
    Me.mnuViewExtension.Visible = False
    Me.mnuViewExtensionSeparator.Visible = False

End Sub

' New rows are about to be bound: the waiting panel covers the whole control while they load.
Private Sub sbAdjustWaitingForNewData()
    pnlWaiting.Size = Me.Size
    If pnlWaiting.Visible Then pnlWaiting.BringToFront()
End Sub
''' <summary>
''' Bind data to the grid
''' </summary>
''' <param name="rsEntities"></param>
Private Sub PopulateGrid(ByRef rsEntities As IDataReader)
    ' All data rows are cleared first. With a Nothing reader the grid keeps only its header
    ' row, but grouping, row heights, layout, sort and messages still run.
    Dim rowCurrent As Row
    Dim rowIndex As Integer         ' running count of the rows added, also the index of the row within the grid
    Dim col As Column
    Dim rowCurrentResult As Row = Nothing
    Dim def As ELVColumn
    Dim objValue As Object
    Dim strExMsg As String = String.Empty
    Dim currencyType As CurrencyTypeData
    Dim fieldName As String
    Dim crID As CellRange
    Dim oCurrency As CurrencyTypeCache
    Dim currencyID As Object
    Dim iDefaultRowHeight As Integer


    oCurrency = CurrencyTypeCache.Instance(_zalleviaApplication)
    iDefaultRowHeight = _rowHeight
    Try

        sbAdjustWaitingForNewData()

        ' The setting is stored per SQL login and per view.
        Dim ExtendScreenWidth As String = _zalleviaApplication.GetUserValue(-1, -1, ELVConstants.ELVExtendScreenWidth & UserCredentials.SQLLogin.ToString & _
                                                                   ELVConstants.ELVDelimeter & ViewID, ELVConstants.ELVTrueString)

        ' Only the stored false string turns resizing off. A missing or any other value means
        ' ResizeColumns.
        If ExtendScreenWidth = ELVConstants.ELVFalseString Then
            _resizeMode = ELVResize.NoResize
        Else
            _resizeMode = ELVResize.ResizeColumns
        End If

        ' keep list of the record IDs loaded into the grid
        _recordKeys = New ArrayList()

        Dim currentRecordID As Long

        ' get the ID of the current entity record
        If Me.ViewID > 0 Then
            currentRecordID = CLng(Val(_zalleviaApplication.View(ViewID).Value(ELVConstants.StartWithRecordID)))
        End If

        If rsEntities IsNot Nothing Then
            ' Other code must set this flag to True before any row is read. The loop only
            ' yields with Sleep(0) and has no timeout, so this thread waits here until the
            ' flag is set.
            Do Until _gridPrepared = True
                Thread.Sleep(0)
            Loop
        End If

        SetStatusPanelText(ELVConstants.lMessage, Zallevia.Framework.BusinessLogic.CultureUtility.GetCultureLocal(ELVConstants.Binding, ELVConstants.ResultsFromResourceFile, UserCredentials).Trim())
        ' Paint items from the previous result are dropped on every load.
        _paintItems.Clear()

        ' if the progress control is visible, then
        ' update the message there to specify the control is in "Retrieving
        ' data" mode
        If pnlWaiting.Visible Then
            lblWaiting.Text = Zallevia.Framework.BusinessLogic.CultureUtility.GetCultureLocal(ELVConstants.RetrievingData, ELVConstants.ResultsFromResourceFile, UserCredentials)
        End If

        ' prepare for redraw

        With fgMain
            ' turn off redraws, since when we add each row, the grid
            ' will repaint by default, and if we have a lot of rows,
            ' things can get very inefficient and consume a LOT more
            ' memory that is necessary.
            .Redraw = False
            .ExtendLastCol = True
            .HighLight = HighLightEnum.Always
            .SelectionMode = SelectionModeEnum.ListBox
            ' clear out any existing content
            .Rows.RemoveRange(1, .Rows.Count - 1)
            fgMain.SubtotalPosition = SubtotalPositionEnum.AboveData

            ' if we were passed a recordset, then create columns and
            ' populate the grid with data, otherwise just leave
            ' the grid empty (without any columns, even)
            If Not rsEntities Is Nothing Then
                If _useSubTypes Then
                    GoTo SkipRecordID
                End If
                ' Only rows are cleared between loads, so the hidden column stays and is
                ' inserted once.
                If Not .Cols.Contains(ELVConstants.KeyELVRecordID) Then
                    ' insert RecordID column as a hidden column
                    If _viewInfo.GroupingEnabled AndAlso Not _viewInfo.IsCustomSQL Then
                        ' Position 2 is used when grouping applies to a non-custom query,
                        ' otherwise position 1. Column 0 stays in place in both cases.
                        col = .Cols.Insert(2)
                    Else
                        col = .Cols.Insert(1)
                    End If

                    col.Visible = False
                    col.Name = ELVConstants.KeyELVRecordID
                End If

SkipRecordID:
                ' keep running count of rows as we add them,
                ' so we don't have to use an expensive RowCount function
                While (Not _cancelRequested AndAlso (Not rsEntities.IsClosed AndAlso rsEntities.Read()))
                    rowIndex += 1
                    ' Add ELVRecordID to the collection for post processing.
                    _recordKeys.Add(rsEntities(ELVConstants.KeyELVRecordID))
                    ' add a row for this record
                    rowCurrent = .Rows.Add
                    _previewRowIndex = -1

                    rowCurrent.AllowMerging = False
                    rowCurrent.HeightDisplay = _rowHeight

                    Dim idx As Integer
                    For idx = 0 To rsEntities.FieldCount - 1
                        If String.Compare(rsEntities.GetName(idx), ELVConstants.KeyELVImage, True) <> 0 Then
                            objValue = rsEntities.GetValue(idx)
                            Select Case System.Type.GetTypeCode(objValue.GetType)
                                Case TypeCode.DBNull
                                    ' A null bit field leaves the cell untouched. Any other
                                    ' null is stored as an empty string, with no conversion to
                                    ' the column's data type.
                                    If Not rsEntities.GetDataTypeName(idx).ToUpper().Trim = ELVConstants.Bit Then
                                        fgMain.SetData(rowCurrent.Index, rsEntities.GetName(idx), String.Empty, False)
                                    End If

                                Case TypeCode.String
                                    rowCurrent(rsEntities.GetName(idx)) = objValue.ToString.Trim

                                Case TypeCode.DateTime
                                    ' A date equal to DateSerial(iConst1900, 1, 1) counts as
                                    ' no date, and the cell is left blank.
                                    If DirectCast(objValue, Date) = DateSerial(ELVConstants.iConst1900, 1, 1) Then
                                        Continue For
                                    End If
                                    rowCurrent(rsEntities.GetName(idx)) = objValue
                                Case Else
                                    If objValue.GetType() Is GetType(System.TimeSpan) Then
                                        Dim strFieldName As String = rsEntities.GetName(idx)
                                        If fgMain.Cols.Item(strFieldName).DataType Is GetType(System.TimeSpan) Then
                                            ' In a TimeSpan column the span is moved onto 1
                                            ' January of year 1, so 1:30:00 becomes 0001-01-01
                                            ' 01:30. Other columns get the raw TimeSpan.
                                            rowCurrent(strFieldName) = DateSerial(1, 1, 1).Add(CType(objValue, TimeSpan))
                                        Else
                                            rowCurrent(strFieldName) = objValue
                                        End If
                                    ElseIf System.Type.GetTypeCode(objValue.GetType) = TypeCode.Object AndAlso objValue.GetType.Name.Trim.ToUpper = ELVConstants.ELVRelIsByte Then

                                        Dim iRowHeight As Integer = ELVConstants.iConst0
                                        Dim strExceptionMsg As String = String.Empty

                                        ' The image is placed by rowIndex, not
                                        ' rowCurrent.Index. The two agree because the grid was
                                        ' cut back to row 0 before the loop, so the first
                                        ' record lands in row 1 when rowIndex is 1.
                                        fgMain.SetCellImage(rowIndex, fgMain.Cols(rsEntities.GetName(idx)).SafeIndex, byteArrayToImage(TryCast(objValue, Byte()), iRowHeight, strExceptionMsg))
                                        If Not String.IsNullOrEmpty(strExceptionMsg) Then
                                            ' If no image could be built, the returned message
                                            ' replaces the cell text, so the failure shows in
                                            ' the grid.
                                            fgMain.SetData(rowIndex, fgMain.Cols(rsEntities.GetName(idx)).SafeIndex, strExceptionMsg, False)
                                        End If
                                        'Assigning maximum height to the row, only when any of the image exceeds the current row height.
                                        If iRowHeight > iDefaultRowHeight Then
                                            ' Image rows grow to at most 270. iDefaultRowHeight
                                            ' keeps the tallest capped value over all records,
                                            ' and that height is later given to every row. For
                                            ' example, with _rowHeight 20 and images needing 120
                                            ' and 300, every data row becomes 270 high.
                                            If iRowHeight < 270 Then
                                                iDefaultRowHeight = iRowHeight
                                            Else
                                                iDefaultRowHeight = 270
                                            End If
                                        End If
                                    Else
                                        ' Now setting the Format for a cell when we have Currency column
                                        ' where the Format column is linked in the current View
                                        ' Instead going to View Cycle each time , going though cols.
                                        fieldName = rsEntities.GetName(idx)
                                        ' The value is stored before any currency lookup, so a
                                        ' failure in the Try below only leaves the cell with
                                        ' its default format.
                                        rowCurrent(fieldName) = objValue
                                        currencyID = Nothing
                                        Try

                                            'Check for linked CurrencyTypeID field in the Grid
                                            If Not fgMain.Cols(fieldName) Is Nothing AndAlso Not fgMain.Cols(fieldName).UserData Is Nothing Then
                                                def = CType(fgMain.Cols(fieldName).UserData, ELVColumn)
                                                ' The linked name must be both a grid column and a
                                                ' reader field. Its value is read from the current
                                                ' record, and only this one cell gets the currency
                                                ' format.
                                                If Not def Is Nothing AndAlso def.LinkedCurrencyTypeID <> String.Empty AndAlso (Not fgMain.Cols(def.LinkedCurrencyTypeID) Is Nothing) Then
                                                    crID = fgMain.GetCellRange(rowCurrent.Index, fgMain.Cols(fieldName).Index)
                                                    currencyID = rsEntities(def.LinkedCurrencyTypeID)

                                                    'Check for ID to be numeric
                                                    If Not currencyID Is Nothing AndAlso IsNumeric(currencyID) Then
                                                        ' Null or non-numeric currency IDs skip formatting.
                                                        ' Numeric ones go through CInt, so a fractional ID
                                                        ' is rounded.
                                                        currencyType = oCurrency.CurrencyType(CInt(currencyID))
                                                        If Not currencyType Is Nothing Then
                                                            crID.StyleNew.Format = currencyType.FormatString
                                                        End If
                                                    End If

                                                End If
                                            End If

                                        Catch ex As Exception
                                        End Try

                                    End If
                            End Select
                        End If
                    Next


                    If HasSubViews() Then
                        rowCurrent.IsNode = True
                        rowCurrent.Node.Level = 0

                        rowCurrent.AllowMerging = False
                    End If

                    ' if the current row is divisible by 50, then
                    ' call DoEvents to process next events (user update to the screen, 
                    ' etc.).  The number 50 is somewhat arbitrary, but in test runs seemed
                    ' to provide a good tradeoff between overall time spent processing the 
                    ' grid (less time was spent when we did fewer DoEvents calls, but user
                    ' experience of a locked up UI was poor), and the frequency of DoEvents
                    ' calls.
                    If rowIndex Mod 50 = 0 Then
                        ' update the screen
                        If pnlWaiting.Visible Then
                            System.Windows.Forms.Application.DoEvents()
                        End If
                    End If

                    ' StartWithRecordID is read again for every row. When several rows match,
                    ' the last match becomes the top row.
                    If _viewId > 0 AndAlso Not .Cols.Item(ELVConstants.KeyELVRecordID) Is Nothing AndAlso CLng(Val(rowCurrent(ELVConstants.KeyELVRecordID))) = CLng(Val(_zalleviaApplication.View(ViewID).Value(ELVConstants.StartWithRecordID))) Then
                        rowCurrentResult = rowCurrent
                    End If
                End While

                ' With no match the view scrolls to the first data row. An empty result leaves
                ' TopRow as it was.
                If Not rowCurrentResult Is Nothing Then
                    .TopRow = rowCurrentResult.Index
                Else
                    If .Rows.Count > .Rows.Fixed Then
                        .TopRow = .Rows.Fixed
                    End If
                End If

                'Referring to the settings in ELV Window to resize the Columnwidth or Rowheight to adjust the content accordingly.
                If _resizeMode = ELVResize.ResizeColumns OrElse _resizeMode = ELVResize.ResizeBoth Then
                    fgMain.AllowMerging = AllowMergingEnum.FixedOnly
                    'Ignoring the Checkbox column (first column) for Autosize.
                    .AutoSizeCols(1, .Cols.Count - 1, 4)
                End If
                If _resizeMode = ELVResize.ResizeRows OrElse _resizeMode = ELVResize.ResizeBoth Then
                    .AutoSizeRows()
                End If

                ' set flag to true to indicate redraws should occur
                .Redraw = True

                ' we're finished with the data
                If Not rsEntities.IsClosed Then
                    ' Closing, disposing and clearing the ByRef parameter also clears the
                    ' caller's variable, so the reader cannot be used again after this call.
                    rsEntities.Close()
                End If
                rsEntities.Dispose()
                rsEntities = Nothing
                If Not _asyncRetrieveData Is Nothing Then
                    _asyncRetrieveData = Nothing
                End If


                ' The total is worked out on the first page only and kept for later pages. A
                ' full first page means more rows may exist, so a count query runs, bypassing
                ' the cache; a short page is itself the total. For example, with a page size
                ' of 500, reading 500 rows runs the query, while reading 320 sets the total to
                ' 320.
                If _currentPage = 1 Then
                    If _pagingEnabled AndAlso rowIndex >= _pageRowCount Then
                        Me._countQuery = ELVConstants.CountQueryPrefix & _selectSql & ELVConstants.ELVEmptyStr & _fromSql & ELVConstants.ELVEmptyStr & _whereSql & ELVConstants.CountQuerySuffix

                        objValue = GetDataAction().ExecuteScalar(ApplyReadUncommitted(_countQuery), IZalleviaDataAction.DSLCacheSetting.BypassCache)
                        ' A Nothing result counts as zero records.
                        If objValue Is Nothing Then
                            _totalRecordCount = 0
                        Else
                            _totalRecordCount = CInt(objValue)
                        End If
                    Else
                        _totalRecordCount = rowIndex
                    End If
                    ' Assigning the caption to itself runs its setter again now that the total
                    ' is known.
                    Me.Caption = Me.Caption
                End If

                ' if the total number of records reaches the page size,
                ' then display the paging panels
                If _pagingEnabled AndAlso _totalRecordCount >= _pageRowCount Then
                    _statusBarVisible = True
                    Me.sBar.Visible = True
                    SetStatusPanelText(ELVConstants.lCurrentPage, CStr(_currentPage))
                    With sBar.Panels
                        .Item(ELVConstants.lFirstPage).Visible = True
                        .Item(ELVConstants.lPreviousPage).Visible = True
                        .Item(ELVConstants.lNextPage).Visible = True
                        .Item(ELVConstants.lLastPage).Visible = True
                        .Item(ELVConstants.lCurrentPage).Visible = True
                        .Item(ELVConstants.lTotalPages).Visible = True
                    End With

                    SetStatusPanelText(ELVConstants.lTotalPages, String.Format(CultureUtility.GetCultureLocal(ELVConstants.maxRecordsLoaded_FMT, ELVConstants.ResultsFromResourceFile, UserCredentials), CStr(TotalPages)).Trim)
                    UpdateRecordCountLabel()
                ElseIf _currentPage = 1 Then
                    With Me.sBar.Panels
                        .Item(ELVConstants.lFirstPage).Visible = False
                        .Item(ELVConstants.lPreviousPage).Visible = False
                        .Item(ELVConstants.lNextPage).Visible = False
                        .Item(ELVConstants.lLastPage).Visible = False
                        .Item(ELVConstants.lCurrentPage).Visible = False
                        .Item(ELVConstants.lTotalPages).Visible = False
                    End With
                    UpdateRecordCountLabel()
                End If

            End If


        End With

        ApplyGrouping()
        ' This runs after ApplyGrouping. The header row and node rows deeper than level 0 keep
        ' their height.
        If iDefaultRowHeight > _rowHeight Then
            For Each itmRow As Row In fgMain.Rows
                If itmRow.Index > 0 Then
                    If Not itmRow.IsNode OrElse (itmRow.IsNode AndAlso itmRow.Node.Level = 0) Then
                        itmRow.HeightDisplay = iDefaultRowHeight
                    End If
                End If

            Next
        End If


        'Calling the Word Wrap Code
        If fgMain.Styles.Fixed.WordWrap = True Then
            ' Only row 0, the header, is sized for wrapped text, and only when the fixed style
            ' wraps.
            AutoSizeRowHeight(0)
        End If


    Catch ex As Exception
        ExceptionManager.Publish(ex)
        strExMsg = ex.Message
        If rsEntities IsNot Nothing Then
            rsEntities.Close()
            rsEntities.Dispose()
        End If
    Finally
        ' Finally runs after success, cancel and error alike, so the timer always stops and
        ' layout and sort are always applied.
        tmrWaiting.Stop()
        ApplyViewLayout(False)
        ' _isApplyingSort is held True for the length of ApplySortOrder and the sort.
        _isApplyingSort = True
        ApplySortOrder()
        If _sortColumn >= 0 Then
            ' if we've set a sort column, then do the sort
            fgMain.Sort(_sortFlags, _sortColumn)
        End If
        _isApplyingSort = False

        ' if the operation was canceled by the user via the Cancel button,
        ' then notify the user that it was cancelled.
        If _cancelRequested AndAlso _informUserOnCancel Then
            ' At most one box is shown. Cancel takes precedence over an error, and an error
            ' over the query-limit message.
            ZalleviaMessageBox.ShowMsgBox(ELVConstants.ELVOperationCancelledMessage, MsgBoxStyle.Information, ELVConstants.ELVOperationCancelledCaption)
        ElseIf strExMsg.Length > ELVConstants.iConst0 Then
            ' if not cancelled, then if there was an error then
            ' let the user know about it.
            ZalleviaMessageBox.ShowMsgBox(ELVConstants.ELVExceptionOccurredMessage(strExMsg), MsgBoxStyle.Information, ELVConstants.ELVExceptionOccurredCaption)
        ElseIf _recordsetLimitEnabled AndAlso _recordsetQueryLimit > ELVConstants.iConst0 AndAlso rowIndex = _recordsetQueryLimit Then
            ' The limit message shows only when the limit is enabled, _recordsetQueryLimit is positive
            ' and exactly _recordsetQueryLimit rows were read.
            ZalleviaMessageBox.ShowMsgBox(ELVConstants.GetELVRecordsetQueryLimitMessage(_recordsetQueryLimit), MsgBoxStyle.Information, ELVConstants.ELVRecordsetQueryLimitCaption & ELVConstants.ELVEmptyStrSeparated & Me.Caption)
        End If
    End Try
End Sub
''' <summary>
''' Zero records hides the panel. Otherwise the text is the count, a singular or plural word,
''' and the selected-row count in brackets when rows are selected. For example, 25 records with
''' 3 selected ends in "(3)".
''' </summary>
Protected Overridable Sub UpdateRecordCountLabel()
    Dim strRecords As String
    If Me.RecordCount = ELVConstants.iConst0 Then
        Me.sBar.Panels(ELVConstants.lRowCount).Visible = False
        Exit Sub
    ElseIf Me.RecordCount = ELVConstants.iConst1 Then
        strRecords = Zallevia.Framework.BusinessLogic.CultureUtility.GetCultureLocal(ELVConstants.Record, ELVConstants.lRowCount, UserCredentials)
    Else
        strRecords = Zallevia.Framework.BusinessLogic.CultureUtility.GetCultureLocal(ELVConstants.Records, ELVConstants.lRowCount, UserCredentials)
    End If

    Dim text As String = Me.RecordCount.ToString & ELVConstants.ELVEmptyStrSeparated & strRecords
    ' if 1 or more rows are selected
    If Me.fgMain.Rows.Selected.Count > 0 Then
        text += ELVConstants.ELVEmptyStr & _
            "(" & Me.fgMain.Rows.Selected.Count.ToString() & _
            ")"
    End If

    SetStatusPanelText(ELVConstants.lRowCount, text)
    Me.sBar.Panels(ELVConstants.lRowCount).Visible = True
End Sub

''' <summary>Method used to wordwrap the content in a cell in the vertical direction (rows).</summary>
''' <param name="iRowIndex">Represents the index of the row</param>
''' <remarks>This is applicable only if Header fonts are allowed to be wordwrapped</remarks>
''' <returns>Returns an integer that represents the height of content</returns>
Private Function AutoSizeRowHeight(ByVal iRowIndex As Integer) As Integer

    Dim iRowHeight As Integer

    Dim iLineCount As Integer
    Dim overflowRatio As Double
    Dim maxOverflowRatio As Double = ELVConstants.iConst0  'If uninitialized, warning is display as "possible use  of unassigned variable"
    Dim g As Graphics
    Dim stringWidth As Single   ' width of string being measured

    Dim iColumnWidth As Integer
    Dim sizeText As SizeF = New SizeF
    Dim cellFont As Font
    g = Me.CreateGraphics

    ' Column 0 is skipped. The font is the row style's, else the grid's, so cell styles play
    ' no part in the measurement.
    For colCt As Integer = ELVConstants.iConst1 To fgMain.Cols.Count - 1
        If Not fgMain.Rows(iRowIndex)(colCt) Is Nothing AndAlso fgMain.Cols(colCt).Visible Then

            If Not fgMain.Rows(iRowIndex).Style Is Nothing Then
                cellFont = fgMain.Rows(iRowIndex).Style.Font
            Else
                cellFont = fgMain.Font
            End If
            sizeText = g.MeasureString(fgMain.Rows(iRowIndex)(colCt).ToString.Trim, cellFont)

            stringWidth = sizeText.Width

            iColumnWidth = fgMain.Cols(colCt).Width

            ' The cell with the largest overflow ratio decides the line count. For example,
            ' text 240 wide in a column 104 wide with padding 4 gives 2.4. Only that cell is
            ' passed to CountWrappedLines.
            overflowRatio = stringWidth / (iColumnWidth - _cellPadding)
            If overflowRatio > maxOverflowRatio Then
                maxOverflowRatio = overflowRatio
                iLineCount = CountWrappedLines(colCt, iRowIndex, cellFont, g)
                ' The height is the wrapped line count times the text height, rounded up, plus
                ' iConst2 per line.
                iRowHeight = CInt(Math.Ceiling(CType(iLineCount * sizeText.Height, Double)) + (ELVConstants.iConst2 * iLineCount))
            End If

        End If
    Next

    ' A wrap taller than _rowHeight sets the height. Otherwise a row taller than _rowHeight is
    ' reset to it, and a shorter row keeps its height.
    If iRowHeight > _rowHeight Then
        fgMain.Rows(iRowIndex).Height = iRowHeight
    Else
        If fgMain.Rows(iRowIndex).Height > _rowHeight Then
            fgMain.Rows(iRowIndex).Height = _rowHeight
        End If
    End If

    g.Dispose()

    Return iRowHeight
End Function

''' <summary>The method checks whether the string in one cell of the grid can fit in the width of the column.</summary>
''' <param name="iColCtr">Represents the index of the column</param>
''' <param name="iRowIdx">Represents the index of the row</param>
''' <returns>Returns an integer which represents the number of lines of the same string that can fit in the width of the column</returns>
Private Function CountWrappedLines(ByVal iColCtr As Integer, ByVal iRowIdx As Integer, ByVal cellFont As Font, ByRef grCurrent As Graphics, Optional ByVal strContent As String = "") As Integer

    Dim inumberOfLines As Integer = ELVConstants.iConst0
    Dim stringWidth As Single   ' width of string being measured
    Dim iColumnWidth As Integer
    Dim sizeText As SizeF = New SizeF
    Dim strContentLines() As String
    Dim iLength As Integer
    Dim strLine As String
    Dim strRemainingContent As String

    If String.IsNullOrEmpty(strContent) Then
        strContent = fgMain.Rows(iRowIdx)(iColCtr).ToString.Trim
    End If


    sizeText = grCurrent.MeasureString(strContent.Trim, cellFont)

    stringWidth = sizeText.Width

    iColumnWidth = fgMain.Cols(iColCtr).Width

    ' The text fits on one line when the column is wider than the text plus padding.
    If (iColumnWidth > (stringWidth + _cellPadding)) Then
        inumberOfLines = ELVConstants.iConst1
    Else
        If strContent.Contains(ELVConstants.ELVEmptyStr) Then

            ' Words are added greedily until the line overflows. The word that overflowed
            ' starts the next line, which is counted by recursing on the rest. For example, if
            ' "alpha beta" fits but "alpha beta gamma" does not, this counts one line and
            ' recurses on "gamma" and the words after it.
            strContentLines = strContent.Trim.Split(New [Char]() {" "c})

            iLength = ELVConstants.iConst0

            strLine = strContentLines(iLength)

            sizeText = grCurrent.MeasureString(strLine, cellFont)
            stringWidth = sizeText.Width

            While (iLength < strContentLines.Length - ELVConstants.iConst1) AndAlso (iColumnWidth >= (stringWidth + _cellPadding))

                iLength = iLength + ELVConstants.iConst1
                strLine = strLine & ELVConstants.ELVEmptyStr & strContentLines(iLength)

                sizeText = grCurrent.MeasureString(strLine.Trim, cellFont)
                stringWidth = sizeText.Width

            End While

            ' An iLength of 0 means the first word alone is too wide. That word is wrapped by
            ' character in a recursive call, and counting resumes at the second word.
            If iLength = ELVConstants.iConst0 Then

                inumberOfLines = CountWrappedLines(iColCtr, iRowIdx, cellFont, grCurrent, strContentLines(ELVConstants.iConst0))
                iLength = ELVConstants.iConst1

            Else
                inumberOfLines = ELVConstants.iConst1
            End If

            strRemainingContent = String.Empty

            For K As Integer = iLength To strContentLines.Length - ELVConstants.iConst1
                strRemainingContent = strRemainingContent & ELVConstants.ELVEmptyStr & strContentLines(K)
            Next

            If Not String.IsNullOrEmpty(strRemainingContent) Then
                inumberOfLines = inumberOfLines + CountWrappedLines(iColCtr, iRowIdx, cellFont, grCurrent, strRemainingContent)
            End If

        Else
            'Doing the character wrap for a string which has only one line, but is still greater than the default width.
            Dim characterCt As Integer = 0
            ' characterCt ends at the first prefix length that no longer fits, and the rest,
            ' starting with that character, is counted recursively. For example, if 8
            ' characters fit and the ninth overflows, the first line holds 8 characters and
            ' the next starts at the ninth.
            Do
                characterCt = characterCt + 1
                sizeText = grCurrent.MeasureString(strContent.Trim.Substring(0, characterCt).Trim, cellFont)
                stringWidth = sizeText.Width

            Loop While (iColumnWidth > (stringWidth + _cellPadding))

            If (characterCt + 1) >= strContent.Length Then
                inumberOfLines = ELVConstants.iConst1
            Else
                inumberOfLines = ELVConstants.iConst1 + CountWrappedLines(iColCtr, iRowIdx, cellFont, grCurrent, strContent.Trim.Substring(Math.Max(characterCt - ELVConstants.iConst1, ELVConstants.iConst1)))
            End If

        End If

    End If

    Return inumberOfLines
End Function

''' <summary>
''' Sets the text content of the designated status panel
''' </summary>
''' <param name="PanelKey">The name of the panel to update</param>
''' <param name="Text">String value to update status prompt with</param>
''' <remarks></remarks>
Private Sub SetStatusPanelText(ByVal PanelKey As String, ByVal text As String)
    ' An unknown key is ignored. Any exception is published but not rethrown, so a status
    ' update never interrupts the caller.
    Try
        If Me.sBar.Panels.IndexOf(PanelKey) >= 0 Then
            Me.sBar.Panels(PanelKey).Text = text
        End If
    Catch ex As Exception
        ExceptionManager.Publish(ex)
    End Try
End Sub

End Class
