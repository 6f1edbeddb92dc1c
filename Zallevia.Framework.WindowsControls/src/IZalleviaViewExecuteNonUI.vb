Imports System.IO

Namespace Global.Zallevia.Framework.Application

    ''' <summary>
    ''' What a host may ask of a list view without showing it: run a view or SQL, read its data, and
    ''' save, print or mail the view. It names the list view's own column and toolbar types, so it
    ''' is declared here beside them.
    ''' </summary>
    Public Interface IZalleviaViewExecuteNonUI
        Property ViewID() As Long
        Property ViewSQL() As String
        ReadOnly Property Columns() As Zallevia.Framework.WindowsControls.ELVColumns
        Property Caption() As String
        Property NewRecordParameters() As String
        Property AllowSorting() As Boolean
        Property AllowNewRecord() As Boolean
        Property AllowOpenRecord() As Boolean
        ReadOnly Property Busy() As Boolean
        ReadOnly Property UltraToolbarManager() As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
        ReadOnly Property InnerContextMenu() As ContextMenu
        Property ReportName() As String
        Function GetData(ByVal row As Integer, ByVal col As Integer) As Object
        Function GetData(ByVal row As Integer, ByVal ColumnName As String) As Object
        Sub ExecuteViewSQL(ByVal EntityID As Integer, ByVal SelectSQL As String, ByVal FromSQL As String, ByVal WhereSQL As String, ByVal OrderBySQL As String, ByVal Synchronous As Boolean)
        Sub ExecuteView(ByVal ViewID As Long)
        Sub Refresh(ByVal ForceRefresh As Boolean)
        Sub SaveViewToFile(ByVal ViewID As Long, ByVal DirectoryName As DirectoryInfo, ByVal FileName As FileInfo, ByVal OutputType As ViewInfo.ViewOutputType, ByVal AppendDateTimeToFileName As Boolean)
        Sub PrintView(ByVal ViewID As Long, ByVal PrinterName As String, ByVal OutputType As ViewInfo.ViewOutputType)
        Sub EmailView(ByVal ViewID As Long, ByVal OutputType As ViewInfo.ViewOutputType, ByVal MessageSystemName As String, ByVal FromEmail As String, ByVal ToEmailList As String, ByVal CCEmailList As String, ByVal BCCEmailList As String, ByVal Subject As String, ByVal MessageBody As String, ByVal DirectoryName As DirectoryInfo, ByVal FileName As FileInfo)
    End Interface

End Namespace
