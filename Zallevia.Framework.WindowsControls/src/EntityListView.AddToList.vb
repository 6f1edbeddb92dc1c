' Handles the grid's add-to-list menu command. It asks whether to add every record of the view or
' only the selected rows, and lets the user pick one or more lists through SelMultLists. It then
' builds one SQL batch in a StringBuilder and runs it with a single ExecuteNonQuery call. In the
' whole-view path the batch itself repeats over the rows of the view's SQL on the server; in the
' selected-rows path the client writes one procedure call per list and row. Both paths end with
' one update call per list, and auto refresh stays off for the whole run.
Option Strict On
Option Explicit On

Imports System.Text

Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.ExceptionManagement

Partial Public Class EntityListView
Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Adds Selected records to a list
    ''' </summary>
    Private Sub AddSelectedToList(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAddToList.Click
        Dim sPrompt As String, sEntityDisplayName As String
        Dim msgResponse As MsgBoxResult
        Dim i As Integer, u As Integer
        Dim sel As SelMultLists
        Dim bUseSequence As Boolean
        Dim bGridHasNameField As Boolean
        Dim bUseSharedSequence As Boolean
        Dim oDataAction As Zallevia.Framework.DataServices.DataAction
        Dim lID As Long
        Dim iTimeout As Integer
        Dim sSQL As StringBuilder
        Dim strNameField As String
        Dim strAddToListProc As String
        Dim strListID As String
        Dim strListUpdateProc As String
        Dim strRecordName As String
        Dim strListsDatabase As String
        Dim strRecordNameSQL As String
        Dim strTimeoutSetting As String
        Dim strSourceSQL As String
        Dim nTokenPos As Integer
        ' Maps each selected list ID to that list's record count. Every value starts at 0 and
        ' changes only when bUseSequence causes the counts to be read, so a value of 0 later picks
        ' the shared sequence over a per-list one.
        Dim dictListCounts As Dictionary(Of Integer, Integer)
        Dim strCountSQL As String
        Dim dtCounts As DataTable
        Dim drCount As DataRow
        Dim kvp As KeyValuePair(Of Integer, Integer)
        Dim kvpRecord As KeyValuePair(Of Integer, Integer)
        Try
            ' Paired with OnEnableAutoRefresh in Finally. Finally runs even on the Exit Sub paths
            ' below, so auto refresh is restored after every early return and every exception.
            OnDisableAutoRefresh(EventArgs.Empty)
            sPrompt = ""
            sPrompt = CultureUtility.GetCultureLocal(StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᓖᓗᓞᒪᓍᓍᒽᓘᒵᓒᓜᓝᓈᒬᓕᓒᓌᓔᒗᒪᓍᓍᒻᓎᓌᓘᓛᓍᓜᒲᓗᒽᓑᓎᒿᓒᓎᓠᒽᓘᒵᓒᓜᓝ"), _
                                                       StringLookup.Decode("ᒪᓍᓍᒉᓊᓕᓕᒉᓘᓏᒉᓝᓑᓎᒉᓛᓎᓌᓘᓛᓍᓜᒉᓒᓗᒉᓝᓑᓎᒉᓟᓒᓎᓠᒉᓝᓘᒉᓝᓑᓒᓜᒉᓕᓒᓜᓝᒨᓤᓋᓛᓦᓤᓋᓛᓦᒬᓕᓒᓌᓔᒉᓂᓎᓜᒉᓝᓘᒉᓊᓍᓍᒉᓊᓕᓕᒉᓛᓎᓌᓘᓛᓍᓜᒉᓒᓗᒉᓝᓑᓎᒉᓟᓒᓎᓠᒉᓝᓘᒉᓝᓑᓎᒉᓕᓒᓜᓝᒗᓤᓋᓛᓦᒬᓕᓒᓌᓔᒉᒷᓘᒉᓝᓘᒉᓊᓍᓍᒉᓘᓗᓕᓢᒉᓝᓑᓎᒉᓜᓎᓕᓎᓌᓝᓎᓍᒉᓛᓘᓠᓜᒉᓝᓘᒉᓝᓑᓎᒉᓕᓒᓜᓝᒗᓤᓋᓛᓦᒬᓕᓒᓌᓔᒉᒬᓊᓗᓌᓎᓕᒉᓝᓘᒉᓗᓘᓝᒉᓊᓍᓍᒉᓊᓗᓢᒉᓛᓎᓌᓘᓛᓍᓜᒉᓝᓘᒉᓝᓑᓎᒉᓕᓒᓜᓝᒗ"), _userCredentials)
            ' The entity's display name is only substituted into message titles.
            sEntityDisplayName = _zalleviaApplication.Entity(EntityName).DisplayNameWCulture

            ' Without this grid column no record ID can be read from a row, so the command stops
            ' here with an information message. strTextMsg passes the menu item's text as the
            ' message's only substitution value.
            If Not fgMain.Cols.Contains(StringLookup.Decode("ᒲᒭ")) Then
                Dim strTextMsg() As String
                ReDim strTextMsg(0)
                strTextMsg(0) = Me.mnuAddToList.Text
                ZalleviaMessageBox.CultureMsgBox(StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᓖᓗᓞᒪᓍᓍᒽᓘᒵᓒᓜᓝᓈᒬᓕᓒᓌᓔᒗᒪᓍᓍᒽᓘᒵᓒᓜᓝ"), _
                                               StringLookup.Decode("ᓤᒙᓦᒉᓛᓎᓚᓞᓒᓛᓎᓜᒉᓊᓗᒉᒲᒭᒉᓌᓘᓕᓞᓖᓗᒉᓊᓗᓍᒉᓝᓑᓎᒉᓌᓞᓛᓛᓎᓗᓝᒉᓟᓒᓎᓠᒉᓍᓘᓎᓜᒉᓗᓘᓝᒉᓑᓊᓟᓎᒉᓊᓗᒉᒲᒭᒉᓌᓘᓕᓞᓖᓗᒗ"), _
                                               UserCredentials, MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, _
                                               String.Format(CultureUtility.GetCultureLocal(StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᓖᓗᓞᒪᓍᓍᒽᓘᒵᓒᓜᓝᓈᒬᓕᓒᓌᓔᒗᒪᓍᓍᒽᓘᒵᓒᓜᓝᒽᓒᓝᓕᓎ"), StringLookup.Decode("ᒪᓍᓍᒉᓤᒙᓦᒉᓝᓘᒉᒵᓒᓜᓝ"), _userCredentials), sEntityDisplayName), _
                                               "", strTextMsg)
                Exit Sub
            End If
            ' With nothing selected the user is not asked, and Yes is forced. The whole-view
            ' source is then used, so an empty selection adds everything the view's SQL returns.
            If fgMain.Rows.Selected.Count = 0 Then
                msgResponse = MsgBoxResult.Yes
            Else
                msgResponse = ZalleviaMessageBox.ShowMsgBox(_userCredentials, sPrompt, MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Question, _
                                                          String.Format(CultureUtility.GetCultureLocal(StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᓖᓗᓞᒪᓍᓍᒽᓘᒵᓒᓜᓝᓈᒬᓕᓒᓌᓔᒗᒪᓍᓍᒽᓘᒵᓒᓜᓝᒽᓒᓝᓕᓎ"), StringLookup.Decode("ᒪᓍᓍᒉᓤᒙᓦᒉᓝᓘᒉᒵᓒᓜᓝ"), _userCredentials), sEntityDisplayName))
            End If
            ' Only Yes or No continue. Any other answer leaves the method with nothing sent, apart
            ' from the Finally block.
            If ((msgResponse = MsgBoxResult.Yes) OrElse (msgResponse = MsgBoxResult.No)) Then
                sel = New SelMultLists(_zalleviaApplication.UserCredentials)
                ' If the list picker returns False, nothing else in the method runs.
                If sel.SelectMultipleLists(EntityName, Nothing, "", -1, -1, True, True, True) Then
                    System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                    strNameField = _zalleviaApplication.Entity(EntityName).NameField
                    bGridHasNameField = fgMain.Cols.Contains(strNameField)

                    strAddToListProc = _zalleviaApplication.Entity(EntityName).spAddToList
                    ' Trim makes a blank or whitespace-only procedure name on the entity fall back
                    ' to the fixed default.
                    If Trim(strAddToListProc) = String.Empty Then strAddToListProc = StringLookup.Decode("ᓜᓙᒬᓛᓎᓊᓝᓎᒵᓒᓜᓝᒭᓎᓝᓊᓒᓕᓀᓒᓝᓑᒼᓎᓚᓞᓎᓗᓌᓎᒹᓊᓛᓊᓖᓎᓝᓎᓛ")
                    strListsDatabase = _zalleviaApplication.GetEntityBaseDatabase(StringLookup.Decode("ᒵᓒᓜᓝᓜ"))
                    strListUpdateProc = StringLookup.Decode("ᓜᓙᒾᓙᓍᓊᓝᓎᒵᓒᓜᓝᒭᓎᓝᓊᓒᓕᒯᓘᓛᒵᓒᓜᓝᒬᓘᓞᓗᓝ")
                    ' bUseSequence decides whether the batch keeps a running sequence for each
                    ' list. Every sequence statement below is emitted only when it is true.
                    bUseSequence = EntityRecordExists(strListsDatabase, strAddToListProc, StringLookup.Decode("ᒩᒼᓎᓚᓞᓎᓗᓌᓎ"))

                    sSQL = New StringBuilder
                    bUseSharedSequence = False

                    ' Yes builds a batch whose rows come from the view's SQL when the batch runs.
                    ' No, in the Else branch, enumerates the selected grid rows here and writes
                    ' their IDs and names into the text.
                    If msgResponse = MsgBoxResult.Yes Then
                        ' If the picker returned no lists, sSQL stays empty, and the length check
                        ' before execution skips the database call entirely.
                        If sel.SelectedList.Count > 0 Then
                            strSourceSQL = _viewSql
                            ' The source is rewritten only when it has the first token and lacks
                            ' the second. nTokenPos + 6 assumes the located token is six characters
                            ' long. Substring(0, nTokenPos - 1) drops that token and also the one
                            ' character before it. If the token is at index 0, the prefix becomes
                            ' empty.
                            If (_viewSql.IndexOf(StringLookup.Decode("ᒸᒻᒭᒮᒻᒉᒫᓂ")) >= 0) AndAlso (_viewSql.IndexOf(StringLookup.Decode("ᒼᒮᒵᒮᒬᒽᒉᒽᒸᒹ")) < 0) Then
                                nTokenPos = _viewSql.IndexOf(StringLookup.Decode("ᒼᒮᒵᒮᒬᒽ"))
                                If nTokenPos > 0 Then
                                    strSourceSQL = _viewSql.Substring(0, nTokenPos - 1)
                                Else
                                    strSourceSQL = ""
                                End If
                                strSourceSQL &= StringLookup.Decode("ᒼᒮᒵᒮᒬᒽᒉᒽᒸᒹᒉᒚᒙᒙᒉᒹᒮᒻᒬᒮᒷᒽ") & _viewSql.Substring(nTokenPos + 6)
                            End If
                            ' Wraps the source SQL in an outer query that yields an ID and a name
                            ' per row. If the grid already has the name column, the name is taken
                            ' straight from the source. Otherwise strRecordNameSQL takes the name
                            ' from the entity's base database and base view.
                            If bGridHasNameField Then
                                strSourceSQL = StringLookup.Decode("ᒼᒮᒵᒮᒬᒽᒉᒲᒭᒕ") & strNameField & StringLookup.Decode("ᒉᒷᓊᓖᓎᒉᒯᒻᒸᒶᒉᒑ") & _
                                                       strSourceSQL & StringLookup.Decode("ᒒᒉᓟᓠᒪᓍᓍᒽᓘᒵᓒᓜᓝᒼᓘᓞᓛᓌᓎ")
                            Else
                                strRecordNameSQL = StringLookup.Decode("ᒑᒼᒮᒵᒮᒬᒽᒉᒻᓎᓌᓘᓛᓍᒷᓊᓖᓎᒼᓞᓋᒺᓞᓎᓛᓢᒗ") & strNameField & StringLookup.Decode("ᒉᒯᒻᒸᒶᒉ") & _
                                                    _zalleviaApplication.GetEntityBaseDatabase(_entityName) & StringLookup.Decode("ᒗᒗ") & _zalleviaApplication.GetEntityBaseView(_entityName) & _
                                                    StringLookup.Decode("ᒉᒻᓎᓌᓘᓛᓍᒷᓊᓖᓎᒼᓞᓋᒺᓞᓎᓛᓢᒉᓀᒱᒮᒻᒮᒉᒻᓎᓌᓘᓛᓍᒷᓊᓖᓎᒼᓞᓋᒺᓞᓎᓛᓢᒗᒲᒭᒉᒦᒉᓟᓠᒪᓍᓍᒽᓘᒵᓒᓜᓝᒼᓘᓞᓛᓌᓎᒗᒲᒭᒒᒉᒷᓊᓖᓎ")
                                strSourceSQL = StringLookup.Decode("ᒼᒮᒵᒮᒬᒽᒉᒲᒭᒕ") & strRecordNameSQL & StringLookup.Decode("ᒉᒷᓊᓖᓎᒉᒯᒻᒸᒶᒉᒑ") & _
                                                       strSourceSQL & StringLookup.Decode("ᒒᒉᓟᓠᒪᓍᓍᒽᓘᒵᓒᓜᓝᒼᓘᓞᓛᓌᓎ")
                            End If

                            ' Opening fragments of the whole-view batch, including one that
                            ' assigns the numeric EntityID into the text.
                            sSQL.AppendLine(StringLookup.Decode("ᒼᒮᒽᒉᒷᒸᒬᒸᒾᒷᒽᒉᒸᒷ"))
                            sSQL.AppendLine(StringLookup.Decode("ᒭᒮᒬᒵᒪᒻᒮᒉᒩᒮᓗᓝᓒᓝᓢᒲᒭᒉᓒᓗᓝᒕᒩᒻᓎᓌᓘᓛᓍᒲᒭᒉᓋᓒᓐᓒᓗᓝᒕᒩᒻᓎᓌᓘᓛᓍᒲᒭᒼᓝᓛᒉᓟᓊᓛᓌᓑᓊᓛᒑᒞᒙᒒᒕᒩᒻᓎᓌᓘᓛᓍᒷᓊᓖᓎᒉᓗᓟᓊᓛᓌᓑᓊᓛᒑᒚᒛᒡᒒ"))
                            sSQL.AppendLine(StringLookup.Decode("ᒼᒮᒽᒉᒩᒮᓗᓝᓒᓝᓢᒲᒭᒦ") & CStr(EntityID))

                            'To generate comma separated list of ListIDs
                            dictListCounts = New Dictionary(Of Integer, Integer)(sel.SelectedList.Count)
                            ' Builds a single count query for all selected lists at once. For
                            ' lists 5 and 9 the IDs are appended as 5, then the separator
                            ' fragment, then 9. n IDs therefore get n minus 1 separators before
                            ' the closing fragment.
                            strCountSQL = StringLookup.Decode("ᒼᒮᒵᒮᒬᒽᒉᒲᒭᒕᒉᒻᓎᓌᓘᓛᓍᒬᓘᓞᓗᓝᒉᒯᒻᒸᒶᒉ") & strListsDatabase & StringLookup.Decode("ᒗᒗᓟᓠᒵᓒᓜᓝᓜᒉᓀᒱᒮᒻᒮᒉᒲᒭᒉᒲᒷᒉᒑ")
                            For u = 0 To sel.SelectedList.Count - 1
                                strCountSQL &= sel.SelectedList(u).ToString()
                                If u < sel.SelectedList.Count - 1 Then
                                    strCountSQL &= StringLookup.Decode("ᒕ")
                                End If
                                ' Dictionary.Add throws on a repeated key, so a list ID that
                                ' appears twice in SelectedList ends up in the outer Catch before
                                ' anything has been sent.
                                dictListCounts.Add(CInt(sel.SelectedList(u)), 0)
                            Next
                            strCountSQL &= StringLookup.Decode("ᒒ")

                            If bUseSequence Then
                                ' The cache is bypassed so the counts show the lists' current
                                ' contents rather than an earlier result.
                                dtCounts = GetDataAction().GetDataTable(strCountSQL, Zallevia.Framework.DataServices.IZalleviaDataAction.DSLCacheSetting.BypassCache)

                                For Each drCount In dtCounts.Rows
                                    ' A count that IsNumeric rejects, and a list missing from the
                                    ' result, both leave the dictionary value at 0. That list is
                                    ' then handled as empty.
                                    If IsNumeric(drCount(StringLookup.Decode("ᒻᓎᓌᓘᓛᓍᒬᓘᓞᓗᓝ"))) Then
                                        dictListCounts(CInt(drCount(StringLookup.Decode("ᒲᒭ")))) = CInt(drCount(StringLookup.Decode("ᒻᓎᓌᓘᓛᓍᒬᓘᓞᓗᓝ")))
                                    End If
                                Next
                                ' Lists with records get their own declared and initialized
                                ' sequence statements named after the list ID. Any list with a
                                ' count of 0 only sets bUseSharedSequence, and all such lists then
                                ' share the one set of statements declared just after this loop.
                                For Each kvp In dictListCounts
                                    If kvp.Value = 0 Then
                                        bUseSharedSequence = True
                                    Else
                                        strListID = kvp.Key.ToString()
                                        sSQL.AppendLine(StringLookup.Decode("ᒭᒮᒬᒵᒪᒻᒮᒉᒩᒵᓒᓜᓝ") & strListID & StringLookup.Decode("ᒼᓎᓚᓞᓎᓗᓌᓎᒉᓒᓗᓝᒦᒙᒕᒉᒩᒵᓒᓜᓝ") & strListID & StringLookup.Decode("ᒼᓎᓚᓞᓎᓗᓌᓎᒻᓎᓝᓞᓛᓗᒉᓒᓗᓝ"))
                                        sSQL.AppendLine(StringLookup.Decode("ᒼᒮᒵᒮᒬᒽᒉᒩᒵᓒᓜᓝ") & strListID & StringLookup.Decode("ᒼᓎᓚᓞᓎᓗᓌᓎᒦᒶᒪᓁᒑᒼᓎᓚᓞᓎᓗᓌᓎᒒᒉᒯᒻᒸᒶᒉ") & strListsDatabase & _
                                                        StringLookup.Decode("ᒗᒗᓟᓠᒵᓒᓜᓝᒭᓎᓝᓊᓒᓕᒉᓀᒱᒮᒻᒮᒉᒵᓒᓜᓝᒲᒭᒦ") & strListID)
                                        sSQL.AppendLine(StringLookup.Decode("ᒲᒯᒉᒩᒵᓒᓜᓝ") & strListID & StringLookup.Decode("ᒼᓎᓚᓞᓎᓗᓌᓎᒉᒲᒼᒉᒷᒾᒵᒵ"))
                                        sSQL.AppendLine(StringLookup.Decode("ᒉᒉᒼᒮᒽᒉᒩᒵᓒᓜᓝ") & strListID & StringLookup.Decode("ᒼᓎᓚᓞᓎᓗᓌᓎᒦᒚ"))
                                        sSQL.AppendLine(StringLookup.Decode("ᒮᒵᒼᒮ"))
                                        sSQL.AppendLine(StringLookup.Decode("ᒉᒉᒼᒮᒽᒉᒩᒵᓒᓜᓝ") & strListID & StringLookup.Decode("ᒼᓎᓚᓞᓎᓗᓌᓎᒦᒩᒵᓒᓜᓝ") & strListID & StringLookup.Decode("ᒼᓎᓚᓞᓎᓗᓌᓎᒔᒚ"))
                                    End If
                                Next

                                If bUseSharedSequence Then
                                    sSQL.AppendLine(StringLookup.Decode("ᒭᒮᒬᒵᒪᒻᒮᒉᒩᒼᓎᓚᓞᓎᓗᓌᓎᒉᒲᒷᒽ"))
                                    sSQL.AppendLine(StringLookup.Decode("ᒼᒮᒽᒉᒩᒼᓎᓚᓞᓎᓗᓌᓎᒉᒦᒉᒚ"))
                                End If
                            End If

                            ' Prepares the per-list work table and fills it with one row per
                            ' selected list ID. For lists 5 and 9 the values part holds two
                            ' groups, each wrapped in the fragment pair. The Else branch writes
                            ' the same block again.
                            sSQL.AppendLine(StringLookup.Decode("ᒲᒯᒉᒸᒫᒳᒮᒬᒽᓈᒲᒭᒑᒐᓝᓎᓖᓙᓍᓋᒗᒗᒌᒵᓒᓜᓝᒭᓎᓝᓊᓒᓕᓈᒽᓛᓒᓐᓐᓎᓛᒬᓘᓗᓝᓛᓘᓕᒐᒒᒉᒲᒼᒉᒷᒾᒵᒵ"))
                            sSQL.AppendLine(StringLookup.Decode("ᒉᒉᒬᒻᒮᒪᒽᒮᒉᒽᒪᒫᒵᒮᒉᒌᒵᓒᓜᓝᒭᓎᓝᓊᓒᓕᓈᒽᓛᓒᓐᓐᓎᓛᒬᓘᓗᓝᓛᓘᓕᒑᒵᓒᓜᓝᒲᒭᒉᓒᓗᓝᒒ"))
                            sSQL.Append(StringLookup.Decode("ᒲᒷᒼᒮᒻᒽᒉᒲᒷᒽᒸᒉᒌᒵᓒᓜᓝᒭᓎᓝᓊᓒᓕᓈᒽᓛᓒᓐᓐᓎᓛᒬᓘᓗᓝᓛᓘᓕᒑᒵᓒᓜᓝᒲᒭᒒᒉᒿᒪᒵᒾᒮᒼ"))
                            For u = 0 To sel.SelectedList.Count - 1
                                sSQL.Append(StringLookup.Decode("ᒉᒑ") & sel.SelectedList(u).ToString() & StringLookup.Decode("ᒒ"))
                                If u <> sel.SelectedList.Count - 1 Then
                                    sSQL.Append(StringLookup.Decode("ᒕ"))
                                End If
                            Next
                            sSQL.AppendLine()

                            ' The fragments from here to the end of the loop form the server-side
                            ' block. It reads strSourceSQL into the ID and name variables and
                            ' repeats while the fetch status is zero.
                            sSQL.AppendLine(StringLookup.Decode("ᒭᒮᒬᒵᒪᒻᒮᒉᓌᓞᓛᓜᓘᓛᒼᓘᓞᓛᓌᓎᒉᒬᒾᒻᒼᒸᒻᒉᒵᒸᒬᒪᒵᒉᒯᒪᒼᒽᓈᒯᒸᒻᓀᒪᒻᒭᒉᒯᒸᒻᒉ") & strSourceSQL)
                            sSQL.AppendLine(StringLookup.Decode("ᒸᒹᒮᒷᒉᓌᓞᓛᓜᓘᓛᒼᓘᓞᓛᓌᓎ"))
                            sSQL.AppendLine(StringLookup.Decode("ᒯᒮᒽᒬᒱᒉᒷᒮᓁᒽᒉᒯᒻᒸᒶᒉᓌᓞᓛᓜᓘᓛᒼᓘᓞᓛᓌᓎᒉᒲᒷᒽᒸᒉᒩᒻᓎᓌᓘᓛᓍᒲᒭᒕᒩᒻᓎᓌᓘᓛᓍᒷᓊᓖᓎ"))
                            sSQL.AppendLine(StringLookup.Decode("ᓀᒱᒲᒵᒮᒉᒩᒩᒯᒮᒽᒬᒱᓈᒼᒽᒪᒽᒾᒼᒉᒦᒉᒙ"))
                            sSQL.AppendLine(StringLookup.Decode("ᒉᒫᒮᒰᒲᒷ"))
                            sSQL.AppendLine(StringLookup.Decode("ᒉᑲᒼᒮᒽᒉᒩᒻᓎᓌᓘᓛᓍᒲᒭᒼᓝᓛᒉᒦᒉᒬᒸᒷᒿᒮᒻᒽᒑᓟᓊᓛᓌᓑᓊᓛᒑᒞᒙᒒᒕᒩᒻᓎᓌᓘᓛᓍᒲᒭᒒ"))
                            ' Inside the repeated block, lists with a count above 0 load their own
                            ' sequence statement before the call and adjust it after. Lists with a
                            ' count of 0 pass the shared sequence instead. For lists 5 (count 0)
                            ' and 9 (count 3), list 5 uses the shared value and list 9 its own.
                            For Each kvpRecord In dictListCounts
                                strListID = kvpRecord.Key.ToString()
                                If bUseSequence AndAlso kvpRecord.Value > 0 Then
                                    sSQL.AppendLine(StringLookup.Decode("ᒉᒉᒼᒮᒽᒉᒩᒵᓒᓜᓝ") & strListID & StringLookup.Decode("ᒼᓎᓚᓞᓎᓗᓌᓎᒻᓎᓝᓞᓛᓗᒦᒩᒵᓒᓜᓝ") & strListID & StringLookup.Decode("ᒼᓎᓚᓞᓎᓗᓌᓎ"))
                                End If
                                ' For each selected list, this writes one call to
                                ' strAddToListProc into the block that repeats for every
                                ' row of strSourceSQL.
                                sSQL.AppendLine(StringLookup.Decode("ᒉᒉᒮᓁᒮᒬᒉ") & strListsDatabase & StringLookup.Decode("ᒗᓍᓋᓘᒗ") & strAddToListProc)
                                sSQL.Append(StringLookup.Decode("ᒉᒉᒉᒉᒉᒉᒩᒵᓒᓜᓝᒲᒭᒦ") & strListID & StringLookup.Decode("ᒕ"))
                                sSQL.AppendLine(StringLookup.Decode("ᒉᒉᒉᒉᒉᒉᒩᒮᓗᓝᓒᓝᓢᒲᒭᒦᒩᒮᓗᓝᓒᓝᓢᒲᒭᒕᒩᒻᓎᓌᓘᓛᓍᒲᒭᒦᒩᒻᓎᓌᓘᓛᓍᒲᒭᒕᒩᒻᓎᓌᓘᓛᓍᒷᓊᓖᓎᒦᒩᒻᓎᓌᓘᓛᓍᒷᓊᓖᓎᒕᒩᒻᓎᓌᓘᓛᓍᒲᒭᒼᓝᓛᒦᒩᒻᓎᓌᓘᓛᓍᒲᒭᒼᓝᓛ"))
                                If bUseSequence Then
                                    If kvpRecord.Value = 0 Then
                                        sSQL.AppendLine(StringLookup.Decode("ᒉᒉᒉᒉᒉᒉᒕᒩᒼᓎᓚᓞᓎᓗᓌᓎᒦᒩᒼᓎᓚᓞᓎᓗᓌᓎ"))
                                    Else
                                        sSQL.AppendLine(StringLookup.Decode("ᒉᒉᒉᒉᒉᒉᒕᒩᒼᓎᓚᓞᓎᓗᓌᓎᒦᒩᒵᓒᓜᓝ") & strListID & StringLookup.Decode("ᒼᓎᓚᓞᓎᓗᓌᓎᒻᓎᓝᓞᓛᓗᒉᒸᒾᒽ"))
                                        sSQL.AppendLine(StringLookup.Decode("ᒉᒉᒲᒯᒉᒩᒵᓒᓜᓝ") & strListID & StringLookup.Decode("ᒼᓎᓚᓞᓎᓗᓌᓎᒻᓎᓝᓞᓛᓗᒉᒧᒉᒙ"))
                                        sSQL.AppendLine(StringLookup.Decode("ᒉᒉᒉᒉᒼᒮᒽᒉᒩᒵᓒᓜᓝ") & strListID & StringLookup.Decode("ᒼᓎᓚᓞᓎᓗᓌᓎᒦᒩᒵᓒᓜᓝ") & strListID & StringLookup.Decode("ᒼᓎᓚᓞᓎᓗᓌᓎᒻᓎᓝᓞᓛᓗᒔᒚ"))
                                    End If
                                End If
                            Next
                            ' The shared statement comes after every list's call, so it is emitted
                            ' once per source row, not once per list. Every empty list in the same
                            ' row therefore receives the same shared value.
                            If bUseSharedSequence Then
                                sSQL.AppendLine(StringLookup.Decode("ᒉᒉᒼᒮᒽᒉᒩᒼᓎᓚᓞᓎᓗᓌᓎᒦᒩᒼᓎᓚᓞᓎᓗᓌᓎᒔᒚ"))
                            End If
                            sSQL.AppendLine(StringLookup.Decode("ᒉᒉᒯᒮᒽᒬᒱᒉᒷᒮᓁᒽᒉᒯᒻᒸᒶᒉᓌᓞᓛᓜᓘᓛᒼᓘᓞᓛᓌᓎᒉᒲᒷᒽᒸᒉᒩᒻᓎᓌᓘᓛᓍᒲᒭᒕᒩᒻᓎᓌᓘᓛᓍᒷᓊᓖᓎ"))
                            sSQL.AppendLine(StringLookup.Decode("ᒉᒮᒷᒭ"))
                            ' Closes the row loop and removes the work table before the update
                            ' calls. The same removal fragment is the one sent alone when the
                            ' batch fails.
                            sSQL.AppendLine(StringLookup.Decode("ᒬᒵᒸᒼᒮᒉᓌᓞᓛᓜᓘᓛᒼᓘᓞᓛᓌᓎ"))
                            sSQL.AppendLine(StringLookup.Decode("ᒭᒮᒪᒵᒵᒸᒬᒪᒽᒮᒉᓌᓞᓛᓜᓘᓛᒼᓘᓞᓛᓌᓎ"))
                            sSQL.AppendLine(StringLookup.Decode("ᒭᒻᒸᒹᒉᒽᒪᒫᒵᒮᒉᒌᒵᓒᓜᓝᒭᓎᓝᓊᓒᓕᓈᒽᓛᓒᓐᓐᓎᓛᒬᓘᓗᓝᓛᓘᓕ"))
                            For u = 0 To sel.SelectedList.Count - 1
                                ' This runs strListUpdateProc once for each selected
                                ' list after all inserts, in both branches.
                                sSQL.AppendLine(StringLookup.Decode("ᒮᓁᒮᒬᒉ") & strListsDatabase & StringLookup.Decode("ᒗᒗ") & strListUpdateProc & StringLookup.Decode("ᒉᒩᒵᓒᓜᓝᒲᒭᒦ") & sel.SelectedList(u).ToString())
                            Next
                            sSQL.AppendLine(StringLookup.Decode("ᒼᒮᒽᒉᒷᒸᒬᒸᒾᒷᒽᒉᒸᒯᒯ"))
                        End If
                    Else
                        ' From here on, strAddToListProc holds a String.Format template,
                        ' not a procedure name. The calls below fill it with the list ID, the
                        ' record ID, the escaped record name and the record ID as text. Only when
                        ' bUseSequence is true do they also pass a fifth value, the list's
                        ' sequence variable name, which the text added at 210 uses.
                        strAddToListProc = StringLookup.Decode("ᒮᓁᒮᒬᒉ") & UserCredentials.EntitiesDatabase & StringLookup.Decode("ᒗᓍᓋᓘᒗ") & strAddToListProc & _
                                                   StringLookup.Decode("ᒉᒩᒵᓒᓜᓝᒲᒭᒦᓤᒙᓦᒕᒩᒮᓗᓝᓒᓝᓢᒲᒭᒦ") & EntityID.ToString() & _
                                                   StringLookup.Decode("ᒕᒩᒻᓎᓌᓘᓛᓍᒲᒭᒦᓤᒚᓦᒕᒩᒻᓎᓌᓘᓛᓍᒷᓊᓖᓎᒦᒐᓤᒛᓦᒐᒕᒩᒻᓎᓌᓘᓛᓍᒲᒭᒼᓝᓛᒦᒐᓤᒜᓦᒐᑶᑳ")
                        If bUseSequence Then
                            strAddToListProc &= StringLookup.Decode("ᒕᒩᒼᓎᓚᓞᓎᓗᓌᓎᒦᓤᒝᓦᒉᒸᒾᒽᑶᑳ")
                        End If
                        sSQL.AppendLine(StringLookup.Decode("ᒼᒮᒽᒉᒷᒸᒬᒸᒾᒷᒽᒉᒸᒷ"))
                        sSQL.AppendLine(StringLookup.Decode("ᒲᒯᒉᒸᒫᒳᒮᒬᒽᓈᒲᒭᒑᒐᓝᓎᓖᓙᓍᓋᒗᒗᒌᒵᓒᓜᓝᒭᓎᓝᓊᓒᓕᓈᒽᓛᓒᓐᓐᓎᓛᒬᓘᓗᓝᓛᓘᓕᒐᒒᒉᒲᒼᒉᒷᒾᒵᒵ"))
                        sSQL.AppendLine(StringLookup.Decode("ᒉᒉᒬᒻᒮᒪᒽᒮᒉᒽᒪᒫᒵᒮᒉᒌᒵᓒᓜᓝᒭᓎᓝᓊᓒᓕᓈᒽᓛᓒᓐᓐᓎᓛᒬᓘᓗᓝᓛᓘᓕᒑᒵᓒᓜᓝᒲᒭᒉᓒᓗᓝᒒ"))
                        sSQL.Append(StringLookup.Decode("ᒲᒷᒼᒮᒻᒽᒉᒲᒷᒽᒸᒉᒌᒵᓒᓜᓝᒭᓎᓝᓊᓒᓕᓈᒽᓛᓒᓐᓐᓎᓛᒬᓘᓗᓝᓛᓘᓕᒑᒵᓒᓜᓝᒲᒭᒒᒉᒿᒪᒵᒾᒮᒼ"))
                        For u = 0 To sel.SelectedList.Count - 1
                            sSQL.Append(StringLookup.Decode("ᒉᒑ") & sel.SelectedList(u).ToString() & StringLookup.Decode("ᒒ"))
                            If u <> sel.SelectedList.Count - 1 Then
                                sSQL.Append(StringLookup.Decode("ᒕ"))
                            End If
                        Next
                        sSQL.AppendLine()
                        ' Unlike the Yes branch, this sets up a per-list sequence for every
                        ' selected list without reading counts. bUseSharedSequence therefore stays
                        ' False in this branch.
                        If bUseSequence Then
                            For u = 0 To sel.SelectedList.Count - 1
                                sSQL.AppendLine(StringLookup.Decode("ᒭᒮᒬᒵᒪᒻᒮᒉᒩᒵᓒᓜᓝ") & sel.SelectedList(u).ToString() & StringLookup.Decode("ᒼᓎᓚᓞᓎᓗᓌᓎᒉᓒᓗᓝᒦᒙᒕᒉᒩᒵᓒᓜᓝ") & sel.SelectedList(u).ToString() & StringLookup.Decode("ᒼᓎᓚᓞᓎᓗᓌᓎᒻᓎᓝᓞᓛᓗᒉᓒᓗᓝ"))
                                sSQL.AppendLine(StringLookup.Decode("ᒼᒮᒵᒮᒬᒽᒉᒩᒵᓒᓜᓝ") & sel.SelectedList(u).ToString() & StringLookup.Decode("ᒼᓎᓚᓞᓎᓗᓌᓎᒦᒶᒪᓁᒑᒼᓎᓚᓞᓎᓗᓌᓎᒒᒉᒯᒻᒸᒶᒉ") & strListsDatabase & _
                                                StringLookup.Decode("ᒗᒗᓟᓠᒵᓒᓜᓝᒭᓎᓝᓊᓒᓕᒉᓀᒱᒮᒻᒮᒉᒵᓒᓜᓝᒲᒭᒦ") & sel.SelectedList(u).ToString())
                                sSQL.AppendLine(StringLookup.Decode("ᒲᒯᒉᒩᒵᓒᓜᓝ") & sel.SelectedList(u).ToString() & StringLookup.Decode("ᒼᓎᓚᓞᓎᓗᓌᓎᒉᒲᒼᒉᒷᒾᒵᒵ"))
                                sSQL.AppendLine(StringLookup.Decode("ᒉᒉᒼᒮᒽᒉᒩᒵᓒᓜᓝ") & sel.SelectedList(u).ToString() & StringLookup.Decode("ᒼᓎᓚᓞᓎᓗᓌᓎᒦᒚ"))
                                sSQL.AppendLine(StringLookup.Decode("ᒮᒵᒼᒮ"))
                                sSQL.AppendLine(StringLookup.Decode("ᒉᒉᒼᒮᒽᒉᒩᒵᓒᓜᓝ") & sel.SelectedList(u).ToString() & StringLookup.Decode("ᒼᓎᓚᓞᓎᓗᓌᓎᒦᒩᒵᓒᓜᓝ") & sel.SelectedList(u).ToString() & StringLookup.Decode("ᒼᓎᓚᓞᓎᓗᓌᓎᒔᒚ"))
                            Next
                        End If
                        ' Lists form the outer loop and rows the inner one, so lists 5 and 9 with
                        ' rows A and B produce calls in the order 5A, 5B, 9A, 9B. The check on
                        ' MsgBoxResult.No always passes here, because only No reaches this branch.
                        For u = 0 To sel.SelectedList.Count - 1
                            If msgResponse = MsgBoxResult.No Then
                                For i = 0 To Me.fgMain.Rows.Selected.Count - 1
                                    Dim pRow As C1.Win.C1FlexGrid.Row = Me.fgMain.Rows.Selected(i)
                                    ' In a grouped grid only plain rows and top-level nodes are
                                    ' used, and deeper node rows are skipped. The inner loop also
                                    ' runs again for each list, so without the name column 2 lists
                                    ' and 3 rows mean 6 GetEntityRecordName lookups.
                                    If Not pRow.IsNode OrElse pRow.Node.Level = 0 Then
                                        ' CLng throws on a missing or non-numeric ID cell. The
                                        ' outer Catch then publishes the error, and no SQL has
                                        ' been sent.
                                        lID = CLng(pRow.Item(StringLookup.Decode("ᒲᒭ")))
                                        If bGridHasNameField Then
                                            strRecordName = Convert.ToString(pRow.Item(strNameField))
                                        Else
                                            strRecordName = _zalleviaApplication.GetEntityRecordName(EntityName, lID)
                                        End If

                                        If bUseSequence Then
                                            sSQL.AppendLine(StringLookup.Decode("ᒼᒮᒽᒉᒩᒵᓒᓜᓝ") & sel.SelectedList(u).ToString() & StringLookup.Decode("ᒼᓎᓚᓞᓎᓗᓌᓎᒻᓎᓝᓞᓛᓗᒦᒩᒵᓒᓜᓝ") & sel.SelectedList(u).ToString() & StringLookup.Decode("ᒼᓎᓚᓞᓎᓗᓌᓎ"))
                                            ' Replace doubles each occurrence of the quote
                                            ' fragment in the record name before it goes into the
                                            ' template, so a name with two such characters gains
                                            ' two more. The increment after the call advances this
                                            ' list's sequence once per row.
                                            sSQL.Append(String.Format(strAddToListProc, sel.SelectedList(u), lID, Replace(strRecordName, StringLookup.Decode("ᒐ"), StringLookup.Decode("ᒐᒐ")), lID.ToString(), _
                                                                      StringLookup.Decode("ᒩᒵᓒᓜᓝ") & sel.SelectedList(u).ToString() & StringLookup.Decode("ᒼᓎᓚᓞᓎᓗᓌᓎᒻᓎᓝᓞᓛᓗ")))
                                            sSQL.AppendLine(StringLookup.Decode("ᒲᒯᒉᒩᒵᓒᓜᓝ") & sel.SelectedList(u).ToString() & StringLookup.Decode("ᒼᓎᓚᓞᓎᓗᓌᓎᒻᓎᓝᓞᓛᓗᒉᒧᒉᒙ"))
                                            sSQL.AppendLine(StringLookup.Decode("ᒉᒉᒼᒮᒽᒉᒩᒵᓒᓜᓝ") & sel.SelectedList(u).ToString() & StringLookup.Decode("ᒼᓎᓚᓞᓎᓗᓌᓎᒦᒩᒵᓒᓜᓝ") & sel.SelectedList(u).ToString() & StringLookup.Decode("ᒼᓎᓚᓞᓎᓗᓌᓎᒻᓎᓝᓞᓛᓗᒔᒚ"))
                                        Else
                                            sSQL.Append(String.Format(strAddToListProc, sel.SelectedList(u), lID, Replace(strRecordName, StringLookup.Decode("ᒐ"), StringLookup.Decode("ᒐᒐ")), lID.ToString()))
                                        End If
                                    End If
                                    pRow = Nothing
                                Next
                            End If
                        Next
                        sSQL.AppendLine(StringLookup.Decode("ᒭᒻᒸᒹᒉᒽᒪᒫᒵᒮᒉᒌᒵᓒᓜᓝᒭᓎᓝᓊᓒᓕᓈᒽᓛᓒᓐᓐᓎᓛᒬᓘᓗᓝᓛᓘᓕ"))
                        For u = 0 To sel.SelectedList.Count - 1
                            sSQL.AppendLine(StringLookup.Decode("ᒮᓁᒮᒬᒉ") & strListsDatabase & StringLookup.Decode("ᒗᒗ") & strListUpdateProc & StringLookup.Decode("ᒉᒩᒵᓒᓜᓝᒲᒭᒦ") & sel.SelectedList(u).ToString())
                        Next
                        sSQL.AppendLine(StringLookup.Decode("ᒼᒮᒽᒉᒷᒸᒬᒸᒾᒷᒽᒉᒸᒯᒯ"))
                    End If

                    ' The timeout starts at 600 and is replaced only by a numeric attribute above
                    ' 0. For example, 900 is used, while 0 or -5 keep 600. A value CInt cannot
                    ' hold raises an error that the empty Catch swallows, which also keeps 600.
                    iTimeout = 600
                    strTimeoutSetting = _zalleviaApplication.GetEntityAttribute(StringLookup.Decode("ᒵᓒᓜᓝᓜ"), StringLookup.Decode("ᒪᓍᓍᒽᓘᒵᓒᓜᓝᓈᒬᓛᓎᓊᓝᓎᒵᓒᓜᓝᒭᓎᓝᓊᓒᓕᓈᒼᒺᒵᒽᓒᓖᓎᓘᓞᓝ"))

                    Try
                        If IsNumeric(strTimeoutSetting) AndAlso CInt(strTimeoutSetting) > 0 Then
                            iTimeout = CInt(strTimeoutSetting)
                        End If
                    Catch
                    End Try

                    ' A new DataAction is created from UserCredentials for the batch, while the
                    ' count query earlier went through GetDataAction().
                    oDataAction = New Zallevia.Framework.DataServices.DataAction(UserCredentials)
                    Dim sCommand As String = sSQL.ToString
                    ' This is empty only when the Yes path had no selected lists. Every other path
                    ' has appended at least the opening and closing fragments.
                    If sCommand.Length > 0 Then

                        Try
                            oDataAction.ExecuteNonQuery(sCommand, iTimeout)
                        Catch ex As Exception
                            Try
                                ' Sends only the work-table removal fragment, the same text that
                                ' ends each batch. Its own failure is swallowed, so the publish
                                ' below still reports the original exception.
                                oDataAction.ExecuteNonQuery(StringLookup.Decode("ᒭᒻᒸᒹᒉᒽᒪᒫᒵᒮᒉᒌᒵᓒᓜᓝᒭᓎᓝᓊᓒᓕᓈᒽᓛᓒᓐᓐᓎᓛᒬᓘᓗᓝᓛᓘᓕ"))
                            Catch
                            End Try

                            ExceptionManager.Publish(ex)
                            ZalleviaMessageBox.CultureMsgBox(StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᓖᓗᓞᒪᓍᓍᒽᓘᒵᓒᓜᓝᓈᒬᓕᓒᓌᓔᒗᒮᓛᓛᓘᓛᒲᓗᒪᓍᓍᓒᓗᓐᒽᓘᒵᓒᓜᓝ"), _
                                                           StringLookup.Decode("ᒽᓑᓎᓛᓎᒉᓠᓎᓛᓎᒉᓙᓛᓘᓋᓕᓎᓖᓜᒉᓊᓍᓍᓒᓗᓐᒉᓝᓑᓎᒉᓛᓎᓌᓘᓛᓍᒉᓝᓘᒉᓝᓑᓎᒉᓕᓒᓜᓝᒗᒉᒉᒹᓕᓎᓊᓜᓎᒉᓌᓑᓎᓌᓔᒉᓝᓑᓎᒉᓎᓛᓛᓘᓛᒉᓕᓘᓐᒉᓏᓘᓛᒉᓍᓎᓝᓊᓒᓕᓜᒗ"), _
                                                           UserCredentials, MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, _
                                                           String.Format(CultureUtility.GetCultureLocal(StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᓖᓗᓞᒪᓍᓍᒽᓘᒵᓒᓜᓝᓈᒬᓕᓒᓌᓔᒗᒪᓍᓍᒽᓘᒵᓒᓜᓝᒽᓒᓝᓕᓎ"), StringLookup.Decode("ᒪᓍᓍᒉᓤᒙᓦᒉᓝᓘᒉᒵᓒᓜᓝ"), _userCredentials), sEntityDisplayName), _
                                                           "", Nothing)

                            ' Exits after the failure message, so the success message is shown
                            ' only when ExecuteNonQuery returned without throwing.
                            Exit Sub
                        End Try
                        ZalleviaMessageBox.CultureMsgBox(StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᓖᓗᓞᒪᓍᓍᒽᓘᒵᓒᓜᓝᓈᒬᓕᓒᓌᓔᒗᒼᓞᓌᓌᓎᓜᓏᓞᓕᓕᓢᒪᓍᓍᓎᓍ") _
                                                       , StringLookup.Decode("ᒻᓎᓌᓘᓛᓍᓜᒉᓜᓞᓌᓌᓎᓜᓜᓏᓞᓕᓕᓢᒉᓊᓍᓍᓎᓍᒗ") _
                                                       , UserCredentials, MsgBoxStyle.Information Or MsgBoxStyle.OkOnly _
                                                       , String.Format(CultureUtility.GetCultureLocal(StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᓖᓗᓞᒪᓍᓍᒽᓘᒵᓒᓜᓝᓈᒬᓕᓒᓌᓔᒗᒪᓍᓍᒽᓘᒵᓒᓜᓝᒽᓒᓝᓕᓎ"), StringLookup.Decode("ᒪᓍᓍᒉᓤᒙᓦᒉᓝᓘᒉᒵᓒᓜᓝ"), _userCredentials), sEntityDisplayName) _
                                                       , "", Nothing)

                    End If
                End If

            End If
        Catch ex As Exception
            ' Catches errors raised while building the batch, such as a repeated list ID, an
            ' unreadable row ID or a template format error. These are published without a message
            ' to the user.
            ExceptionManager.Publish(ex)
        Finally
            OnEnableAutoRefresh(EventArgs.Empty)
        End Try
    End Sub
End Class
