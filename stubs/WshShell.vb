' Stand-in for the COM class WScript.Shell (Windows Script Host), not on this machine: RegRead and
' RegWrite on "HKCU\..." paths, handed on to Microsoft.Win32.Registry.CurrentUser.
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

Namespace IWshRuntimeLibrary
    <ProgId("WScript.Shell")>
    Public Class WshShell
        ' "HKCU\A\B\C" is the value C of key A\B; a path ending in "\" is the key's default value.
        Private Shared Function Split(ByVal Name As String, ByRef valueName As String) As String
            If Not Name.StartsWith("HKCU\", StringComparison.OrdinalIgnoreCase) Then Throw New ArgumentException("Unsupported root: " & Name)
            Dim i As Integer = Name.LastIndexOf("\"c)
            valueName = Name.Substring(i + 1)
            Return Name.Substring(5, i - 5)
        End Function

        Public Function RegRead(ByVal Name As String) As Object
            Dim valueName As String = Nothing
            Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(Split(Name, valueName))
                Dim value As Object = If(key Is Nothing, Nothing, key.GetValue(valueName))
                If value Is Nothing Then Throw New ArgumentException("Unable to open registry key """ & Name & """ for reading.")
                If TypeOf value Is Byte() Then Return Text.Encoding.Unicode.GetString(value)
                Return value
            End Using
        End Function

        Public Sub RegWrite(ByVal Name As String, ByVal Value As Object, Optional ByVal Type As Object = "REG_SZ")
            Dim valueName As String = Nothing
            Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(Split(Name, valueName))
                ' Mono's registry file loses a string made of blanks alone, so such a string is kept as its bytes.
                If TypeOf Value Is String AndAlso Value <> "" AndAlso Value.Trim() = "" Then Value = Text.Encoding.Unicode.GetBytes(Value)
                key.SetValue(valueName, Value)
            End Using
        End Sub
    End Class
End Namespace
