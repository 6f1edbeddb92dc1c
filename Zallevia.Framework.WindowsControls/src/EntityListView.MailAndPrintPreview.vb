Imports System.ComponentModel
Imports System.Drawing.Printing
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.ApplicationWorkflow
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.BusinessLogic.View
Imports Zallevia.Framework.BusinessLogic.ViewInfo
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.ObjectRepository
Imports System.IO
Imports System.Web.Mail
Imports Zallevia.Framework.Messaging
Imports System.Text.RegularExpressions
Imports System.Web

''' <summary>
'''  Represents a user control that displays browsable data.  In this case, it is used to display an Zallevia
'''  view.
''' </summary>
Partial Public Class EntityListView
    Inherits System.Windows.Forms.UserControl
    Implements Zallevia.Framework.DigitalDashboard.IDashboardComponent
    Implements Zallevia.Framework.BusinessLogic.View.IZalleviaViewPlugIn
    Implements IZalleviaViewExecuteNonUI
    Implements IFormComponent


#Region "private class level variables"
    Private Const GRID_COL_ID As String = "ID"
    Private Const OUTPUT_FILE_EXTENSION_XLS As String = "xls"
    Private Const ENTITY_MESSAGE_QUEUE As String = "Messages"
    Private Const FIELD_MESSAGE_TYPE As String = "MessageType"

#End Region

    '*** variable to hold the object repository object.
#Region "IZalleviaViewExecuteNonUI Members"

    ''' <summary>
    ''' The name of the Report object to call (optional)
    ''' </summary>
    ''' <remarks>If a Report is passed to the execute method, it is used in place of the view name</remarks>
    Public Property ReportName() As String Implements IZalleviaViewExecuteNonUI.ReportName
        Get
            Return Me._reportName
        End Get
        Set(ByVal value As String)
            Me._reportName = value
        End Set
    End Property

#End Region
    Public Event EnableAutoRefresh As EventHandler
    Public Event DisableAutoRefresh As EventHandler
    Protected Overridable Sub OnEnableAutoRefresh(ByVal e As EventArgs)
        Try
            ' Only the outermost EntityListView raises the event. Nested instances pass the call
            ' up, and when there is no top-level view, this one raises it.
            Dim elv As EntityListView = GetTopLevelELV()
            If elv IsNot Nothing AndAlso elv IsNot Me Then
                elv.OnEnableAutoRefresh(e)
            Else
                RaiseEvent EnableAutoRefresh(Me, e)
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try
    End Sub

    Protected Overridable Sub OnDisableAutoRefresh(ByVal e As EventArgs)
        Try
            Dim elv As EntityListView = GetTopLevelELV()
            If elv IsNot Nothing AndAlso elv IsNot Me Then
                elv.OnDisableAutoRefresh(e)
            Else
                RaiseEvent DisableAutoRefresh(Me, e)
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try
    End Sub

