' A small working replacement for the framework's view utility, written for this project from the list
' view's calls (running a view without showing it, naming the files views are saved to).
Imports System.IO

Namespace Application

  Public Class ZalleviaViewUtility

    ''' <summary>Runs the view in the list (an IZalleviaViewExecuteNonUI) so that its rows are loaded while it is not shown.</summary>
    Public Sub HandleExecuteViewNonUI(viewID As Long, elv As Object, view As ViewInfo)
      If view Is Nothing Then Throw New ViewExecutionException("There is no view with ID " & viewID & ".")
      elv.Refresh(True)
    End Sub

    ''' <summary>
    ''' The file in the directory that a view is saved to: the name keeps its own extension, else takes the
    ''' output type's (xls, csv, pdf); the date and time are added when asked. kind says what the file is
    ''' for and does not change the name, so that the file saved for a message is found again by name.
    ''' </summary>
    Public Function CreateOutputFileName(directory As String, fileName As String, kind As String, outputType As ViewInfo.ViewOutputType, appendDateTime As Boolean) As FileInfo
      Dim extension = Path.GetExtension(fileName)
      If extension = "" Then extension = If(outputType = ViewInfo.ViewOutputType.ExcelData, ".xls", If(outputType = ViewInfo.ViewOutputType.PDF, ".pdf", ".csv"))
      Dim name = Path.GetFileNameWithoutExtension(fileName) & If(appendDateTime, Now.ToString("_yyyyMMdd_HHmmss"), "")
      Return New FileInfo(Path.Combine(directory, name & extension))
    End Function
  End Class

End Namespace
