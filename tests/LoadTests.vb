Imports System.Reflection
Imports Xunit
Imports Classic = UI_Classic_Demo.UI_Classic_Sample.StandardAddInServer
Imports Ribbon = UI_Ribbon_Demo.UI_Classic_Sample.StandardAddInServer

''' <summary>
''' Loads each add-in on the host stand-in, as the example does, and clicks its buttons.
''' </summary>
Public Class LoadTests
    ''' <summary>
    ''' Numbers holds the six display names in definition order. Joined to a prefix, each also forms
    ''' an internal name, e.g. "UISample" &amp; "Two" gives "UISampleTwo".
    ''' </summary>
    Private Shared ReadOnly Numbers() As String = {"One", "Two", "Three", "Four", "Five", "Six"}

    <Fact>
    Public Sub ClassicFirstLoadPlacesTheButtons()
        ' Passing True as FirstTime expects Activate to place controls. Each lookup below goes
        ' through a NamedCollection indexer, which throws on a missing name, so a menu or button
        ' that is not there fails the test at the lookup.
        Dim application As Inventor.Application = Load(GetType(Classic), True)
        AssertDefined(application, "Classic UI Demo", "UISample", "UISample", True)
        Dim ui As Inventor.UserInterfaceManager = application.UserInterfaceManager
        Dim environment As Inventor.Environment = ui.Environments("AMxAssemblyEnvironment")
        Assert.Equal({"UISampleOne"}, Names(environment.PanelBar.DefaultCommandBar.Controls))
        Assert.Equal({"UISampleTwo"}, Names(environment.DefaultToolBar.Controls))
        Dim fileMenu As Inventor.CommandBarControls = environment.DefaultMenuBar.Controls("AssemblyFileMenu").CommandBar.Controls
        ' Index counts from 1 through the control's Parent bar. The two values differ by one only
        ' when UISampleThree sits right after AppFileCloseCmd in the file menu.
        Assert.Equal(fileMenu("AppFileCloseCmd").Index + 1, fileMenu("UISampleThree").Index)
        Dim help As Inventor.CommandBar = environment.DefaultMenuBar.Controls("AppHelpMenu").CommandBar
        Assert.Equal({"UISampleFour"}, Names(help.Controls("AppHelpAdditionalResourcesMenu").CommandBar.Controls))
        ' Single throws unless exactly one command bar exists. CommandBars starts empty, so this
        ' bar must be the one the add-in added.
        Dim bar As Inventor.CommandBar = ui.CommandBars.Single()
        Assert.Equal("Inventor Classic User Interface Demo", bar.DisplayName)
        Assert.Equal("UISampleRegular", bar.InternalName)
        Assert.True(bar.Visible)
        Assert.Equal({"UISampleFive", "UISampleSix"}, Names(bar.Controls))
        ' Same checks that the panel bar lists this very CommandBar object, not a second bar with
        ' equal names.
        Assert.Same(bar, environment.PanelBar.CommandBarList.Single())
    End Sub

    <Fact>
    Public Sub RibbonFirstLoadPlacesTheButtons()
        Dim application As Inventor.Application = Load(GetType(Ribbon), True)
        AssertDefined(application, "Ribbon UI Demo", "UIRibbonSampleCategory", "UIRibbonSample", True)
        Dim ui As Inventor.UserInterfaceManager = application.UserInterfaceManager
        Dim browser As Inventor.CommandControls = ui.FileBrowserControls
        ' IndexOf counts from 0 on both sides, so the +1 asserts adjacency. The browser starts as
        ' open, properties, close, so UIRibbonSampleThree must land at 1 + 1 = 2, just after the
        ' properties command.
        Assert.Equal(browser.IndexOf(browser("AppiPropertiesWrapperCmd")) + 1, browser.IndexOf(browser("UIRibbonSampleThree")))
        Dim panel As Inventor.RibbonPanel = ui.Ribbons("Assembly").RibbonTabs("id_TabAssemble").RibbonPanels.Single()
        Assert.Equal("Ribbon UI Demo", panel.DisplayName)
        Assert.Equal("RibbonUIDemoPanel", panel.InternalName)
        Assert.Equal({"UIRibbonSampleOne", "UIRibbonSampleTwo", "UIRibbonSampleFive", "UIRibbonSampleSix", "UIRibbonSampleFour"}, _
                     Names(panel.CommandControls))
        ' The flags pair by position with the names above: One and Four use large icons, the other
        ' three small ones.
        Assert.Equal({True, False, False, False, True}, panel.CommandControls.Select(Function(control) control.UseLargeIcon))
    End Sub

    <Theory>
    <InlineData(GetType(Classic), "Classic UI Demo", "UISample", "UISample")>
    <InlineData(GetType(Ribbon), "Ribbon UI Demo", "UIRibbonSampleCategory", "UIRibbonSample")>
    Public Sub LaterLoadDefinesTheButtonsAndPlacesNothing(ByVal addIn As Type, ByVal categoryDisplayName As String, ByVal categoryInternalName As String, ByVal prefix As String)
        ' With FirstTime False, the buttons and category must still be defined, but every place
        ' checked below must be left as the host built it.
        Dim application As Inventor.Application = Load(addIn, False)
        AssertDefined(application, categoryDisplayName, categoryInternalName, prefix, False)
        Dim ui As Inventor.UserInterfaceManager = application.UserInterfaceManager
        Dim environment As Inventor.Environment = ui.Environments("AMxAssemblyEnvironment")
        Assert.Empty(environment.PanelBar.DefaultCommandBar.Controls)
        Assert.Empty(environment.DefaultToolBar.Controls)
        Assert.Empty(environment.PanelBar.CommandBarList)
        Assert.Empty(ui.CommandBars)
        ' The host's own menu entries are built with no ControlDefinition, so any control that has
        ' one must be a button the add-in added.
        Assert.DoesNotContain(environment.DefaultMenuBar.Controls("AssemblyFileMenu").CommandBar.Controls, _
                              Function(control) control.ControlDefinition IsNot Nothing)
        Assert.Empty(environment.DefaultMenuBar.Controls("AppHelpMenu").CommandBar.Controls("AppHelpAdditionalResourcesMenu").CommandBar.Controls)
        Assert.DoesNotContain(ui.FileBrowserControls, Function(control) control.ControlDefinition IsNot Nothing)
        Assert.Empty(ui.Ribbons("Assembly").RibbonTabs("id_TabAssemble").RibbonPanels)
    End Sub

    <Theory>
    <InlineData(GetType(Classic))>
    <InlineData(GetType(Ribbon))>
    Public Sub EachButtonShowsItsMessage(ByVal addIn As Type)
        ' OfType keeps only button definitions, so a macro definition does not shift positions.
        ' The order in which they were added to ControlDefinitions is kept.
        Dim definitions As IEnumerable(Of Inventor.ButtonDefinition) = _
            Load(addIn, False).CommandManager.ControlDefinitions.OfType(Of Inventor.ButtonDefinition)()
        Assert.Equal(Numbers, definitions.Select(Function(definition) definition.DisplayName))
        For n As Integer = 1 To 6
            ' Execute raises OnExecute, whose handler is expected to show a box reading e.g.
            ' "Button 3 executed" for the third definition.
            Assert.Equal("Button " & n & " executed", MessageShownBy(AddressOf definitions(n - 1).Execute))
        Next
    End Sub

    ''' <summary>
    ''' Each call builds a fresh Application, so tests share no UI state. The add-in type must
    ''' implement ApplicationAddInServer, or CType throws.
    ''' </summary>
    Private Shared Function Load(ByVal addIn As Type, ByVal firstTime As Boolean) As Inventor.Application
        Dim application As New Inventor.Application
        Dim server As Inventor.ApplicationAddInServer = CType(Activator.CreateInstance(addIn), Inventor.ApplicationAddInServer)
        server.Activate(New Inventor.ApplicationAddInSite(application), firstTime)
        Return application
    End Function

    ''' <summary>
    ''' The six buttons, named "One".."Six" with their icons, both defined and in the category,
    ''' and the macro definition on a first load only.
    ''' </summary>
    Private Shared Sub AssertDefined(ByVal application As Inventor.Application, ByVal categoryDisplayName As String, _
                                     ByVal categoryInternalName As String, ByVal prefix As String, ByVal firstTime As Boolean)
        Dim definitions As Inventor.ControlDefinitions = application.CommandManager.ControlDefinitions
        ' Looking up each button by prefix plus number throws ArgumentException if any of the six
        ' is missing.
        Dim buttons() As Inventor.ControlDefinition = Numbers.Select(Function(number) definitions(prefix & number)).ToArray()
        Assert.Equal(Numbers, buttons.Select(Function(definition) definition.DisplayName))
        ' Width is in HIMETRIC, from pixels × 2540 \ 96: a 16-pixel icon gives 423, and even a
        ' 1-pixel icon gives 26, so the check passes for any real icon.
        Assert.All(buttons, Sub(definition) Assert.True(CType(CType(definition, Inventor.ButtonDefinition).StandardIcon, stdole.IPictureDisp).Width > 0))
        Dim commandCategory As Inventor.CommandCategory = application.CommandManager.CommandCategories(categoryInternalName)
        Assert.Equal(categoryDisplayName, commandCategory.DisplayName)
        ' The sequences are compared in order, so the category must hold the same six definitions
        ' in the order One to Six.
        Assert.Equal(buttons, commandCategory)
        ' The macro definition "Module1.Test" must exist exactly when firstTime is True, and be
        ' absent on a later load.
        Assert.Equal(firstTime, definitions.Any(Function(definition) TypeOf definition Is Inventor.MacroControlDefinition AndAlso definition.InternalName = "Module1.Test"))
    End Sub

    Private Shared Function Names(Of T As Inventor.Named)(ByVal items As IEnumerable(Of T)) As String()
        ' Turns any collection of named items into their internal names, in order, for
        ' whole-sequence comparisons.
        Return items.Select(Function(item) item.InternalName).ToArray()
    End Function

    ''' <summary>
    ''' Runs click and returns the text of the message box that it shows, closing the box from a
    ''' timer that the box's own message loop runs. Mono's message box keeps its text in the field
    ''' msgbox_text.
    ''' </summary>
    Private Shared Function MessageShownBy(ByVal click As Action) As String
        ' text stays Nothing if no message box appears, and the caller's equality check then
        ' fails.
        Dim text As String = Nothing
        ' A Windows Forms timer ticks through the thread's message loop. While click is blocked
        ' inside the modal message box, the box's own loop delivers the Tick.
        Using timer As New System.Windows.Forms.Timer With {.Interval = 50}
            AddHandler timer.Tick, _
                Sub()
                    For Each form As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms
                        ' Forms without that private field are skipped, so only a message box is
                        ' read and closed.
                        Dim field As FieldInfo = form.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                        If field IsNot Nothing Then
                            text = CStr(field.GetValue(form))
                            ' Closing the box ends its modal loop, which lets click return. Exit
                            ' For stops the scan after the first box.
                            form.Close()
                            Exit For
                        End If
                    Next
                End Sub
            ' The timer must run before click, because click does not return until the box is
            ' closed.
            timer.Start()
            click()
        End Using
        ' The Using block has already disposed the timer, so no later tick can touch another
        ' test's box.
        Return text
    End Function
End Class
