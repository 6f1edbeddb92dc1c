<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"), _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
Friend Class ELVResourceConstants

    Private Shared resourceMan As Global.System.Resources.ResourceManager

    Private Shared resourceCulture As Global.System.Globalization.CultureInfo

    Friend Sub New()
        MyBase.New()
    End Sub

    '<summary>
    '  Returns the cached ResourceManager instance used by this class.
    '</summary>
    Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Zallevia.Framework.WindowsControls.ELVResourceConstants", GetType(Zallevia.Framework.WindowsControls.ELVConstants).Assembly)
                resourceMan = temp
            End If
            Return resourceMan
        End Get
    End Property

    '<summary>
    '  Overrides the current thread's CurrentUICulture property for all
    '  resource lookups using this strongly typed resource class.
    '</summary>
    Friend Shared ReadOnly Property Culture() As Global.System.Globalization.CultureInfo
        Get
            Return resourceCulture
        End Get
    End Property

    Friend Shared Sub SetCulture(ByVal value As Global.System.Globalization.CultureInfo)
        resourceCulture = value
    End Sub

    Friend Shared ReadOnly Property GetResourceTextA() As String
        Get
            Return ResourceManager.GetString(StringLookup.Decode("ᒪᒻᒰᒾᒶᒮᒷᒽᓈᒸᒾᒽᓈᒸᒯᓈᒻᒪᒷᒰᒮᓈᒶᒮᒼᒼᒪᒰᒮ"), resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property GetResourceTextB() As String
        Get
            Return ResourceManager.GetString(StringLookup.Decode("ᒮᒵᒿᓈᒫᒾᒼᓂ"), resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property GetResourceTextC() As String
        Get
            Return ResourceManager.GetString(StringLookup.Decode("ᒮᒵᒿᓈᒬᒸᒷᒯᒲᒰᒾᒻᒪᒽᒲᒸᒷᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷᓈᒶᒮᒼᒼᒪᒰᒮ"), resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property GetResourceTextD() As String
        Get
            Return ResourceManager.GetString(StringLookup.Decode("ᒮᒵᒿᓈᒬᒸᒷᒯᒲᒰᒾᒻᒪᒽᒲᒸᒷᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷᓈᒶᒮᒼᒼᒪᒰᒮᓈᒮᒷᒽᒲᒽᓂ"), resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property GetResourceTextE() As String
        Get
            Return ResourceManager.GetString(StringLookup.Decode("ᒮᒵᒿᓈᒬᒸᒷᒯᒲᒰᒾᒻᒪᒽᒲᒸᒷᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷᓈᒶᒮᒼᒼᒪᒰᒮᓈᒾᒼᒮᒻᓈᒬᒻᒮᒭᒮᒷᒽᒲᒪᒵᒼ"), resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property GetResourceTextF() As String
        Get
            Return ResourceManager.GetString(StringLookup.Decode("ᒮᒵᒿᓈᒭᒮᒵᒮᒽᒮᓈᒬᒸᒷᒯᒲᒻᒶᒪᒽᒲᒸᒷᓈᒬᒪᒹᒽᒲᒸᒷ"), resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property GetResourceTextG() As String
        Get
            Return ResourceManager.GetString(StringLookup.Decode("ᒮᒵᒿᓈᒭᒮᒵᒮᒽᒮᓈᒬᒸᒷᒯᒲᒻᒶᒪᒽᒲᒸᒷᓈᒶᒾᒵᒽᒲᒹᒵᒮ"), resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property GetResourceTextH() As String
        Get
            Return ResourceManager.GetString(StringLookup.Decode("ᒮᒵᒿᓈᒭᒮᒵᒮᒽᒮᓈᒬᒸᒷᒯᒲᒻᒶᒪᒽᒲᒸᒷᓈᒼᒲᒷᒰᒵᒮ"), resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property GetResourceTextI() As String
        Get
            Return ResourceManager.GetString(StringLookup.Decode("ᒮᒵᒿᓈᒭᒮᒵᒮᒽᒮᓈᒭᒮᒹᒮᒷᒭᒮᒷᒬᓂᓈᒶᒾᒵᒽᒲᒹᒵᒮ"), resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property GetResourceTextJ() As String
        Get
            Return ResourceManager.GetString(StringLookup.Decode("ᒮᒵᒿᓈᒭᒮᒵᒮᒽᒮᓈᒭᒮᒹᒮᒷᒭᒮᒷᒬᓂᓈᒼᒲᒷᒰᒵᒮ"), resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property GetResourceTextK() As String
        Get
            Return ResourceManager.GetString(StringLookup.Decode("ᒮᒵᒿᓈᒭᒮᒵᒮᒽᒮᓈᒯᒪᒲᒵᒮᒭᓈᒬᒪᒹᒽᒲᒸᒷ"), resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property GetResourceTextL() As String
        Get
            Return ResourceManager.GetString(StringLookup.Decode("ᒮᒵᒿᓈᒭᒮᒵᒮᒽᒮᓈᒯᒪᒲᒵᒮᒭᓈᒼᒲᒷᒰᒵᒮᓈᒻᒮᒬᒸᒻᒭ"), resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property GetResourceTextM() As String
        Get
            Return ResourceManager.GetString(StringLookup.Decode("ᒮᒵᒿᓈᒭᒮᒵᒮᒽᒮᓈᒯᒪᒲᒵᒮᒭᓈᒼᒲᒷᒰᒵᒮᓈᒻᒮᒬᒸᒻᒭᓈᒭᒮᒹᒮᒷᒭᒮᒷᒬᒲᒮᒼ"), resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property GetResourceTextN() As String
        Get
            Return ResourceManager.GetString(StringLookup.Decode("ᒮᒵᒿᓈᒮᒭᒲᒽᓈᒮᓁᒲᒽᓈᒬᒸᒷᒯᒲᒻᒶᒪᒽᒲᒸᒷ"), resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property GetResourceTextO() As String
        Get
            Return ResourceManager.GetString(StringLookup.Decode("ᒮᒵᒿᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷᓈᒸᒬᒬᒾᒻᒻᒮᒭᓈᒬᒪᒹᒽᒲᒸᒷ"), resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property GetResourceTextP() As String
        Get
            Return ResourceManager.GetString(StringLookup.Decode("ᒮᒵᒿᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷᓈᒸᒬᒬᒾᒻᒻᒮᒭᓈᒶᒮᒼᒼᒪᒰᒮ"), resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property GetResourceTextQ() As String
        Get
            Return ResourceManager.GetString(StringLookup.Decode("ᒮᒵᒿᓈᒵᒸᒪᒭᒲᒷᒰᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷ"), resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property GetResourceTextR() As String
        Get
            Return ResourceManager.GetString(StringLookup.Decode("ᒮᒵᒿᓈᒶᒮᒼᒼᒪᒰᒮᓈᒬᒪᒹᒽᒲᒸᒷ"), resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property GetResourceTextS() As String
        Get
            Return ResourceManager.GetString(StringLookup.Decode("ᒮᒵᒿᓈᒸᒹᒮᒻᒪᒽᒲᒸᒷᓈᒬᒪᒷᒬᒮᒵᒵᒮᒭᓈᒬᒪᒹᒽᒲᒸᒷ"), resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property GetResourceTextT() As String
        Get
            Return ResourceManager.GetString(StringLookup.Decode("ᒮᒵᒿᓈᒸᒹᒮᒻᒪᒽᒲᒸᒷᓈᒬᒪᒷᒬᒮᒵᒵᒮᒭᓈᒶᒮᒼᒼᒪᒰᒮ"), resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property GetResourceTextU() As String
        Get
            Return ResourceManager.GetString(StringLookup.Decode("ᒮᒵᒿᓈᒻᒮᒬᒸᒻᒭᒼᒮᒽᓈᒺᒾᒮᒻᓂᓈᒵᒲᒶᒲᒽᓈᒬᒪᒹᒽᒲᒸᒷ"), resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property GetResourceTextV() As String
        Get
            Return ResourceManager.GetString(StringLookup.Decode("ᒮᒵᒿᓈᒻᒮᒬᒸᒻᒭᒼᒮᒽᓈᒺᒾᒮᒻᓂᓈᒵᒲᒶᒲᒽᓈᒶᒮᒼᒼᒪᒰᒮ"), resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property GetResourceTextW() As String
        Get
            Return ResourceManager.GetString(StringLookup.Decode("ᒮᒵᒿᓈᒼᒺᒵᓈᒼᒮᒵᒮᒬᒽᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷ"), resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property GetResourceTextX() As String
        Get
            Return ResourceManager.GetString(StringLookup.Decode("ᒮᒵᒿᓈᒿᒲᒮᓀᓈᒮᓁᒽᒮᒷᒼᒲᒸᒷᓈᒶᒮᒷᒾᓈᒽᒮᓁᒽ"), resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property GetResourceTextY() As String
        Get
            Return ResourceManager.GetString(StringLookup.Decode("ᒹᒻᒸᒶᒹᒽᒼᓈᒻᒮᒺᒾᒲᒻᒮᒭᓈᒶᒮᒼᒼᒪᒰᒮ"), resourceCulture)
        End Get
    End Property
End Class
