Imports Microsoft.Win32
Imports Xunit
Imports Classic = UI_Classic_Demo.UI_Classic_Sample.StandardAddInServer
Imports Ribbon = UI_Ribbon_Demo.UI_Classic_Sample.StandardAddInServer

' Both add-ins write the same CLSID key, and the buttons show message boxes: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class RegistrationTests
    ''' <summary>
    ''' The add-in's key under HKEY_CLASSES_ROOT, shared by both add-ins. Register and AddInGuid are
    ''' both checked against it.
    ''' </summary>
    Private Const ClsidKey As String = "CLSID\{3ff095f0-8eff-4cd0-b6a3-ac06556c3777}"
    Private Const Category As String = "Implemented Categories\{39AD2B5C-7A29-11D6-8E0A-0010B541CAA8}"

    <Fact>
    Public Sub ClassicRegisterWritesTheAddInKey()
        ' False keeps a missing key from throwing. Deleting first means the test sees only what
        ' Register writes.
        Registry.ClassesRoot.DeleteSubKeyTree(ClsidKey, False)
        Classic.Register(GetType(Classic))
        AssertRegistered("Classic UI Demo", "Demonstrates all of the UI functionality in the ""classic"" interface.")
    End Sub

    <Fact>
    Public Sub RibbonRegisterWritesTheAddInKey()
        Registry.ClassesRoot.DeleteSubKeyTree(ClsidKey, False)
        Ribbon.Register(GetType(Ribbon))
        AssertRegistered("Ribbon UI Demo", "Demonstrates the use of the ribbon portion of the Inventor API.")
    End Sub

    <Fact>
    Public Sub ClassicUnregisterClearsTheKeyAndCanRunTwice()
        ' Registering first gives Unregister a key to clear. The second call checks that clearing
        ' an already cleared key does not throw.
        Classic.Register(GetType(Classic))
        Classic.Unregister(GetType(Classic))
        Classic.Unregister(GetType(Classic))
        AssertUnregistered()
    End Sub

    <Fact>
    Public Sub RibbonUnregisterClearsTheKeyAndCanRunTwice()
        Ribbon.Register(GetType(Ribbon))
        Ribbon.Unregister(GetType(Ribbon))
        Ribbon.Unregister(GetType(Ribbon))
        AssertUnregistered()
    End Sub

    <Fact>
    Public Sub AddInGuidThrowsForATypeWithoutGuid()
        Assert.Equal("{3ff095f0-8eff-4cd0-b6a3-ac06556c3777}", Ribbon.AddInGuid(GetType(Ribbon)))
        ' For a type that carries no add-in GUID, either add-in's AddInGuid is expected to throw
        ' IndexOutOfRangeException.
        Assert.Throws(Of IndexOutOfRangeException)(Function() Classic.AddInGuid(GetType(RegistrationTests)))
        Assert.Throws(Of IndexOutOfRangeException)(Function() Ribbon.AddInGuid(GetType(RegistrationTests)))
    End Sub

    Private Shared Sub AssertRegistered(ByVal name As String, ByVal description As String)
        ' OpenSubKey returns Nothing for a missing key, so a missing key or subkey fails here with
        ' a null reference instead of an assertion.
        Using key As RegistryKey = Registry.ClassesRoot.OpenSubKey(ClsidKey), _
              settings As RegistryKey = key.OpenSubKey("Settings"), _
              categoryKey As RegistryKey = key.OpenSubKey(Category), _
              descriptionKey As RegistryKey = key.OpenSubKey("Description")
            Assert.Equal(name, key.GetValue(Nothing))
            Assert.NotNull(categoryKey)
            Assert.Equal("Standard", settings.GetValue("AddInType"))
            Assert.Equal("1", settings.GetValue("LoadOnStartUp"))
            Assert.Equal("12..", settings.GetValue("SupportedSoftwareVersionGreaterThan"))
            ' Version must be stored as a DWORD. GetValue then gives the Integer 1, so a string
            ' "1" would fail both checks.
            Assert.Equal(RegistryValueKind.DWord, settings.GetValueKind("Version"))
            Assert.Equal(1, settings.GetValue("Version"))
            Assert.Equal(description, descriptionKey.GetValue(Nothing))
        End Using
    End Sub

    Private Shared Sub AssertUnregistered()
        Using key As RegistryKey = Registry.ClassesRoot.OpenSubKey(ClsidKey)
            ' After unregistering, the key itself stays with an empty default value, while its
            ' category, Settings and Description subkeys must be gone.
            Assert.Equal("", key.GetValue(Nothing))
            For Each subKey As String In {Category, "Settings", "Description"}
                Assert.Null(key.OpenSubKey(subKey))
            Next
        End Using
    End Sub
End Class
