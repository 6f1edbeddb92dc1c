' Caches wizard metadata for the whole process. One stored procedure call fills a DataSet of
' wizard, page, process flow and button action tables, and Wizard objects are built from its rows
' on first request. Instance creates the single shared cache. The default indexer returns a cached
' Wizard, builds one from the DataSet, or reloads the DataSet first. A "Wizards" message from the
' global coordinator clears both the DataSet and the Wizard dictionary, so the next lookup
' reloads. Reads and writes of the DataSet and the dictionary happen under the shared
' m_LockObject.
Imports System.Data
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ObjectRepository
Imports Zallevia.Framework.ExceptionManagement


Public Class WizardMetadataCache
#Region "Members"
    Private Shared m_oInstance As WizardMetadataCache
    Private m_oApp As ZalleviaApplication
    Private m_oDataAction As DataAction
    Private m_oObjectRepository As ZalleviaObjectRepository

    ''' <summary>
    ''' This is Nothing before the first load, after Refresh and after a failed load. The indexer
    ''' treats Nothing as the signal to load.
    ''' </summary>
    Private m_oDataSet As DataSet
    ''' <summary>
    ''' Holds Wizard objects keyed by wizard ID, built lazily from WizardsTable rows.
    ''' </summary>
    Private m_oWizards As New Dictionary(Of Long, Wizard)
    Private Shared m_LockObject As String = ""
    WithEvents m_oListener As New ZalleviaMessage
#End Region

#Region "Constructor"
    Public Sub New(ByVal Application As ZalleviaApplication)
        If Application Is Nothing Then
            Throw New ArgumentNullException("The Application object cannot be Null or Nothing.")
        End If
        m_oApp = Application
        ' Only messages posted under the "Wizards" filter reach m_oListener_MessageReceived.
        m_oListener.AddFilter("Wizards")
        m_oApp.GlobalMessageCoordinator.RegisterListener(m_oListener)
    End Sub
#End Region


#Region "Read Only Properties"
    Public Overridable ReadOnly Property DataAction() As DataAction
        Get
            If m_oDataAction Is Nothing Then
                ' Created on first use with the application's credentials, so the constructor must
                ' have stored a non-null application first.
                m_oDataAction = New DataAction(Application.UserCredentials)
            End If
            Return m_oDataAction
        End Get
    End Property
    Public Overridable ReadOnly Property Application() As ZalleviaApplication
        Get
            Return m_oApp
        End Get
    End Property


    Public Overridable ReadOnly Property ObjectRepository() As ZalleviaObjectRepository
        Get
            If m_oObjectRepository Is Nothing Then
                m_oObjectRepository = New ZalleviaObjectRepository(Application.UserCredentials)
            End If
            Return m_oObjectRepository
        End Get
    End Property

#End Region
    Private Sub m_oListener_MessageReceived(ByVal Filter As String, ByVal Message As String) Handles m_oListener.MessageReceived
        Try
            Dim nIndex As Integer
            Dim lKey As Long
            Dim strKey As String
            ' The message is expected as "entity:key:...". For "Wizards:12:x", nIndex is 8 and
            ' nSep is 11, so strKey = Mid(msg, 9, 2) = "12". Any positive key clears the whole
            ' cache, not only that wizard. Without a second colon the length turns negative, Mid
            ' throws, and the error is published with no refresh.
            nIndex = InStr(Message, ":")
            If nIndex > 0 Then
                lKey = -1
                Dim nSep As Integer = InStr(nIndex + 1, Message, ":")
                Dim sEntity As String = Left(Message, nIndex - 1).Trim
                strKey = Mid(Message, nIndex + 1, nSep - nIndex - 1)
                If IsNumeric(strKey) Then
                    lKey = CLng(strKey)
                End If
                If lKey > 0 Then
                    If String.Compare(Filter.Trim, "Wizards", True) = 0 Then
                        Refresh()
                    End If
                End If
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try
    End Sub


#Region "Shared Properties"
    Public Overloads Shared ReadOnly Property Instance(ByVal Application As ZalleviaApplication) As WizardMetadataCache
        Get
            ' This is a double-checked creation: the second test inside the lock stops two threads
            ' from both constructing. The Application argument is used only by the first call.
            If m_oInstance Is Nothing Then
                SyncLock m_LockObject
                    If m_oInstance Is Nothing Then m_oInstance = New WizardMetadataCache(Application)
                End SyncLock
            End If
            Return m_oInstance
        End Get
    End Property
#End Region



    ''' <summary>
    ''' The four table properties are valid only after LoadWizardData has filled the DataSet and
    ''' assigned these table names.
    ''' </summary>
    Friend Overridable ReadOnly Property WizardsTable() As DataTable
        Get
            Return m_oDataSet.Tables("Wizards")
        End Get
    End Property

    Friend Overridable ReadOnly Property WizardPagesTable() As DataTable
        Get
            Return m_oDataSet.Tables("Wizard Pages")
        End Get
    End Property

    Friend Overridable ReadOnly Property WizardPageProcessFlowsTable() As DataTable
        Get
            Return m_oDataSet.Tables("Wizard Page Process Flows")
        End Get
    End Property

    Friend Overridable ReadOnly Property WizardPageMessageBoxButtonActionTable() As DataTable
        Get
            Return m_oDataSet.Tables("Wizard Page Message Box Button Actions")
        End Get
    End Property
#Region "Properties & Methods"
    Default Public Overridable ReadOnly Property Wizards(ByVal WizardID As Long, Optional ByVal RefreshCache As Boolean = False) As Wizard
        Get
            SyncLock m_LockObject
                ' RefreshCache skips both cached paths. The Else branch reloads and then calls the
                ' indexer again without a refresh, which lands on the first or second branch.
                ' Monitor locks are re-entrant, so this nested call on the same thread does not
                ' deadlock.
                If Not RefreshCache AndAlso m_oWizards.ContainsKey(WizardID) Then
                    Return m_oWizards(WizardID)
                ElseIf Not RefreshCache And Not m_oDataSet Is Nothing Then
                    Return GetWizardInstance(WizardID)
                Else
                    LoadWizardData()
                    ' This stops endless recursion when loading fails, because a Nothing DataSet
                    ' would route the recursive call back into this branch.
                    If m_oDataSet Is Nothing Then Return Nothing
                    Return Wizards(WizardID)
                End If
            End SyncLock
        End Get
    End Property

    Public Overridable Sub Refresh()
        SyncLock m_LockObject
            ' Dropping the DataSet makes the next indexer call reload from the database.
            Me.m_oDataSet = Nothing
            Me.m_oWizards.Clear()
        End SyncLock
    End Sub

    Private Function GetWizardInstance(ByVal WizardID As Long) As Wizard
        Try
            SyncLock m_LockObject
                Dim oRow As DataRow
                ' Rows.Find depends on the ID primary key that LoadWizardData sets on the Wizards
                ' table.
                oRow = WizardsTable.Rows.Find(WizardID)
                If Not oRow Is Nothing Then
                    Dim oWizard As New Wizard(oRow, Me)
                    ' The indexer checked ContainsKey under the same lock, so this Add does not
                    ' meet a duplicate key.
                    m_oWizards.Add(WizardID, oWizard)
                    Return oWizard
                End If
                ' A missing ID triggers one reload from the database. If the row then exists, the
                ' indexer builds and caches it; otherwise the result is Nothing.
                LoadWizardData()
                If WizardsTable.Rows.Find(WizardID) IsNot Nothing Then Return Wizards(WizardID)
                Return Nothing
            End SyncLock
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Return Nothing
        End Try
    End Function
   

#Region "Load Datatables Helper Functions"
    Protected Overridable Sub LoadWizardData(Optional ByVal RefreshDatabase As Boolean = True)
        Dim sProcedure As String
        Try
            SyncLock m_LockObject
                ' The database name comes from the base database for the "Wizards" entity, giving
                ' a "database..spGetWizardMetadata" call. Its result sets are taken by position as
                ' wizards, pages, process flows and button actions.
                sProcedure = Application.GetEntityBaseDatabase("Wizards") & "..spGetWizardMetadata"
                If RefreshDatabase Then
                    ' RefreshCache makes DataAction query the database instead of returning its
                    ' own cached copy. Only this branch renames the tables and sets the primary
                    ' keys.
                    m_oDataSet = DataAction.GetDataSet(sProcedure, IZalleviaDataAction.DSLCacheSetting.RefreshCache)
                    m_oDataSet.Tables(0).TableName = "Wizards"
                    Dim pkWizards As DataColumn() = New DataColumn(1) {}
                    Dim pkPages As DataColumn() = New DataColumn(1) {}
                    Dim pkProcessFlows As DataColumn() = New DataColumn(1) {}
                    Dim pkButtonActions As DataColumn() = New DataColumn(1) {}
                    pkWizards(0) = m_oDataSet.Tables(0).Columns("ID")
                    m_oDataSet.Tables(0).PrimaryKey = pkWizards
                    pkPages(0) = m_oDataSet.Tables(1).Columns("ID")
                    m_oDataSet.Tables(1).TableName = "Wizard Pages"
                    m_oDataSet.Tables(1).PrimaryKey = pkPages
                    pkProcessFlows(0) = m_oDataSet.Tables(2).Columns("ID")
                    m_oDataSet.Tables(2).TableName = "Wizard Page Process Flows"
                    If Not m_oDataSet.Tables(3) Is Nothing Then
                        pkButtonActions(0) = m_oDataSet.Tables(3).Columns("ID")
                        m_oDataSet.Tables(3).TableName = "Wizard Page Message Box Button Actions"
                    End If
                Else
                    m_oDataSet = DataAction.GetDataSet(sProcedure, IZalleviaDataAction.DSLCacheSetting.UseCache)
                End If
            End SyncLock
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            ' After a failure the DataSet is left as Nothing, so lookups return Nothing until a
            ' later load succeeds.
            m_oDataSet = Nothing
        End Try
    End Sub
#End Region

#End Region

End Class
