Imports System.Configuration
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.GenericWizard.WindowsControls
Imports Zallevia.Framework.WindowsControls

''' <summary>
''' The example start: signs in as the user that the settings name, then by its arguments opens a
''' saved view (view ID), the rows of an SQL statement (entity, SQL) or a wizard (wizard ID [record IDs]).
''' </summary>
Public Module Program

  Public Function Credentials() As UserCredentials
    Dim settings = ConfigurationManager.AppSettings
    Return New UserCredentials With {
      .ZalleviaUserID = CLng(settings("UserID")), .SQLLogin = settings("SQLLogin"), .CultureID = CInt(settings("CultureID")),
      .EntitiesDatabase = DataAction.DefaultDatabase, .UsersDatabase = DataAction.DefaultDatabase, .Server = "127.0.0.1"}
  End Function

  <STAThread>
  Public Sub Main(args As String())
    Application.EnableVisualStyles()
    Dim app As New ZalleviaApplication(Credentials())
    Select Case If(args.Length > 0, args(0).ToLowerInvariant(), "")
      Case "wizard"
        Dim ids = args.Skip(2).Select(Function(a) CObj(CLng(a))).ToArray()
        Call New GenericWizardGUI With {.WizardId = CLng(args(1))}.DoAction(app, app.Entity("Contacts").ID, -1, ids)
      Case "view"
        Dim view = app.View(CLng(args(1)))
        Call New ZalleviaEntityListViewPopup().SetID(view.ViewID, view.EntityID, app.UserCredentials, view.ViewName)
      Case "sql"
        Call New ZalleviaEntityListViewPopup().SetViewSQL(args(2), app.GetEntityID(args(1)), app.UserCredentials, args(1))
      Case Else
        Console.Error.WriteLine("usage: ZalleviaExample view <view ID> | sql <entity> <SQL> | wizard <wizard ID> [record ID ...]")
        Environment.ExitCode = 2
    End Select
    ' A form left open (a list, a modeless wizard or record) keeps the program running until it closes.
    If Application.OpenForms.Count > 0 Then Application.Run(Application.OpenForms(Application.OpenForms.Count - 1))
  End Sub

End Module
