' Builds the list view's toolbar buttons from three sources: rows from a query on the current user
' and entity, the entity's EntityActions, and one extra button kept only while a second query
' returns rows. Each loader first removes the buttons it made before, matched by a key prefix. It
' then creates ButtonTools whose Tag is a ListItem wrapping a data object that names the assembly,
' class and object to run. Each button is added to uToolbar and to one named toolbar, and its icon
' comes from the object repository; a missing icon is published, not thrown. LoadEntityActionTools
' ends by calling LoadEntityAttributeTools. The rest prints reports, opens a report wizard with
' auto-refresh suspended, collapses expanded grid nodes and collects the IDs of selected top-level
' rows.
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.BusinessLogic.Reporting
Imports Zallevia.Framework.ObjectRepository
Imports Zallevia.Framework.ExceptionManagement
Imports Infragistics.Win.UltraWinToolbars
Imports System.Collections.Specialized

Partial Public Class EntityListView
    Inherits System.Windows.Forms.UserControl

#Region "Private Members"

#End Region

#Region "Toolbar events"
    Private Sub LoadRecordTools()
        ' When _columnsLoaded is set, rows whose first flag column converts to False are skipped.
        ' When _viewId is zero or negative, rows whose second flag column converts to False are
        ' skipped.
        Dim blnExcludeRunFromPromptedView As Boolean = Me._columnsLoaded
        Dim blnExcludeRunFromTemporaryView As Boolean = Me._viewId <= 0
        Dim blnExclude As Boolean = False

        Dim da As New DataAction(_zalleviaApplication.UserCredentials)
        ' The user ID and EntityID are numeric values turned into text and concatenated straight
        ' into the query.
        Dim sSQL As String = StringLookup.Decode("ᓎᓡᓎᓌᓞᓝᓎᒉᓜᓙᒰᓎᓝᒾᓜᓎᓛᓀᓒᓣᓊᓛᓍᓜᒉᒉᒩᒾᓜᓎᓛᒲᒭᒉᒦ") & _zalleviaApplication.UserCredentials.ZalleviaUserID.ToString() & StringLookup.Decode("ᒉᒕᒩᒮᓗᓝᓒᓝᓢᒲᒭᒉᒦ") & Me.EntityID.ToString()
        Dim dt As DataTable
        Dim nIcon As Integer
        Dim dr As DataRow
        Dim sIcon As String
        Dim nvc As NameValueCollection

        dt = da.GetDataTable(sSQL)

        ' Walks backwards so that RemoveAt does not shift the indexes still to be visited. This
        ' drops the buttons made by an earlier call, so reloading does not add duplicate keys.
        For x As Integer = Me.uToolbar.Tools.Count - 1 To 0 Step -1
            If Me.uToolbar.Tools(x).Key.IndexOf(StringLookup.Decode("ᒬᒾᒼᒽᒸᒶᒬᒶᒭᓈᒰᒮᒷᒮᒻᒲᒬᓀᒲᓃᒪᒻᒭᓈ")) >= 0 Then
                Me.uToolbar.Tools.RemoveAt(x)
            End If
        Next
        nIcon = 0
        For Each dr In dt.Rows
            blnExclude = False
            ' The tests run in If/ElseIf order, so a row is checked against the second flag only
            ' when the first test does not exclude it. Each column value is read as text and
            ' converted with CBool.
            If blnExcludeRunFromPromptedView AndAlso dr(StringLookup.Decode("ᒻᓞᓗᒯᓛᓘᓖᒹᓛᓘᓖᓙᓝᓎᓍᒿᓒᓎᓠ")) IsNot Nothing AndAlso Not CBool(dr(StringLookup.Decode("ᒻᓞᓗᒯᓛᓘᓖᒹᓛᓘᓖᓙᓝᓎᓍᒿᓒᓎᓠ")).ToString) Then
                blnExclude = True
            ElseIf blnExcludeRunFromTemporaryView AndAlso dr(StringLookup.Decode("ᒻᓞᓗᒯᓛᓘᓖᒽᓎᓖᓙᓘᓛᓊᓛᓢᒿᓒᓎᓠ")) IsNot Nothing AndAlso Not CBool(dr(StringLookup.Decode("ᒻᓞᓗᒯᓛᓘᓖᒽᓎᓖᓙᓘᓛᓊᓛᓢᒿᓒᓎᓠ")).ToString) Then
                blnExclude = True
            End If

            ' The counter rises before the exclusion check, so skipped rows still use up a number.
            ' If row 1 is skipped, row 2's key ends in the separator and 2. The suffix keeps keys
            ' unique when two rows share a name.
            nIcon += 1
            If Not blnExclude Then
                Dim EA As New RecordToolData
                Dim EAData As ListItem = New ListItem(StringLookup.Decode("ᒰᓎᓗᓎᓛᓒᓌᓀᓒᓣᓊᓛᓍ"))
                EA.Tool = New ButtonTool(StringLookup.Decode("ᒬᒾᒼᒽᒸᒶᒬᒶᒭᓈᒰᒮᒷᒮᒻᒲᒬᓀᒲᓃᒪᒻᒭᓈ") + dr(StringLookup.Decode("ᒷᓊᓖᓎ")).ToString + StringLookup.Decode("ᓈ") + CStr(nIcon))
                With EA.Tool
                    .SharedProps.Tag = EAData
                    .SharedProps.DisplayStyle = ToolDisplayStyle.ImageAndText
                    .SharedProps.Caption = dr(StringLookup.Decode("ᒷᓊᓖᓎ")).ToString
                    ' And evaluates both operands. Without credentials, or when the culture string
                    ' column is DBNull, the tooltip falls back to the plain name.
                    If Not IsNothing(_userCredentials) And Not IsDBNull(dr(StringLookup.Decode("ᒷᓊᓖᓎᒬᓞᓕᓝᓞᓛᓎᒼᓝᓛᓒᓗᓐᒲᒭ"))) Then
                        .SharedProps.ToolTipText = CultureUtility.GetCultureLocal(CLng(dr(StringLookup.Decode("ᒷᓊᓖᓎᒬᓞᓕᓝᓞᓛᓎᒼᓝᓛᓒᓗᓐᒲᒭ")).ToString), _userCredentials.CultureID, _userCredentials)
                        .SharedProps.CustomizerCaption = .SharedProps.ToolTipText
                    Else
                        .SharedProps.ToolTipText = dr(StringLookup.Decode("ᒷᓊᓖᓎ")).ToString
                    End If
                End With

                ' Every row gets the same object, assembly and class names. Only WizardID, read
                ' from a column of the row, differs between buttons.
                EA.ObjectName = StringLookup.Decode("ᒭᓊᓝᓊᒶᓘᓍᓞᓕᓎᓜᒗᒰᓎᓗᓎᓛᓒᓌᒉᓀᓒᓣᓊᓛᓍᒉᓀᓒᓗᓍᓘᓠᓜᒉᒾᒲ")
                EA.AssemblyName = StringLookup.Decode("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᓀᓒᓣᓊᓛᓍᒰᒾᒲ")
                EA.ClassName = StringLookup.Decode("ᒪᓙᓝᓒᓏᓢᒗᒯᓛᓊᓖᓎᓠᓘᓛᓔᒗᒰᓎᓗᓎᓛᓒᓌᓀᓒᓣᓊᓛᓍᒗᓀᓒᓗᓍᓘᓠᓜᒬᓘᓗᓝᓛᓘᓕᓜᒗᒰᓎᓗᓎᓛᓒᓌᓀᓒᓣᓊᓛᓍᒰᒾᒲ")
                EA.SourceEntityID = Me.EntityID
                EA.WizardID = CLng(dr(StringLookup.Decode("ᒲᒭ")))
                EAData.Data = EA
                uToolbar.Tools.Add(EA.Tool)
                ' The tool must already be in uToolbar.Tools before a toolbar can add an instance
                ' of it by key.
                uToolbar.Toolbars(StringLookup.Decode("ᒮᒵᒿᒶᓊᓒᓗᒽᓘᓘᓕᓋᓊᓛ")).Tools.AddTool(EA.Tool.Key)
                sIcon = ""
                ' The repository is queried only for a non-blank icon name. Otherwise
                ' SetWizardItemIcon receives an empty string.
                If CStr(dr(StringLookup.Decode("ᒲᓌᓘᓗ"))).Trim.Length > 0 Then
                    Try
                        sIcon = Me._objectRepository.RetrieveObjectByName(CStr(dr(StringLookup.Decode("ᒲᓌᓘᓗ"))))
                    Catch adex As ZalleviaObjectRepositoryObjectNotFoundException
                        sIcon = ""
                        nvc = New NameValueCollection(2)
                        nvc.Add(StringLookup.Decode("ᒮᓗᓝᓒᓝᓢ"), Me.EntityName)
                        nvc.Add(StringLookup.Decode("ᒲᓌᓘᓗ"), CStr(dr(StringLookup.Decode("ᒲᓌᓘᓗ"))))
                        ExceptionManager.Publish(adex, nvc)
                    End Try
                End If
                SetWizardItemIcon(sIcon, EA)


            End If
        Next


    End Sub

    ''' <summary>
    ''' Same pattern as LoadRecordTools, but the exclusion flags and the button data come from the
    ''' EntityAction objects of the entity named by EntityName.
    ''' </summary>
    Private Sub LoadEntityActionTools()
        Dim blnExcludeRunFromPromptedView As Boolean = Me._columnsLoaded
        Dim blnExcludeRunFromTemporaryView As Boolean = Me._viewId <= 0
        Dim blnExclude As Boolean = False
        Dim nIcon As Integer
        Dim VA As ActionItem
        Dim vAData As ListItem
        Dim sIcon As String
        Dim nvc As NameValueCollection

        For x As Integer = Me.uToolbar.Tools.Count - 1 To 0 Step -1
            If Me.uToolbar.Tools(x).Key.IndexOf(StringLookup.Decode("ᒬᒾᒼᒽᒸᒶᒬᒶᒭᓈᒪᒬᒽᒲᒸᒷᓈ")) >= 0 Then
                Me.uToolbar.Tools.RemoveAt(x)
            End If
        Next
        nIcon = 0

        For Each ext As EntityAction In _zalleviaApplication.Entity(Me.EntityName).EntityActions()
            ' As in LoadRecordTools, excluded actions still advance nIcon. Key suffixes therefore
            ' follow the position in EntityActions, not the count of buttons shown.
            nIcon += 1
            blnExclude = False
            If blnExcludeRunFromPromptedView AndAlso ext.RunFromPromptedView = False Then
                blnExclude = True
            ElseIf blnExcludeRunFromTemporaryView AndAlso ext.RunFromTemporaryView = False Then
                blnExclude = True
            End If
            If Not blnExclude Then
                vAData = New ListItem(StringLookup.Decode("ᒬᓞᓜᓝᓘᓖᒪᓌᓝᓒᓘᓗ"))
                VA = New ActionItem

                VA.Tool = New ButtonTool(StringLookup.Decode("ᒬᒾᒼᒽᒸᒶᒬᒶᒭᓈᒪᒬᒽᒲᒸᒷᓈ") + ext.Name + StringLookup.Decode("ᓈ") + CStr(nIcon))
                With VA.Tool
                    .SharedProps.Tag = vAData
                    .SharedProps.DisplayStyle = ToolDisplayStyle.ImageAndText
                    .SharedProps.Caption = ext.Name
                    If Not IsNothing(_userCredentials) And ext.NameCultureStringID > 0 Then
                        .SharedProps.ToolTipText = CultureUtility.GetCultureLocal(ext.NameCultureStringID, _userCredentials.CultureID, _userCredentials)
                        .SharedProps.CustomizerCaption = .SharedProps.ToolTipText
                    Else
                        .SharedProps.ToolTipText = ext.Name
                    End If
                End With


                uToolbar.Tools.Add(VA.Tool)
                With uToolbar.Toolbars(StringLookup.Decode("ᒮᒵᒿᒶᓊᓒᓗᒽᓘᓘᓕᓋᓊᓛ"))
                    With .Tools
                        .AddTool(VA.Tool.Key)
                        ' Only the tool made when nIcon is 1 starts a group. That happens only
                        ' when the first action in the list is not excluded.
                        If nIcon = 1 Then
                            .Item(VA.Tool.Key).InstanceProps.IsFirstInGroup = True
                        End If
                    End With
                End With

                VA.ObjectName = ext.ObjectName
                VA.AssemblyName = ext.AssemblyName
                VA.ClassName = ext.ClassName

                vAData.Data = VA
                sIcon = ""
                ' Same icon handling as LoadRecordTools, except the published details carry the
                ' action name instead of the icon name.
                If ext.Icon.Trim.Length > 0 Then
                    Try
                        sIcon = Me._objectRepository.RetrieveObjectByName(ext.Icon)
                    Catch adex As ZalleviaObjectRepositoryObjectNotFoundException
                        sIcon = ""
                        nvc = New NameValueCollection(2)
                        nvc.Add(StringLookup.Decode("ᒮᓗᓝᓒᓝᓢ"), Me.EntityName)
                        nvc.Add(StringLookup.Decode("ᒪᓌᓝᓒᓘᓗ"), ext.Name)
                        ExceptionManager.Publish(adex, nvc)
                    End Try
                End If
                SetActionItemIcon(sIcon, VA)

            End If
        Next

        ' Runs after the action loop, so the attribute button is added after the action buttons.
        LoadEntityAttributeTools()
        Dim oExtension As IZalleviaViewExtension = Me.ViewExtension
    End Sub

    ''' <summary>
    ''' Keeps at most one button, with a fixed key and no counter. IndexOf returns -1 when it is
    ''' absent. If the query returns rows and the button is absent, it is created. If rows exist and
    ''' the button is present, it is left alone. If no rows come back, an existing button is
    ''' removed.
    ''' </summary>
    Private Sub LoadEntityAttributeTools()
        Dim nSaveEntityReportActionIndexInToolsCollection As Integer = -1
        nSaveEntityReportActionIndexInToolsCollection = Me.uToolbar.Tools.IndexOf(StringLookup.Decode("ᒬᒾᒼᒽᒸᒶᒬᒶᒭᓈᒮᒫᒸᓈᓀᒲᓃᒪᒻᒭ"))

        Dim dt As DataTable = Nothing

        ' The database name comes from GetEntityBaseDatabase. SQLLogin is passed through Replace,
        ' doubling each occurrence of one decoded string, before being concatenated into the
        ' query.
        Dim sSql As String = StringLookup.Decode("ᒮᓁᒮᒬᒉ") & _zalleviaApplication.GetEntityBaseDatabase(StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒉᒫᓞᓕᓔᒉᒸᓙᓎᓛᓊᓝᓒᓘᓗᓜ")) & StringLookup.Decode("ᒗᓍᓋᓘᒗᓜᓙᒰᓎᓝᒾᓜᓎᓛᒮᓗᓝᓒᓝᓢᒫᓞᓕᓔᒸᓙᓜᒉᒩᒾᓜᓎᓛᒲᒭᒦᒐ") & _userCredentials.SQLLogin.Replace(StringLookup.Decode("ᒐ"), StringLookup.Decode("ᒐᒐ")) & StringLookup.Decode("ᒐᒕᒩᒮᓗᓝᓒᓝᓢᒲᒭᒦ") & CStr(Me.EntityID)
        Try
            ' The result may come from the cache. The table is disposed in Finally whether or not
            ' the button is built.
            dt = GetDataAction().GetDataTable(sSql, IZalleviaDataAction.DSLCacheSetting.UseCache)
            If dt.Rows.Count > 0 Then
                If nSaveEntityReportActionIndexInToolsCollection = -1 Then
                    ' The object, assembly, class and icon for the button are read from entity
                    ' attributes instead of from the query rows.
                    Dim strObjectName As String = _zalleviaApplication.GetEntityAttribute(StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒉᒫᓞᓕᓔᒉᒸᓙᓎᓛᓊᓝᓒᓘᓗᓜ"), StringLookup.Decode("ᓀᓒᓣᓊᓛᓍᒸᓋᓓᓎᓌᓝ"))
                    Dim strAssemblyName As String = _zalleviaApplication.GetEntityAttribute(StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒉᒫᓞᓕᓔᒉᒸᓙᓎᓛᓊᓝᓒᓘᓗᓜ"), StringLookup.Decode("ᓀᓒᓣᓊᓛᓍᒪᓜᓜᓎᓖᓋᓕᓢ"))
                    Dim strClassName As String = _zalleviaApplication.GetEntityAttribute(StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒉᒫᓞᓕᓔᒉᒸᓙᓎᓛᓊᓝᓒᓘᓗᓜ"), StringLookup.Decode("ᓀᓒᓣᓊᓛᓍᒬᓕᓊᓜᓜ"))
                    Dim strIcon As String = _zalleviaApplication.GetEntityAttribute(StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒉᒫᓞᓕᓔᒉᒸᓙᓎᓛᓊᓝᓒᓘᓗᓜ"), StringLookup.Decode("ᓀᓒᓣᓊᓛᓍᒲᓌᓘᓗ"))

                    Dim ea As ActionItem
                    Dim eaData As ListItem = New ListItem(StringLookup.Decode("ᒬᓞᓜᓝᓘᓖᒪᓌᓝᓒᓘᓗ"))
                    ea = New ActionItem
                    ea.Tool = New ButtonTool(StringLookup.Decode("ᒬᒾᒼᒽᒸᒶᒬᒶᒭᓈᒮᒫᒸᓈᓀᒲᓃᒪᒻᒭ"))
                    With ea.Tool
                        .SharedProps.Tag = eaData
                        .SharedProps.DisplayStyle = ToolDisplayStyle.ImageAndText
                        .SharedProps.Caption = StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒉᒫᓞᓕᓔᒉᒸᓙᓎᓛᓊᓝᓒᓘᓗᓜᒉᓀᓒᓣᓊᓛᓍ")
                        .SharedProps.ToolTipText = StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒉᒫᓞᓕᓔᒉᒸᓙᓎᓛᓊᓝᓒᓘᓗᓜᒉᓀᓒᓣᓊᓛᓍ")
                    End With
                    ea.AssemblyName = strAssemblyName
                    ea.ClassName = strClassName
                    ea.ObjectName = strObjectName
                    eaData.Data = ea
                    uToolbar.Tools.Add(ea.Tool)
                    uToolbar.Toolbars(StringLookup.Decode("ᒮᒵᒿᒶᓊᓒᓗᒽᓘᓘᓕᓋᓊᓛ")).Tools.AddTool(ea.Tool.Key)
                    Dim sIcon As String = ""
                    If strIcon.Trim.Length > 0 Then
                        Try
                            sIcon = Me._objectRepository.RetrieveObjectByName(strIcon)
                        Catch adex As ZalleviaObjectRepositoryObjectNotFoundException
                            sIcon = ""
                            Dim nvc As NameValueCollection = New NameValueCollection(2)
                            nvc.Add(StringLookup.Decode("ᒮᓗᓝᓒᓝᓢ"), Me.EntityName)
                            ' This path has no per-row name to report, so the second detail is
                            ' added with an empty value.
                            nvc.Add(StringLookup.Decode("ᒫᓞᓕᓔᒸᓙᓎᓛᓊᓝᓒᓘᓗ"), "")
                            ExceptionManager.Publish(adex, nvc)
                        End Try
                    End If
                    SetActionItemIcon(sIcon, ea)
                End If
            Else
                If nSaveEntityReportActionIndexInToolsCollection >= 0 Then
                    Me.uToolbar.Tools.RemoveAt(nSaveEntityReportActionIndexInToolsCollection)
                End If
            End If
        Finally
            If dt IsNot Nothing Then
                dt.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Stops with a localized message when no printer is installed. Otherwise it creates the
    ''' printer by name, resolves the report's record ID from ReportName and prints. Finally
    ''' disposes the printer on success, on throw and on the early return, where rp is still
    ''' Nothing.
    ''' </summary>
    Private Sub PrintReport(ByVal ReportID As Long, ByVal ReportName As String, ByVal PromptObject As String)
        Dim rp As IReportPrinter = Nothing
        Dim lngPrompterObjectID As Long
        Try
            If System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count < 1 Then

                MessageBox.Show(CultureUtility.GetCultureLocal(StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒹᓛᓒᓗᓝᒻᓎᓙᓘᓛᓝᒗᒷᓘᒹᓛᓒᓗᓝᓎᓛᒪᓝᓝᓊᓌᓑᓎᓍ"), StringLookup.Decode("ᒽᓑᓎᓛᓎᒉᓊᓛᓎᒉᓗᓘᒉᓙᓛᓒᓗᓝᓎᓛᓜᒉᓜᓎᓝᒉᓞᓙᒉᓏᓘᓛᒉᓢᓘᓞᓛᒉᓌᓘᓖᓙᓞᓝᓎᓛᒗᒉᒉᒹᓕᓎᓊᓜᓎᒉᓜᓎᓝᒉᓞᓙᒉᓊᒉᓙᓛᓒᓗᓝᓎᓛᒉᓌᓘᓗᓗᓎᓌᓝᓒᓘᓗᒉᓞᓜᓒᓗᓐᒉᓌᓘᓗᓝᓛᓘᓕᒉᓙᓊᓗᓎᓕᒉᓘᓛᒉᓊᓜᓔᒉᓢᓘᓞᓛᒉᓜᓢᓜᓝᓎᓖᒉᓊᓍᓖᓒᓗᓒᓜᓝᓛᓊᓝᓘᓛᒉᓏᓘᓛᒉᓑᓎᓕᓙᒗ"), Me.UserCredentials), ExceptionManager.MessageBoxCaption(Me), MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return

            End If
            rp = CType(InstanceCreator.CreateInstanceFromName( _
                StringLookup.Decode("ᒪᓙᓝᓒᓏᓢᒻᓎᓙᓘᓛᓝᓀᓒᓣᓊᓛᓍ"), _
                StringLookup.Decode("ᒪᓙᓝᓒᓏᓢᒗᒯᓛᓊᓖᓎᓠᓘᓛᓔᒗᒫᓞᓜᓒᓗᓎᓜᓜᒵᓘᓐᓒᓌᒗᒻᓎᓙᓘᓛᓝᓒᓗᓐᒗᒻᓎᓙᓘᓛᓝᓀᓒᓣᓊᓛᓍᒯᓘᓛᓖ")), IReportPrinter)

            lngPrompterObjectID = _zalleviaApplication.GetEntityRecordIDFromRecordName(StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒻᓎᓙᓘᓛᓝᓜ"), ReportName)
            ' An ID below 1 counts as not found. The exception carries ReportName in
            ' AdditionalInformation, and nothing is printed.
            If lngPrompterObjectID < 1 Then
                Dim ex As New ViewExecutionException(CultureUtility.GetCultureLocal(StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒹᓛᓒᓗᓝᒻᓎᓙᓘᓛᓝᒗᒻᓎᓙᓘᓛᓝᒷᓘᓝᒯᓘᓞᓗᓍ"), StringLookup.Decode("ᒽᓑᓎᒉᓛᓎᓙᓘᓛᓝᒉᓗᓊᓖᓎᒉᓝᓑᓊᓝᒉᓠᓊᓜᒉᓜᓞᓙᓙᓕᓒᓎᓍᒉᓌᓘᓞᓕᓍᒉᓗᓘᓝᒉᓋᓎᒉᓏᓘᓞᓗᓍᒗ"), _userCredentials))

                ex.AdditionalInformation.Add(StringLookup.Decode("ᒻᓎᓙᓘᓛᓝᒷᓊᓖᓎ"), ReportName)
                Throw ex
            End If
            rp.Print(_zalleviaApplication, ReportID, lngPrompterObjectID, PromptObject)

        Finally
            If rp IsNot Nothing Then
                rp.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Auto-refresh is switched off while the modal wizard is open. Finally switches it back on,
    ''' even if creation or Config throws. Using disposes the wizard once the dialog closes.
    ''' </summary>
    Private Sub ShowReportWizard() Handles mnuReportWizard.Click
        Dim ReportWizardObject As Object

        Try
            OnDisableAutoRefresh(EventArgs.Empty)
            Using rw As IReportWizard = CType(InstanceCreator.CreateInstance(StringLookup.Decode("ᒪᓙᓝᓒᓏᓢᒻᓎᓙᓘᓛᓝᓀᓒᓣᓊᓛᓍ"), StringLookup.Decode("ᒪᓙᓝᓒᓏᓢᒗᒯᓛᓊᓖᓎᓠᓘᓛᓔᒗᒫᓞᓜᓒᓗᓎᓜᓜᒵᓘᓐᓒᓌᒗᒻᓎᓙᓘᓛᓝᓒᓗᓐᒗᒻᓎᓙᓘᓛᓝᓀᓒᓣᓊᓛᓍᒯᓘᓛᓖ")), IReportWizard)

                ' The wizard receives the current view's ID and SQL, the entity ID, and the
                ' selected IDs as one joined string. Caching is bypassed.
                rw.Config(_zalleviaApplication, -1, Me.ViewID, Me.ViewSQL, Me.EntityID, GetSelectedIDsText(), IZalleviaDataAction.DSLCacheSetting.BypassCache)
                ReportWizardObject = rw.ShowDialog(Me) ' Show as a dialog box
            End Using
        Finally
            OnEnableAutoRefresh(EventArgs.Empty)

            ' OwnedForms is cloned first because RemoveOwnedForm changes the owner's collection
            ' during the loop. Forms whose type name contains the decoded text are detached from
            ' the parent form and given focus.
            For Each frm As Form In CType(Me.ParentForm.OwnedForms.Clone(), Array)
                If frm.GetType().Name.IndexOf(StringLookup.Decode("ᒬᓛᓢᓜᓝᓊᓕ")) >= 0 Then
                    Me.ParentForm.RemoveOwnedForm(frm)
                    frm.Select()
                End If
            Next
        End Try
    End Sub

    Private Sub DisplayCurrentRecord()
        ' Row indexes at or below 0, or at or past Rows.Count, are ignored. Only an index inside
        ' the grid above row 0 reaches DisplayEntityRecord.
        If Me.fgMain.Row > 0 AndAlso Me.fgMain.Row < Me.fgMain.Rows.Count Then
            Me.DisplayEntityRecord(Me.fgMain.Row, False)
        End If
    End Sub

    ''' <summary>
    ''' Runs when the context menu is disposed, and only if the view has sub-views. It collapses
    ''' each expanded node with children whose column 0 holds the decoded marker, then clears that
    ''' marker and its image. _expandedRowIndex is left at the index of the last row collapsed.
    ''' </summary>
    Private Sub CollapseExpandedNodes() Handles ELVContextMenu.Disposed
        If HasSubViews() Then
            With Me.fgMain
                For Each rn As C1.Win.C1FlexGrid.Row In Me.fgMain.Rows
                    If CStr(rn.Item(0)) = StringLookup.Decode("ᒖ") AndAlso rn.Node.Expanded AndAlso rn.Node.Children > 0 Then
                        rn.Node.Expanded = False
                        rn.Item(0) = ""

                        Me.fgMain.SetCellImage(rn.Index, 0, Nothing)
                        Me._expandedRowIndex = rn.Index
                    End If
                Next
            End With
        End If
    End Sub


#End Region

    ''' <summary>
    ''' Returns an empty list when there is no grid. Rows that are not nodes, or are level-0 nodes,
    ''' contribute their ID converted through IConvertible.ToType. Selecting a parent node and one
    ''' of its children therefore yields one ID, not two. The capacity is sized from the selection
    ''' count.
    ''' </summary>
    Public Function GetSelectedIDs(ByVal ElementType As Type) As ArrayList
        If Me.fgMain Is Nothing Then
            Return New ArrayList(0)
        End If
        Dim alIDs As New ArrayList(Me.fgMain.Rows.Selected.Count)
        For Each rn As C1.Win.C1FlexGrid.Row In Me.fgMain.Rows.Selected
            If Not rn.IsNode OrElse (rn.IsNode AndAlso rn.Node.Level = 0) Then
                alIDs.Add(CType(rn.Item(StringLookup.Decode("ᒲᒭ")), IConvertible).ToType(ElementType, Nothing))
            End If
        Next
        Return alIDs
    End Function

    ''' <summary>
    ''' IDs are read as Long and joined with the decoded separator. An empty selection gives an
    ''' empty string.
    ''' </summary>
    Private Function GetSelectedIDsText() As String
        Return Join(GetSelectedIDs(GetType(Long)).ToArray(), StringLookup.Decode("ᒕ"))
    End Function

End Class
