' Wraps one cached page row as a read-only object owned by a wizard, exposing each column with a
' null-safe default. Process flows for the page are built on demand from two cached tables and
' kept in a list for later calls. Those tables are the page's own flow rows and the message box
' button actions that name a process flow. GetProcessFlow searches that list by flow type, and
' every lookup goes through the owning wizard's CacheInstance.
Imports System.Data

Public Class WizardPage

    Private moWizard As Wizard
    ''' <summary>
    ''' Every property reads a column of this row by name, so a missing column raises an error when
    ''' that property is read.
    ''' </summary>
    Private mrowPage As DataRow
    ''' <summary>
    ''' Cache of this page's flows, filled by ProcessFlows on first use; Nothing until then.
    ''' </summary>
    Private mcolProcessFlows As List(Of WizardPageProcessFlow)

    ''' <summary>
    ''' The wizard that contains the page
    ''' </summary>
    Public Overridable ReadOnly Property Wizard() As Wizard
        Get
            Return moWizard
        End Get
    End Property
    ''' <summary>
    ''' Creates a new instance of this type
    ''' </summary>
    ''' <param name="PageDataRow">DataRow containing the data for this object.  This dataset is derived from a sql query defined in the Wizards Cache</param>
    ''' <param name="Wizard">The wizard object that contains this page</param>
    Friend Sub New(ByVal PageDataRow As DataRow, ByVal Wizard As Wizard)

        mrowPage = PageDataRow
        moWizard = Wizard

    End Sub

    ''' <summary>
    ''' The numeric columns below follow one pattern: DBNull gives 0, otherwise the value is
    ''' converted to Long, which throws if the stored value can't be converted.
    ''' </summary>
    Public Overridable ReadOnly Property ID() As Long
        Get
            If Not IsDBNull(mrowPage("ID")) Then
                Return CType(mrowPage("ID"), Long)
            Else
                Return 0
            End If
        End Get
    End Property
    Public Overridable ReadOnly Property WizardID() As Long
        Get
            If Not IsDBNull(mrowPage("WizardID")) Then
                Return CType(mrowPage("WizardID"), Long)
            Else
                Return 0
            End If
        End Get
    End Property
    Public Overridable ReadOnly Property Width() As Long
        Get
            If Not IsDBNull(mrowPage("Width")) Then
                Return CType(mrowPage("Width"), Long)
            Else
                Return 0
            End If
        End Get
    End Property
    Public Overridable ReadOnly Property Height() As Long
        Get
            If Not IsDBNull(mrowPage("Height")) Then
                Return CType(mrowPage("Height"), Long)
            Else
                Return 0
            End If
        End Get
    End Property
    Public Overridable ReadOnly Property FormTemplateWidth() As Long
        Get
            If Not IsDBNull(mrowPage("FormTemplateWidth")) Then
                Return CType(mrowPage("FormTemplateWidth"), Long)
            Else
                Return 0
            End If
        End Get
    End Property
    Public Overridable ReadOnly Property FormTemplateHeight() As Long
        Get
            If Not IsDBNull(mrowPage("FormTemplateHeight")) Then
                Return CType(mrowPage("FormTemplateHeight"), Long)
            Else
                Return 0
            End If
        End Get
    End Property
    Public Overridable ReadOnly Property Sequence() As Long
        Get
            If Not IsDBNull(mrowPage("Sequence")) Then
                Return CType(mrowPage("Sequence"), Long)
            Else
                Return 0
            End If
        End Get
    End Property
    Public Overridable ReadOnly Property FormTemplateID() As Long
        Get
            If Not IsDBNull(mrowPage("FormTemplateID")) Then
                Return CType(mrowPage("FormTemplateID"), Long)
            Else
                Return 0
            End If
        End Get
    End Property
    ''' <summary>
    ''' Text columns are trimmed and give an empty string for DBNull, e.g. " P1 " returns "P1".
    ''' </summary>
    Public Overridable ReadOnly Property Code() As String
        Get
            If Not IsDBNull(mrowPage("Code")) Then
                Return Trim(CType(mrowPage("Code"), String))
            Else
                Return ""
            End If
        End Get
    End Property
    Public Overridable ReadOnly Property Name() As String
        Get
            If Not IsDBNull(mrowPage("Name")) Then
                Return Trim(CType(mrowPage("Name"), String))
            Else
                Return ""
            End If
        End Get
    End Property
    ''' <summary>
    ''' Reads the culture string ID column as text, trims it and converts it to Long, so a padded
    ''' value like " 42 " yields 42; DBNull gives 0.
    ''' </summary>
    Public Overridable ReadOnly Property DisplayCultureString() As Long
        Get
            If Not IsDBNull(mrowPage("DisplayCultureStringID")) Then
                Return CType(Trim(CType(mrowPage("DisplayCultureStringID"), String)), Long)
            Else
                Return 0
            End If
        End Get
    End Property
    Public Overridable ReadOnly Property Description() As String
        Get
            If Not IsDBNull(mrowPage("Description")) Then
                Return Trim(CType(mrowPage("Description"), String))
            Else
                Return ""
            End If
        End Get
    End Property
    Public Overridable ReadOnly Property FormTemplateName() As String
        Get
            If Not IsDBNull(mrowPage("FormTemplateID_Name")) Then
                Return CType(mrowPage("FormTemplateID_Name"), String)
            Else
                Return ""
            End If
        End Get
    End Property


    ''' <summary>
    ''' Builds the list only when it is Nothing or empty, so a page with no flows repeats both table
    ''' scans on each read. The Type argument does not filter: the list holds all of the page's
    ''' flows, and callers such as GetProcessFlow pick by type.
    ''' </summary>
    Public Overridable ReadOnly Property ProcessFlows(ByVal Type As WizardPageProcessFlow.WizardPageProcessFlowType) As List(Of WizardPageProcessFlow)
        Get
            If mcolProcessFlows Is Nothing OrElse mcolProcessFlows.Count <= 0 Then
                Dim sql As String, row As DataRow, pf As WizardPageProcessFlow, rowMBox As DataRow

                ' DataTable.Select filter; a page with a null ID filters on WizardPageID=0.
                sql = "WizardPageID=" & ID
                ' A new list replaces the old one before filling, so a rebuild never doubles
                ' entries.
                mcolProcessFlows = New List(Of WizardPageProcessFlow)

                'get all process flows associated with this wizard page
                For Each row In Wizard.CacheInstance.WizardPageProcessFlowsTable.Select(sql)
                    pf = New WizardPageProcessFlow(row, Me)
                    mcolProcessFlows.Add(pf)
                Next

                'now get all MessageBoxAction that runs PFs
                For Each rowMBox In Wizard.CacheInstance.WizardPageMessageBoxButtonActionTable.Select(sql)
                    ' IsNumeric rejects DBNull and non-numeric text, and the > 0 test drops zero
                    ' or negative IDs, so only actions that name a process flow are added; these
                    ' are wrapped as flows of this page from the action row.
                    If IsNumeric(rowMBox("ProcessFlowID")) Then
                        If CType(rowMBox("ProcessFlowID"), Long) > 0 Then
                            pf = New WizardPageProcessFlow(rowMBox, Me)
                            mcolProcessFlows.Add(pf)
                        End If
                    End If
                Next

            End If
            Return mcolProcessFlows
        End Get
    End Property

    ''' <summary>
    ''' Returns the first process flow for this page that matches the specified type.
    ''' </summary>
    ''' <param name="Type"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function GetProcessFlow(ByVal Type As WizardPageProcessFlow.WizardPageProcessFlowType) As WizardPageProcessFlow
        ' Scans the full list in order and returns the first match, so a page flow of the type
        ' wins over a message box action flow; Nothing when no flow has the type.
        For Each pf As WizardPageProcessFlow In Me.ProcessFlows(Type)
            If pf.Type = Type Then
                Return pf
            End If
        Next
        'if we have got here then this was not found
        Return Nothing
    End Function


    ''' <summary>
    ''' Brackets let Next, a keyword, serve as a member name; members take default values 0 to 5 in
    ''' declared order.
    ''' </summary>
    Public Enum PageMovementType
        Back
        [Next]
        Cancel
        Finish
        Help
        [Start]
    End Enum

End Class
