' Wraps one cached row describing a process flow attached to a wizard page, with a back-reference
' to that page. Column values come back with null-safe defaults, and Type turns the stored text
' into WizardPageProcessFlowType, falling back to BeforeNext after publishing any parse error.
' Message box button actions tied to the flow are loaded on demand from the owning wizard's cache
' through Page.Wizard and kept for later calls.
Imports System.Data
Imports Zallevia.Framework.ExceptionManagement

Public Class WizardPageProcessFlow
    Private mrowProcessFlow As DataRow
    Private moPage As WizardPage
    Private mcolMessageBoxActions As List(Of WizardPageProcessFlowMessageBoxButtonAction)
    Friend Sub New(ByVal ProcessFlowDataRow As DataRow, ByVal WizardPage As WizardPage)
        Me.mrowProcessFlow = ProcessFlowDataRow
        moPage = WizardPage
    End Sub

    Public Overridable ReadOnly Property Page() As WizardPage
        Get
            Return moPage
        End Get
    End Property

    Public Overridable ReadOnly Property ID() As Long
        Get
            If Not IsDBNull(Me.mrowProcessFlow("ID")) Then
                Return CType(Me.mrowProcessFlow("ID"), Long)
            Else
                Return 0
            End If
        End Get
    End Property
    Public Overridable ReadOnly Property WizardID() As Long
        Get
            If Not IsDBNull(Me.mrowProcessFlow("WizardID")) Then
                Return CType(Me.mrowProcessFlow("WizardID"), Long)
            Else
                Return 0
            End If
        End Get
    End Property

    Public Overridable ReadOnly Property WizardPageID() As Long
        Get
            If Not IsDBNull(Me.mrowProcessFlow("WizardPageID")) Then
                Return CType(Me.mrowProcessFlow("WizardPageID"), Long)
            Else
                Return 0
            End If
        End Get
    End Property

    Public Overridable ReadOnly Property Sequence() As Long
        Get
            If Not IsDBNull(Me.mrowProcessFlow("Sequence")) Then
                Return CType(Me.mrowProcessFlow("Sequence"), Long)
            Else
                Return 0
            End If
        End Get
    End Property
    ''' <summary>
    ''' Trims the text and strips spaces before a case-insensitive parse, so "before next" becomes
    ''' BeforeNext; Enum.Parse also takes digit text, so "2" gives BeforeBack.
    ''' </summary>
    Public Overridable ReadOnly Property Type() As WizardPageProcessFlowType
        Get

            Dim strType As String
            Try
                strType = Trim(CType(Me.mrowProcessFlow("Type"), String)).Replace(" ", "")
                Return CType([Enum].Parse(GetType(WizardPageProcessFlowType), strType, True), WizardPageProcessFlowType)
            Catch ex As Exception
                ExceptionManager.Publish(ex)
                'no default provided, just indicating that we need to set something.
                Return WizardPageProcessFlowType.BeforeNext
            End Try

        End Get
    End Property

    ''' <summary>
    ''' Null gives -1 rather than the 0 used by the other ID columns.
    ''' </summary>
    Public Overridable ReadOnly Property ProcessFlowID() As Long
        Get
            If Not IsDBNull(Me.mrowProcessFlow("ProcessFlowID")) Then
                Return CType(Me.mrowProcessFlow("ProcessFlowID"), Long)
            Else
                Return -1
            End If
        End Get
    End Property
    Public Overridable ReadOnly Property ProcessFlow() As String
        Get
            If Not IsDBNull(Me.mrowProcessFlow("ProcessFlowID_Name")) Then
                Return CType(Me.mrowProcessFlow("ProcessFlowID_Name"), String)
            Else
                Return ""
            End If
        End Get
    End Property

    Public Overridable ReadOnly Property Comments() As String
        Get
            If Not IsDBNull(Me.mrowProcessFlow("Comments")) Then
                Return Trim(CType(Me.mrowProcessFlow("Comments"), String))
            Else
                Return ""
            End If
        End Get
    End Property


    ''' <summary>
    ''' Lazily filled like WizardPage.ProcessFlows: rebuilt whenever Nothing or empty, and it
    ''' filters the action table on this flow's ID, so a null ID matches WizardPageProcessFlowID=0.
    ''' </summary>
    Public Overridable ReadOnly Property MessageBoxButtonActions() As List(Of WizardPageProcessFlowMessageBoxButtonAction)
        Get
            If mcolMessageBoxActions Is Nothing OrElse mcolMessageBoxActions.Count <= 0 Then
                Dim oRow As DataRow, oAction As WizardPageProcessFlowMessageBoxButtonAction, sql As String

                sql = "WizardPageProcessFlowID=" & ID


                mcolMessageBoxActions = New List(Of WizardPageProcessFlowMessageBoxButtonAction)
                ' Needs Page and its Wizard cache to be set; rows are added in Select order.
                For Each oRow In Page.Wizard.CacheInstance.WizardPageMessageBoxButtonActionTable.Select(sql)
                    oAction = New WizardPageProcessFlowMessageBoxButtonAction(oRow, Me)
                    mcolMessageBoxActions.Add(oAction)
                Next
            End If
            Return mcolMessageBoxActions
        End Get
    End Property


    ''' <summary>
    ''' Members take default values from 0, so AfterFinish is 13; the last four, Ok = 14 through
    ''' Cancel = 17, share names with WizardMessageBoxButton but not its values (Ok = 1 to Cancel =
    ''' 4).
    ''' </summary>
    Public Enum WizardPageProcessFlowType

        BeforeNext
        AfterNext
        BeforeBack
        AfterBack
        SaveFinishMode
        SaveRunPFFinishMode
        CancelMode
        CancelModeCloseWizard
        BeforeHelp
        AfterHelp
        BeforeCancel
        AfterCancel
        BeforeFinish
        AfterFinish

        'message box results... 
        Ok
        Yes
        No
        Cancel

    End Enum

End Class
