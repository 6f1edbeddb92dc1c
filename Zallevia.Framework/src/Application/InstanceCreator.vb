Imports System.IO
Imports System.Reflection

Namespace Application

  ''' <summary>Creates objects named by assembly and class, as the metadata names them.</summary>
  Public Module InstanceCreator

    ''' <summary>The assembly is found among those loaded, by its name, or as a file path.</summary>
    Public Function CreateInstanceFromName(assemblyName As String, className As String) As Object
      Dim name = Path.GetFileNameWithoutExtension(assemblyName)
      Dim found = AppDomain.CurrentDomain.GetAssemblies().FirstOrDefault(
        Function(a) String.Equals(a.GetName().Name, name, StringComparison.OrdinalIgnoreCase))
      If found Is Nothing Then
        found = If(File.Exists(assemblyName), Assembly.LoadFrom(assemblyName), Assembly.Load(assemblyName))
      End If
      Dim type = found.GetType(className, True, True)
      Return Activator.CreateInstance(type)
    End Function

    Public Function CreateInstance(assemblyName As String, typeName As String) As Object
      Return CreateInstanceFromName(assemblyName, typeName)
    End Function

  End Module

End Namespace
