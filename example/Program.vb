Imports System.Configuration
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.GenericWizard.WindowsControls

''' <summary>
''' The example start: signs in as the user that the settings name, then by its arguments runs a
''' wizard (wizard ID [record IDs]).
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
      Case Else
        Console.Error.WriteLine("usage: ZalleviaExample wizard <wizard ID> [record ID ...]")
        Environment.ExitCode = 2
    End Select
  End Sub

End Module
