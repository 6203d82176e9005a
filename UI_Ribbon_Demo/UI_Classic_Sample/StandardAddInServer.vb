Imports System.Runtime.InteropServices
Imports Inventor
Imports Microsoft.Win32
Imports Microsoft.VisualBasic.Compatibility.VB6
<ProgIdAttribute("UI_Classic_Sample.StandardAddInServer"), _
GuidAttribute("3ff095f0-8eff-4cd0-b6a3-ac06556c3777")> _
Public Class StandardAddInServer
    Implements Inventor.ApplicationAddInServer

    Private m_inventorApplication As Inventor.Application

    '  Lets keep a reference to these guys so we don't get garbage collected
    Private WithEvents m_appEvents As Inventor.ApplicationEvents

    'Beginning of UIDemo related members

    'Command definitions
    Private WithEvents m_button1Def As ButtonDefinition
    Private WithEvents m_button2Def As ButtonDefinition
    Private WithEvents m_button3Def As ButtonDefinition
    Private WithEvents m_button4Def As ButtonDefinition
    Private WithEvents m_button5Def As ButtonDefinition
    Private WithEvents m_button6Def As ButtonDefinition
    Private m_macroButtonDef As MacroControlDefinition


    ''' <summary>
    ''' Called on every load. Only the part after the firstTime check is limited to the first load.
    ''' </summary>
    Public Sub Activate(ByVal addInSiteObject As Inventor.ApplicationAddInSite, ByVal firstTime As Boolean) _
        Implements Inventor.ApplicationAddInServer.Activate

        ' This method is called by Inventor when it loads the addin.
        ' The AddInSiteObject provides access to the Inventor Application object.
        ' The FirstTime flag indicates if the addin is loaded for the first time.

        ' Initialize Inventor application object.
        m_inventorApplication = addInSiteObject.Application


        'Begin UIDemo specific code
        Dim oStdPicture As stdole.IPictureDisp
        Dim oControlDefs As Inventor.ControlDefinitions
        Dim oCategories As Inventor.CommandCategories
        Dim oCategory As Inventor.CommandCategory

        oControlDefs = m_inventorApplication.CommandManager.ControlDefinitions

        'PROGRAMMER NOTE:  In creating the new command definitions in this method you must supply
        'ClientId of your addin.  Without this Inventor will not be able to activate your
        'addin when the user clicks the control.

        'Button 1
        oStdPicture = Support.IconToIPicture(Global.My.Resources.One)

        m_button1Def = oControlDefs.AddButtonDefinition( _
           "One", _
           "UIRibbonSampleOne", _
           Inventor.CommandTypesEnum.kQueryOnlyCmdType, _
           ClientId:="{3ff095f0-8eff-4cd0-b6a3-ac06556c3777}", _
           StandardIcon:=oStdPicture, _
           Description:="", _
           ToolTip:="", _
           ButtonDisplay:=Inventor.ButtonDisplayEnum.kDisplayTextInLearningMode)

        'Button 2
        oStdPicture = Support.IconToIPicture(Global.My.Resources.Two)

        m_button2Def = oControlDefs.AddButtonDefinition( _
           "Two", _
           "UIRibbonSampleTwo", _
           Inventor.CommandTypesEnum.kQueryOnlyCmdType, _
           ClientId:="{3ff095f0-8eff-4cd0-b6a3-ac06556c3777}", _
           StandardIcon:=oStdPicture, _
           Description:="", _
           ToolTip:="", _
           ButtonDisplay:=Inventor.ButtonDisplayEnum.kDisplayTextInLearningMode)

        'Button 3
        oStdPicture = Support.IconToIPicture(Global.My.Resources.Three)

        m_button3Def = oControlDefs.AddButtonDefinition( _
           "Three", _
           "UIRibbonSampleThree", _
           Inventor.CommandTypesEnum.kQueryOnlyCmdType, _
           ClientId:="{3ff095f0-8eff-4cd0-b6a3-ac06556c3777}", _
           StandardIcon:=oStdPicture, _
           Description:="", _
           ToolTip:="", _
           ButtonDisplay:=Inventor.ButtonDisplayEnum.kDisplayTextInLearningMode)

        'Button 4
        oStdPicture = Support.IconToIPicture(Global.My.Resources.Four)

        m_button4Def = oControlDefs.AddButtonDefinition( _
           "Four", _
           "UIRibbonSampleFour", _
           Inventor.CommandTypesEnum.kQueryOnlyCmdType, _
           ClientId:="{3ff095f0-8eff-4cd0-b6a3-ac06556c3777}", _
           StandardIcon:=oStdPicture, _
           Description:="", _
           ToolTip:="", _
           ButtonDisplay:=Inventor.ButtonDisplayEnum.kDisplayTextInLearningMode)

        'Button 5
        oStdPicture = Support.IconToIPicture(Global.My.Resources.Five)

        m_button5Def = oControlDefs.AddButtonDefinition( _
           "Five", _
           "UIRibbonSampleFive", _
           Inventor.CommandTypesEnum.kQueryOnlyCmdType, _
           ClientId:="{3ff095f0-8eff-4cd0-b6a3-ac06556c3777}", _
           StandardIcon:=oStdPicture, _
           Description:="", _
           ToolTip:="", _
           ButtonDisplay:=Inventor.ButtonDisplayEnum.kDisplayTextInLearningMode)

        'Button 6
        oStdPicture = Support.IconToIPicture(Global.My.Resources.Six)

        m_button6Def = oControlDefs.AddButtonDefinition( _
           "Six", _
           "UIRibbonSampleSix", _
           Inventor.CommandTypesEnum.kQueryOnlyCmdType, _
           ClientId:="{3ff095f0-8eff-4cd0-b6a3-ac06556c3777}", _
           StandardIcon:=oStdPicture, _
           Description:="", _
           ToolTip:="", _
           ButtonDisplay:=Inventor.ButtonDisplayEnum.kDisplayTextInLearningMode)

        'Create a category for the Inventor 13 UI features
        oCategories = m_inventorApplication.CommandManager.CommandCategories
        ' Created on every activation with the same internal name and ClientId as the buttons.
        oCategory = oCategories.Add("Ribbon UI Demo", "UIRibbonSampleCategory", "{3ff095f0-8eff-4cd0-b6a3-ac06556c3777}")

        'Add controls to category
        oCategory.Add(m_button1Def)
        oCategory.Add(m_button2Def)
        oCategory.Add(m_button3Def)
        oCategory.Add(m_button4Def)
        oCategory.Add(m_button5Def)
        oCategory.Add(m_button6Def)

        ' Definitions and the category are rebuilt on every load, but the code below runs only
        ' when firstTime is True. On later loads no ribbon panel, browser button or macro
        ' definition is created here.
        If firstTime = False Then Exit Sub

        'This is done only at load
        Dim ribbon As Ribbon
        Dim ribbonTab As RibbonTab

        'Create a macro command control
        m_macroButtonDef = oControlDefs.AddMacroControlDefinition("Module1.Test")

        'Create a button and add it to the file dependent browser panel
        Dim oFileDepBrowserControls As Inventor.CommandControls
        oFileDepBrowserControls = m_inventorApplication.UserInterfaceManager.FileBrowserControls
        ' Button 3 goes only into the file browser, after the existing "AppiPropertiesWrapperCmd"
        ' control. The final False places it after that target, not before.
        oFileDepBrowserControls.AddButton(m_button3Def, False, True, "AppiPropertiesWrapperCmd", False)

        'Get the assembly ribbon and its Assemble tab
        ribbon = m_inventorApplication.UserInterfaceManager.Ribbons.Item("Assembly")
        ribbonTab = ribbon.RibbonTabs.Item("id_TabAssemble")

        'Create a new ribbon panel with a couple of buttons.
        Dim ribbonPanel As RibbonPanel
        ribbonPanel = ribbonTab.RibbonPanels.Add("Ribbon UI Demo", "RibbonUIDemoPanel", "{3ff095f0-8eff-4cd0-b6a3-ac06556c3777}", "", False)

        'Sample UI:
        ' Button1    Button2     Button5
        '                        Button6
        ' Button4

        'Add a couple buttons to the panel.
        ribbonPanel.CommandControls.AddButton(m_button1Def, True, True)
        ribbonPanel.CommandControls.AddButton(m_button2Def, False, True)
        ribbonPanel.CommandControls.AddButton(m_button5Def, False, True)
        ribbonPanel.CommandControls.AddButton(m_button6Def, False, True)
        ribbonPanel.CommandControls.AddButton(m_button4Def, True, True)
    End Sub

    Public Sub Deactivate() Implements Inventor.ApplicationAddInServer.Deactivate

        ' This method is called by Inventor when the AddIn is unloaded.
        ' The AddIn will be unloaded either manually by the user or
        ' when the Inventor session is terminated

        'Release the references to command button definitions
        System.Runtime.InteropServices.Marshal.ReleaseComObject(m_button1Def)
        ' Unlike the macro definition, these are released without a null check, so they assume
        ' Activate created all six definitions.
        m_button1Def = Nothing
        System.Runtime.InteropServices.Marshal.ReleaseComObject(m_button2Def)
        m_button2Def = Nothing
        System.Runtime.InteropServices.Marshal.ReleaseComObject(m_button3Def)
        m_button3Def = Nothing
        System.Runtime.InteropServices.Marshal.ReleaseComObject(m_button4Def)
        m_button4Def = Nothing
        System.Runtime.InteropServices.Marshal.ReleaseComObject(m_button5Def)
        m_button5Def = Nothing
        System.Runtime.InteropServices.Marshal.ReleaseComObject(m_button6Def)
        m_button6Def = Nothing

        ' The macro definition is created only on a first-time load, so it can be Nothing here.
        If Not m_macroButtonDef Is Nothing Then
            System.Runtime.InteropServices.Marshal.ReleaseComObject(m_macroButtonDef)
        End If
        m_macroButtonDef = Nothing

        If Not m_appEvents Is Nothing Then
            System.Runtime.InteropServices.Marshal.ReleaseComObject(m_appEvents)
        End If
        m_appEvents = Nothing

        ' The frees the reference to the Inventor Application
        System.Runtime.InteropServices.Marshal.ReleaseComObject(m_inventorApplication)
        m_inventorApplication = Nothing

        ' This ensures that all the Com objects are released.
        GC.WaitForPendingFinalizers()
        GC.Collect()

    End Sub

    ''' <summary>
    ''' Returning Nothing means no API of this add-in is exposed to other programs.
    ''' </summary>
    Public ReadOnly Property Automation() As Object Implements Inventor.ApplicationAddInServer.Automation
        Get
            ' This property is provided to allow the AddIn to expose an API
            ' of its own to other programs. Typically, this  would be done by
            ' implementing the AddIn's API interface in a class and returning
            ' that class object through this property.

            Return Nothing
        End Get
    End Property

    Public Sub ExecuteCommand(ByVal commandID As Integer) Implements Inventor.ApplicationAddInServer.ExecuteCommand

        ' Note:this method is now obsolete, you should use the 
        ' ControlDefinition functionality for implementing commands.

    End Sub

    ''' <summary>
    ''' Runs during COM registration and writes the CLSID entries under HKEY_CLASSES_ROOT that
    ''' identify this class as an Inventor add-in.
    ''' </summary>
    <ComRegisterFunctionAttribute()> _
    Public Shared Sub Register(ByVal t As Type)
        Dim classesRegKey As RegistryKey = Registry.ClassesRoot
        Dim regKey As RegistryKey = Nothing
        Dim regSubKey As RegistryKey = Nothing
        Try
            ' Create the necessary Register keys
            regKey = classesRegKey.CreateSubKey("CLSID\" & AddInGuid(t))
            regKey.SetValue(Nothing, "Ribbon UI Demo")

            'Inventor Category
            regSubKey = regKey.CreateSubKey("Implemented Categories\{39AD2B5C-7A29-11D6-8E0A-0010B541CAA8}")
            regSubKey.Close()

            'Inventor specific Keys
            regSubKey = regKey.CreateSubKey("Settings")
            regSubKey.SetValue("AddInType", "Standard")
            ' "1" asks for the add-in to be loaded at startup.
            regSubKey.SetValue("LoadOnStartUp", "1")
            regSubKey.SetValue("SupportedSoftwareVersionGreaterThan", "12..")

            'Version
            regSubKey.SetValue("Version", 1)

            regSubKey.Close()

            ' regSubKey is still open after this. The Finally block closes it.
            regSubKey = regKey.CreateSubKey("Description")
            regSubKey.SetValue(Nothing, "Demonstrates the use of the ribbon portion of the Inventor API.")

        Catch ex As Exception
            ' Any failure while writing keys is reported through an assertion and not rethrown, so
            ' registration continues with whatever keys were already written.
            Trace.Assert(False)
        Finally
            If Not regSubKey Is Nothing Then regSubKey.Close()
            If Not regKey Is Nothing Then regKey.Close()
            If Not classesRegKey Is Nothing Then classesRegKey.Close()
        End Try
    End Sub

    <ComUnregisterFunctionAttribute()> _
    Public Shared Sub Unregister(ByVal t As Type)

        Dim classesRegKey As RegistryKey = Registry.ClassesRoot
        Dim regKey As RegistryKey = Nothing

        Try
            classesRegKey = Registry.ClassesRoot
            ' If the CLSID key is absent, regKey stays Nothing and the next call throws. The empty
            ' Catch absorbs that, so unregistering twice has no visible effect.
            regKey = classesRegKey.OpenSubKey("CLSID\" & AddInGuid(t), True)
            ' This clears the default value, but the CLSID key itself is left in place.
            regKey.SetValue(Nothing, "")
            'Inventor Category
            regKey.DeleteSubKeyTree("Implemented Categories\{39AD2B5C-7A29-11D6-8E0A-0010B541CAA8}")
            'Inventor specific Keys
            regKey.DeleteSubKeyTree("Settings")

            regKey.DeleteSubKeyTree("Description")

        Catch
        Finally
            If Not regKey Is Nothing Then regKey.Close()
            If Not classesRegKey Is Nothing Then classesRegKey.Close()
        End Try

    End Sub

    Public Shared ReadOnly Property AddInGuid(ByVal t As Type) As String
        Get
            Dim guid As String = ""
            Try
                Dim customAttributes() As Object = t.GetCustomAttributes(GetType(GuidAttribute), False)
                ' A type without a GuidAttribute gives an empty array, so index 0 throws. The
                ' Finally still assigns, but the exception propagates to the caller. Example:
                ' "3ff095f0-8eff-4cd0-b6a3-ac06556c3777" becomes
                ' "{3ff095f0-8eff-4cd0-b6a3-ac06556c3777}".
                Dim guidAttribute As GuidAttribute = CType(customAttributes(0), GuidAttribute)
                guid = "{" & guidAttribute.Value.ToString() & "}"
            Finally
                AddInGuid = guid
            End Try
        End Get
    End Property

    'Beginning of UIDemo Related Sub Routines.
    '**********************************************************************************************
    Private Sub m_button1Def_OnExecute(ByVal Context As Inventor.NameValueMap) _
        Handles m_button1Def.OnExecute

        MsgBox("Button 1 executed")

    End Sub

    Private Sub m_button2Def_OnExecute(ByVal Context As Inventor.NameValueMap) _
        Handles m_button2Def.OnExecute

        MsgBox("Button 2 executed")

    End Sub

    Private Sub m_button3Def_OnExecute(ByVal Context As Inventor.NameValueMap) _
        Handles m_button3Def.OnExecute

        MsgBox("Button 3 executed")

    End Sub

    Private Sub m_button4Def_OnExecute(ByVal Context As Inventor.NameValueMap) _
        Handles m_button4Def.OnExecute

        MsgBox("Button 4 executed")

    End Sub

    Private Sub m_button5Def_OnExecute(ByVal Context As Inventor.NameValueMap) _
        Handles m_button5Def.OnExecute

        MsgBox("Button 5 executed")

    End Sub

    Private Sub m_button6Def_OnExecute(ByVal Context As Inventor.NameValueMap) _
        Handles m_button6Def.OnExecute

        MsgBox("Button 6 executed")

    End Sub
End Class