#Region "IZalleviaViewExecuteNonUI Methods"

    Public Sub EmailView(ByVal ViewID As Long, ByVal OutputType As Zallevia.Framework.Application.ViewInfo.ViewOutputType, ByVal MessageSystemName As String, ByVal FromEmail As String, ByVal ToEmailList As String, ByVal CCEmailList As String, ByVal BCCEmailList As String, ByVal Subject As String, ByVal MessageBody As String, ByVal DirectoryName As DirectoryInfo, ByVal FileName As FileInfo) Implements IZalleviaViewExecuteNonUI.EmailView
        Try
            Dim messageTypeComponentID As Long
            Dim messageSystemToUse As IMessageSystem = Nothing
            ' The message system is resolved first, so an unknown name throws before any file is
            ' written.
            ResolveMessageSystem(MessageSystemName, messageTypeComponentID, messageSystemToUse)

            SaveViewToFile(ViewID, DirectoryName, FileName, OutputType, False)
            Dim ViewUtil As New ZalleviaViewUtility
            ' FileName is replaced by the name CreateOutputFileName builds with the XLS extension.
            ' The attachment and the later delete both use this rebuilt path.
            FileName = ViewUtil.CreateOutputFileName(DirectoryName.FullName, FileName.Name, OUTPUT_FILE_EXTENSION_XLS, OutputType, False)

            ' Now, create a message object with an attachment
            Dim messageEntityObject As ZalleviaGenericEntityBase = _zalleviaApplication.GetEntityObject(ENTITY_MESSAGE_QUEUE, -1)
            messageEntityObject.SetValue(FIELD_MESSAGE_TYPE, messageTypeComponentID)
            ' Config receives the queue entity after its message type has been set.
            messageSystemToUse.Config(_zalleviaApplication, messageEntityObject)


            messageSystemToUse.SendMessage(ToEmailList, CCEmailList, BCCEmailList, Subject, MessageBody, MessageBody, System.Web.Mail.MailPriority.Normal, FromEmail, _
                FromEmail, FromEmail, _
                New System.Web.Mail.MailAttachment() {New System.Web.Mail.MailAttachment(FileName.FullName)})

            ' The mail has already been sent at this point. A failure to remove the file is
            ' published here and does not reach the outer handler.
            Try
                If FileName.Exists Then
                    FileName.IsReadOnly = False
                    FileName.Delete()
                End If
            Catch ex As Exception
                ExceptionManager.Publish(ex)
                Dim DebugString As String = ToEmailList & ControlChars.Tab & _
                                            CCEmailList & ControlChars.Tab & _
                                            BCCEmailList & ControlChars.Tab & _
                                            Subject & ControlChars.Tab & _
                                            MessageBody & ControlChars.Tab & _
                                            MessageBody & ControlChars.Tab & _
                                            Convert.ToString(MailPriority.Normal) & ControlChars.Tab & _
                                            FromEmail & ControlChars.Tab & _
                                            FromEmail & ControlChars.Tab & _
                                            FromEmail
                Dim DebugParams() As String = Split(DebugString, ControlChars.Tab)
                Dim DebugMsg As String = "ToEmailList={0}, CCEmailList={1}, BCCEmailList={2}, Subject={3}, MessageBody={4}, MessageBody={5}, MailPriority.Normal={6}, FromEmail={7}, FromEmail={8}, FromEmail={9}"
                ExceptionManager.Publish(New Exception(String.Format(CultureUtility.GetCultureLocal("A problem was encountered when sending an email for the Entry id {0}. The email is {1}. The parameters passed were {3}", DebugMsg, _
                _userCredentials), DebugParams)))
            End Try
        Catch ex As Exception
            ' Every failure, including a missing message system, is only published. The caller
            ' gets no error back.
            ExceptionManager.Publish(ex)
        End Try
    End Sub

    Private Sub ResolveMessageSystem(ByVal MessageSystemName As String, ByRef messageTypeComponentID As Long, ByRef messageSystemToUse As IMessageSystem)
        Const SQL_GET_MESSAGE_SYSTEM_INFO As String = "SELECT ID, MessageSystemComponentType, MessageSystemComponentAssembly, MessageSystemComponentName FROM "
        Dim objectName As String = Nothing
        Dim typeName As String = Nothing
        Dim assemblyName As String = Nothing

        Dim dt As DataTable
        Dim sql As String
        ' The name's single quotes are doubled so it stays inside the SQL string literal, for
        ' example Ops'Mail becomes Ops''Mail. The result is read through the data cache.
        sql = SQL_GET_MESSAGE_SYSTEM_INFO & _zalleviaApplication.GetEntityBaseDatabase("Message Systems") & ".." & _zalleviaApplication.GetEntityBaseView("Message Systems") & " WHERE Name = '" & Replace(MessageSystemName, "'", "''") & "'"
        dt = GetDataAction().GetDataTable(sql, IZalleviaDataAction.DSLCacheSetting.UseCache)

        Try
            ' Only the first matching row is used. With no row, a ViewExecutionException carrying
            ' the requested name is thrown.
            If dt.Rows.Count > 0 Then
                Dim dr As DataRow
                dr = dt.Rows(0)
                ' Columns are read by position and must follow the SELECT order: ID,
                ' ComponentType, ComponentAssembly, ComponentName. Column 2 goes to assemblyName
                ' and column 3 to typeName.
                messageTypeComponentID = Convert.ToInt64(dr(0))
                objectName = Convert.ToString(dr(1))
                assemblyName = Convert.ToString(dr(2))
                typeName = Convert.ToString(dr(3))
                dr = Nothing
            Else
                Dim exc As New ViewExecutionException("No message system found for the selected message.")
                exc.AdditionalInformation.Add("Message", MessageSystemName)
                Throw exc
            End If
        Finally
            ' The Finally block disposes the table even when no row was found and the exception is
            ' thrown.
            dt.Dispose()
        End Try
        'Get the message and message type objects
        If objectName <> Nothing Then
            _objectRepository.RetrieveObjectByName(objectName)
        End If

        ' CType throws if the created object does not implement IMessageSystem.
        messageSystemToUse = CType(InstanceCreator.CreateInstance(assemblyName, typeName), IMessageSystem)
    End Sub

