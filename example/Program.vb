' The start: does the host's part for one add-in, on the host stand-in in stubs/.
' Usage: Example.exe classic|ribbon [later]
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

Module Program

    Function Main(ByVal args() As String) As Integer
        Dim addInType As Type
        Select Case If(args.Length > 0, args(0), "")
            Case "classic" : addInType = GetType(UI_Classic_Demo.UI_Classic_Sample.StandardAddInServer)
            Case "ribbon" : addInType = GetType(UI_Ribbon_Demo.UI_Classic_Sample.StandardAddInServer)
            Case Else
                Console.WriteLine("Usage: Example.exe classic|ribbon [later]")
                Return 1
        End Select
        ' The host passes firstTime False on the loads after the first.
        Dim firstTime As Boolean = args.Length < 2 OrElse args(1) <> "later"

        ' 1. Install: call the add-in's ComRegisterFunction, then show what it wrote.
        CallMarked(addInType, GetType(ComRegisterFunctionAttribute))
        Dim clsid As String = "CLSID\{" & addInType.GUID.ToString() & "}"
        Console.WriteLine("HKEY_CLASSES_ROOT\" & clsid)
        Using key As RegistryKey = Registry.ClassesRoot.OpenSubKey(clsid)
            PrintKey(key, "  ")
        End Using

        ' 2. Load the add-in.
        Dim application As New Inventor.Application
        Dim server As Inventor.ApplicationAddInServer = CType(Activator.CreateInstance(addInType), Inventor.ApplicationAddInServer)
        server.Activate(New Inventor.ApplicationAddInSite(application), firstTime)

        ' 3. Where the add-in's controls now stand, and its category.
        Dim ui As Inventor.UserInterfaceManager = application.UserInterfaceManager
        For Each environment As Inventor.Environment In ui.Environments
            PrintBar(environment.InternalName & " panel bar", environment.PanelBar.DefaultCommandBar)
            PrintBar(environment.InternalName & " toolbar", environment.DefaultToolBar)
            PrintBar(environment.InternalName & " menu bar", environment.DefaultMenuBar)
            For Each bar As Inventor.CommandBar In environment.PanelBar.CommandBarList
                Console.WriteLine(environment.InternalName & " panel bar lists: " & bar.InternalName)
            Next
        Next
        For Each bar As Inventor.CommandBar In ui.CommandBars
            PrintBar("command bar " & bar.InternalName & If(bar.Visible, " (visible)", " (hidden)"), bar)
        Next
        PrintControls("file browser", ui.FileBrowserControls)
        For Each ribbon As Inventor.Ribbon In ui.Ribbons
            For Each ribbonTab As Inventor.RibbonTab In ribbon.RibbonTabs
                For Each panel As Inventor.RibbonPanel In ribbonTab.RibbonPanels
                    PrintControls(ribbon.InternalName & " > " & ribbonTab.InternalName & " > " & panel.InternalName, panel.CommandControls)
                Next
            Next
        Next
        For Each category As Inventor.CommandCategory In application.CommandManager.CommandCategories
            Console.WriteLine("category {0} ({1}): {2}", category.DisplayName, category.InternalName, _
                              String.Join(", ", category.Select(Function(definition) definition.InternalName)))
        Next

        ' 4. Click each button: each shows its message box and waits for OK.
        For Each definition As Inventor.ButtonDefinition In application.CommandManager.ControlDefinitions.OfType(Of Inventor.ButtonDefinition)()
            definition.Execute()
        Next

        ' 5. Uninstall. Deactivate is not called: it hands every object to
        ' Marshal.ReleaseComObject, which Mono, having no COM, refuses for these objects.
        CallMarked(addInType, GetType(ComUnregisterFunctionAttribute))
        Return 0
    End Function

    ''' <summary>
    ''' Calls t's shared methods that carry the attribute, with t, as installing does.
    ''' </summary>
    Private Sub CallMarked(ByVal t As Type, ByVal attribute As Type)
        For Each method As MethodInfo In t.GetMethods(BindingFlags.Public Or BindingFlags.Static)
            If method.IsDefined(attribute, False) Then method.Invoke(Nothing, New Object() {t})
        Next
    End Sub

    Private Sub PrintKey(ByVal key As RegistryKey, ByVal indent As String)
        For Each name As String In key.GetValueNames()
            Console.WriteLine("{0}{1} = {2}", indent, If(name = "", "(default)", name), key.GetValue(name))
        Next
        For Each subKeyName As String In key.GetSubKeyNames()
            Console.WriteLine(indent & subKeyName)
            Using subKey As RegistryKey = key.OpenSubKey(subKeyName)
                PrintKey(subKey, indent & "  ")
            End Using
        Next
    End Sub

    ''' <summary>
    ''' Prints the buttons on a bar and, through its menus, on the bars below it.
    ''' </summary>
    Private Sub PrintBar(ByVal place As String, ByVal bar As Inventor.CommandBar)
        For Each control As Inventor.CommandBarControl In bar.Controls
            If control.CommandBar IsNot Nothing Then PrintBar(place & " > " & control.InternalName, control.CommandBar)
            If control.ControlDefinition IsNot Nothing Then PrintPlace(place, bar.Controls, control.Index - 1, "")
        Next
    End Sub

    Private Sub PrintControls(ByVal place As String, ByVal controls As Inventor.CommandControls)
        For i As Integer = 0 To controls.Count - 1
            If controls(i).ControlDefinition IsNot Nothing Then PrintPlace(place, controls, i, If(controls(i).UseLargeIcon, " (large icon)", ""))
        Next
    End Sub

    Private Sub PrintPlace(ByVal place As String, ByVal controls As IList, ByVal i As Integer, ByVal note As String)
        Console.WriteLine("{0}, position {1}{2}: {3}{4}", place, i + 1, _
                          If(i > 0, " (after " & controls(i - 1).InternalName & ")", ""), _
                          controls(i).ControlDefinition.DisplayName, note)
    End Sub

End Module
