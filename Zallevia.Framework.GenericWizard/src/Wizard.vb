Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ExceptionManagement

''' <summary>
''' This class is used to represent information about,  and create instances of (which is typically done from user interface code), a given wizard.
''' </summary>
''' <remarks></remarks>
Public Class Wizard
  ''' <summary>
  ''' Source row for every property below; each getter reads one column of it, returning a default
  ''' such as -1, "" or False when the column holds DBNull.
  ''' </summary>
  Private _wizardDataRow As DataRow
  ''' <summary>
  ''' Supplies the Application (credentials and database names), the ObjectRepository that resolves
  ''' stored object names, and the WizardPagesTable from which Pages is built.
  ''' </summary>
  Private _cacheInstance As WizardMetadataCache

#Region ".ctor"
  ''' <summary>
  ''' Friend, so only code inside this assembly can create a Wizard; the row and cache are stored as
  ''' given and never replaced afterwards.
  ''' </summary>
  Friend Sub New(ByVal WizardDataRow As DataRow, ByVal CacheInstance As WizardMetadataCache)
    _wizardDataRow = WizardDataRow
    _cacheInstance = CacheInstance
  End Sub
#End Region


  ''' <summary>
  ''' Returns if the wizard's settings permits it to run
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks>This method uses the wizard's settings to determine whether it is enabled to run, based on state, dates, etc..</remarks>
  Public Overridable Function CanUserRunWizard() As Boolean

    ' Uses the ID of the user in the application's current credentials, so both overloads share
    ' one per-user result cache.
    Return CanUserRunWizard(CacheInstance.Application.UserCredentials.ZalleviaUserID)

  End Function
  ''' <summary>
  ''' Per-user results of the permission query, keyed by user ID; entries are added but never
  ''' removed here, so a result stays fixed for the lifetime of this Wizard object.
  ''' </summary>
  Private ReadOnly _canUserRunCache As New Concurrent.ConcurrentDictionary(Of Long, Boolean)
  ''' <summary>
  ''' Serialises the database lookup, so concurrent callers asking about an uncached user run the
  ''' stored procedure once rather than once each.
  ''' </summary>
  Private ReadOnly _cacheLocker As New Object

  ''' <summary>
  ''' Returns if the wizard grants execution permission for the passed in user
  ''' </summary>
  ''' <param name="UserID">The UserID to check</param>
  ''' <returns></returns>
  ''' <remarks>This method uses the wizard's settings to determine whether it is enabled to run for the user</remarks>
  Public Overridable Function CanUserRunWizard(ByVal UserID As Long) As Boolean
    ' check cache first
    Dim result As Boolean = False

    ' Lock-free fast path: once a user's result is cached, later calls return it without taking
    ' the lock or touching the database.
    If _canUserRunCache.ContainsKey(UserID) Then
      result = _canUserRunCache(UserID)
      Return result
    End If

    SyncLock _cacheLocker
      ' Checked again under the lock because another thread may have stored this user's result
      ' while the current one was waiting; without it the query would run twice.
      If _canUserRunCache.ContainsKey(UserID) Then
        result = _canUserRunCache(UserID)
        Return result
      End If

      Dim dataAction As New DataAction(CacheInstance.Application.UserCredentials)
      ' The bound 2 makes a three-element array (indexes 0 to 2): wizard ID, user ID and the
      ' output flag.
      Dim paramVerify(2) As IDataParameter
      paramVerify(0) = dataAction.GetDataParameter("@WizardID", SqlDbType.BigInt, Me.ID)
      paramVerify(1) = dataAction.GetDataParameter("@UserID", SqlDbType.BigInt, UserID)
      paramVerify(2) = dataAction.GetDataParameter("@Authorized", SqlDbType.Bit)
      ' The stored procedure writes its yes/no answer into this parameter; it is read back after
      ' the call.
      paramVerify(2).Direction = ParameterDirection.Output
      ' The target database name comes from the application for the "Wizards" entity and is joined
      ' to the procedure name with "..", so the procedure is called in that database's default
      ' schema.
      dataAction.ExecuteNonQueryParametrized(CacheInstance.Application.GetEntityBaseDatabase("Wizards") & "..spCanUserRunWizard", CommandType.StoredProcedure, _
              paramVerify)
      ' When the output is Nothing or DBNull, result stays False and nothing is cached, so the
      ' next call for that user runs the query again instead of keeping a denial.
      If paramVerify(2).Value IsNot Nothing AndAlso Not IsDBNull(paramVerify(2).Value) Then
        result = CType(paramVerify(2).Value, Boolean)

        ' TryAdd cannot collide here, because the lock is held and the key was just found to be
        ' absent.
        _canUserRunCache.TryAdd(UserID, result)
      End If
    End SyncLock

    ' Reached after leaving the lock; it returns either the fresh database answer or False when
    ' the procedure gave no value.
    Return result
  End Function

  ''' <summary>
  ''' Builds the processor that carries out the wizard's actions and gives it the cache's
  ''' Application; a custom class is used only when all three of ProcessorObject, ProcessorClass and
  ''' ProcessorAssembly are non-empty, and otherwise the base WizardProcessor is used.
  ''' </summary>
  Public Overridable Function GetProcessorObject() As WizardProcessor
    Try
      ' check for custom processor object
      If Len(ProcessorObject) > 0 AndAlso Len(ProcessorClass) > 0 AndAlso Len(ProcessorAssembly) > 0 Then
        ' we have a valid custom processor, let's load it
        ' retrieve object just to make sure it's valid
        CacheInstance.ObjectRepository.RetrieveObjectByName(ProcessorObject)

        ' Reached only after the repository lookup above has returned without throwing; a failed
        ' lookup, a failed load or a failed cast all land in the Catch.
        Dim ProcObj As WizardProcessor = CType(CreateInstanceFromName(ProcessorAssembly, ProcessorClass), WizardProcessor)
        ' Set on both branches so every processor returned can reach the application's services.
        ProcObj.Application = CacheInstance.Application
        Return ProcObj
      Else
        ' return default processor
        Dim ProcObj As WizardProcessor = New WizardProcessor()
        ProcObj.Application = CacheInstance.Application
        Return ProcObj
      End If
    Catch ex As Exception
      ' Failures are published rather than thrown, so callers must be ready for Nothing instead of
      ' an exception.
      ExceptionManager.Publish(ex)
      Return Nothing
    End Try
  End Function

  ''' <summary>
  ''' Returns an instance of the configured desktop renderer class, typed as Object so the caller
  ''' casts it to whatever type it expects.
  ''' </summary>
  Public Overridable Function GetWindowsRenderer() As Object
    Try
      ' All three settings must be present; if any one is empty, the method returns Nothing
      ' without doing a lookup.
      If Len(WindowsObject) > 0 AndAlso Len(WindowsClass) > 0 AndAlso Len(WindowsAssembly) > 0 Then
        ' retrieve object just to make sure it's valid
        CacheInstance.ObjectRepository.RetrieveObjectByName(WindowsObject)
        Return CreateInstanceFromName(WindowsAssembly, WindowsClass)
      Else
        ' Nothing here means no renderer is configured, which the caller cannot tell apart from
        ' the failure case below.
        Return Nothing
      End If
    Catch ex As Exception
      ExceptionManager.Publish(ex)
      Return Nothing
    End Try
  End Function

  ''' <summary>
  ''' Same steps as GetWindowsRenderer, but driven by the Web* columns.
  ''' </summary>
  Public Overridable Function GetWebRenderer() As Object
    Try
      If Len(WebObject) > 0 AndAlso Len(WebClass) > 0 AndAlso Len(WebAssembly) > 0 Then
        ' retrieve object just to make sure it's valid
        CacheInstance.ObjectRepository.RetrieveObjectByName(WebObject)
        Return CreateInstanceFromName(WebAssembly, WebClass)
      Else
        Return Nothing
      End If
    Catch ex As Exception
      ExceptionManager.Publish(ex)
      Return Nothing
    End Try
  End Function

  ''' <summary>
  ''' The mode properties below parse the stored column text by member name, so renaming a member
  ''' changes which stored values are recognised.
  ''' </summary>
  Public Enum WizardCancelMode
    CloseForm = 1
    RunProcessFlow = 2
    CloseAndRunProcessFlow = 3
  End Enum

  ''' <summary>
  ''' Enum that represents the behavior of the Wizard After the final step completes. 
  ''' Note that  the "AndRunProcessFlow" variants will run the entity save operation on the last page and also kick off the wizard's configured finish flow.
  ''' </summary>
  ''' <remarks>This is typically handled by an instance of the <see cref="WizardProcessor"/> implementation indicated by <see cref="Me.ProcessorClass"/></remarks>
  Public Enum WizardFinishMode
    ''' <summary>
    ''' Returned by FinishMode when the stored text cannot be parsed.
    ''' </summary>
    SaveEntity = 1
    RunProcessFlow = 2
    SaveAndRunProcessFlow = 3
  End Enum

  ''' <summary>
  ''' The WizardStartMode determines what to do when the wizard "starts".  It can be started
  ''' prior to running the ShowWizard method for UI implementations or MoveStepNext or during ShowWizard for non-UI implementations.
  ''' This is a legacy artifact that currently has only one option, and exists primarily to provide categorical compatibility for how the wizard starts, ends, etc.
  ''' </summary>
  ''' <remarks></remarks>
  Public Enum WizardStartMode
    ''' <summary>
    ''' The only member, and so also the StartMode fallback.
    ''' </summary>
    StartAndRunProcessFlow = 1
  End Enum

  Public Enum WizardImageDisplayMode As Integer
    ''' <summary>
    ''' Zero value, returned by ImageDisplayMode when parsing fails or the column is DBNull.
    ''' </summary>
    None = 0
    AllPages = 1
    FirstPageOnly = 2
  End Enum
  Public Enum WizardScope
    ''' <summary>
    ''' Bracketed because Global is a reserved word in Visual Basic; it is the Scope fallback.
    ''' </summary>
    [Global] = 0
    Application = 1
    Entity = 2
  End Enum

  ''' <summary>
  ''' Returns the associated (child of this) wizard's instance of <see cref="WizardMetadataCache"/>
  ''' </summary>
  Public Overridable ReadOnly Property CacheInstance() As WizardMetadataCache
    Get
      ' The same cache object passed to the constructor; the pages built in Pages get this Wizard
      ' and reach it through here.
      Return _cacheInstance
    End Get
  End Property

  ''' <summary>
  ''' -1 stands for a DBNull ID; Pages and the permission query both pass this value on unchanged.
  ''' </summary>
  Public Overridable ReadOnly Property ID() As Long
    Get
      If IsDBNull(_wizardDataRow("ID")) = False Then
        Return CLng(_wizardDataRow("ID"))
      End If
      Return -1
    End Get
  End Property

  Public Overridable ReadOnly Property Name() As String
    Get
      If IsDBNull(_wizardDataRow("Name")) = False Then
        Return CStr(_wizardDataRow("Name"))
      End If
      Return ""
    End Get
  End Property


  ''' <summary>
  ''' Reads the NameCultureStringID column, with -1 meaning no culture string is set.
  ''' </summary>
  Public Overridable ReadOnly Property NameCultureID() As Long
    Get
      If IsDBNull(_wizardDataRow("NameCultureStringID")) = False Then
        Return CLng(_wizardDataRow("NameCultureStringID"))
      End If
      Return -1
    End Get
  End Property


  Public Overridable ReadOnly Property DescriptionCultureID() As Long
    Get
      If IsDBNull(_wizardDataRow("DescriptionCultureStringID")) = False Then
        Return CLng(_wizardDataRow("DescriptionCultureStringID"))
      End If
      Return -1
    End Get
  End Property
  ''' <summary>
  ''' Trimmed, unlike Name, so padding stored in the column does not reach the UI.
  ''' </summary>
  Public Overridable ReadOnly Property Description() As String
    Get
      If IsDBNull(_wizardDataRow("Description")) = False Then
        Return Trim(CStr(_wizardDataRow("Description")))
      End If
      Return ""
    End Get
  End Property

  ''' <summary>
  ''' -1 means no target entity ID is stored; the same convention holds for the process-flow IDs
  ''' below.
  ''' </summary>
  Public Overridable ReadOnly Property TargetEntityID() As Long
    Get
      If IsDBNull(_wizardDataRow("TargetEntityID")) = False Then
        Return CLng(_wizardDataRow("TargetEntityID"))
      End If

      Return -1
    End Get
  End Property
  Public Overridable ReadOnly Property FinishProcessFlowID() As Long
    Get
      If IsDBNull(_wizardDataRow("FinishProcessFlowID")) = False Then
        Return CLng(_wizardDataRow("FinishProcessFlowID"))
      End If

      Return -1
    End Get
  End Property
  Public Overridable ReadOnly Property CancelProcessFlowID() As Long
    Get
      If IsDBNull(_wizardDataRow("CancelProcessFlowID")) = False Then
        Return CLng(_wizardDataRow("CancelProcessFlowID"))
      End If

      Return -1
    End Get
  End Property
  Public Overridable ReadOnly Property StartProcessFlowID() As Long
    Get
      If IsDBNull(_wizardDataRow("StartProcessFlowID")) = False Then
        Return CLng(_wizardDataRow("StartProcessFlowID"))
      End If

      Return -1
    End Get
  End Property
  Public Overridable ReadOnly Property TargetEntity() As String
    Get
      If IsDBNull(_wizardDataRow("TargetEntity")) = False Then
        Return CStr(_wizardDataRow("TargetEntity"))
      End If
      Return ""
    End Get
  End Property
  Public Overridable ReadOnly Property Icon() As String
    Get
      If IsDBNull(_wizardDataRow("Icon")) = False Then
        Return CStr(_wizardDataRow("Icon"))
      End If
      Return ""
    End Get
  End Property
  ''' <summary>
  ''' Returns the Icon as an object from the Icon property
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks>This property uses the wizards instance of <see cref="WizardMetadataCache.ObjectRepository"/> ofr its Object Repository</remarks>
  Public Overridable ReadOnly Property IconObject() As System.Drawing.Icon
    Get
      ' Resolves the trimmed icon name through the object repository and builds the bitmap from
      ' what it returns, then wraps that bitmap's icon handle in an Icon; Nothing when the column
      ' is DBNull or empty.
      If IsDBNull(_wizardDataRow("Icon")) = False AndAlso _wizardDataRow("Icon").ToString.Length > 0 Then
        Dim bmp As New Bitmap(CacheInstance.ObjectRepository.RetrieveObjectByName(CStr(_wizardDataRow("Icon")).Trim))

        Return System.Drawing.Icon.FromHandle(bmp.GetHicon)
      End If
      Return Nothing
    End Get
  End Property

  Public Overridable ReadOnly Property WizardImage() As String
    Get
      If IsDBNull(_wizardDataRow("WizardImage")) = False Then
        Return CStr(_wizardDataRow("WizardImage"))
      End If
      Return ""
    End Get
  End Property
  Public Overridable ReadOnly Property WizardImageObject() As Image
    Get
      ' Resolves the untrimmed WizardImage name through the repository and returns a new Bitmap
      ' each time it is read.
      If IsDBNull(_wizardDataRow("WizardImage")) = False AndAlso _wizardDataRow("WizardImage").ToString.Length > 0 Then
        Return New Bitmap(CacheInstance.ObjectRepository.RetrieveObjectByName(CStr(_wizardDataRow("WizardImage"))))
      End If
      Return Nothing
    End Get
  End Property

  Public Overridable ReadOnly Property AllowModify() As Boolean
    Get
      ' The rule for every flag below: True only when the column is not DBNull, its text is not
      ' empty and it converts to True; any other value gives False.
      If IsDBNull(_wizardDataRow("AllowModify")) = False AndAlso _wizardDataRow("AllowModify").ToString.Length > 0 AndAlso CBool(_wizardDataRow("AllowModify")) = True Then
        Return True
      End If
      Return False
    End Get
  End Property
  Public Overridable ReadOnly Property ShowFirstStep() As Boolean
    Get
      If IsDBNull(_wizardDataRow("ShowFirstStep")) = False AndAlso _wizardDataRow("ShowFirstStep").ToString.Length > 0 AndAlso CBool(_wizardDataRow("ShowFirstStep")) = True Then
        Return True
      End If
      Return False
    End Get
  End Property

#Region "Buttons"

  ''' <summary>
  ''' The button flags in this region are read separately, so each button can be shown or hidden on
  ''' its own.
  ''' </summary>
  Public Overridable ReadOnly Property ShowHelp() As Boolean
    Get
      If IsDBNull(_wizardDataRow("ShowHelp")) = False AndAlso _wizardDataRow("ShowHelp").ToString.Length > 0 AndAlso CBool(_wizardDataRow("ShowHelp")) = True Then
        Return True
      End If
      Return False
    End Get
  End Property
  Public Overridable ReadOnly Property ShowCancel() As Boolean
    Get
      If IsDBNull(_wizardDataRow("ShowCancel")) = False AndAlso _wizardDataRow("ShowCancel").ToString.Length > 0 AndAlso CBool(_wizardDataRow("ShowCancel")) = True Then
        Return True
      End If
      Return False
    End Get
  End Property
  Public Overridable ReadOnly Property ShowBack() As Boolean
    Get
      If IsDBNull(_wizardDataRow("ShowBack")) = False AndAlso _wizardDataRow("ShowBack").ToString.Length > 0 AndAlso CBool(_wizardDataRow("ShowBack")) = True Then
        Return True
      End If
      Return False
    End Get
  End Property

  Public Overridable ReadOnly Property ShowNext() As Boolean
    Get
      If IsDBNull(_wizardDataRow("ShowNext")) = False AndAlso _wizardDataRow("ShowNext").ToString.Length > 0 AndAlso CBool(_wizardDataRow("ShowNext")) = True Then
        Return True
      End If
      Return False
    End Get
  End Property

  Public Overridable ReadOnly Property ShowFinish() As Boolean
    Get
      If IsDBNull(_wizardDataRow("ShowFinish")) = False AndAlso _wizardDataRow("ShowFinish").ToString.Length > 0 AndAlso CBool(_wizardDataRow("ShowFinish")) = True Then
        Return True
      End If
      Return False
    End Get
  End Property

#End Region


  Public Overridable ReadOnly Property IsModal() As Boolean
    Get
      If IsDBNull(_wizardDataRow("IsModal")) = False AndAlso _wizardDataRow("IsModal").ToString.Length > 0 AndAlso CBool(_wizardDataRow("IsModal")) = True Then
        Return True
      End If
      Return False
    End Get
  End Property
  Public Overridable ReadOnly Property ShowStepList() As Boolean
    Get
      If IsDBNull(_wizardDataRow("ShowStepList")) = False AndAlso _wizardDataRow("ShowStepList").ToString.Length > 0 AndAlso CBool(_wizardDataRow("ShowStepList")) = True Then
        Return True
      End If
      Return False
    End Get
  End Property
  Public Overridable ReadOnly Property ShowInTaskBar() As Boolean
    Get
      If IsDBNull(_wizardDataRow("ShowInTaskBar")) = False AndAlso _wizardDataRow("ShowInTaskBar").ToString.Length > 0 AndAlso CBool(_wizardDataRow("ShowInTaskBar")) = True Then
        Return True
      End If
      Return False
    End Get
  End Property
  Public Overridable ReadOnly Property ShowIcon() As Boolean
    Get
      If IsDBNull(_wizardDataRow("ShowIcon")) = False AndAlso _wizardDataRow("ShowIcon").ToString.Length > 0 AndAlso CBool(_wizardDataRow("ShowIcon")) = True Then
        Return True
      End If
      Return False
    End Get
  End Property
  Public Overridable ReadOnly Property ShowMinimizeButton() As Boolean
    Get
      If IsDBNull(_wizardDataRow("ShowMinimizeButton")) = False AndAlso _wizardDataRow("ShowMinimizeButton").ToString.Length > 0 AndAlso CBool(_wizardDataRow("ShowMinimizeButton")) = True Then
        Return True
      End If
      Return False
    End Get
  End Property
  Public Overridable ReadOnly Property ShowMaximizeButton() As Boolean
    Get
      If IsDBNull(_wizardDataRow("ShowMaximizeButton")) = False AndAlso _wizardDataRow("ShowMaximizeButton").ToString.Length > 0 AndAlso CBool(_wizardDataRow("ShowMaximizeButton")) = True Then
        Return True
      End If
      Return False
    End Get
  End Property
  Public Overridable ReadOnly Property AskUserToRepeat() As Boolean
    Get
      If IsDBNull(_wizardDataRow("AskUserToRepeat")) = False AndAlso _wizardDataRow("AskUserToRepeat").ToString.Length > 0 AndAlso CBool(_wizardDataRow("AskUserToRepeat")) = True Then
        Return True
      End If
      Return False
    End Get
  End Property
  Public Overridable ReadOnly Property Resizable() As Boolean
    Get
      If IsDBNull(_wizardDataRow("Resizable")) = False AndAlso _wizardDataRow("Resizable").ToString.Length > 0 AndAlso CBool(_wizardDataRow("Resizable")) = True Then
        Return True
      End If
      Return False
    End Get

  End Property
  ''' <summary>
  ''' Width is returned as Long and Height as Integer; both fall back to 0 when DBNull.
  ''' </summary>
  Public Overridable ReadOnly Property Width() As Long
    Get
      If IsDBNull(_wizardDataRow("Width")) = False Then
        Return CLng(_wizardDataRow("Width"))
      End If
      Return 0
    End Get
  End Property


  ''' <summary>
  ''' Reading this loads Pages if it has not been loaded yet, then keeps the largest page height;
  ''' e.g. pages of 300, 450 and 400 give 450, and a wizard with no pages gives 0.
  ''' </summary>
  Public Overridable ReadOnly Property PageMaxHeight() As Integer
    Get
      Dim height As Integer = 0
      For Each pageObj As WizardPage In Me.Pages()
        If height < pageObj.Height Then
          ' The comparison uses the page's own Height value, and the result is converted to
          ' Integer only when it is stored.
          height = CInt(pageObj.Height)
        End If
      Next
      Return height
    End Get
  End Property

  ''' <summary>
  ''' Same scan as PageMaxHeight, using each page's Width.
  ''' </summary>
  Public Overridable ReadOnly Property PageMaxWidth() As Integer
    Get
      Dim width As Integer = 0
      For Each pageObj As WizardPage In Me.Pages()
        If width < pageObj.Width Then
          width = CInt(pageObj.Width)
        End If
      Next
      Return width
    End Get
  End Property

  Public Overridable ReadOnly Property Height() As Integer
    Get
      If IsDBNull(_wizardDataRow("Height")) = False Then
        Return CInt(_wizardDataRow("Height"))
      End If
      Return 0
    End Get
  End Property

  Public Overridable ReadOnly Property ImageDisplayMode() As WizardImageDisplayMode
    Get
      Try
        ' Trims the text and removes inner spaces, so "First Page Only" becomes "FirstPageOnly"
        ' and the case-insensitive parse matches FirstPageOnly; a DBNull column makes CStr throw,
        ' which sends control to the Catch.
        Dim value As String = Trim(CStr(_wizardDataRow("ImageDisplayMode"))).Replace(" ", "")
        ' Enum.Parse also accepts numeric text, so a stored "2" also gives FirstPageOnly.
        Return CType([System].Enum.Parse(GetType(WizardImageDisplayMode), value, True), WizardImageDisplayMode)
      Catch ex As Exception
        ' A bad or missing value is published and replaced with None rather than stopping the
        ' wizard from loading.
        ExceptionManager.Publish(ex)
        Return WizardImageDisplayMode.None
      End Try
    End Get
  End Property
  Public Overridable ReadOnly Property CancelMode() As WizardCancelMode
    Get
      Try
        ' Same normalisation as ImageDisplayMode; unparsable text falls back to CloseForm.
        Dim value As String = Trim(CStr(_wizardDataRow("CancelMode"))).Replace(" ", "")
        Return CType([System].Enum.Parse(GetType(WizardCancelMode), value, True), WizardCancelMode)
      Catch ex As Exception
        ExceptionManager.Publish(ex)
        Return WizardCancelMode.CloseForm
      End Try
    End Get
  End Property
  Public Overridable ReadOnly Property StartMode() As WizardStartMode
    Get
      Try
        ' Normalised the same way; any failure yields the single StartAndRunProcessFlow member.
        Dim value As String = Trim(CStr(_wizardDataRow("StartMode"))).Replace(" ", "")
        Return CType([System].Enum.Parse(GetType(WizardStartMode), value, True), WizardStartMode)
      Catch ex As Exception
        ExceptionManager.Publish(ex)
        Return WizardStartMode.StartAndRunProcessFlow
      End Try
    End Get

  End Property
  Public Overridable ReadOnly Property FinishMode() As WizardFinishMode
    Get
      Try
        ' "Save And Run Process Flow" normalises to SaveAndRunProcessFlow; failures fall back to
        ' SaveEntity.
        Dim value As String = Trim(CStr(_wizardDataRow("FinishMode"))).Replace(" ", "")
        Return CType([System].Enum.Parse(GetType(WizardFinishMode), value, True), WizardFinishMode)
      Catch ex As Exception
        ExceptionManager.Publish(ex)
        Return WizardFinishMode.SaveEntity
      End Try
    End Get

  End Property

  Public Overridable ReadOnly Property Scope() As WizardScope
    Get
      Try
        ' Only trimmed, with no removal of inner spaces; this is harmless here because no
        ' WizardScope member name contains more than one word.
        Dim value As String = Trim(CStr(_wizardDataRow("Scope")))
        Return CType([System].Enum.Parse(GetType(WizardScope), value, True), WizardScope)
      Catch ex As Exception
        ExceptionManager.Publish(ex)
        Return WizardScope.[Global]
      End Try
    End Get
  End Property
  ''' <summary>
  ''' -1 when no entity is stored; the same holds for ApplicationID below.
  ''' </summary>
  Public Overridable ReadOnly Property EntityID() As Long
    Get
      If IsDBNull(_wizardDataRow("EntityID")) = False Then
        Return CLng(_wizardDataRow("EntityID"))
      End If
      Return -1
    End Get
  End Property
  Public Overridable ReadOnly Property ApplicationID() As Long
    Get
      If IsDBNull(_wizardDataRow("ApplicationID")) = False Then
        Return CLng(_wizardDataRow("ApplicationID"))
      End If
      Return -1
    End Get
  End Property
  ''' <summary>
  ''' The repository name that GetProcessorObject checks before loading the class; the class and
  ''' assembly settings below are trimmed the same way.
  ''' </summary>
  Public Overridable ReadOnly Property ProcessorObject() As String
    Get
      If IsDBNull(_wizardDataRow("ProcessorObject")) = False Then
        Return Trim(CStr(_wizardDataRow("ProcessorObject")))
      End If
      Return ""
    End Get
  End Property
  Public Overridable ReadOnly Property ProcessorClass() As String
    Get
      If IsDBNull(_wizardDataRow("ProcessorClass")) = False Then
        Return Trim(CStr(_wizardDataRow("ProcessorClass")))
      End If
      Return ""
    End Get
  End Property
  Public Overridable ReadOnly Property ProcessorAssembly() As String
    Get
      If IsDBNull(_wizardDataRow("ProcessorAssembly")) = False Then
        Return Trim(CStr(_wizardDataRow("ProcessorAssembly")))
      End If
      Return ""
    End Get
  End Property
  ''' <summary>
  ''' The Windows* and Web* settings feed the two renderer factories and follow the same trimmed,
  ''' empty-when-null rule.
  ''' </summary>
  Public Overridable ReadOnly Property WindowsObject() As String
    Get
      If IsDBNull(_wizardDataRow("WindowsObject")) = False Then
        Return Trim(CStr(_wizardDataRow("WindowsObject")))
      End If
      Return ""
    End Get
  End Property
  Public Overridable ReadOnly Property WindowsClass() As String
    Get
      If IsDBNull(_wizardDataRow("WindowsClass")) = False Then
        Return Trim(CStr(_wizardDataRow("WindowsClass")))
      End If
      Return ""
    End Get
  End Property
  Public Overridable ReadOnly Property WindowsAssembly() As String
    Get
      If IsDBNull(_wizardDataRow("WindowsAssembly")) = False Then
        Return Trim(CStr(_wizardDataRow("WindowsAssembly")))
      End If
      Return ""
    End Get
  End Property
  Public Overridable ReadOnly Property WebObject() As String
    Get
      If IsDBNull(_wizardDataRow("WebObject")) = False Then
        Return Trim(CStr(_wizardDataRow("WebObject")))
      End If
      Return ""
    End Get
  End Property
  Public Overridable ReadOnly Property WebClass() As String
    Get
      If IsDBNull(_wizardDataRow("WebClass")) = False Then
        Return Trim(CStr(_wizardDataRow("WebClass")))
      End If
      Return ""
    End Get
  End Property
  Public Overridable ReadOnly Property WebAssembly() As String
    Get
      If IsDBNull(_wizardDataRow("WebAssembly")) = False Then
        Return Trim(CStr(_wizardDataRow("WebAssembly")))
      End If
      Return ""
    End Get
  End Property

  Public Overridable ReadOnly Property Comments() As String
    Get
      If IsDBNull(_wizardDataRow("Comments")) = False Then
        Return Trim(CStr(_wizardDataRow("Comments")))
      End If
      Return ""
    End Get
  End Property
  ''' <summary>
  ''' Compares page codes without regard to case and returns the first match in Pages order, or
  ''' Nothing when no page has that code.
  ''' </summary>
  Public Overridable Function FindPage(ByVal PageCode As String) As WizardPage
    For Each page As WizardPage In Pages
      If String.Compare(page.Code, PageCode, True) = 0 Then
        Return page
      End If
    Next
    Return Nothing
  End Function

  ''' <summary>
  ''' Loaded on first access only; afterwards the same list instance is returned, so changes made to
  ''' it by callers persist.
  ''' </summary>
  Private _pages As List(Of WizardPage)
  Public Overridable ReadOnly Property Pages() As List(Of WizardPage)
    Get
      If _pages Is Nothing Then
        _pages = New List(Of WizardPage)
        Dim wizPage As WizardPage
        ' Filters the cached pages table by this wizard's ID; if ID is -1, the filter selects only
        ' rows whose WizardID is -1.
        For Each pageRow As DataRow In _cacheInstance.WizardPagesTable.Select("WizardID=" & Me.ID)
          ' Each page receives this Wizard as its parent, which lets it reach the shared cache.
          wizPage = New WizardPage(pageRow, Me)
          _pages.Add(wizPage)
        Next
      End If
      Return _pages
    End Get
  End Property

  ''' <summary>
  ''' Opens help for this wizard over ParentForm, using the HelpObject column as the help file name
  ''' and the HelpURL column as the topic; any exception is published and no help is shown.
  ''' </summary>
  Public Overridable Sub DisplayHelp(ByVal ParentForm As ContainerControl)

    Try

      Dim pathToHelpFile As String = Nothing
      Dim helpFileName As String
      Dim hierarchyTopic As String

      If IsDBNull(_wizardDataRow("HelpURL")) = False Then
        hierarchyTopic = Trim(CStr(_wizardDataRow("HelpURL")))
      Else
        hierarchyTopic = ""
      End If
      If IsDBNull(_wizardDataRow("HelpObject")) = False Then
        helpFileName = Trim(CStr(_wizardDataRow("HelpObject")))
      Else
        helpFileName = ""
      End If

      ' default it to the standard help object if helpFileName is not present
      If helpFileName Is Nothing OrElse helpFileName.Trim.Length <= 0 Then
        ' An empty HelpObject falls back to the standard help object name.
        helpFileName = "Zallevia Shell.Zallevia Help"
      End If

      ' if help file is the standard help object but Help hierarchy topic is not present, 
      ' default it to the introduction topic
      If (hierarchyTopic Is Nothing OrElse hierarchyTopic.Trim.Length <= 0) And (helpFileName = "Zallevia Shell.Zallevia Help") Then
        hierarchyTopic = "IntroductionZallevia.html"
      End If

      ' Get the full path to the help using the object cache
      pathToHelpFile = CacheInstance.ObjectRepository.RetrieveObjectByName(helpFileName)
      If Not pathToHelpFile Is Nothing AndAlso pathToHelpFile.Trim.Length > 0 Then
        ' With a topic, help opens on that topic; without one, it opens the file's default page.
        If hierarchyTopic.Trim.Length > 0 Then
          'Show help if there is hierarchyTopic
          Help.ShowHelp(ParentForm, pathToHelpFile, hierarchyTopic)
        Else
          'Show Default Help if Help hierarchyTopic is Empty in DB
          Help.ShowHelp(ParentForm, pathToHelpFile)
        End If
      End If

    Catch ex As Exception
      ' Help failures are published and swallowed, so the wizard keeps running.
      ExceptionManager.Publish(ex)
    End Try

  End Sub
End Class
