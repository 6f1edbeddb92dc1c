' Wraps one cached row that says what a message box button does within a page process flow,
' keeping a reference to the owning flow. Each property reads a column with its own null default:
' 0 or -1 for numbers, False for the flag, and either Nothing or an empty string for text,
' depending on the column.
Imports System.Data

Public Class WizardPageProcessFlowMessageBoxButtonAction
    Private mrowAction As DataRow
    Private moProcessFlow As WizardPageProcessFlow


    Friend Sub New(ByVal MessageBoxButtonActionDataRow As DataRow, ByVal ProcessFlow As WizardPageProcessFlow)
        Me.mrowAction = MessageBoxButtonActionDataRow
        Me.moProcessFlow = ProcessFlow
    End Sub
    ''' <summary>
    ''' Set by the constructor; within this code it is the flow whose MessageBoxButtonActions
    ''' property built this action.
    ''' </summary>
    Public Overridable ReadOnly Property PageProcessFlow() As WizardPageProcessFlow
        Get
            Return moProcessFlow
        End Get
    End Property
    Public Overridable ReadOnly Property ID() As Long
        Get
            If Not IsDBNull(Me.mrowAction("ID")) Then
                Return CType(Me.mrowAction("ID"), Long)
            Else
                Return 0
            End If
        End Get
    End Property

    Public Overridable ReadOnly Property WizardPageProcessFlowID() As Long
        Get
            If Not IsDBNull(Me.mrowAction("WizardPageProcessFlowID")) Then
                Return CType(Me.mrowAction("WizardPageProcessFlowID"), Long)
            Else
                Return 0
            End If
        End Get
    End Property

    Public Overridable ReadOnly Property Sequence() As Long
        Get
            If Not IsDBNull(Me.mrowAction("Sequence")) Then
                Return CType(Me.mrowAction("Sequence"), Long)
            Else
                Return 0
            End If
        End Get
    End Property
    ''' <summary>
    ''' Null gives 0, which matches no WizardMessageBoxButton member since that enum starts at 1.
    ''' </summary>
    Public Overridable ReadOnly Property MessageBoxButtonID() As Integer
        Get
            If Not IsDBNull(Me.mrowAction("MessageBoxButtonID")) Then
                Return CType(Me.mrowAction("MessageBoxButtonID"), Integer)
            Else
                Return 0
            End If
        End Get
    End Property
    ''' <summary>
    ''' Returns Nothing, not an empty string, for a null value; Convert.ToString gives the text of
    ''' any stored type.
    ''' </summary>
    Public Overridable ReadOnly Property MessageBoxButton() As String
        Get
            If Not IsDBNull(Me.mrowAction("MessageBoxButton")) Then
                Return Convert.ToString(Me.mrowAction("MessageBoxButton"))
            Else
                Return Nothing
            End If
        End Get
    End Property
    ''' <summary>
    ''' Plain text of the column, not the ResultCode enum; a null gives Nothing, so a caller that
    ''' parses it must handle Nothing.
    ''' </summary>
    Public Overridable ReadOnly Property ResultCode() As String
        Get
            If Not IsDBNull(Me.mrowAction("ResultCode")) Then
                Return Convert.ToString(Me.mrowAction("ResultCode"))
            Else
                Return Nothing
            End If
        End Get
    End Property


    ''' <summary>
    ''' -1 for null; WizardPage.ProcessFlows only wraps action rows whose value is numeric and above
    ''' 0 as flows.
    ''' </summary>
    Public Overridable ReadOnly Property ProcessFlowID() As Long
        Get
            If Not IsDBNull(Me.mrowAction("ProcessFlowID")) Then
                Return CType(Me.mrowAction("ProcessFlowID"), Long)
            Else
                Return -1
            End If
        End Get
    End Property
    Public Overridable ReadOnly Property ProcessFlow() As String
        Get
            If Not IsDBNull(Me.mrowAction("ProcessFlowID_Name")) Then
                Return CType(Me.mrowAction("ProcessFlowID_Name"), String)
            Else
                Return ""
            End If
        End Get
    End Property
    ''' <summary>
    ''' Trimmed text, or Nothing when null, unlike ProcessFlow's empty string.
    ''' </summary>
    Public Overridable ReadOnly Property GoToPageCode() As String
        Get
            If Not IsDBNull(Me.mrowAction("GoToPageCode")) Then
                Return Convert.ToString(Me.mrowAction("GoToPageCode")).Trim
            Else
                Return Nothing
            End If
        End Get
    End Property
    ''' <summary>
    ''' AndAlso skips the Boolean cast when the column is null, so null reads as False.
    ''' </summary>
    Public Overridable ReadOnly Property DisplayEntityRecordUseEntityGE() As Boolean
        Get
            Return Not IsDBNull(Me.mrowAction("DisplayEntityRecordUseEntityGE")) AndAlso CType(Me.mrowAction("DisplayEntityRecordUseEntityGE"), Boolean)
        End Get
    End Property
    ''' <summary>
    ''' Empty string for null, like ProcessFlow.
    ''' </summary>
    Public Overridable ReadOnly Property DisplayEntityRecordEntity() As String
        Get
            If Not IsDBNull(Me.mrowAction("DisplayEntityRecordEntity")) Then
                Return Convert.ToString(Me.mrowAction("DisplayEntityRecordEntity"))
            Else
                Return ""
            End If
        End Get
    End Property
    ''' <summary>
    ''' -1 for null, so a stored record ID of 0 stays distinct from a missing one.
    ''' </summary>
    Public Overridable ReadOnly Property DisplayEntityRecordID() As Long
        Get
            If Not IsDBNull(Me.mrowAction("DisplayEntityRecordID")) Then
                Return CType(Me.mrowAction("DisplayEntityRecordID"), Long)
            Else
                Return -1
            End If
        End Get
    End Property

End Class