#End Region
#Region "Print Preview"

    ''' <summary>
    ''' Selects all rows in the entity list view
    ''' </summary>
    Public Sub SelectAll()
        Try
            'Added code to fix the bug 21153 to get in suit 1.0 FixPack 9.0
            Dim columnToSelect As Integer
            Dim rowToSelect As Integer
            Dim cr As C1.Win.C1FlexGrid.CellRange
            'store the top left row, and col to select
            columnToSelect = Me.fgMain.LeftCol
            rowToSelect = Me.fgMain.TopRow

            cr.c1 = Me.fgMain.Cols.Fixed
            ' With 1 fixed column and 6 columns, c1 = 1 and c2 = 5. With 1 fixed row and 101 rows,
            ' r1 = 1 and r2 = 100.
            cr.c2 = Me.fgMain.Cols.Count - 1
            cr.r1 = Me.fgMain.Rows.Fixed
            cr.r2 = Me.fgMain.Rows.Count - 1

            'select all
            Me.fgMain.Redraw = False
            Me.fgMain.Select(cr)

            'Code added to set the toprow correctly to fix the bug 21153 to get in suit 1.0 FixPack 9.0
            Me.fgMain.TopRow = rowToSelect
            Me.fgMain.LeftCol = columnToSelect


            Me.fgMain.Redraw = True


        Catch ex As Exception
            ExceptionManager.Publish(ex)
            'ensure redraw is restored after publishing the exception
            Me.fgMain.Redraw = True
        End Try
    End Sub

    ''' <summary>
    ''' Returns whether or  not select all "is" supported by this entity list view.  Currently,
    ''' only grid view supports select all
    ''' </summary>
    Public ReadOnly Property SupportsSelectAll() As Boolean _
        Implements IZalleviaViewPlugIn.SupportsSelectAll
        Get
            Return True
        End Get
    End Property

    Private Sub HandleSelectAllClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuSelectAll.Click
        Me.SelectAll()
    End Sub

    ' The default PageSettings to use for printing.

    ' The default PrinterSettings to use for printing.


    ''' <summary>
    ''' Gets the PageSettings used to print the current EntityListView.
    ''' </summary>
    Public Overridable ReadOnly Property PageSettings() As PageSettings _
        Implements IZalleviaViewPlugIn.PageSettings
        Get
            ' If it has not been retrieved, determine the default PageSettings.
            If (_pageSettings Is Nothing) Then
                ' The settings are created once, in landscape, and the same instance is returned
                ' on later calls. ShowPageSetup hands that instance to the dialog.
                _pageSettings = New PageSettings
                _pageSettings.Landscape = True
            End If

            Return _pageSettings
        End Get
    End Property

    ''' <summary>
    ''' Gets the PrinterSettings used to print the current EntityListView.
    ''' </summary>
    Public Overridable ReadOnly Property PrinterSettings() As PrinterSettings _
        Implements IZalleviaViewPlugIn.PrinterSettings
        Get
            ' If it has not been retrieved, determine the default PrinterSettings.
            If (_printerSettings Is Nothing) Then
                _printerSettings = New PrinterSettings
            End If

            Return _printerSettings
        End Get
    End Property

    ''' <summary>
    ''' Shows the PageSetup dialog for the current control, using the current
    ''' PageSettings and PrinterSettings.
    ''' </summary>
    Public Sub ShowPageSetup() _
    Implements IZalleviaViewPlugIn.ShowPageSetup
        Try
            Dim dlgPageSetup As New PageSetupDialog
            dlgPageSetup.PageSettings = Me.PageSettings
            dlgPageSetup.PrinterSettings = Me.PrinterSettings
            dlgPageSetup.ShowNetwork = True
            dlgPageSetup.ShowHelp = False
            ' Only grab the new printer settings if the user clicked the OK button.
            If (dlgPageSetup.ShowDialog(Me) = DialogResult.OK) Then
                ' The settings are replaced only on OK. Cancel keeps the previous values.
                _pageSettings = dlgPageSetup.PageSettings
                _printerSettings = dlgPageSetup.PrinterSettings
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try
    End Sub

    ''' <summary>Shows a preview of the grid before sending to a printer.</summary>
    Public Sub ShowPrintPreview() _
      Implements IZalleviaViewPlugIn.ShowPrintPreview
        Try
            'get the current grids print parameters
            'and apply the appropriate header and footer
            With Me.fgMain.PrintParameters
                .HeaderFont = New Font("Tahoma", 14, FontStyle.Bold)
                .FooterFont = New Font("Tahoma", 8, FontStyle.Italic)
                ' The header is the view name, so ViewID must be known to the application's view
                ' collection.
                .Header = Me._zalleviaApplication.View(Me.ViewID).ViewName
                ' The grid fills in @PageNum@ and @PageCount@ when it prints.
                .Footer = "Page @PageNum@ of @PageCount@"
                .PrintDocument.PrinterSettings = Me.PrinterSettings
                .PrintDocument.DefaultPageSettings = Me.PageSettings
                .PrintPreviewDialog.Document = .PrintDocument
                .PrintPreviewDialog.ShowIcon = False
                .PrintPreviewDialog.ShowDialog(Me)
            End With
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Tells whether this view supports printing.
    ''' </summary>
    ''' <value>
    ''' Always true.
    ''' </value>
    Public ReadOnly Property SupportsPageSetup() As Boolean _
    Implements IZalleviaViewPlugIn.SupportsPageSetup
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Tells whether this view supports print preview.
    ''' </summary>
    ''' <value>
    ''' Always true.
    ''' </value>
    Public ReadOnly Property SupportsPrintPreview() As Boolean _
    Implements IZalleviaViewPlugIn.SupportsPrintPreview
        Get
            Return True
        End Get
    End Property

