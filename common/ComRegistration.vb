Imports System.Reflection
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

''' <summary>
''' Writes and removes the registry keys a VB6 host reads to offer a .NET UserControl as an ActiveX
''' control. Called from each control's ComRegisterFunction and ComUnregisterFunction.
''' </summary>
Friend Module ComRegistration

    ' OLEMISC_RECOMPOSEONRESIZE, CANTLINKINSIDE, INSIDEOUT, ACTIVATEWHENVISIBLE, SETCLIENTSITEFIRST
    Private Const MiscStatus As String = "131457"
    Private ReadOnly ControlKeys() As String = {"Control", "MiscStatus", "TypeLib", "Version"}

    Private Function ClassKey(ByVal t As Type) As String
        Return "CLSID\" & t.GUID.ToString("B")
    End Function

    Friend Sub RegisterControl(ByVal t As Type)
        Dim version As Version = t.Assembly.GetName().Version
        Using key As RegistryKey = Registry.ClassesRoot.CreateSubKey(ClassKey(t))
            key.CreateSubKey("Control").Close()
            key.CreateSubKey("MiscStatus").SetValue("", MiscStatus)
            key.CreateSubKey("TypeLib").SetValue("", New Guid(t.Assembly.GetCustomAttribute(Of GuidAttribute)().Value).ToString("B"))
            key.CreateSubKey("Version").SetValue("", version.Major & "." & version.Minor)
        End Using
    End Sub

    Friend Sub UnregisterControl(ByVal t As Type)
        Using key As RegistryKey = Registry.ClassesRoot.OpenSubKey(ClassKey(t), True)
            If key Is Nothing Then Return
            For Each name As String In ControlKeys
                key.DeleteSubKeyTree(name, False)
            Next
            If key.SubKeyCount > 0 OrElse key.ValueCount > 0 Then Return
        End Using
        Registry.ClassesRoot.DeleteSubKey(ClassKey(t), False)
    End Sub

End Module
