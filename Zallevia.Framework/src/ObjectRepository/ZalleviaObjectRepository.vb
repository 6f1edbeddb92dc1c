Imports System.IO
Imports Zallevia.Framework.DataServices

Namespace ObjectRepository

  ''' <summary>Objects (assemblies, images, help files) stored in the database by name.</summary>
  Public Class ZalleviaObjectRepository
    Private ReadOnly _credentials As UserCredentials

    Public Sub New(credentials As UserCredentials)
      _credentials = credentials
    End Sub

    ''' <summary>Writes the stored object into a local folder and returns the file's path.</summary>
    Public Function RetrieveObjectByName(name As String) As String
      Dim data As New DataAction(_credentials)
      ' The name is sent as a parameter, and the read goes through no cache, so each call gets the
      ' content as it is now.
      Dim rows = data.GetDataTableParametrized("SELECT FileName, Content FROM ObjectRepository WHERE Name = @Name",
        CommandType.Text, {data.GetDataParameter("@Name", SqlDbType.NVarChar, name)}).Rows
      If rows.Count = 0 Then Throw New ZalleviaObjectRepositoryObjectNotFoundException(name)
      ' Every object lands in one shared temp subfolder, so two objects stored under the same file
      ' name overwrite each other's file.
      Dim folder = Path.Combine(Path.GetTempPath(), "ZalleviaObjects")
      Directory.CreateDirectory(folder)
      ' Path.GetFileName drops any folders in the stored file name, keeping the written file
      ' inside that subfolder.
      Dim file = Path.Combine(folder, Path.GetFileName(CStr(rows(0)("FileName"))))
      ' Content must hold a byte array; a null Content fails the cast.
      IO.File.WriteAllBytes(file, CType(rows(0)("Content"), Byte()))
      Return file
    End Function
  End Class

  Public Class ZalleviaObjectRepositoryObjectNotFoundException
    Inherits Exception

    Public Sub New(name As String)
      MyBase.New("The object repository holds no object named " & name & ".")
    End Sub
  End Class

End Namespace
