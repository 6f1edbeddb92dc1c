' Sub-types, dependencies and save history of the framework's generic entity: a small working replacement written for this project.
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices

Namespace BusinessLogic.GenericEntity

  Partial Public Class ZalleviaGenericEntityBase
    Private ReadOnly _subTypes As New Dictionary(Of String, ZalleviaSubTypeBase)(StringComparer.OrdinalIgnoreCase)

    Public ReadOnly Property EntityDisplayNameWCulture As String
      Get
        Return _entity.DisplayNameWCulture
      End Get
    End Property

    Public Function Save() As Boolean
      Return Save(False)
    End Function

    Public Function Save(ByRef errorText As String) As Boolean
      Dim saved = Save(False)
      errorText = LastError
      Return saved
    End Function

    ''' <summary>The record's sub-type records of that name (EntityLinks), read once and saved with the record.</summary>
    Public ReadOnly Property SubTypes(name As String) As ZalleviaSubTypeBase
      Get
        Dim found As ZalleviaSubTypeBase = Nothing
        If _subTypes.TryGetValue(name, found) Then Return found
        Dim link = _app.EntityLinks(EntityName).FirstOrDefault(Function(r) String.Equals(Convert.ToString(r("SubTypeName")), name, StringComparison.OrdinalIgnoreCase))
        If link Is Nothing Then Throw New ArgumentException(EntityName & " has no sub-type " & name, NameOf(name))
        found = New ZalleviaSubTypeBase(_app, Me, link)
        _subTypes(name) = found
        Return found
      End Get
    End Property

    ''' <summary>Called by Save once the record is stored: saves the sub-types read so far and records the save.</summary>
    Friend Sub AfterSave(adding As Boolean)
      For Each subType In _subTypes.Values
        subType.SaveRecords()
      Next
      Dim data As New DataAction(_app.UserCredentials)
      data.ExecuteNonQueryParametrized("INSERT INTO RecordHistory (EntityName, RecordID, Action, UserID, UserName, SavedAt) " &
        "VALUES (@Entity, @ID, @Action, @User, @Login, @When)", CommandType.Text,
        {data.GetDataParameter("@Entity", SqlDbType.NVarChar, EntityName), data.GetDataParameter("@ID", SqlDbType.BigInt, RecordID),
         data.GetDataParameter("@Action", SqlDbType.NVarChar, If(adding, "ADD", "UPDATE")),
         data.GetDataParameter("@User", SqlDbType.BigInt, _app.UserCredentials.ZalleviaUserID),
         data.GetDataParameter("@Login", SqlDbType.NVarChar, _app.UserCredentials.SQLLogin),
         data.GetDataParameter("@When", SqlDbType.DateTime, DateTime.Now)})
    End Sub
  End Class

  Partial Public Class ZalleviaGenericEntityFields
    ''' <summary>The position of the field of that name; -1 when the record has none.</summary>
    Public Overloads Function IndexOf(name As String) As Integer
      Dim field = Item(name)
      Return If(field Is Nothing, -1, IndexOf(field))
    End Function
  End Class

  Partial Public Class ZalleviaGenericEntityField
    Public ReadOnly Property EncryptData As Boolean
      Get
        Return _meta.EncryptData
      End Get
    End Property

    ''' <summary>The value as stored; nothing here encrypts it.</summary>
    Public ReadOnly Property EncryptedData As Object
      Get
        Return Value
      End Get
    End Property
  End Class

  Public Enum ZalleviaMoveObjectOptions
    None
  End Enum

  ''' <summary>
  ''' The records of a child entity whose link field holds the parent's ID, in sort-field order.
  ''' Changes are kept until the parent is saved.
  ''' </summary>
  Public Class ZalleviaSubTypeBase
    Implements IEnumerable(Of ZalleviaGenericEntityBase)

    Private ReadOnly _app As ZalleviaApplication
    Private ReadOnly _parent As ZalleviaGenericEntityBase
    Private ReadOnly _childEntity, _linkField, _sortField As String
    Private ReadOnly _items As New List(Of ZalleviaGenericEntityBase)
    Private ReadOnly _removed As New List(Of ZalleviaGenericEntityBase)

    Friend Sub New(app As ZalleviaApplication, parent As ZalleviaGenericEntityBase, link As DataRow)
      _app = app
      _parent = parent
      _childEntity = CStr(link("ChildEntity"))
      _linkField = CStr(link("LinkField"))
      _sortField = Convert.ToString(link("SortField"))
      If parent.RecordID <= 0 Then Return
      Dim sql = "SELECT [ID] FROM " & app.TableOf(_childEntity) & " WHERE [" & _linkField & "] = @ID ORDER BY " &
                If(_sortField = "", "", "[" & _sortField & "], ") & "[ID]"
      For Each row As DataRow In app.Query(sql, {app.Parameter("@ID", parent.RecordID)}).Rows
        _items.Add(app.GetEntityObject(_childEntity, CLng(row(0))))
      Next
    End Sub

    Public ReadOnly Property Count As Integer
      Get
        Return _items.Count
      End Get
    End Property

    Default Public ReadOnly Property Item(index As Integer) As ZalleviaGenericEntityBase
      Get
        Return _items(index)
      End Get
    End Property

    Public ReadOnly Property DisplayNameWithCulture As String
      Get
        Return _app.Entity(_childEntity).DisplayNameWCulture
      End Get
    End Property

    ''' <summary>A new child record linked to the parent, not yet in the collection.</summary>
    Public Function NewSubTypeRecord() As ZalleviaGenericEntityBase
      Dim record = _app.GetEntityObject(_childEntity, -1)
      If _parent.RecordID > 0 Then record.SetValue(_linkField, _parent.RecordID)
      If _sortField <> "" Then record.SetValue(_sortField, _items.Count)
      Return record
    End Function

    Public Function Add() As ZalleviaGenericEntityBase
      Dim record = NewSubTypeRecord()
      Add(record)
      Return record
    End Function

    Public Sub Add(record As ZalleviaGenericEntityBase)
      _items.Add(record)
    End Sub

    Public Sub Remove(record As ZalleviaGenericEntityBase)
      If _items.Remove(record) AndAlso record.RecordID > 0 Then _removed.Add(record)
    End Sub

    Public Sub Clear()
      _removed.AddRange(_items.Where(Function(r) r.RecordID > 0))
      _items.Clear()
    End Sub

    Public Function GetValue(index As Integer, fieldName As String) As Object
      Return _items(index).GetValue(fieldName)
    End Function

    ''' <summary>The first record whose field holds the value; Nothing when none does.</summary>
    Public Function Find(fieldName As String, value As Object) As ZalleviaGenericEntityBase
      Return _items.FirstOrDefault(Function(r) Convert.ToString(r.GetValue(fieldName)) = Convert.ToString(value))
    End Function

    Public Sub MoveObject(fromIndex As Integer, toIndex As Integer, options As ZalleviaMoveObjectOptions)
      Dim record = _items(fromIndex)
      _items.RemoveAt(fromIndex)
      _items.Insert(Math.Min(toIndex, _items.Count), record)
    End Sub

    ''' <summary>Deletes the removed records, then stores the others with the parent's ID and their position in the sort field.</summary>
    Friend Sub SaveRecords()
      For Each record In _removed
        Dim message = ""
        If Not _app.DeleteEntityRecord(_childEntity, record.RecordID, message) Then Throw New InvalidOperationException(message)
      Next
      _removed.Clear()
      For i = 0 To _items.Count - 1
        Dim record = _items(i)
        If record.RecordID <= 0 Then record.SetValue(_linkField, _parent.RecordID)
        If _sortField <> "" AndAlso Convert.ToString(record.GetValue(_sortField)) <> CStr(i) Then record.SetValue(_sortField, i)
        If (record.IsDirty OrElse record.RecordID <= 0) AndAlso Not record.Save(False) Then Throw New InvalidOperationException(record.LastError)
      Next
    End Sub

    ''' <summary>Walks a copy, so that a caller may remove records while it walks.</summary>
    Public Function GetEnumerator() As IEnumerator(Of ZalleviaGenericEntityBase) Implements IEnumerable(Of ZalleviaGenericEntityBase).GetEnumerator
      Return _items.ToList().GetEnumerator()
    End Function

    Private Function GetEnumeratorUntyped() As IEnumerator Implements IEnumerable.GetEnumerator
      Return GetEnumerator()
    End Function
  End Class

  ''' <summary>The records of other entities that reference one record (EntityLinks without a sub-type name).</summary>
  Public Class EntityDependenciesBase
    Inherits List(Of EntityDependency)
  End Class

  Public Class EntityDependency
    Public Property EntityName As String
    Public Property RecordID As Long
    Public Property RecordName As String
  End Class

End Namespace
