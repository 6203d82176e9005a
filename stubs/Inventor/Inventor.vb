' Stand-in for the CAD host's object model (namespace Inventor), which is not to be had here.
' It is not the host: it keeps in memory only the objects and members that the add-ins call,
' the host's own default UI that they look up, and Execute on a definition, which does what a
' click does. Each collection keeps what is added to it, in order, where the call puts it.
Imports System.Collections.ObjectModel

Public Enum CommandTypesEnum
    kQueryOnlyCmdType
    kNonShapeEditCmdType
End Enum

Public Enum ButtonDisplayEnum
    kDisplayTextInLearningMode
End Enum

Public Enum CommandBarTypeEnum
    kRegularCommandBar
End Enum

''' <summary>
''' What the host creates, activates and deactivates for each add-in it loads.
''' </summary>
Public Interface ApplicationAddInServer
    Sub Activate(ByVal AddInSiteObject As ApplicationAddInSite, ByVal FirstTime As Boolean)
    Sub Deactivate()
    ReadOnly Property Automation() As Object
    Sub ExecuteCommand(ByVal CommandID As Integer)
End Interface

Public Class ApplicationAddInSite
    Public Sub New(ByVal Application As Application)
        Me.Application = Application
    End Sub

    Public ReadOnly Property Application() As Application
End Class

Public Class Application
    Public ReadOnly Property CommandManager() As New CommandManager
    Public ReadOnly Property UserInterfaceManager() As New UserInterfaceManager
End Class

Public Class ApplicationEvents
End Class

Public Class NameValueMap
End Class

Public Interface Named
    ReadOnly Property InternalName() As String
End Interface

Public Class NamedObject
    Implements Named

    Public Sub New(ByVal DisplayName As String, ByVal InternalName As String)
        Me.DisplayName = DisplayName
        Me.InternalName = InternalName
    End Sub

    Public ReadOnly Property DisplayName() As String
    Public ReadOnly Property InternalName() As String Implements Named.InternalName
End Class

''' <summary>
''' An ordered collection whose items are also found by internal name. A name that is not
''' there throws.
''' </summary>
Public Class NamedCollection(Of T As Named)
    Inherits Collection(Of T)

    Default Public Overloads ReadOnly Property Item(ByVal InternalName As String) As T
        Get
            For Each entry As T In Me
                If entry.InternalName = InternalName Then Return entry
            Next
            Throw New ArgumentException("There is no " & InternalName & " here.")
        End Get
    End Property

    ''' <summary>
    ''' Adds entry at the end, or just before or just after the entry named Target.
    ''' </summary>
    Protected Function Place(ByVal entry As T, ByVal Target As String, ByVal Before As Boolean) As T
        If Target = "" Then
            Add(entry)
        Else
            Insert(IndexOf(Item(Target)) + If(Before, 0, 1), entry)
        End If
        Return entry
    End Function
End Class

Public Class CommandManager
    Public ReadOnly Property ControlDefinitions() As New ControlDefinitions
    Public ReadOnly Property CommandCategories() As New CommandCategories
End Class

Public Class ControlDefinition
    Inherits NamedObject

    Public Sub New(ByVal DisplayName As String, ByVal InternalName As String)
        MyBase.New(DisplayName, InternalName)
    End Sub
End Class

