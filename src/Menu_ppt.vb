' Loads the add-in's settings and starts its companion clock program pptclock.exe from the folder
' that pathget reads from the registry. getfiletime and getfiletimenostart fill the shared module
' fields from the registry, falling back to TimeData.db through inifile. showtime then uses the
' first character of checkvalue to choose whether to signal the running clock, report that timing
' is off, or warn and relaunch the clock. addright_menu rebuilds the "Slide Show" command-bar
' button, hooks it to cbEvents and starts the clock only when its file length equals
' getfilesize("left").
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint
Imports Office = Microsoft.Office.Core

Friend Module Menu_ppt

    Public Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer
    ''' <summary>
    ''' MessageBoxTimeoutA closes the box on its own after dwTimeout milliseconds, so showtime's
    ''' 1200 ms notice needs no click.
    ''' </summary>
    Public Declare Function MsgBoxEx Lib "user32" Alias "MessageBoxTimeoutA" (ByVal hwnd As Integer, ByVal lpText As String, ByVal lpCaption As String, ByVal wType As MsgBoxStyle, ByVal wLanguageId As Integer, ByVal dwTimeout As Integer) As Integer
    Public Const SW_SHOWNORMAL = 1
    Public Declare Function CreateFile Lib "kernel32" Alias "CreateFileA" (ByVal lpFileName As String, ByVal dwDesiredAccess As Integer, ByVal dwShareMode As Integer, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpSecurityAttributes As String, ByVal dwCreationDisposition As Integer, ByVal dwFlagsAndAttributes As Integer, ByVal hTemplateFile As Integer) As Integer
    Public Declare Function CloseHandle Lib "kernel32" (ByVal hObject As Integer) As Integer
    Private Const GENERIC_READ = &H80000000
    Private Const GENERIC_WRITE = &H40000000
    Private Const OPEN_EXISTING = 3
    Private Const FILE_ATTRIBUTE_NORMAL = &H80
    Private Const INVALID_HANDLE_VALUE = -1
    ''' <summary>
    ''' Shared settings filled by getfiletime or getfiletimenostart and read by showtime and other
    ''' callers; the first character of checkvalue switches timing on ("1") or off ("0").
    ''' </summary>
    Public Time_all As Date
    Public Time_three As Long
    Public checkvalue As String
    Public EndEvent As Integer
    Public textabout As String
    Public meeting As Integer
    Public tellShowtime As Integer
    Public tellShowtext As String
    Public lastpage As Integer
    Public aaa As Boolean
    ''' <summary>
    ''' Opens the file for read and write with share mode 0, so the open fails while another process
    ''' holds the file, as Windows does for a running exe's image. A failed open returns
    ''' INVALID_HANDLE_VALUE and becomes True.
    ''' </summary>
    Public Function IsFileRun(ByVal pFile As String) As Boolean
        Dim mFile As Long
        Dim mAccess As Integer = GENERIC_READ Or GENERIC_WRITE '读写
        Dim mShare As Integer = 0
        Dim mSec As String = Nothing
        Dim mWhy As Integer = OPEN_EXISTING '如果文件不存在则不创建而返回错误
        Dim mAttr As Integer = FILE_ATTRIBUTE_NORMAL
        Dim mTemplate As Integer = 0
        mFile = CreateFile(pFile, mAccess, mShare, mSec, mWhy, mAttr, mTemplate)
        IsFileRun = (mFile = INVALID_HANDLE_VALUE) '为True说明文件正打开
        CloseHandle(mFile)
    End Function
    Public pptAppl As PowerPoint.Application
    Public Sub showtime()
        Dim extitter As Boolean
        Dim filename, pptclcok As String
        Dim pathgetvalue As String
        Dim objshell As Object
        pathgetvalue = pathget()
        filename = pathgetvalue & "TimeData.db"
        On Error Resume Next
        extitter = False
        ' Dir is checked first because a missing file also makes CreateFile fail, which IsFileRun
        ' would report as running.
        If Dir(pathgetvalue & "pptclock.exe", vbNormal) <> "" And IsFileRun(pathgetvalue & "pptclock.exe") = True Then '存在时钟程序而且在运行
            extitter = True
        Else
            objshell = CreateObject("WSCRIPT.SHELL") : objshell.RegDelete("HKEY_CURRENT_USER\PPTandtime\exitpptpd") : objshell = Nothing
        End If
        ' Only a running clock with timing enabled gets the timershow flag, written to both
        ' TimeData.db and the registry.
        If extitter = True And Mid(checkvalue, 1, 1) = "1" Then
            filename = pathgetvalue & "TimeData.db"
            extitter = inifile("write", filename, "timer", "timershow", True)
            objshell = CreateObject("WSCRIPT.SHELL") : objshell.RegWrite("HKEY_CURRENT_USER\PPTandtime\timershow", True, "REG_SZ") : objshell = Nothing
        ElseIf Mid(checkvalue, 1, 1) = "0" Then
            MsgBoxEx(0, "未启用计时", "提示", MsgBoxStyle.OkOnly, 1, 1200)
            Exit Sub
        Else
            If Dir(pathgetvalue & "pptclock.exe", vbNormal) <> "" And IsFileRun(pathgetvalue & "pptclock.exe") = True Then
            Else
                pptclcok = "工具属性，需计时程序随PPT程序一并运行" & vbCr & vbCr & _
                "pptclock.exe未运行或被杀毒软件禁用" & vbCr & vbCr & _
                "请退出放映打开时钟设置程序运行程序修复命令，，再进行幻灯片演示" & vbCr & vbCr & _
                "还不显示时钟，请重新安装程序" & vbCr & vbCr & _
                "并在杀毒软件对pptclock.exe程序设置为白名单或添加信任"
                MsgBox(pptclcok, MsgBoxStyle.OkOnly, "提示")
                Dim FPath As String, FLen As Integer
                FPath = pathgetvalue & "pptclock.exe" : FLen = FileLen(FPath)
                ' The clock is relaunched only when its byte length equals the value derived by
                ' getfilesize, so a file of any other size is never started.
                If FLen = getfilesize("left") Then
                    Dim errors As Integer
                    errors = ShellExecute(0, "Open", FPath, "", "", SW_SHOWNORMAL)
                    ' ShellExecute returns a value of 32 or less on failure, and Shell is then
                    ' tried as a second way to start the same exe.
                    If errors <= 32 Then
                        Shell(pathgetvalue & "pptclock.exe", AppWinStyle.NormalNoFocus)
                    End If
                End If
            End If
        End If
        extitter = False
    End Sub
    Public ButtonEvent As cbEvents
    Public NewButton As Office.CommandBarButton
    ''' <summary>
    ''' Bars 1 to 95 are probed blindly; On Error Resume Next skips bars that lack the button and
    ''' indexes past the real count.
    ''' </summary>
    Sub delright_menu()
        Dim i As Integer
        On Error Resume Next
        For i = 1 To 95
            pptAppl.CommandBars(i).Controls("显示计时时钟").Delete()
        Next
    End Sub
    Sub addright_menu()
        On Error Resume Next
        Dim pathgetvalue As String
        Dim FPath As String, FLen As Integer
        Dim filename As String, errors As Integer
        Dim i As Integer, newbar As String
        delright_menu()
        delright_menu()
        ' One cbEvents instance holds one button, so if more than one bar were named "Slide Show",
        ' only the last button added would stay hooked.
        ButtonEvent = New cbEvents
        '创建菜单
        For i = 1 To 95
            '遍历所有控件栏并查找出“Slide Show”菜单
            newbar = pptAppl.CommandBars(i).Name
            Select Case newbar
                Case "Slide Show"
                    ' Before position 1 puts the button first on the Slide Show bar; Parameter
                    ' names the routine it is meant to trigger.
                    NewButton = CType(pptAppl.CommandBars(i).Controls.Add(Office.MsoControlType.msoControlButton, , , 1), Office.CommandBarButton) '可以添加命令按钮或下拉菜单
                    With NewButton
                        .Caption = "显示计时时钟"
                        .FaceId = 33
                        .Visible = True
                        .Parameter = "showtime"
                        .Tag = "PPT计时时钟"
                    End With
                    ButtonEvent.Button = NewButton
            End Select
        Next
        pathgetvalue = pathget()
        filename = pathgetvalue & "pptclock.exe" : FPath = filename : FLen = FileLen(FPath)
        If FLen = getfilesize("left") Then
            errors = ShellExecute(0, "Open", filename, "", "", SW_SHOWNORMAL)
            If errors <= 32 Then
                Shell(pathgetvalue & "pptclock.exe", AppWinStyle.NormalNoFocus)
            End If
        End If

    End Sub
    ''' <summary>
    ''' All registry reads share one Try, so a single missing value sends every field to the Catch,
    ''' where each one is reloaded from TimeData.db with its default.
    ''' </summary>
    Public Sub getfiletime()
        Dim filename As String
        Dim objshell As Object
        Dim pathgetvalue As String
        pathgetvalue = pathget()
        filename = pathgetvalue & "TimeData.db"
        objshell = CreateObject("WSCRIPT.SHELL")
        Try
            Time_all = objshell.RegRead("HKEY_CURRENT_USER\Software\MDBsettings\Time_all")
            Time_three = objshell.RegRead("HKEY_CURRENT_USER\Software\MDBsettings\Time_three")
            checkvalue = objshell.RegRead("HKEY_CURRENT_USER\Software\MDBsettings\checkvalue")
            EndEvent = objshell.RegRead("HKEY_CURRENT_USER\Software\MDBsettings\EndEvent")
            textabout = objshell.RegRead("HKEY_CURRENT_USER\Software\MDBsettings\textabout")
            tellShowtext = objshell.RegRead("HKEY_CURRENT_USER\Software\MDBsettings\tellShowtext")
            lastpage = objshell.RegRead("HKEY_CURRENT_USER\Software\MDBsettings\lastpage")
            aaa = objshell.RegRead("HKEY_CURRENT_USER\Software\MDBsettings\register")
        Catch ex As Exception
            Time_all = Trim(inifile("readpart", filename, "MDBsettings", "Time_all", CStr(#12:02:35 AM#)))
            Time_three = Trim(inifile("readpart", filename, "MDBsettings", "Time_three", "5")) '3分钟前弹出下课提示
            checkvalue = Trim(inifile("readpart", filename, "MDBsettings", "checkvalue", "111100000010"))
            EndEvent = Trim(inifile("readpart", filename, "MDBsettings", "EndEvent", "1")) '课间休息事件
            textabout = Trim(inifile("readpart", filename, "MDBsettings", "textabout", "计时时钟"))
            tellShowtext = Trim(inifile("readpart", filename, "MDBsettings", "tellShowtext", "时间到!"))
            lastpage = Trim(inifile("readpart", filename, "MDBsettings", "lastpage", "0"))
            ' The register flag comes from the Serial section, not MDBsettings.
            aaa = Trim(inifile("readpart", filename, "Serial", "register", "false"))
        End Try
        objshell = Nothing
    End Sub

    ''' <summary>
    ''' Sets fixed defaults whose checkvalue starts with "0", so a later showtime reports timing as
    ''' off; only the register flag is read from the registry or the file.
    ''' </summary>
    Public Sub getfiletimenostart()
        Dim filename As String
        Dim objshell As Object
        Dim pathgetvalue As String
        pathgetvalue = pathget()
        filename = pathgetvalue & "TimeData.db"
        objshell = CreateObject("WSCRIPT.SHELL")
        Try
            Time_all = #12:02:35 AM#
            Time_three = 5 '3分钟前弹出下课提示
            checkvalue = "011100000010"
            EndEvent = 0 '课间休息事件
            textabout = "计时时钟"
            tellShowtext = "时间到!"
            lastpage = 0
            aaa = objshell.RegRead("HKEY_CURRENT_USER\Software\MDBsettings\register")
        Catch ex As Exception
            Time_all = #12:02:35 AM#
            Time_three = 5 '3分钟前弹出下课提示
            checkvalue = "011100000010"
            EndEvent = 0 '课间休息事件
            textabout = "计时时钟"
            tellShowtext = "时间到!"
            lastpage = 0
            aaa = Trim(inifile("readpart", filename, "Serial", "register", "false"))
        End Try
        ' This write sits outside the Try, so a failure here, such as having no active
        ' presentation, reaches the caller.
        objshell.RegWrite("HKEY_CURRENT_USER\PPTandtime\pptname", pptAppl.ActivePresentation.Name, "REG_SZ")
        objshell = Nothing
    End Sub
    Public Sub gameProcess()
        Dim pathgetvalue As String
        Dim successbean As Boolean
        Dim filename, pptclcok, keyvalues As String
        Dim objshell As Object
        pathgetvalue = pathget()
        filename = pathgetvalue & "TimeData.db"
        On Error Resume Next
        objshell = CreateObject("WSCRIPT.SHELL")
        ' A missing key leaves keyvalues empty under On Error Resume Next, and the length test
        ' below then falls back to the file's Serial entry.
        keyvalues = objshell.RegRead("HKEY_CURRENT_USER\PPTandtime\Serial")
        objshell = Nothing
        If Len(keyvalues) < 2 Then
            keyvalues = Trim(inifile("readpart", filename, "Serial", "Serial", ""))
        End If

        ' dllexist shows its own message when a required file is missing, before the registration
        ' text appears.
        successbean = dllexist()
        pptclcok = "有注册U盘请插入，单机版请注册" & vbCr & vbCr & "单机机器码：" & keyvalues & vbCr & vbCr & "作    者：示例作者 " & vbCr & _
          vbCr & "电话：000-0000-0000" & vbCr & vbCr & "邮箱：support@mail.example" & vbCr & vbCr & "单机版30元/个，仅一台电脑使用" & vbCr & vbCr & "通用版90元/个，插入U盘可在任意电脑上使用" & vbCr & vbCr & "" & "企业版300元/个，可在授权电脑上同时使用" & vbCr & vbCr & "未注册前3页可单页计时，演示超3分钟自动退出"
        MsgBox(pptclcok, MsgBoxStyle.OkOnly, "注册提醒")

    End Sub
    ''' <summary>
    ''' Falls back to the add-in's Manifest value and drops its first 8 and last 16 characters; for
    ''' a 40-character value, Mid returns characters 9 through 24.
    ''' </summary>
    Public Function pathget() As String
        Dim objshell As Object
        objshell = CreateObject("WSCRIPT.SHELL")
        Try
            pathget = objshell.RegRead("HKEY_CURRENT_USER\PPTandtime\pathget")
        Catch
            pathget = objshell.RegRead("HKEY_CURRENT_USER\Software\Microsoft\Office\PowerPoint\Addins\PPTTimer64\Manifest")
            pathget = Mid(pathget, 9, Len(pathget) - 8 - 16)
        End Try
        ' A trailing backslash is ensured so callers can append bare file names such as
        ' "TimeData.db".
        If Right(pathget, 1) <> "\" Then
            pathget = pathget & "\"
        End If
        objshell = Nothing
    End Function
    ''' <summary>
    ''' Reads the Serial key named by the argument from TimeData.db, defaulting to 0, and replaces
    ''' values below 100 with the registry value. For example, 300 gives 300 / 3 + 511237 = 511337,
    ''' and 301 gives 100.33 + 511237, which CInt also rounds to 511337.
    ''' </summary>
    Function getfilesize(ByVal filename As String) As Integer
        On Error Resume Next
        Dim listinfo As Integer
        Dim objshell As Object
        Dim pathgetvalue As String
        Dim datafile As String
        pathgetvalue = pathget()
        datafile = pathgetvalue & "TimeData.db"
        listinfo = CInt(inifile("readpart", datafile, "Serial", filename, "0"))
        If listinfo < 100 Then
            objshell = CreateObject("WSCRIPT.SHELL") : listinfo = objshell.RegRead("HKEY_CURRENT_USER\PPTandtime\" & filename) : objshell = Nothing
        End If
        getfilesize = CInt(listinfo / 3 + 511237)
    End Function
    ''' <summary>
    ''' Checks five files in a fixed order; the first one missing shows the message and returns
    ''' False, and True comes only when all five exist.
    ''' </summary>
    Function dllexist() As Boolean
        Dim pathgetvalue As String
        dllexist = False
        pathgetvalue = pathget()
        If Dir(pathgetvalue & "\scrrun.dll", vbNormal) = "" Then
            MsgBox("请保持程序的完整", MsgBoxStyle.Information, "PPT计时时钟") : Exit Function
        ElseIf Dir(pathgetvalue & "\testData.db", vbNormal) = "" Then
            MsgBox("请保持程序的完整", MsgBoxStyle.Information, "PPT计时时钟") : Exit Function
        ElseIf Dir(pathgetvalue & "\pptclock.exe", vbNormal) = "" Then
            MsgBox("请保持程序的完整", MsgBoxStyle.Information, "PPT计时时钟") : Exit Function
        ElseIf Dir(pathgetvalue & "\TimeData.db", vbNormal) = "" Then
            MsgBox("请保持程序的完整", MsgBoxStyle.Information, "PPT计时时钟") : Exit Function
        ElseIf Dir(pathgetvalue & "\PPT时钟设置.exe", vbNormal) = "" Then
            MsgBox("请保持程序的完整", MsgBoxStyle.Information, "PPT计时时钟") : Exit Function
        Else
            dllexist = True
        End If

    End Function
    ''' <summary>
    ''' Returns True when newfile exactly matches any entry in the comma-separated "file" key; an
    ''' empty key splits to an empty array, the loop does not run, and the result is False.
    ''' </summary>
    Public Function getTimeData(ByVal newfile As String) As Boolean
        Dim pathgetvalue As String
        Dim numgg As String, number As String, arr
        Dim g As Integer
        Dim value As Boolean
        value = False
        On Error Resume Next
        number = ""
        pathgetvalue = pathget()
        numgg = Trim(inifile("readpart", pathgetvalue & "TimeData.db", "flieall", "file", ""))
        arr = Split(numgg, ",")
        For g = 0 To UBound(arr)
            If newfile = arr(g) Then
                value = True
            End If
        Next

        getTimeData = value
    End Function
    ''' <summary>
    ''' Turns a null-separated buffer into a comma list: runs of nulls collapse into one comma and a
    ''' trailing comma is removed. The loop stops at Len - 1, so the last character is always
    ''' dropped; for example, "a", null, null, "b", null gives "a,b".
    ''' </summary>
    Function allhuan(ByVal tihuan As String) As String
        Dim g As Integer
        allhuan = ""
        For g = 1 To Len(tihuan) - 1
            ' A null at the very start still adds a comma, because Right of the empty result is
            ' not ",".
            If Mid(tihuan, g, 1) = vbNullChar And Not (Right(allhuan, 1) = ",") Then
                allhuan = allhuan & ","
            ElseIf Mid(tihuan, g, 1) <> vbNullChar Then
                allhuan = allhuan & Mid(tihuan, g, 1)
            End If
        Next g
        allhuan = Trim(allhuan)
        If Right(allhuan, 1) = "," Then
            allhuan = Left(allhuan, Len(allhuan) - 1)
        End If

    End Function
End Module
