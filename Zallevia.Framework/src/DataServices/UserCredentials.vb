Namespace DataServices

  ''' <summary>The signed-in user's identity and settings, handed to every data and UI service.</summary>
  Public Class UserCredentials
    ''' <summary>
    ''' The -1 and empty defaults hold until sign-in sets them; WebGlobal fills only ZalleviaUserID,
    ''' SQLLogin and CultureID from the settings, leaving the rest at these defaults.
    ''' </summary>
    Public Property ZalleviaUserID As Long = -1
    Public Property SQLLogin As String = ""
    Public Property CultureID As Integer = -1
    Public Property EntitiesDatabase As String = ""
    Public Property UsersDatabase As String = ""
    Public Property Server As String = ""
    Public Property SysAdminUser As Boolean
    ''' <summary>
    ''' UI cannot be replaced, but its settings object can be changed; ColorScheme starts at
    ''' OfficeXP.
    ''' </summary>
    Public ReadOnly Property UI As New UserInterfaceSettings
  End Class

  Public Class UserInterfaceSettings
    Public Property ColorScheme As ZalleviaColorScheme = ZalleviaColorScheme.OfficeXP
  End Class

  Public Enum ZalleviaColorScheme
    OfficeXP
    WindowsXP
    OfficeSilver
  End Enum

End Namespace
