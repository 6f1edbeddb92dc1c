' A small working replacement for the framework's alert manager, written for this project from the list
' view's call. Alerts are kept in the Alerts table (db/40_tools.sql).
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices

Namespace BusinessLogic.Alerts

  ''' <summary>Lists the alerts kept on an entity and adds new ones, linked to a view and a record.</summary>
  Public Class AlertManagerForm
    Inherits Form

    Private _app As ZalleviaApplication
    Private _entityID, _alertLinkID, _recordID As Long
    Private ReadOnly _alerts As New ListView With {.Dock = DockStyle.Fill, .View = System.Windows.Forms.View.Details, .FullRowSelect = True}
    Private ReadOnly _text As New TextBox With {.Dock = DockStyle.Fill}

    Public Sub New()
      Text = "Alerts"
      Size = New Size(480, 320)
      _alerts.Columns.Add("Alert", 260)
      _alerts.Columns.Add("View", 60)
      _alerts.Columns.Add("Created", 130)
      Dim add As New Button With {.Text = "Add", .Dock = DockStyle.Right}
      Dim bar As New Panel With {.Dock = DockStyle.Bottom, .Height = add.Height}
      bar.Controls.AddRange(New Control() {_text, add})
      Controls.AddRange(New Control() {_alerts, bar})
      AcceptButton = add
      AddHandler add.Click, Sub() AddAlert()
    End Sub

    ''' <summary>alertLinkID is the view the alerts are added from; recordID is -1 for none.</summary>
    Public Sub Config(app As ZalleviaApplication, entityID As Long, alertLinkID As Long, recordID As Long)
      _app = app
      _entityID = entityID
      _alertLinkID = alertLinkID
      _recordID = recordID
      Text = "Alerts - " & app.GetEntityName(entityID)
      LoadAlerts()
    End Sub

    Private Sub LoadAlerts()
      _alerts.Items.Clear()
      For Each row As DataRow In _app.Query("SELECT Description, AlertLinkID, Created FROM Alerts WHERE EntityID = @Entity ORDER BY Created, ID",
          {_app.Parameter("@Entity", _entityID)}).Rows
        _alerts.Items.Add(New ListViewItem({Convert.ToString(row("Description")), Convert.ToString(row("AlertLinkID")), Convert.ToString(row("Created"))}))
      Next
    End Sub

    Private Sub AddAlert()
      If _app Is Nothing OrElse _text.Text.Trim() = "" Then Return
      Call New DataAction(_app.UserCredentials).ExecuteNonQueryParametrized("INSERT INTO Alerts (EntityID, AlertLinkID, RecordID, UserID, Description) VALUES (@Entity, @Link, @Record, @User, @Text)",
        CommandType.Text, {_app.Parameter("@Entity", _entityID), _app.Parameter("@Link", _alertLinkID), _app.Parameter("@Record", _recordID),
                           _app.Parameter("@User", _app.UserCredentials.ZalleviaUserID), _app.Parameter("@Text", _text.Text.Trim())})
      _text.Clear()
      LoadAlerts()
    End Sub
  End Class

End Namespace
