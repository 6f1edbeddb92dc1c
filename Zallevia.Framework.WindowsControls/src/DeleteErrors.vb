''' <summary>
''' Keeps a list of failure entries, each a DeleteError holding a record ID, a description and an
''' optional dependencies object. Add builds the entry and appends it, so entries stay in insertion
''' order and a repeated ID gives a second entry. Count and the zero-based default Item read them
''' back, and HasDependencies on an entry is true only when a dependencies object was given and its
''' Count is above zero.
''' </summary>
Public Class DeleteErrors
    Private mcolErrors As ArrayList
    Public Sub New()
        mcolErrors = New ArrayList()
    End Sub

    Public Sub Add(ByVal RecordID As Long, ByVal ErrorDescription As String, ByVal dependencies As Zallevia.Framework.BusinessLogic.GenericEntity.EntityDependenciesBase)
        Dim oError As New DeleteError(RecordID, ErrorDescription, dependencies)
        mcolErrors.Add(oError)
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Return mcolErrors.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Index As Integer) As DeleteError
        Get
            ' Index is zero-based; the cast cannot fail because Add is the only way entries enter
            ' the list.
            Return CType(mcolErrors(Index), DeleteError)
        End Get
    End Property

End Class

Public Class DeleteError
    Private mlngRecordID As Long
    Private mstrErrorDescription As String
    Private mobjEntityDependencies As Zallevia.Framework.BusinessLogic.GenericEntity.EntityDependenciesBase = Nothing

    Public Sub New(ByVal RecordID As Long, ByVal ErrorDescription As String, ByVal Dependencies As Zallevia.Framework.BusinessLogic.GenericEntity.EntityDependenciesBase)
        mlngRecordID = RecordID
        mstrErrorDescription = ErrorDescription
        mobjEntityDependencies = Dependencies
    End Sub

    Public ReadOnly Property RecordID() As Long
        Get
            Return mlngRecordID
        End Get
    End Property

    Public ReadOnly Property ErrorDescription() As String
        Get
            Return mstrErrorDescription
        End Get
    End Property

    Public ReadOnly Property Dependencies() As Zallevia.Framework.BusinessLogic.GenericEntity.EntityDependenciesBase
        Get
            Return mobjEntityDependencies
        End Get
    End Property

    Public ReadOnly Property HasDependencies() As Boolean
        Get
            ' Nothing gives False, an empty dependencies object gives False, and one with Count 2
            ' gives True.
            If mobjEntityDependencies Is Nothing Then
                Return False
            Else
                If mobjEntityDependencies.Count = 0 Then
                    Return False
                Else
                    Return True
                End If
            End If
        End Get
    End Property

End Class
