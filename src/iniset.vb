' Reads and writes Windows INI files through the kernel32 profile API, with one function that
' picks its operation by a string code: read one key, read a whole section, write a key, delete a
' key or delete a section. Reads return the text found or a fallback value, and the other
' operations return an empty string.
Imports System.Timers.Timer

Module iniset
    Public Declare Function WritePrivateProfileSection Lib "kernel32" Alias "WritePrivateProfileSectionA" (ByVal lpAppName As String, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpString As String, ByVal lpFileName As String) As Long
    Public Declare Function GetPrivateProfileSection Lib "kernel32" Alias "GetPrivateProfileSectionA" (ByVal lpAppName As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpString As String, ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' isDate is the fallback value for both read modes and the value stored by "write"; any
    ''' unrecognised mode changes nothing and returns "".
    ''' </summary>
    Function inifile(ByVal read_write_del_pd As String, ByVal inifilename As String, ByVal isGroupname As String, ByVal isKey As String, ByVal isDate As String) As Object
        Dim isback As Object = ""
        Dim liping As Object, lipstr As String
        Select Case read_write_del_pd
            Case "readpart"
                lipstr = Space(10000)
                liping = GetPrivateProfileString(isGroupname, isKey, "", lipstr, 10000, inifilename)
                ' The API ends the value with a null inside the 10000-space buffer, so for "abc"
                ' InStr gives 4 and Left keeps 3 characters.
                isback = Left(lipstr, InStr(lipstr, Chr(0)) - 1) '只读部分
                If isback = "" Then isback = isDate '如果读空，则传入缺省值
            Case "readall"
                lipstr = Space(10000)
                liping = GetPrivateProfileSection(isGroupname, lipstr, Len(lipstr), inifilename)
                ' The call returns the count of characters copied, keeping the null-separated
                ' "key=value" entries and dropping the unused spaces.
                liping = Left(lipstr, liping) '读全部
                isback = Menu_ppt.allhuan(CStr(liping))
                If isback = "" Then isback = isDate '如果读空，则传入缺省值
            Case "write" '写键值
                liping = WritePrivateProfileString(isGroupname, isKey, isDate, inifilename)

            Case "delpart" '删除部份key
                liping = WritePrivateProfileString(isGroupname, isKey, Nothing, inifilename)
            Case "delall" '删除整小节
                liping = WritePrivateProfileSection(isGroupname, Nothing, inifilename)
        End Select
        ' For write and delete modes the API result in liping is ignored and "" is returned.
        Return isback
    End Function

End Module
