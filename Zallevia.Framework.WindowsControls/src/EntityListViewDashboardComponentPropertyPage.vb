''' <summary>
''' Lets a user edit the settings of an entity list dashboard component through the methods of the
''' dashboard property page interface. Config must run first: it stores the application and
''' credentials, localizes the labels and hands the credentials to the two record pickers.
''' LoadProperties then copies the component's name/value sub-entities into the controls, which
''' needs mApp. SaveProperties validates the controls, writes them back through SetProperty and
''' drops entries left blank, which needs the component stored by LoadProperties. When the entity
''' picker changes, the view picker is enabled and filtered to that entity, and the radio buttons
''' switch between the view picker and the SQL text box.
''' </summary>
Public Class EntityListViewDashboardComponentPropertyPage
    Inherits System.Windows.Forms.UserControl
    Implements Zallevia.Framework.DigitalDashboard.IDashboardPropPage

    Private mApp As Framework.Application.ZalleviaApplication
    ''' <summary>
    ''' The component being edited, set by LoadProperties and changed in place by SaveProperties and
    ''' SetProperty.
    ''' </summary>
    Private mPart As Framework.BusinessLogic.GenericEntity.ZalleviaGenericEntityBase
    ''' <summary>
    ''' Title for error message boxes, taken from the parent window in InitLayout; stays empty if
    ''' that fails.
    ''' </summary>
    Private strDialogCaption As String = ""
    ''' <summary>
    ''' Credentials for every localized lookup; stays Nothing when Config gets no application, in
    ''' which case lnkEntity_ValueChanged does not relabel the view picker.
    ''' </summary>
    Private mCredentials As Zallevia.Framework.DataServices.UserCredentials

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub Config(ByVal ApplicationObject As Zallevia.Framework.Application.ZalleviaApplication) Implements Zallevia.Framework.DigitalDashboard.IDashboardPropPage.Config

        mApp = ApplicationObject
        If Not mApp Is Nothing Then
            mCredentials = mApp.UserCredentials
        End If
        LoadDisplayText()
        lnkEntity.SetUserCredential(mApp.UserCredentials)
        lnkView.SetUserCredential(mApp.UserCredentials)
    End Sub
    Private Sub LoadDisplayText()
        ' Load External Display Strings
        gbViewType.Text = Zallevia.Framework.BusinessLogic.CultureUtility.GetCultureLocal(Global.StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒭᓊᓜᓑᓋᓘᓊᓛᓍᒬᓘᓖᓙᓘᓗᓎᓗᓝᒹᓛᓘᓙᓎᓛᓝᓢᒹᓊᓐᓎᒗᒭᓘᒵᓘᓌᓊᓕᓒᓣᓊᓝᓒᓘᓗᒗᒿᓒᓎᓠᒽᓢᓙᓎ"), Global.StringLookup.Decode("ᒿᓒᓎᓠᒉᒽᓢᓙᓎ"), mCredentials)
        rdoSQL.Text = Zallevia.Framework.BusinessLogic.CultureUtility.GetCultureLocal(Global.StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒭᓊᓜᓑᓋᓘᓊᓛᓍᒬᓘᓖᓙᓘᓗᓎᓗᓝᒹᓛᓘᓙᓎᓛᓝᓢᒹᓊᓐᓎᒗᒭᓘᒵᓘᓌᓊᓕᓒᓣᓊᓝᓒᓘᓗᒗᒬᓞᓜᓝᓘᓖᒿᓒᓎᓠ"), Global.StringLookup.Decode("ᒬᓞᓜᓝᓘᓖᒉᒿᓒᓎᓠᒉᒼᒺᒵ"), mCredentials)
        rdoViewID.Text = Zallevia.Framework.BusinessLogic.CultureUtility.GetCultureLocal(Global.StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒭᓊᓜᓑᓋᓘᓊᓛᓍᒬᓘᓖᓙᓘᓗᓎᓗᓝᒹᓛᓘᓙᓎᓛᓝᓢᒹᓊᓐᓎᒗᒭᓘᒵᓘᓌᓊᓕᓒᓣᓊᓝᓒᓘᓗᒗᒵᓒᓗᓔᒽᓘᒿᓒᓎᓠ"), Global.StringLookup.Decode("ᒵᓒᓗᓔᒉᓝᓘᒉᓎᓡᓒᓜᓝᓒᓗᓐᒉᒿᓒᓎᓠ"), mCredentials)
        tpGeneral.Tab.Text = Zallevia.Framework.BusinessLogic.CultureUtility.GetCultureLocal(Global.StringLookup.Decode("ᒰᓕᓘᓋᓊᓕᒗᒰᓎᓗᓎᓛᓊᓕ"), Global.StringLookup.Decode("ᒰᓎᓗᓎᓛᓊᓕ"), mCredentials)
        tpNewRecordParams.Tab.Text = Zallevia.Framework.BusinessLogic.CultureUtility.GetCultureLocal(Global.StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒭᓊᓜᓑᓋᓘᓊᓛᓍᒬᓘᓖᓙᓘᓗᓎᓗᓝᒹᓛᓘᓙᓎᓛᓝᓢᒹᓊᓐᓎᒗᒭᓘᒵᓘᓌᓊᓕᓒᓣᓊᓝᓒᓘᓗᒗᒷᓎᓠᒹᓊᓛᓊᓖᓎᓝᓎᓛ"), Global.StringLookup.Decode("ᒷᓎᓠᒉᒻᓎᓌᓘᓛᓍᒉᒹᓊᓛᓊᓖᓎᓝᓎᓛᓜ"), mCredentials)
        Label1.Text = Zallevia.Framework.BusinessLogic.CultureUtility.GetCultureLocal(Global.StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒭᓊᓜᓑᓋᓘᓊᓛᓍᒬᓘᓖᓙᓘᓗᓎᓗᓝᒹᓛᓘᓙᓎᓛᓝᓢᒹᓊᓐᓎᒗᒭᓘᒵᓘᓌᓊᓕᓒᓣᓊᓝᓒᓘᓗᒗᒮᓡᓊᓖᓙᓕᓎ"), Global.StringLookup.Decode("ᒮᓗᓝᓎᓛᒉᓊᒉᓙᓊᓛᓊᓖᒉᓜᓝᓛᓒᓗᓐᒉᓋᓎᓕᓘᓠᒗᒉᒮᓡᓊᓖᓙᓕᓎᒉᒹᓊᓛᓊᓖᒉᒼᓝᓛᓒᓗᓐᒉᒹᒪᒻᒪᒶᒼᒑᒯᓒᓎᓕᓍᒚᒦᒿᓊᓕᓞᓎᒚᓥᒯᓒᓎᓕᓍᒛᒦᒿᓊᓕᓞᓎᒛᒒ"), mCredentials)
        txtCaption.LabelText = Zallevia.Framework.BusinessLogic.CultureUtility.GetCultureLocal(Global.StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒹᓛᓘᓙᓎᓛᓝᓢᒹᓊᓐᓎᒗᒭᓘᒵᓘᓌᓊᓕᓒᓣᓊᓝᓒᓘᓗᒗᓝᓡᓝᒬᓊᓙᓝᓒᓘᓗ"), Global.StringLookup.Decode("ᒬᓊᓙᓝᓒᓘᓗ"), mCredentials)
        lnkEntity.LabelText = Zallevia.Framework.BusinessLogic.CultureUtility.GetCultureLocal(Global.StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒹᓛᓘᓙᓎᓛᓝᓢᒹᓊᓐᓎᒗᒭᓘᒵᓘᓌᓊᓕᓒᓣᓊᓝᓒᓘᓗᒗᓕᓗᓔᒮᓗᓝᓒᓝᓢ"), Global.StringLookup.Decode("ᒮᓗᓝᓒᓝᓢ"), mCredentials)
        lnkView.LabelText = Zallevia.Framework.BusinessLogic.CultureUtility.GetCultureLocal(Global.StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒭᓊᓜᓑᓋᓘᓊᓛᓍᒬᓘᓖᓙᓘᓗᓎᓗᓝᒹᓛᓘᓙᓎᓛᓝᓢᒹᓊᓐᓎᒗᒭᓘᒵᓘᓌᓊᓕᓒᓣᓊᓝᓒᓘᓗᒗᒾᓜᓎᓛᓜᒿᓒᓎᓠᓜ"), Global.StringLookup.Decode("ᒾᓜᓎᓛᒐᓜᒉᒿᓒᓎᓠᓜ"), mCredentials)
    End Sub
    ''' <summary>
    ''' Walks the component's sub-entities of one subtype, and each one's lower-cased property name
    ''' picks the control that receives its value. Names matching no case are ignored, and if a name
    ''' repeats, the later entry wins because it overwrites the control.
    ''' </summary>
    Public Sub LoadProperties(ByVal Part As Zallevia.Framework.BusinessLogic.GenericEntity.ZalleviaGenericEntityBase) Implements Zallevia.Framework.DigitalDashboard.IDashboardPropPage.LoadProperties

        mPart = Part
        Dim vObj As BusinessLogic.GenericEntity.ZalleviaGenericEntityBase
        Dim strPropName As String
        For Each vObj In Part.SubTypes(Global.StringLookup.Decode("ᒭᓊᓜᓑᓋᓘᓊᓛᓍᒹᓊᓛᓝᒲᓗᓙᓞᓝᒶᓊᓙ"))
            strPropName = CStr(vObj.GetValue(Global.StringLookup.Decode("ᒲᓗᓙᓞᓝᒹᓛᓘᓙᓎᓛᓝᓢ"))).ToLower()
            'for each property object for dashboard component, set proper ui control on page
            Select Case strPropName
                Case Global.StringLookup.Decode("ᓌᓊᓙᓝᓒᓘᓗ")
                    txtCaption.Text = CStr(vObj.GetValue(Global.StringLookup.Decode("ᒼᓘᓞᓛᓌᓎ")))
                Case Global.StringLookup.Decode("ᓎᓗᓝᓒᓝᓢ")
                    ' The stored value is an entity name that mApp turns into the record ID the
                    ' picker needs, which is why Config must run before this.
                    lnkEntity.RecordID = mApp.GetEntityID(CStr(vObj.GetValue(Global.StringLookup.Decode("ᒼᓘᓞᓛᓌᓎ"))))
                Case Global.StringLookup.Decode("ᓟᓒᓎᓠᒉᓝᓢᓙᓎ")
                    ' Only one lower-cased value checks rdoSQL; any other value, including an
                    ' empty one, checks rdoViewID. Checking either raises rdo_CheckedChanged,
                    ' which shows the matching control.
                    Select Case CStr(vObj.GetValue(Global.StringLookup.Decode("ᒼᓘᓞᓛᓌᓎ"))).ToLower
                        Case Global.StringLookup.Decode("ᓜᓚᓕᒉᓟᓒᓎᓠ")
                            rdoSQL.Checked = True
                        Case Else
                            rdoViewID.Checked = True
                    End Select
                Case Global.StringLookup.Decode("ᓗᓎᓠᒉᓛᓎᓌᓘᓛᓍᒉᓙᓊᓛᓊᓖᓜ")
                    txtNewRecordParameters.Text = CStr(vObj.GetValue(Global.StringLookup.Decode("ᒼᓘᓞᓛᓌᓎ")))
                Case Global.StringLookup.Decode("ᓜᓚᓕ")
                    'load up sql string
                    txtSQL.Text = CStr(vObj.GetValue(Global.StringLookup.Decode("ᒼᓘᓞᓛᓌᓎ")))
                Case Global.StringLookup.Decode("ᓟᓒᓎᓠᓒᓍ") 'load up view ID
                    ' The stored value is converted to Long, so a value that cannot be converted
                    ' throws out of LoadProperties.
                    lnkView.RecordID = CType(vObj.GetValue(Global.StringLookup.Decode("ᒼᓘᓞᓛᓌᓎ")), Long)
            End Select

        Next
    End Sub

    ''' <summary>
    ''' All checks run before anything is written, so a failed check leaves the component untouched;
    ''' each failure throws an EntityListViewException with a localized message for the caller to
    ''' handle.
    ''' </summary>
    Public Sub SaveProperties() Implements Zallevia.Framework.DigitalDashboard.IDashboardPropPage.SaveProperties
        ' Only the source chosen by the radio buttons is checked: a view ID must be positive,
        ' otherwise the SQL text must hold something other than whitespace. For example, txtSQL
        ' holding three spaces trims to length 0 and throws.
        If rdoViewID.Checked = True Then
            If lnkView.RecordID <= 0 Then
                Throw New EntityListViewException(Zallevia.Framework.BusinessLogic.CultureUtility.GetCultureLocal(Global.StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒭᓊᓜᓑᓋᓘᓊᓛᓍᒬᓘᓖᓙᓘᓗᓎᓗᓝᒹᓛᓘᓙᓎᓛᓝᓢᒹᓊᓐᓎᒗᒼᓊᓟᓎᒹᓛᓘᓙᓎᓛᓝᓒᓎᓜᒗᒵᓒᓗᓔᓎᓍᒿᓒᓎᓠᒲᒭᒮᓡᓌᓎᓙᓝᓒᓘᓗ"), Global.StringLookup.Decode("ᓂᓘᓞᒉᓖᓞᓜᓝᒉᓌᓑᓘᓘᓜᓎᒉᓊᒉᒿᓒᓎᓠᒉᓒᓏᒉᓢᓘᓞᒉᓑᓊᓟᓎᒉᓜᓎᓕᓎᓌᓝᓎᓍᒉᓝᓘᒉᓞᓜᓎᒉᓊᓗᒉᓎᓡᓒᓜᓝᓒᓗᓐᒉᒿᓒᓎᓠᒉᓊᓜᒉᓢᓘᓞᓛᒉᒼᓘᓞᓛᓌᓎᒗ"), mCredentials))
            End If
        Else
            If txtSQL.Text.Trim.Length < 1 Then
                Throw New EntityListViewException(Zallevia.Framework.BusinessLogic.CultureUtility.GetCultureLocal(Global.StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒭᓊᓜᓑᓋᓘᓊᓛᓍᒬᓘᓖᓙᓘᓗᓎᓗᓝᒹᓛᓘᓙᓎᓛᓝᓢᒹᓊᓐᓎᒗᒼᓊᓟᓎᒹᓛᓘᓙᓎᓛᓝᓒᓎᓜᒗᒼᒺᒵᒮᓡᓌᓎᓙᓝᓒᓘᓗ"), Global.StringLookup.Decode("ᓂᓘᓞᒉᓖᓞᓜᓝᒉᓎᓗᓝᓎᓛᒉᒼᒺᒵᒉᓒᓏᒉᓢᓘᓞᒉᓑᓊᓟᓎᒉᓜᓎᓕᓎᓌᓝᓎᓍᒉᓝᓘᒉᓞᓜᓎᒉᒼᒺᒵᒉᓊᓜᒉᓢᓘᓞᓛᒉᒼᓘᓞᓛᓌᓎᒗ"), mCredentials))
            End If
        End If
        ' An entity is required in both modes; the picker's record name is stored, the form
        ' LoadProperties turns back into an ID.
        If lnkEntity.RecordName Is Nothing OrElse lnkEntity.RecordName.Length = 0 Then
            Throw New EntityListViewException(Zallevia.Framework.BusinessLogic.CultureUtility.GetCultureLocal(Global.StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒭᓊᓜᓑᓋᓘᓊᓛᓍᒬᓘᓖᓙᓘᓗᓎᓗᓝᒹᓛᓘᓙᓎᓛᓝᓢᒹᓊᓐᓎᒗᒼᓊᓟᓎᒹᓛᓘᓙᓎᓛᓝᓒᓎᓜᒗᒮᓗᓝᓒᓝᓢᒻᓎᓌᓘᓛᓍᒷᓊᓖᓎᒮᓡᓌᓎᓙᓝᓒᓘᓗ"), Global.StringLookup.Decode("ᓂᓘᓞᒉᓖᓞᓜᓝᒉᓜᓎᓕᓎᓌᓝᒉᓊᓗᒉᓎᓗᓝᓒᓝᓢᒉᓝᓘᒉᓌᓘᓗᓝᓒᓗᓞᓎᒗ"), mCredentials))
        End If

        ' All six settings are written whatever the mode, so the SQL text or view ID of the unused
        ' mode is stored as well.
        SetProperty(Global.StringLookup.Decode("ᓌᓊᓙᓝᓒᓘᓗ"), txtCaption.Text)
        SetProperty(Global.StringLookup.Decode("ᓎᓗᓝᓒᓝᓢ"), lnkEntity.RecordName)
        ' The string stored when rdoSQL is checked is the same one LoadProperties compares against
        ' to check rdoSQL again.
        SetProperty(Global.StringLookup.Decode("ᓟᓒᓎᓠᒉᓝᓢᓙᓎ"), IIf(rdoViewID.Checked = True, Global.StringLookup.Decode("ᓟᓒᓎᓠᒉᓒᓍ"), Global.StringLookup.Decode("ᓜᓚᓕᒉᓟᓒᓎᓠ")))
        SetProperty(Global.StringLookup.Decode("ᓗᓎᓠᒉᓛᓎᓌᓘᓛᓍᒉᓙᓊᓛᓊᓖᓜ"), txtNewRecordParameters.Text)
        SetProperty(Global.StringLookup.Decode("ᓜᓚᓕ"), txtSQL.Text)
        SetProperty(Global.StringLookup.Decode("ᓟᓒᓎᓠᓒᓍ"), lnkView.RecordID)
        'remove any blank properties from the collection before committing
        Dim vObj As BusinessLogic.GenericEntity.ZalleviaGenericEntityBase
        ' ToList takes a snapshot, so removing entries inside the loop does not change the
        ' sequence being enumerated. This removes entries that SetProperty updated to an empty
        ' value, since SetProperty skips blanks only when adding.
        For Each vObj In mPart.SubTypes(Global.StringLookup.Decode("ᒭᓊᓜᓑᓋᓘᓊᓛᓍᒹᓊᓛᓝᒲᓗᓙᓞᓝᒶᓊᓙ")).ToList()
            If CStr(vObj.GetValue(Global.StringLookup.Decode("ᒼᓘᓞᓛᓌᓎ"))) = "" Then
                mPart.SubTypes(Global.StringLookup.Decode("ᒭᓊᓜᓑᓋᓘᓊᓛᓍᒹᓊᓛᓝᒲᓗᓙᓞᓝᒶᓊᓙ")).Remove(vObj)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Updates the first sub-entity whose property name matches case-insensitively, even with an
    ''' empty value; only when none matches does it add one, and only for a non-empty value.
    ''' Example: an empty txtNewRecordParameters adds nothing when no entry exists, but blanks an
    ''' existing entry for SaveProperties to remove. A Nothing or empty name does nothing.
    ''' </summary>
    Private Sub SetProperty(ByVal name As String, ByVal value As Object)
        'This sub sets up proper name/value pairs for entitylist properties
        If Not name Is Nothing AndAlso name.Length > 0 Then
            name = name.ToLower
            Dim vObj As BusinessLogic.GenericEntity.ZalleviaGenericEntityBase
            For Each vObj In mPart.SubTypes(Global.StringLookup.Decode("ᒭᓊᓜᓑᓋᓘᓊᓛᓍᒹᓊᓛᓝᒲᓗᓙᓞᓝᒶᓊᓙ"))
                If CStr(vObj.GetValue(Global.StringLookup.Decode("ᒲᓗᓙᓞᓝᒹᓛᓘᓙᓎᓛᓝᓢ"))).ToLower = name Then
                    vObj.SetValue(Global.StringLookup.Decode("ᒼᓘᓞᓛᓌᓎ"), value)
                    Exit Sub
                End If
            Next
            'only add property if it isn't empty
            If Not value Is Nothing AndAlso CStr(value).Length > 0 Then
                Dim objThis As BusinessLogic.GenericEntity.ZalleviaGenericEntityBase
                ' A new entry gets the lower-cased name, a fixed source type string and the value.
                objThis = mPart.SubTypes(Global.StringLookup.Decode("ᒭᓊᓜᓑᓋᓘᓊᓛᓍᒹᓊᓛᓝᒲᓗᓙᓞᓝᒶᓊᓙ")).Add
                objThis.SetValue(Global.StringLookup.Decode("ᒲᓗᓙᓞᓝᒹᓛᓘᓙᓎᓛᓝᓢ"), name)
                objThis.SetValue(Global.StringLookup.Decode("ᒼᓘᓞᓛᓌᓎᒽᓢᓙᓎ"), Global.StringLookup.Decode("ᒼᓝᓊᓝᓒᓌᒉᒿᓊᓕᓞᓎ"))
                objThis.SetValue(Global.StringLookup.Decode("ᒼᓘᓞᓛᓌᓎ"), value)
                objThis = Nothing
            End If
        End If

    End Sub

    ''' <summary>
    ''' Both radio buttons share this handler, so it runs for the button being unchecked and for the
    ''' one being checked; each run sets both controls from the current state.
    ''' </summary>
    Private Sub rdo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoViewID.CheckedChanged, rdoSQL.CheckedChanged
        'repaint UI based on which radio button is checked for view type selection
        Try
            lnkView.Visible = rdoViewID.Checked
            txtSQL.Visible = rdoSQL.Checked
        Catch ex As Exception
            Framework.Application.ZalleviaMessageBox.ShowMsgBox(ex.Message, MsgBoxStyle.Critical, strDialogCaption)
        End Try

    End Sub

    Protected Overrides Sub InitLayout()
        'Grap the dialog caption from the parent window
        Try
            MyBase.InitLayout()
            ' If Parent is Nothing, the exception is shown in a box titled with the control's
            ' name, and strDialogCaption stays empty.
            strDialogCaption = Me.Parent.Text
        Catch ex As Exception
            Zallevia.Framework.Application.ZalleviaMessageBox.ShowMsgBox(ex.Message, MsgBoxStyle.Critical, Me.Name)
        End Try
    End Sub

    Private Sub lnkEntity_ValueChanged(ByVal sender As Object, ByVal oldValue As Object, ByVal newValue As Object) Handles lnkEntity.ValueChanged
        'this event enables the link for the view picker to let you choose views for
        'selected entity
        Try

            ' Val turns the new picker value into a number; zero, negative or non-numeric input
            ' takes the else branch and disables the view picker.
            If Val(newValue) > 0 Then
                lnkView.Enabled = True
                Dim objEntity As BusinessLogic.GenericEntity.ZalleviaGenericEntityBase
                ' Two lookups: the first loads the picked record by its ID to read its name, and
                ' the second loads the entity by that name, passing -1 as the ID.
                objEntity = mApp.GetEntityObject(Global.StringLookup.Decode("ᒮᓗᓝᓒᓝᓒᓎᓜ"), CLng(newValue))
                'get entity object for the selected entity
                objEntity = mApp.GetEntityObject(objEntity.GetValue(Global.StringLookup.Decode("ᓗᓊᓖᓎ")).ToString, -1)
                If Not IsNothing(mCredentials) Then
                    lnkView.LabelText = objEntity.EntityDisplayNameWCulture & Global.StringLookup.Decode("ᒉ") & Zallevia.Framework.BusinessLogic.CultureUtility.GetCultureLocal(Global.StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒭᓊᓜᓑᓋᓘᓊᓛᓍᒬᓘᓖᓙᓘᓗᓎᓗᓝᒹᓛᓘᓙᓎᓛᓝᓢᒹᓊᓐᓎᒗᓕᓗᓔᒾᓜᓎᓛᒿᓒᓎᓠᓜ"), Global.StringLookup.Decode("ᒿᓒᓎᓠᓜ"), mCredentials)
                End If
                ' Limits the view picker to the chosen entity by appending its ID to a fixed
                ' filter string; for ID 42 the filter ends in 42.
                lnkView.HiddenFilter = Global.StringLookup.Decode("ᒸᓠᓗᓎᓛᒲᒭᒦᓜᓞᓜᓎᓛᓈᓜᓗᓊᓖᓎᒑᒒᒉᒪᒷᒭᒉᒮᓗᓝᓒᓝᓢᒲᒭᒦ") & CLng(newValue)
            Else
                ' lnkView keeps its previous RecordID and filter; only its enabled state and label
                ' change.
                lnkView.Enabled = False
                If Not IsNothing(mCredentials) Then
                    lnkView.LabelText = Zallevia.Framework.BusinessLogic.CultureUtility.GetCultureLocal(Global.StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒗᒮᓗᓝᓒᓝᓢᒵᓒᓜᓝᒿᓒᓎᓠᒭᓊᓜᓑᓋᓘᓊᓛᓍᒬᓘᓖᓙᓘᓗᓎᓗᓝᒹᓛᓘᓙᓎᓛᓝᓢᒹᓊᓐᓎᒗᓕᓗᓔᒮᓗᓝᓒᓝᓢᓈᒿᓊᓕᓞᓎᒬᓑᓊᓗᓐᓎᓍᒗᒮᓗᓝᓒᓝᓢᒷᓘᓝᒼᓎᓕᓎᓌᓝᓎᓍ"), Global.StringLookup.Decode("ᒮᓗᓝᓒᓝᓢᒉᒷᓘᓝᒉᒼᓎᓕᓎᓌᓝᓎᓍ"), mCredentials)
                End If
            End If
        Catch ex As Exception
            ' A failing lookup is shown to the user instead of propagating, leaving the view
            ' picker as far as it had been updated.
            Zallevia.Framework.Application.ZalleviaMessageBox.ShowMsgBox(ex.Message, MsgBoxStyle.Critical, strDialogCaption)
        End Try
    End Sub
End Class
