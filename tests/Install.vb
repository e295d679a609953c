Imports System.IO
Imports System.Runtime.InteropServices
Imports PPT计时时钟

''' <summary>
''' A fresh install folder and registry file for one test, and PowerPoint loading the add-in from it.
''' </summary>
Public Class Install
    Implements IDisposable

    Public Const Key = "HKEY_CURRENT_USER\PPTandtime\"
    Public Const Settings = "HKEY_CURRENT_USER\Software\MDBsettings\"
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()) & "/"
    Public ReadOnly Registry As New WScript.Shell
    Public Host As Host
    Private clock As Process

    Public Sub New()
        Directory.CreateDirectory(Folder)
        For Each name In {"TimeData.db", "scrrun.dll", "testData.db", "pptclock.exe", "PPT时钟设置.exe"}
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name), Folder & name)
        Next
        Environment.SetEnvironmentVariable("WSCRIPT_REGISTRY", Folder & "registry.txt")
        Registry.RegWrite(Key & "pathget", Folder)
        ' Each test starts as a fresh PowerPoint process does, with the add-in's module at its initial values.
        For Each field In GetType(Menu_ppt).GetFields().Where(Function(f) Not f.IsLiteral)
            field.SetValue(Nothing, If(field.FieldType.IsValueType, Activator.CreateInstance(field.FieldType), Nothing))
        Next
    End Sub

    Public Function Start(Optional ByVal version As String = "16.0") As Host
        Host = New Host(version, closesMessages:=True)
        Host.Load()
        Return Host
    End Function

    Public ReadOnly Property Form As Frm_tixing
        Get
            Return System.Windows.Forms.Application.OpenForms.OfType(Of Frm_tixing)().FirstOrDefault()
        End Get
    End Property

    ''' <summary>A registry value, or Nothing where there is none.</summary>
    Public Function Reg(ByVal path As String) As Object
        Try
            Return Registry.RegRead(If(path.StartsWith("HKEY"), path, Key & path))
        Catch ex As IOException
            Return Nothing
        End Try
    End Function

    Public Function Ini(ByVal section As String, ByVal name As String) As String
        Return inifile("readpart", Folder & "TimeData.db", section, name, "")
    End Function

    Public Sub SetIni(ByVal section As String, ByVal name As String, ByVal value As String)
        inifile("write", Folder & "TimeData.db", section, name, value)
    End Sub

    ''' <summary>Puts a real program in place of pptclock.exe and runs it, so that the clock program is running.</summary>
    Public Sub RunClock()
        File.Copy("/bin/sleep", Folder & "pptclock.exe", True)
        clock = Process.Start(Folder & "pptclock.exe", "60")
        Threading.Thread.Sleep(300)
    End Sub

    Private Declare Function creat Lib "libc" (<MarshalAs(UnmanagedType.LPStr)> ByVal path As String, ByVal mode As Integer) As Integer
    Private Declare Function dup Lib "libc" (ByVal fd As Integer) As Integer
    Private Declare Function dup2 Lib "libc" (ByVal fd As Integer, ByVal fd2 As Integer) As Integer
    Private Declare Function close Lib "libc" (ByVal fd As Integer) As Integer

    ''' <summary>What the action's timed notices (MsgBoxEx) write to standard error.</summary>
    Public Function Notices(ByVal action As Action) As String
        Dim saved = dup(2)
        Dim file = creat(Folder & "notices.txt", &O644)
        dup2(file, 2)
        Try
            action()
        Finally
            dup2(saved, 2)
            close(file)
            close(saved)
        End Try
        Return IO.File.ReadAllText(Folder & "notices.txt")
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Host?.Close()
        If clock IsNot Nothing Then clock.Kill()
        Directory.Delete(Folder, True)
    End Sub
End Class