Public Class ButtonDefinition
    Inherits ControlDefinition

    Public Event OnExecute(ByVal Context As NameValueMap)

    Public Sub New(ByVal DisplayName As String, ByVal InternalName As String, ByVal StandardIcon As Object)
        MyBase.New(DisplayName, InternalName)
        Me.StandardIcon = StandardIcon
    End Sub

    Public ReadOnly Property StandardIcon() As Object

    ''' <summary>
    ''' Runs the command, as a click on any of its controls does.
    ''' </summary>
    Public Sub Execute()
        RaiseEvent OnExecute(New NameValueMap)
    End Sub
End Class

Public Class MacroControlDefinition
    Inherits ControlDefinition

    Public Sub New(ByVal MacroName As String)
        MyBase.New(MacroName, MacroName)
    End Sub
End Class

Public Class ControlDefinitions
    Inherits NamedCollection(Of ControlDefinition)

    Public Function AddButtonDefinition(ByVal DisplayName As String, ByVal InternalName As String, _
                                        ByVal Classification As CommandTypesEnum, ByVal ClientId As String, _
                                        ByVal Description As String, ByVal ToolTip As String, _
                                        ByVal StandardIcon As Object, Optional ByVal LargeIcon As Object = Nothing, _
                                        Optional ByVal ButtonDisplay As ButtonDisplayEnum = ButtonDisplayEnum.kDisplayTextInLearningMode) As ButtonDefinition
        Dim definition As New ButtonDefinition(DisplayName, InternalName, StandardIcon)
        Add(definition)
        Return definition
    End Function

    Public Function AddMacroControlDefinition(ByVal MacroName As String) As MacroControlDefinition
        Dim definition As New MacroControlDefinition(MacroName)
        Add(definition)
        Return definition
    End Function
End Class

Public Class CommandCategory
    Inherits NamedCollection(Of ControlDefinition)
    Implements Named

    Public Sub New(ByVal DisplayName As String, ByVal InternalName As String)
        Me.DisplayName = DisplayName
        Me.InternalName = InternalName
    End Sub

    Public ReadOnly Property DisplayName() As String
    Public ReadOnly Property InternalName() As String Implements Named.InternalName
End Class

Public Class CommandCategories
    Inherits NamedCollection(Of CommandCategory)

    Public Overloads Function Add(ByVal DisplayName As String, ByVal InternalName As String, ByVal ClientId As String) As CommandCategory
        Dim category As New CommandCategory(DisplayName, InternalName)
        Add(category)
        Return category
    End Function
End Class

''' <summary>
''' Holds the host's own default UI that the add-ins look up, and what they add to it.
''' </summary>
Public Class UserInterfaceManager
    Public ReadOnly Property Environments() As New NamedCollection(Of Environment)
    Public ReadOnly Property CommandBars() As New CommandBars
    Public ReadOnly Property FileBrowserControls() As New CommandControls
    Public ReadOnly Property Ribbons() As New NamedCollection(Of Ribbon)

    Public Sub New()
        Dim assembly As New Environment("AMxAssemblyEnvironment")
        Dim help As CommandBarControl = Menu("AppHelpMenu", "AppHelpCmd")
        help.CommandBar.Controls.Add(Menu("AppHelpAdditionalResourcesMenu"))
        assembly.DefaultMenuBar.Controls.Add(Menu("AssemblyFileMenu", "AppFileNewCmd", "AppFileOpenCmd", "AppFileCloseCmd", "AppFileSaveCmd"))
        assembly.DefaultMenuBar.Controls.Add(help)
        Environments.Add(assembly)

        For Each name As String In {"AppFileOpenCmd", "AppiPropertiesWrapperCmd", "AppFileCloseCmd"}
            FileBrowserControls.Add(New CommandControl(name, Nothing, False))
        Next

        Dim assemblyRibbon As New Ribbon("Assembly")
        assemblyRibbon.RibbonTabs.Add(New RibbonTab("id_TabAssemble"))
        Ribbons.Add(assemblyRibbon)
    End Sub

    ''' <summary>
    ''' A menu of the host's own commands, as the control that opens it.
    ''' </summary>
    Private Shared Function Menu(ByVal InternalName As String, ByVal ParamArray Commands() As String) As CommandBarControl
        Dim bar As New CommandBar(InternalName, InternalName)
        For Each command As String In Commands
            bar.Controls.Add(New CommandBarControl(command, Nothing, Nothing))
        Next
        Return New CommandBarControl(InternalName, Nothing, bar)
    End Function
End Class

Public Class Environment
    Inherits NamedObject

    Public Sub New(ByVal InternalName As String)
        MyBase.New(InternalName, InternalName)
    End Sub

    Public ReadOnly Property PanelBar() As New PanelBarObject
    Public ReadOnly Property DefaultToolBar() As New CommandBar("", "")
    Public ReadOnly Property DefaultMenuBar() As New CommandBar("", "")
End Class

Public Class PanelBarObject
    Public ReadOnly Property DefaultCommandBar() As New CommandBar("", "")
    ''' <summary>The command bars the panel bar offers.</summary>
    Public ReadOnly Property CommandBarList() As New List(Of CommandBar)
End Class

Public Class CommandBar
    Inherits NamedObject

    Public Sub New(ByVal DisplayName As String, ByVal InternalName As String)
        MyBase.New(DisplayName, InternalName)
    End Sub

    Public ReadOnly Property Controls() As New CommandBarControls
    Public Property Visible() As Boolean
End Class

