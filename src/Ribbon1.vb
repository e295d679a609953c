' Keeps three ribbon check boxes in step with values under HKEY_CURRENT_USER\PPTandtime through
' WScript.Shell, and launches the settings program from the add-in's folder. Load reads the values
' once to set the boxes, and each box's click handler writes its own value back, so the registry
' holds the state between sessions. The button checks that the program is present and that a
' stored install version and a registration flag pass before launching it. All handlers use On
' Error Resume Next, so a failing statement is skipped.
Imports Microsoft.Office.Tools.Ribbon

Public Class Ribbon1
    Private Sub Ribbon1_Load(sender As Object, e As RibbonUIEventArgs) Handles MyBase.Load
        On Error Resume Next
        Dim wshl As Object = CreateObject("WSCRIPT.SHELL")
        Dim keyvalue As Integer
        checkvalue = wshl.RegRead("HKEY_CURRENT_USER\PPTandtime\checkvalue")
        ' The box is checked when the stored string starts with "1" or the variable holds Nothing,
        ' and only the first character belongs to this box.
        If Left(checkvalue, 1) = "1" Or checkvalue Is Nothing Then
            CheckBox1.Checked = True
        Else
            CheckBox1.Checked = False
        End If
        meeting = wshl.RegRead("HKEY_CURRENT_USER\PPTandtime\meeting")
        ' meeting and HideTaskbar are stored as DWORD 1 for checked, and any other value clears
        ' the box.
        If (meeting = 1) Then
            CheckBox2.Checked = True
        Else
            CheckBox2.Checked = False
        End If
        keyvalue = wshl.RegRead("HKEY_CURRENT_USER\PPTandtime\HideTaskbar")
        If keyvalue = 1 Then
            CheckBox3.Checked = True
        Else
            CheckBox3.Checked = False
        End If

        wshl = Nothing
    End Sub

    Private Sub Button1_Click(sender As Object, e As RibbonControlEventArgs) Handles Button1.Click
        On Error Resume Next
        Dim bin_pathp1 As String
        bin_pathp1 = pathget()
        ' Dir returns "" when the file is absent, so the user is told that all programs must share
        ' one folder and nothing runs.
        If Dir(bin_pathp1 & "PPT时钟设置.exe") = "" Then
            MsgBoxEx(0, "全部程序需在同一文件夹下", "提示", MsgBoxStyle.OkOnly, 1, 1500)
            Exit Sub
        End If
        Dim wshl = CreateObject("WSCRIPT.SHELL")
        Dim autocktime As Integer
        autocktime = wshl.RegRead("HKEY_CURRENT_USER\PPTandtime\pptvision")
        wshl = Nothing
        ' The stored version must reach this add-in's major version. A stored 2 with add-in
        ' version 3.x prompts the user to run the settings program and stops.
        If autocktime < My.Application.Info.Version.Major Then MsgBoxEx(0, "请运行一次PPT时钟设置.exe完成安装", "提示", MsgBoxStyle.OkOnly, 1, 1500) : Exit Sub
        Dim bintime As Integer
        Dim pathp1 As String
        Dim fp1 As String
        fp1 = bin_pathp1 + "TimeData.db"
        ' The registration flag is read from TimeData.db first and, when it is false there, from
        ' the registry.
        aaa = Trim(inifile("readpart", fp1, "Serial", "register", "false"))
        If aaa = False Then
            wshl = CreateObject("WSCRIPT.SHELL") : aaa = wshl.RegRead("HKEY_CURRENT_USER\Software\MDBsettings\register") : wshl = Nothing
        End If
        If aaa = False Then Call gameProcess()
        bin_pathp1 = pathget()
        pathp1 = bin_pathp1 & "PPT时钟设置.exe" : bintime = FileLen(pathp1)
        ' The program is launched only when its file length equals the size getfilesize returns
        ' for "top".
        If bintime = getfilesize("top") Then
            ' A copy that is already running is force-closed and, after a 300 ms pause, started
            ' fresh.
            If Dir(bin_pathp1 + "PPT时钟设置.exe") <> "" And IsFileRun(bin_pathp1 + "PPT时钟设置.exe") = True Then
                Shell("taskkill /f /im PPT时钟设置.exe", AppWinStyle.Hide)
                Threading.Thread.Sleep(300)
                Dim result As Integer = ShellExecute(0, "Open", bin_pathp1 + "PPT时钟设置.exe", "", "", SW_SHOWNORMAL)
                ' ShellExecute returns 32 or less on failure, in which case Shell is tried as a
                ' fallback.
                If result <= 32 Then
                    Shell(bin_pathp1 & "PPT时钟设置.exe", AppWinStyle.NormalNoFocus)
                End If
            Else
                Dim result As Integer = ShellExecute(0, "Open", bin_pathp1 + "PPT时钟设置.exe", "", "", SW_SHOWNORMAL)
                If result <= 32 Then
                    Shell(bin_pathp1 & "PPT时钟设置.exe", AppWinStyle.NormalNoFocus)
                End If
            End If
        End If
    End Sub

    Private Sub CheckBox1_Click(sender As Object, e As RibbonControlEventArgs) Handles CheckBox1.Click
        On Error Resume Next
        Dim wshl As Object = CreateObject("WSCRIPT.SHELL")
        checkvalue = wshl.RegRead("HKEY_CURRENT_USER\PPTandtime\checkvalue")
        ' An empty value falls back to a 12-character default. Only the first character changes,
        ' so "011100000010" with the box checked becomes "111100000010".
        If checkvalue = "" Then checkvalue = "111100000010"
        If CheckBox1.Checked Then
            checkvalue = "1" & Right(checkvalue, 11)
        Else
            checkvalue = "0" & Right(checkvalue, 11)
        End If
        wshl.RegWrite("HKEY_CURRENT_USER\PPTandtime\checkvalue", checkvalue, "REG_SZ")
        wshl = Nothing
    End Sub

    Private Sub CheckBox2_Click(sender As Object, e As RibbonControlEventArgs) Handles CheckBox2.Click
        On Error Resume Next
        Dim wshl As Object = CreateObject("WSCRIPT.SHELL")
        meeting = wshl.RegRead("HKEY_CURRENT_USER\PPTandtime\meeting")
        If CheckBox2.Checked Then
            meeting = 1
        Else
            meeting = 0
        End If
        wshl.RegWrite("HKEY_CURRENT_USER\PPTandtime\meeting", meeting, "REG_DWORD")
        wshl = Nothing
    End Sub

    Private Sub CheckBox3_Click(sender As Object, e As RibbonControlEventArgs) Handles CheckBox3.Click
        On Error Resume Next
        Dim wshl As Object = CreateObject("WSCRIPT.SHELL")
        Dim keyvalue As Integer
        keyvalue = wshl.RegRead("HKEY_CURRENT_USER\PPTandtime\HideTaskbar")
        If CheckBox3.Checked Then
            keyvalue = 1
        Else
            keyvalue = 0
        End If
        wshl.RegWrite("HKEY_CURRENT_USER\PPTandtime\HideTaskbar", keyvalue, "REG_DWORD")
        wshl = Nothing
    End Sub
End Class
