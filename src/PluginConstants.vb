' Holds plugin-wide names and separators, plus install-relative directories that the shared
' constructor fills once by reading StarUML's install directory from the local machine registry.
Imports System.IO
Imports Microsoft.Win32

Public Class PluginConstants

    Public Shared StarUMLInstallationDir As String
    Public Shared M0TemplateDirectory As String
    Public Const ProfileName As String = "TorvoRix"
    Public Const TemplateFilenameExtension As String = "spt"
    Public Shared GeneratorDirectory As String
    Public Shared CheckerDirectory As String

    Public Shared UML_NAME_SEPARATOR As String = "::"
    ''' <summary>
    ''' setClassifierFields replaces the platform separator with this one when building file paths.
    ''' </summary>
    Public Shared FILE_NAME_SEPARATOR As String = "\"
    Public Shared JAVA_NAME_SEPARATOR As String = "."
    Public Shared CONSTRUCTOR_NAME As String = "constructor"
    Public Shared DESTRUCTOR_NAME As String = "destructor"
    Public Shared VISIBILITY_PUBLIC As String = "public"
    Public Shared VISIBILITY_PROTECTED As String = "protected"
    Public Shared TRANSITORY As String = "TRANSITORY"
    Public Shared PERSISTENT As String = "PERSISTENT"
    Public Shared JAVA_LIST As String = "java.util.List"
    Public Shared JAVA_SET As String = "java.util.Set"
    Public Shared JAVA_MAP As String = "java.util.Map"

    Public Const COM_GUID_ClassId As String = "1026A6A8-B974-4e2a-9E0E-3384C2D98235"
    Public Const COM_GUID_InterfaceId As String = "0EC1D725-1133-4ed6-8C00-7121D5584FEF"
    Public Const COM_GUID_EventsId As String = "764FD0F7-A45F-495d-92DD-2F354C6A3608"

    ''' <summary>
    ''' Runs once before the first access to any shared member; when the registry key is absent, key
    ''' is Nothing and the GetValue call fails while the type is being initialized.
    ''' </summary>
    Shared Sub New()
        Dim key As RegistryKey
        key = Registry.LocalMachine.OpenSubKey("SOFTWARE\StarUML")
        StarUMLInstallationDir = CType(key.GetValue("InstallDir"), String)
        ' The template and generator locations are relative module paths appended to the install
        ' directory.
        M0TemplateDirectory = Path.Combine(StarUMLInstallationDir, "modules\staruml-torvorix\m0templates\")
        GeneratorDirectory = Path.Combine(StarUMLInstallationDir, "modules\staruml-torvorix\profiles\torvorix\JavaGenerator.xml")
    End Sub

End Class