Public Class CommandBars
    Inherits NamedCollection(Of CommandBar)

    Public Overloads Function Add(ByVal DisplayName As String, ByVal InternalName As String, _
                                  ByVal CommandBarType As CommandBarTypeEnum, ByVal ClientId As String) As CommandBar
        Dim bar As New CommandBar(DisplayName, InternalName)
        Add(bar)
        Return bar
    End Function
End Class

''' <summary>
''' A control on a command bar: a button with its definition, or a menu with its command bar.
''' </summary>
Public Class CommandBarControl
    Inherits NamedObject

    Friend Parent As CommandBarControls

    Public Sub New(ByVal InternalName As String, ByVal ControlDefinition As ControlDefinition, ByVal CommandBar As CommandBar)
        MyBase.New(InternalName, InternalName)
        Me.ControlDefinition = ControlDefinition
        Me.CommandBar = CommandBar
    End Sub

    Public ReadOnly Property ControlDefinition() As ControlDefinition
    Public ReadOnly Property CommandBar() As CommandBar

    ''' <summary>Position on its bar, from 1.</summary>
    Public ReadOnly Property Index() As Integer
        Get
            Return Parent.IndexOf(Me) + 1
        End Get
    End Property
End Class

Public Class CommandBarControls
    Inherits NamedCollection(Of CommandBarControl)

    ''' <summary>
    ''' Puts the button at position Before (from 1), so that it stands just before the control
    ''' that was there, or at the end when Before is 0.
    ''' </summary>
    Public Function AddButton(ByVal ButtonDefinition As ButtonDefinition, Optional ByVal Before As Integer = 0) As CommandBarControl
        Dim control As New CommandBarControl(ButtonDefinition.InternalName, ButtonDefinition, Nothing)
        If Before = 0 Then Add(control) Else Insert(Before - 1, control)
        Return control
    End Function

    Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As CommandBarControl)
        item.Parent = Me
        MyBase.InsertItem(index, item)
    End Sub
End Class

''' <summary>
''' A control in the file browser or on a ribbon panel.
''' </summary>
Public Class CommandControl
    Inherits NamedObject

    Public Sub New(ByVal InternalName As String, ByVal ControlDefinition As ControlDefinition, ByVal UseLargeIcon As Boolean)
        MyBase.New(InternalName, InternalName)
        Me.ControlDefinition = ControlDefinition
        Me.UseLargeIcon = UseLargeIcon
    End Sub

    Public ReadOnly Property ControlDefinition() As ControlDefinition
    Public ReadOnly Property UseLargeIcon() As Boolean
End Class

Public Class CommandControls
    Inherits NamedCollection(Of CommandControl)

    ''' <summary>
    ''' Puts the button at the end, or just before or just after the control named
    ''' TargetControlInternalName.
    ''' </summary>
    Public Function AddButton(ByVal ButtonDefinition As ButtonDefinition, Optional ByVal UseLargeIcon As Boolean = False, _
                              Optional ByVal ShowText As Boolean = True, Optional ByVal TargetControlInternalName As String = "", _
                              Optional ByVal InsertBeforeTargetControl As Boolean = False) As CommandControl
        Return Place(New CommandControl(ButtonDefinition.InternalName, ButtonDefinition, UseLargeIcon), _
                     TargetControlInternalName, InsertBeforeTargetControl)
    End Function
End Class

Public Class Ribbon
    Inherits NamedObject

    Public Sub New(ByVal InternalName As String)
        MyBase.New(InternalName, InternalName)
    End Sub

    Public ReadOnly Property RibbonTabs() As New NamedCollection(Of RibbonTab)
End Class

Public Class RibbonTab
    Inherits NamedObject

    Public Sub New(ByVal InternalName As String)
        MyBase.New(InternalName, InternalName)
    End Sub

    Public ReadOnly Property RibbonPanels() As New RibbonPanels
End Class

Public Class RibbonPanel
    Inherits NamedObject

    Public Sub New(ByVal DisplayName As String, ByVal InternalName As String)
        MyBase.New(DisplayName, InternalName)
    End Sub

    Public ReadOnly Property CommandControls() As New CommandControls
End Class

Public Class RibbonPanels
    Inherits NamedCollection(Of RibbonPanel)

    Public Overloads Function Add(ByVal DisplayName As String, ByVal InternalName As String, ByVal ClientId As String, _
                                  Optional ByVal TargetPanelInternalName As String = "", _
                                  Optional ByVal InsertBeforeTargetPanel As Boolean = False) As RibbonPanel
        Return Place(New RibbonPanel(DisplayName, InternalName), TargetPanelInternalName, InsertBeforeTargetPanel)
    End Function
End Class
