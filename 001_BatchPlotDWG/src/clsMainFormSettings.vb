' Keeps a form's window state, location and size in My.Settings, and the values of its input
' controls in the VB registry store. Setting names are added to My.Settings at run time:
' AddMySetting registers a name once, with a type taken from a value; AddGetMySetting reads the
' value back and AddSetMySetting writes it. LoadFormSettings and SaveFormSettings pair these calls
' with recursive walks that read or write each control's value under the section LastSettings,
' keyed by control name. Within this class only SaveFormSettings calls My.Settings.Save.
Imports System.Configuration
Imports System.Collections

Public Class clsMainFormSettings
    Private Const SN_WinState As String = "WinState"
    Private Const SN_WinLocation As String = "WinLocation"
    Private Const SN_WinSize As String = "WinSize"

    ''' <summary>
    ''' Does nothing when the name is already registered, so repeat calls keep the current value.
    ''' DfltValueObj must not be Nothing, because its run-time type becomes the setting's type; for
    ''' example, passing a Size makes the setting a Size stored as a string.
    ''' </summary>
    Public Sub AddMySetting(ByVal SetngNameStr As String, ByRef DfltValueObj As Object, _
        Optional ByVal UserScopedBool As Boolean = True, Optional ByVal RoamingBool As Boolean = False)

        With My.Settings
            If .Properties(SetngNameStr) Is Nothing Then
                Dim oSettingsAttributeDictionary As New SettingsAttributeDictionary
                If UserScopedBool = True Then
                    oSettingsAttributeDictionary.Add(GetType(UserScopedSettingAttribute), New UserScopedSettingAttribute)
                Else
                    oSettingsAttributeDictionary.Add(GetType(ApplicationScopedSettingAttribute), New ApplicationScopedSettingAttribute)
                End If
                If RoamingBool = True Then
                    oSettingsAttributeDictionary.Add(GetType(SettingsManageabilityAttribute), New SettingsManageabilityAttribute(SettingsManageability.Roaming))
                End If
                ' Arguments: name, type, the local file provider, not read-only, no default text,
                ' string serialization, the scope attributes, and throw on failed deserializing
                ' and on failed serializing.
                Dim newProperty As New System.Configuration.SettingsProperty( _
                    SetngNameStr, _
                    DfltValueObj.GetType, _
                    .Providers("LocalFileSettingsProvider"), _
                    False, Nothing, _
                    SettingsSerializeAs.String, _
                    oSettingsAttributeDictionary, True, _
                    True _
                    )
                .Properties.Add(newProperty)
                ' Mono keeps a value read from the file for a setting not yet added, with a property of
                ' no type (reading it throws); it is put back here under this property.
                Dim oFileValue As SettingsPropertyValue = .PropertyValues(SetngNameStr)
                If oFileValue IsNot Nothing Then
                    .PropertyValues.Remove(SetngNameStr)
                    .PropertyValues.Add(New SettingsPropertyValue(newProperty))
                    .PropertyValues(SetngNameStr).SerializedValue = oFileValue.SerializedValue
                End If

                ' Reading the item loads any value already saved. The default is put in only when
                ' nothing is stored (a value type then reads as its empty value, e.g. Size 0 x 0).
                If .Item(SetngNameStr) Is Nothing OrElse .PropertyValues(SetngNameStr).UsingDefaultValue Then _
                    .PropertyValues(SetngNameStr).PropertyValue = DfltValueObj
            End If

        End With
    End Sub

    Public Sub AddGetMySetting(ByVal SetngNameStr As String, ByRef DestValueObj As Object, _
        Optional ByVal UserScopedBool As Boolean = True, Optional ByVal RoamingBool As Boolean = False)

        ' DestValueObj is ByRef, so the registered value is handed back; passing a property such
        ' as Location makes VB copy the value back into that property after the call.
        AddMySetting(SetngNameStr, DestValueObj, UserScopedBool, RoamingBool)
        DestValueObj = My.Settings.Item(SetngNameStr)

    End Sub

    Public Sub LoadFormSettings(MyForm As Control)
        ' Read the form's location and size from My.Settings.
        Dim FormName As String = MyForm.Name

        ' Manual start position makes the form keep the Location restored below instead of a place
        ' chosen by the system.
        CType(MyForm, Form).StartPosition = FormStartPosition.Manual

        AddGetMySetting(FormName & SN_WinState, CType(MyForm, Form).WindowState, , True)
        AddGetMySetting(FormName & SN_WinLocation, MyForm.Location, , True)
        AddGetMySetting(FormName & SN_WinSize, MyForm.Size, , True)
        ' Clamps the restored values: a location of (-8, -8) becomes (0, 0), and a size of 0 x 0
        ' becomes 200 x 100.
        If (MyForm.Location.X < 0) Then MyForm.Location = New Point(0, MyForm.Location.Y)
        If (MyForm.Location.Y < 0) Then MyForm.Location = New Point(MyForm.Location.X, 0)
        If (MyForm.Size.Width < 200) Then MyForm.Size = New Size(200, MyForm.Size.Height)
        If (MyForm.Size.Height < 100) Then MyForm.Size = New Size(MyForm.Size.Width, 100)

        GetSettingsReccursive(MyForm)


    End Sub


    ''' <summary>
    ''' Matches exact types with GetType Is, so a control derived from one of these types is neither
    ''' saved nor entered. Keys are control names alone, so two controls with the same name share
    ''' one stored value.
    ''' </summary>
    Private Sub SetSettingsReccursive(ByRef oCtrl As Control)
        For Each ctrl As Control In oCtrl.Controls
            If ctrl.GetType Is GetType(TabControl) Then
                SetSettingsReccursive(ctrl)
                SaveSetting(My.Application.Info.AssemblyName, "LastSettings", ctrl.Name, CType(ctrl, TabControl).SelectedIndex.ToString)
            ElseIf ctrl.GetType Is GetType(GroupBox) Or ctrl.GetType Is GetType(TabPage) Or ctrl.GetType Is GetType(TableLayoutPanel) Or ctrl.GetType Is GetType(Panel) Then
                SetSettingsReccursive(ctrl)
            ElseIf ctrl.GetType Is GetType(CheckBox) Then
                SaveSetting(My.Application.Info.AssemblyName, "LastSettings", ctrl.Name, CType(ctrl, CheckBox).Checked.ToString)
            ElseIf ctrl.GetType Is GetType(ComboBox) Then
                SaveSetting(My.Application.Info.AssemblyName, "LastSettings", ctrl.Name, CType(ctrl, ComboBox).Text)
            ElseIf ctrl.GetType Is GetType(ListBox) Then
                SaveSetting(My.Application.Info.AssemblyName, "LastSettings", ctrl.Name, ctrl.Text)
            ElseIf ctrl.GetType Is GetType(RadioButton) Then
                SaveSetting(My.Application.Info.AssemblyName, "LastSettings", ctrl.Name, CType(ctrl, RadioButton).Checked.ToString)
            ElseIf ctrl.GetType Is GetType(TextBox) Then
                SaveSetting(My.Application.Info.AssemblyName, "LastSettings", ctrl.Name, ctrl.Text)
            End If
        Next
    End Sub

    Public Sub AddSetMySetting(ByVal SetngNameStr As String, ByVal SrceValueObj As Object, _
            Optional ByVal UserScopedBool As Boolean = True, Optional ByVal RoamingBool As Boolean = False)

        AddMySetting(SetngNameStr, SrceValueObj, UserScopedBool, RoamingBool)
        ' Registering first gives a new name a type and a default; the assignment then sets the
        ' value in memory until My.Settings is saved.
        My.Settings.Item(SetngNameStr) = SrceValueObj

    End Sub

    Public Sub SaveFormSettings(MyForm As Control)
        Dim FormName As String = MyForm.Name

        AddSetMySetting(FormName & SN_WinState, CType(MyForm, Form).WindowState, , True)
        AddSetMySetting(FormName & SN_WinLocation, CType(MyForm, Form).Location, , True)
        AddSetMySetting(FormName & SN_WinSize, CType(MyForm, Form).Size, , True)
        ' The bounds settings are set and the control values are written to the registry before
        ' Save writes My.Settings to its file.
        SetSettingsReccursive(MyForm)
        My.Settings.Save()

    End Sub


    Public Sub SaveDtToResource(ByVal dt As DataTable)
        ' Returns at once for a missing table or one with no name; otherwise it only makes sure
        ' the user application-data folder exists.
        If dt Is Nothing Then Exit Sub
        If dt.TableName = "" Then Exit Sub

        Dim sLogPathFilename As String = Application.UserAppDataPath
        If Not IO.Directory.Exists(sLogPathFilename) Then
            IO.Directory.CreateDirectory(sLogPathFilename)
        End If

    End Sub

    Private Sub GetSettingsReccursive(ByRef oCtrl As Control)
        For Each ctrl As Control In oCtrl.Controls
            If ctrl.GetType Is GetType(TabControl) Then
                GetSettingsReccursive(ctrl)
                ' A missing key yields 0, the first tab; a stored index that is not a number or is
                ' out of range is caught, and the current tab is kept.
                Try : CType(ctrl, TabControl).SelectTab(CInt(GetSetting(My.Application.Info.AssemblyName, "LastSettings", ctrl.Name, "0"))) : Catch ex As Exception : End Try
            ElseIf ctrl.GetType Is GetType(GroupBox) Or ctrl.GetType Is GetType(TabPage) Or ctrl.GetType Is GetType(TableLayoutPanel) Or ctrl.GetType Is GetType(Panel) Then
                GetSettingsReccursive(ctrl)
            ElseIf ctrl.GetType Is GetType(CheckBox) Then
                ' With nothing stored, check boxes and radio buttons default to checked, since the
                ' fallback text is True.
                CType(ctrl, CheckBox).Checked = CBool(GetSetting(My.Application.Info.AssemblyName, "LastSettings", ctrl.Name, "True"))
            ElseIf ctrl.GetType Is GetType(ComboBox) Then
                CType(ctrl, ComboBox).Text = CStr(GetSetting(My.Application.Info.AssemblyName, "LastSettings", ctrl.Name, ""))
            ElseIf ctrl.GetType Is GetType(ListBox) Then
                ctrl.Text = CStr(GetSetting(My.Application.Info.AssemblyName, "LastSettings", ctrl.Name, ""))
            ElseIf ctrl.GetType Is GetType(RadioButton) Then
                CType(ctrl, RadioButton).Checked = CBool(GetSetting(My.Application.Info.AssemblyName, "LastSettings", ctrl.Name, "True"))
            ElseIf ctrl.GetType Is GetType(TextBox) Then
                ctrl.Text = CStr(GetSetting(My.Application.Info.AssemblyName, "LastSettings", ctrl.Name, ""))
            End If
        Next
    End Sub


    <UserScopedSetting()> _
    <DefaultSettingValue("True")> _
    Public ReadOnly Property FirstRunOnThisPC As Boolean
        Get
            ' The string default makes the setting a String. The first read returns True and at
            ' once stores False, so later reads in this session, and in later runs after a save,
            ' return False.
            Dim oValue As Object = "True"
            AddGetMySetting("FirstRunOnThisPC", oValue, , True)
            FirstRunOnThisPC = CBool(oValue)
            If FirstRunOnThisPC = True Then
                AddSetMySetting("FirstRunOnThisPC", "False", , True)
            End If

        End Get
    End Property

    Public Sub GetDtFromResource(ByRef dt As DataTable)

        Dim sLogPathFilename As String = Application.UserAppDataPath
        If Not IO.Directory.Exists(sLogPathFilename) Then
            IO.Directory.CreateDirectory(sLogPathFilename)
        End If

        ' dt must not be Nothing, as its TableName names the file; for example, a table Jobs reads
        ' <UserAppDataPath>\Jobs.resx.
        If IO.File.Exists(IO.Path.Combine(sLogPathFilename, dt.TableName & ".resx")) Then
            Dim oResReader As System.Resources.IResourceReader = New System.Resources.ResXResourceReader(IO.Path.Combine(sLogPathFilename, dt.TableName & ".resx"))
            oResReader.GetEnumerator()
            For Each di As DictionaryEntry In oResReader
                ' dt is ByRef, so the caller's table is replaced by the entry whose key equals the
                ' table name. With several matches the last one wins; with no match or no file,
                ' the caller keeps its table.
                If di.Key.ToString = dt.TableName Then dt = CType(di.Value, DataTable)
            Next
            oResReader.Close()
        End If

    End Sub

End Class
