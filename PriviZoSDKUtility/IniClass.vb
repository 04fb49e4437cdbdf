Imports System.Runtime.InteropServices

''' <summary>
''' INI files through kernel32's private-profile functions (Windows semantics: names are
''' case-insensitive, the file is created on the first write).
''' </summary>
Public Module IniClass
    <DllImport("kernel32")>
    Private Function GetPrivateProfileStringA(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As IntPtr, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    End Function
    <DllImport("kernel32")>
    Private Function WritePrivateProfileStringA(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    End Function
    <DllImport("kernel32")>
    Private Function WritePrivateProfileSectionA(ByVal lpAppName As String, ByVal lpString As Byte(), ByVal lpFileName As String) As Integer
    End Function

    ''' <summary>
    ''' Calls GetPrivateProfileStringA into a buffer of size bytes and returns what it copied;
    ''' a Nothing section or key lists names, each ended by a NUL.
    ''' </summary>
    Private Function GetProfileString(ByVal sSection As String, ByVal sKey As String, ByVal size As Integer, ByVal sIniFileName As String) As String
        Dim ptr As IntPtr = Marshal.AllocHGlobal(size)
        Try
            Dim count As Integer = GetPrivateProfileStringA(sSection, sKey, "", ptr, size, sIniFileName)
            Dim bytes(count - 1) As Byte
            Marshal.Copy(ptr, bytes, 0, count)
            Return System.Text.Encoding.Default.GetString(bytes)
        Finally
            Marshal.FreeHGlobal(ptr)
        End Try
    End Function

    Public Function GetIniSectionKey(ByVal sSection As String, ByVal sKey As String, ByVal sIniFileName As String) As String
        Return GetProfileString(sSection, sKey, 4096, sIniFileName)
    End Function

    Public Function SetIniSectionKey(ByVal sSection As String, ByVal sKey As String, ByVal sValue As String, ByVal sIniFileName As String) As Boolean
        Return WritePrivateProfileStringA(sSection, sKey, sValue, sIniFileName) <> 0
    End Function

    ''' <summary>
    ''' The section's key names, each ended by a NUL.
    ''' </summary>
    Public Function GetIniSectionAllKey(ByVal sSection As String, ByVal sIniFileName As String) As String
        Return GetProfileString(sSection, Nothing, 32768, sIniFileName)
    End Function

    ''' <summary>
    ''' Replaces the section's entries with sAllKey, a NUL-separated "key=value" list; an empty
    ''' list leaves the section empty.
    ''' </summary>
    Public Sub SetIniSectionAllKey(ByVal sSection As String, ByVal sAllKey As String, ByVal sIniFileName As String)
        If Not sAllKey.EndsWith(vbNullChar) Then sAllKey &= vbNullChar
        ' Passed as bytes, ended by a second NUL: a String would be cut at its first NUL by Mono's marshalling.
        WritePrivateProfileSectionA(sSection, System.Text.Encoding.Default.GetBytes(sAllKey & vbNullChar), sIniFileName)
    End Sub

    Public Function GetIniAllSection(ByVal sIniFileName As String) As String()
        Return GetProfileString(Nothing, Nothing, 32768, sIniFileName).Split(New Char() {ControlChars.NullChar}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    ''' <summary>
    ''' A Nothing key removes the whole section.
    ''' </summary>
    Public Sub DeleteSection(ByVal sSection As String, ByVal sIniFileName As String)
        WritePrivateProfileStringA(sSection, Nothing, Nothing, sIniFileName)
    End Sub

    ''' <summary>
    ''' A Nothing value removes only the key.
    ''' </summary>
    Public Sub DeleteSectionKey(ByVal sSection As String, ByVal sKey As String, ByVal sIniFileName As String)
        WritePrivateProfileStringA(sSection, sKey, Nothing, sIniFileName)
    End Sub
End Module
