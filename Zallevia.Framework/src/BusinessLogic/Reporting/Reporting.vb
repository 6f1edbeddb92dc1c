' A small working replacement for the framework's reporting contracts, written for this project from
' the list view's calls. The implementations are created by name from the metadata.
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices

Namespace BusinessLogic.Reporting

  Public Interface IReportPrinter
    Inherits IDisposable
    Sub Print(app As ZalleviaApplication, reportID As Long, prompterObjectID As Long, promptObject As String)
  End Interface

  Public Interface IReportWizard
    Inherits IDisposable
    Sub Config(app As ZalleviaApplication, reportID As Long, viewID As Long, viewSQL As String, entityID As Long, selectedIDs As String,
               cacheSetting As IZalleviaDataAction.DSLCacheSetting)
    Function ShowDialog(owner As IWin32Window) As Object
  End Interface

  Public Interface IReportExporter
    Inherits IDisposable
    Sub Export(app As ZalleviaApplication, viewID As Long, reportID As Long, recordID As Long, fileName As String)
  End Interface

End Namespace