#End Region

#Region "Utility Screen Toolbar tasks"

    ''' <summary>
    ''' Builds the text that identifies a record by server, database, user, entity, view and record ID.
    ''' </summary>
    ''' <returns>The record's identifying text.</returns>
    Private Function BuildDetailText(ByVal ServerName As String, ByVal UserDB As String, ByVal UserName As String, ByVal EntityName As String, ByVal ViewName As String, ByVal RecordID As String) As String
        ' The values are joined without URL encoding. A value containing & or = changes how the
        ' query string splits. A Nothing value gives an empty parameter.
        Return "ZalleviaWC.aspx?server=" & ServerName & "&userdatabase=" & UserDB & "&username=" & UserName & "&form=" & EntityName & "&view=" & ViewName & "&id=" & RecordID
    End Function

    ''' <summary>
    ''' Writes the text to a temporary file, attaches the file to the mail and deletes the file.
    ''' </summary>
    Private Sub AttachTextAsFile(ByVal FileName As String, ByVal FileExtension As String, ByVal MailBody As String, ByVal mi As Microsoft.Office.Interop.Outlook.MailItem)
        ' Path.GetTempPath returns a path ending in a separator, which plain concatenation relies
        ' on. Overrides of GetTempDirPath must keep that form.
        Dim FullFilePath As String = GetTempDirPath() & FileName & "." & FileExtension
        ' CreateText overwrites an existing file with the same name.
        Dim w As StreamWriter = System.IO.File.CreateText(FullFilePath)
        w.WriteLine(MailBody)
        w.Close()
        ' If Add throws, the delete below is skipped and the file stays in the temp folder.
        mi.Attachments.Add(FullFilePath)
        System.IO.File.Delete(FullFilePath)
    End Sub

    ''' <summary>
    ''' Gets the full path of the temporary directory.
    ''' </summary>
    ''' <returns>String with the temporary directory path.</returns>
    Public Overridable Function GetTempDirPath() As String
        Return System.IO.Path.GetTempPath()
    End Function

    ''' <summary>
    ''' Send mail to Recipients
    ''' </summary>
    Private Sub EmailSelectedRows()
        Try
            ' With no selected rows the user is told and nothing else happens. Outlook is not
            ' started.
            If Me.fgMain.Rows.Selected.Count < 1 Then
                ZalleviaMessageBox.CultureMsgBox( _
               "Please select at least one {0} record.", _
               "Please select at least one  record.The selected records will be added as an attachment in a new  mail", _
                  UserCredentials, MsgBoxStyle.Information, _
                  "Can not Send {0}", _
                "Please select at least one {0} record.The selected records will be added as an attachment in a new  mail", _
                Nothing)
                Exit Sub
            End If
            'A New Instance of Outlook Will Be Created
            Dim app As Microsoft.Office.Interop.Outlook.Application = New Microsoft.Office.Interop.Outlook.ApplicationClass
            'A New Mail Item Will Be Created
            Dim mi As Microsoft.Office.Interop.Outlook.MailItem = app.CreateItem(Microsoft.Office.Interop.Outlook.OlItemType.olMailItem)
            Dim UserDB As String = _zalleviaApplication.GetEntityBaseDatabase(Me.EntityName)
            Dim UserName As String = _zalleviaApplication.UserCredentials.SQLLogin
            Dim ViewID As Integer = 0
            Dim ServerName As String = _zalleviaApplication.UserCredentials.Server
            Dim strUserDB As String = _zalleviaApplication.GetEntityBaseDatabase(Me.EntityName)
            Dim strUserName As String = _zalleviaApplication.UserCredentials.SQLLogin
            Dim EntityName As String = Me.EntityName
            ' ViewName stays Nothing, so the detail text always has an empty view parameter.
            Dim ViewName As String = Nothing
            Dim DetailText As String
            For Each row As C1.Win.C1FlexGrid.Row In Me.fgMain.Rows.Selected
                ' To avoid Details and group rows it includes check for numric value
                If IsNumeric(row(GRID_COL_ID)) Then

                    DetailText = BuildDetailText(ServerName, strUserDB, strUserName, EntityName, ViewName, row.Item(GRID_COL_ID).ToString)

                    ' Each attachment is named entity.id.txt and holds the detail text for that
                    ' record.
                    AttachTextAsFile(Me.EntityName & "." & row.Item(GRID_COL_ID).ToString, "txt", DetailText, mi)

                End If
            Next

            'The Mail Will Be Displayed To The User
            mi.Display()
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            ' Unlike the other handlers here, this one also shows the error message to the user.
            ZalleviaMessageBox.ShowMsgBox(ex.Message, MsgBoxStyle.Exclamation, ELVConstants.elvMessageCaption)
        End Try
    End Sub

    Private Sub HandleEmailSelectedClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuMailRecipient.Click
        EmailSelectedRows()
    End Sub

#End Region

End Class
