Imports System.Runtime.InteropServices

''' <summary>
''' COM-visible add-in server. Register and Unregister read this Guid through AddInGuid, and
''' Activate repeats the same GUID in braces as the client id, so a change here must be made in
''' both places.
''' </summary>
<ProgIdAttribute("UI_Classic_Sample.StandardAddInServer"), GuidAttribute("3ff095f0-8eff-4cd0-b6a3-ac06556c3777")> _
Public Class StandardAddInServer
	Implements Inventor.ApplicationAddInServer

	' Inventor application object.
	Private m_inventorApplication As Inventor.Application

	' Define a variable for the button command definition that executes the macro.
	Private m_macroButtonDef As Inventor.MacroControlDefinition

	Private WithEvents m_appEvents As Inventor.ApplicationEvents

	''' <summary>
	''' WithEvents lets the Handles clauses below attach to whichever definition is assigned.
	''' Setting a field to Nothing in Deactivate detaches its handler.
	''' </summary>
	Private WithEvents m_button1Def As Inventor.ButtonDefinition
	Private WithEvents m_button2Def As Inventor.ButtonDefinition
	Private WithEvents m_button3Def As Inventor.ButtonDefinition
	Private WithEvents m_button4Def As Inventor.ButtonDefinition
	Private WithEvents m_button5Def As Inventor.ButtonDefinition
	Private WithEvents m_button6Def As Inventor.ButtonDefinition

#Region "ApplicationAddInServer Members"

	Public Sub Activate(ByVal addInSiteObject As Inventor.ApplicationAddInSite, ByVal firstTime As Boolean) Implements Inventor.ApplicationAddInServer.Activate
		' Initialize AddIn members.
		m_inventorApplication = addInSiteObject.Application

		Dim category As Inventor.CommandCategory
		Dim controlDefs As Inventor.ControlDefinitions = m_inventorApplication.CommandManager.ControlDefinitions

		' Create button command definitions.
		Dim myPictureDisp As stdole.IPictureDisp 'To set standard icon images use LoadPicture instead.

		' IconToIPicture turns the .NET Icon into the OLE picture type the COM API takes. The
		' same variable is reused for each definition, since each call receives the picture
		' when it is made.
		myPictureDisp = Microsoft.VisualBasic.Compatibility.VB6.IconToIPicture(My.Resources.One)
		' The client id argument is this class's GUID in braces, the same string AddInGuid
		' builds. The definitions, category and command bar all repeat it and must stay in
		' step with the class attribute.
		m_button1Def = controlDefs.AddButtonDefinition("One", _
													   "UISampleOne", _
													   Inventor.CommandTypesEnum.kNonShapeEditCmdType, _
													   "{3ff095f0-8eff-4cd0-b6a3-ac06556c3777}", _
													   "", _
													   "", _
													   myPictureDisp, , _
													   Inventor.ButtonDisplayEnum.kDisplayTextInLearningMode)

		myPictureDisp = Microsoft.VisualBasic.Compatibility.VB6.IconToIPicture(My.Resources.Two)
		m_button2Def = controlDefs.AddButtonDefinition("Two", _
													   "UISampleTwo", _
													   Inventor.CommandTypesEnum.kNonShapeEditCmdType, _
													   "{3ff095f0-8eff-4cd0-b6a3-ac06556c3777}", _
													   "", _
													   "", _
													   myPictureDisp, , _
													   Inventor.ButtonDisplayEnum.kDisplayTextInLearningMode)

		myPictureDisp = Microsoft.VisualBasic.Compatibility.VB6.IconToIPicture(My.Resources.Three)
		m_button3Def = controlDefs.AddButtonDefinition("Three", _
													   "UISampleThree", _
													   Inventor.CommandTypesEnum.kNonShapeEditCmdType, _
													   "{3ff095f0-8eff-4cd0-b6a3-ac06556c3777}", _
													   "", _
													   "", _
													   myPictureDisp, , _
													   Inventor.ButtonDisplayEnum.kDisplayTextInLearningMode)

		myPictureDisp = Microsoft.VisualBasic.Compatibility.VB6.IconToIPicture(My.Resources.Four)
		m_button4Def = controlDefs.AddButtonDefinition("Four", _
													   "UISampleFour", _
													   Inventor.CommandTypesEnum.kNonShapeEditCmdType, _
													   "{3ff095f0-8eff-4cd0-b6a3-ac06556c3777}", _
													   "", _
													   "", _
													   myPictureDisp, , _
													   Inventor.ButtonDisplayEnum.kDisplayTextInLearningMode)

		myPictureDisp = Microsoft.VisualBasic.Compatibility.VB6.IconToIPicture(My.Resources.Five)
		m_button5Def = controlDefs.AddButtonDefinition("Five", _
													   "UISampleFive", _
													   Inventor.CommandTypesEnum.kNonShapeEditCmdType, _
													   "{3ff095f0-8eff-4cd0-b6a3-ac06556c3777}", _
													   "", _
													   "", _
													   myPictureDisp, , _
													   Inventor.ButtonDisplayEnum.kDisplayTextInLearningMode)

		myPictureDisp = Microsoft.VisualBasic.Compatibility.VB6.IconToIPicture(My.Resources.Six)
		m_button6Def = controlDefs.AddButtonDefinition("Six", _
													   "UISampleSix", _
													   Inventor.CommandTypesEnum.kNonShapeEditCmdType, _
													   "{3ff095f0-8eff-4cd0-b6a3-ac06556c3777}", _
													   "", _
													   "", _
													   myPictureDisp, , _
													   Inventor.ButtonDisplayEnum.kDisplayTextInLearningMode)


		' The definitions and this category are recreated on every Activate. Only the
		' placement of controls below is limited to the first activation.
		category = m_inventorApplication.CommandManager.CommandCategories.Add("Classic UI Demo", _
																			   "UISample", _
																			   "{3ff095f0-8eff-4cd0-b6a3-ac06556c3777}")

		category.Add(m_button1Def)
		category.Add(m_button2Def)
		category.Add(m_button3Def)
		category.Add(m_button4Def)
		category.Add(m_button5Def)
		category.Add(m_button6Def)

		' Only add the buttons to the UI once.
		If firstTime = True Then
			' Create a macro button definition.  This isn't necessarily a real button, just a definition that enables macro
			' execution.  This is generally used for a button that is not as prominently needed on the UI.  For example
			' multiple buttons on a dialog will execute this same macro.  (You can instead create a real button, hide it
			' directly on the UI, and then use the ExecuteCommand method to execute it from another place in your code.)
			m_macroButtonDef = controlDefs.AddMacroControlDefinition("Module1.Test")

			' Add the button to various places around the UI.
			Dim panelBar As Inventor.CommandBar
			Dim menuItem, menu As Inventor.CommandBar
			Dim myUIManager As Inventor.UserInterfaceManager = m_inventorApplication.UserInterfaceManager
			Dim assemblyEnvironment As Inventor.Environment = _
				myUIManager.Environments.Item("AMxAssemblyEnvironment")

			' Add a button onto the default Assembly panel bar.
			panelBar = CType(assemblyEnvironment.PanelBar, Inventor.PanelBarObject).DefaultCommandBar
			panelBar.Controls.AddButton(m_button1Def, 0)

			' Add a button onto the default Assembly 'Occurrence' toolbar.
			' Remark: Be careful you don't add a control more than once into the UI when AddIn is 
			'         re-activated  (add a check like "if firstTime = true then").
			assemblyEnvironment.DefaultToolBar.Controls.AddButton(m_button2Def)

			' The next code sections show different ways of adding a button to the standard
			' Inventor menu.

			' Add a button to the end of the 'File' menu.
			menu = assemblyEnvironment.DefaultMenuBar.Controls.Item("AssemblyFileMenu").CommandBar
			' Inserts the button just after File > Close. For example, if Close sits at index
			' 7, the button goes in at 8. If "AppFileCloseCmd" is not on the menu, the lookup
			' throws and the later placements are skipped.
			menu.Controls.AddButton(m_button3Def, _
				menu.Controls("AppFileCloseCmd").index + 1)

			' Add a button to the 'Additional Resources' menu (Help>Additional Resources).
			' Remark: Be careful you don't add a control more than once into the UI when AddIn is 
			'         re-activated  (add a check like "if firstTime = true then").
			menuItem = assemblyEnvironment.DefaultMenuBar.Controls.Item("AppHelpMenu").CommandBar
			menu = menuItem.Controls.Item("AppHelpAdditionalResourcesMenu").CommandBar
			menu.Controls.AddButton(m_button4Def)


			' Create a command bar with a button.  This could be used for a toolbar
			' or a context menu (not a menu drop from the menu bar).
			Dim cbar As Inventor.CommandBar
			' The toolbar is built only on first activation, so later activations do not add a
			' second copy with the same internal name.
			cbar = myUIManager.CommandBars.Add("Inventor Classic User Interface Demo", _
											   "UISampleRegular", _
											   Inventor.CommandBarTypeEnum.kRegularCommandBar, _
											   "{3ff095f0-8eff-4cd0-b6a3-ac06556c3777}")

			cbar.Controls.AddButton(m_button5Def)
			cbar.Controls.AddButton(m_button6Def)
			' The bar must be filled before it is listed on the panel bar below.
			cbar.Visible = True

			' Add the new CommandBar (toolbar) to the panel bar list.
			CType(assemblyEnvironment.PanelBar, Inventor.PanelBarObject).CommandBarList.Add(cbar)
		End If
	End Sub

	''' <summary>
	''' The six button fields are released without a Nothing check, so Activate must have
	''' assigned them first. The macro definition is checked because it is only set on a first
	''' activation.
	''' </summary>
	Public Sub Deactivate() Implements Inventor.ApplicationAddInServer.Deactivate
		' Release objects.
		System.Runtime.InteropServices.Marshal.ReleaseComObject(m_button1Def)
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
		If m_macroButtonDef IsNot Nothing Then System.Runtime.InteropServices.Marshal.ReleaseComObject(m_macroButtonDef)
		m_macroButtonDef = Nothing

		If m_appEvents IsNot Nothing Then System.Runtime.InteropServices.Marshal.ReleaseComObject(m_appEvents)
		m_appEvents = Nothing

		' The application is released last, after every object obtained from it.
		System.Runtime.InteropServices.Marshal.ReleaseComObject(m_inventorApplication)
		m_inventorApplication = Nothing

		' This function is called when the Inventor application is about to be unloaded.
		' This is the place where your AddIn can do cleanup work.

		' Force a garbage collection to ensure that all (any?) Inventor objects are cleaned up
		' before the AddIn unloads.  Failure to do this, by releasing all object references
		' with calls to ReleaseComObject, is the number one cause of AddIn's that do not 
		' unload when Inventor shuts down.
		System.GC.WaitForPendingFinalizers()
		System.GC.Collect()
	End Sub

	''' <summary>
	''' Returns Nothing, so callers get no API object from this add-in.
	''' </summary>
	Public ReadOnly Property Automation() As Object Implements Inventor.ApplicationAddInServer.Automation
		' Return the access to your addin.
		Get
			' There aren't any objects to provide in this sample.
			Return Nothing
		End Get
	End Property

	Public Sub ExecuteCommand(ByVal commandID As Integer) Implements Inventor.ApplicationAddInServer.ExecuteCommand
		' This is a AddInProgID with no command line interface.
	End Sub

#End Region

#Region "Class Specific Members"

	<ComRegisterFunction()> _
	Public Shared Sub Register(ByVal t As Type)
		Dim clsid As Microsoft.Win32.RegistryKey
		Dim subKey As Microsoft.Win32.RegistryKey
		Dim mainkey As Microsoft.Win32.RegistryKey

		mainkey = Microsoft.Win32.Registry.ClassesRoot
		clsid = Nothing
		subKey = Nothing

		Try
			' The key is HKCR\CLSID\{guid}. AddInGuid throws if the type has no GuidAttribute,
			' and the Catch below only asserts and does not rethrow.
			clsid = mainkey.CreateSubKey("CLSID\" & AddInGuid(t))
			clsid.SetValue(Nothing, "Classic UI Demo")
			' Unregister deletes this same category path, so the two strings must match.
			subKey = clsid.CreateSubKey("Implemented Categories\{39AD2B5C-7A29-11D6-8E0A-0010B541CAA8}")
			subKey.Close()
			subKey = clsid.CreateSubKey("Settings")
			subKey.SetValue("AddInType", "Standard")
			subKey.SetValue("LoadOnStartUp", "1")
			subKey.SetValue("SupportedSoftwareVersionGreaterThan", "12..")
			' Version is written as a DWORD, while the other settings are written as strings.
			subKey.SetValue("Version", 1)
			subKey.Close()
			subKey = clsid.CreateSubKey("Description")
			subKey.SetValue(Nothing, "Demonstrates all of the UI functionality in the ""classic"" interface.")

		Catch ex As System.Exception
			' Any registry failure shows up only as a failed trace assertion. Registration
			' itself still returns normally.
			System.Diagnostics.Trace.Assert(False)
		Finally
			' subKey is reused for each subkey. Earlier ones are closed as they are
			' replaced, and this closes the last one opened.
			If Not subKey Is Nothing Then subKey.Close()
			If Not clsid Is Nothing Then clsid.Close()
			If Not mainkey Is Nothing Then mainkey.Close()
		End Try
	End Sub

	<ComUnregisterFunction()> _
	Public Shared Sub Unregister(ByVal t As Type)
		Dim mainkey As Microsoft.Win32.RegistryKey
		Dim clsid As Microsoft.Win32.RegistryKey

		mainkey = Microsoft.Win32.Registry.ClassesRoot
		clsid = Nothing

		Try
			mainkey = Microsoft.Win32.Registry.ClassesRoot
			' Opened writable so the default value and subkeys can be changed. The CLSID key
			' itself is kept, with its default value cleared.
			clsid = mainkey.OpenSubKey("CLSID\" & AddInGuid(t), True)
			clsid.SetValue(Nothing, "")
			' Any exception is swallowed, so a step that fails ends the removal quietly and
			' leaves the subkeys after it in place.
			clsid.DeleteSubKeyTree("Implemented Categories\{39AD2B5C-7A29-11D6-8E0A-0010B541CAA8}")
			clsid.DeleteSubKeyTree("Settings")
			clsid.DeleteSubKeyTree("Description")

		Catch ex As System.Exception
		Finally
			If Not clsid Is Nothing Then clsid.Close()
			If Not mainkey Is Nothing Then mainkey.Close()
		End Try

	End Sub

	Public Shared ReadOnly Property AddInGuid(ByVal t As Type) As String
		Get
			Dim guid As String = ""
			Try
				Dim attributes() As Object
				Dim attribute As System.Runtime.InteropServices.GuidAttribute
				attributes = t.GetCustomAttributes(GetType(System.Runtime.InteropServices.GuidAttribute), False)
				' Requires at least one GuidAttribute on t, otherwise indexing throws. For
				' example, "3ff095f0-..." is returned as "{3ff095f0-...}".
				attribute = CType(attributes(0), System.Runtime.InteropServices.GuidAttribute)
				guid = "{" & attribute.Value.ToString() & "}"
			Finally
				AddInGuid = guid
			End Try
		End Get
	End Property

	''' <summary>
	''' Runs when the host executes button One from any place it was put on the UI.
	''' </summary>
	Private Sub m_button1Def_OnExecute(ByVal Context As Inventor.NameValueMap) Handles m_button1Def.OnExecute
		MsgBox("Button 1 executed")
	End Sub

	Private Sub m_button2Def_OnExecute(ByVal Context As Inventor.NameValueMap) Handles m_button2Def.OnExecute
		MsgBox("Button 2 executed")
	End Sub

	Private Sub m_button3Def_OnExecute(ByVal Context As Inventor.NameValueMap) Handles m_button3Def.OnExecute
		MsgBox("Button 3 executed")
	End Sub

	Private Sub m_button4Def_OnExecute(ByVal Context As Inventor.NameValueMap) Handles m_button4Def.OnExecute
		MsgBox("Button 4 executed")
	End Sub

	Private Sub m_button5Def_OnExecute(ByVal Context As Inventor.NameValueMap) Handles m_button5Def.OnExecute
		MsgBox("Button 5 executed")
	End Sub

	Private Sub m_button6Def_OnExecute(ByVal Context As Inventor.NameValueMap) Handles m_button6Def.OnExecute
		MsgBox("Button 6 executed")
	End Sub

#End Region

End Class
