Imports Microsoft.Office.Core
Imports PPT计时时钟

''' <summary>Shutdown, the Slide Show menu item and the ribbon's load, check boxes and button.</summary>
Public Class MenuAndRibbonTests
    ''' <summary>
    ''' Registry values seeded as REG_DWORD 1, which shutdown is expected to clear unless handmode
    ''' is 1.
    ''' </summary>
    Private Shared ReadOnly ShowKeys As String() = {"clockopen", "exitpptpd", "exitpagepd", "pptname", "timershow", "timerpause", "time"}

    <Theory>
    <InlineData(0)>
    <InlineData(1)>
    Public Sub ShutdownRemovesTheMenuAndClosesTheFormAndClearsTheShowKeysOutsideHandMode(ByVal handmode As Integer)
        Using install As New Install
            For Each name In ShowKeys
                install.Registry.RegWrite(Install.Key & name, 1, "REG_DWORD")
            Next
            install.Registry.RegWrite(Install.Key & "handmode", handmode, "REG_DWORD")
            Dim host = install.Start()
            ' The form is taken before Close because Install.Form looks it up among the open
            ' forms.
            Dim form = install.Form
            host.Close()
            ' Controls in the stub throws ArgumentException when no control has that caption, so
            ' this shows the menu item on bar 2 was deleted.
            Assert.Throws(Of ArgumentException)(Function() host.Application.CommandBars(2).Controls("显示计时时钟"))
            Assert.True(form.IsDisposed)
            ' CObj keeps the If typed Object, so the else branch is Nothing, a missing value,
            ' rather than Integer 0.
            Assert.All(ShowKeys, Sub(name) Assert.Equal(If(handmode = 1, CObj(1), Nothing), install.Reg(name)))
        End Using
    End Sub

    <Fact>
    Public Sub MenuItemShowsTheClockWhenTheClockProgramRuns()
        Using install As New Install
            ' A leading 1 switches the clock on, as the CheckBox1 test shows.
            install.Registry.RegWrite(Install.Key & "checkvalue", "111100000010")
            ' Makes pptclock.exe a running process, which the menu item requires.
            install.RunClock()
            install.Start().Run("menu")
            Assert.Equal("True", install.Ini("timer", "timershow"))
            Assert.Equal("True", install.Reg("timershow"))
        End Using
    End Sub

    <Fact>
    Public Sub MenuItemGivesANoticeWhenTheClockIsOff()
        Using install As New Install
            install.Registry.RegWrite(Install.Key & "checkvalue", "011100000010")
            install.RunClock()
            Dim host = install.Start()
            ' The notice is caught on standard error, not as a message box.
            Assert.Contains("未启用计时", install.Notices(Sub() host.Run("menu")))
            Assert.Null(install.Reg("timershow"))
        End Using
    End Sub

    <Fact>
    Public Sub MenuItemWarnsWhenTheClockProgramIsNotRunning()
        Using install As New Install
            install.Registry.RegWrite(Install.Key & "checkvalue", "111100000010")
            install.Registry.RegWrite(Install.Key & "exitpptpd", 1, "REG_DWORD")
            Dim host = install.Start()
            host.Run("menu")
            ' The watcher ticks every 100 ms, so 0.3 s lets it record and close the warning box.
            host.Wait(0.3)
            Assert.Null(install.Reg("exitpptpd"))
            Assert.Null(install.Reg("timershow"))
            Assert.StartsWith("提示: 工具属性，需计时程序随PPT程序一并运行", Assert.Single(host.Messages))
        End Using
    End Sub

    ''' <summary>
    ''' Row one: leading 0 with both values 1 leaves only CheckBox1 clear; row two: no checkvalue
    ''' and both 0 checks only CheckBox1.
    ''' </summary>
    <Theory>
    <InlineData("011100000010", 1, 1, False, True, True)>
    <InlineData(Nothing, 0, 0, True, False, False)>
    Public Sub RibbonLoadChecksTheBoxesFromTheRegistry(ByVal checkvalue As String, ByVal meeting As Integer, ByVal hideTaskbar As Integer, ByVal clock As Boolean, ByVal meetingMode As Boolean, ByVal hidden As Boolean)
        Using install As New Install
            If checkvalue IsNot Nothing Then install.Registry.RegWrite(Install.Key & "checkvalue", checkvalue)
            install.Registry.RegWrite(Install.Key & "meeting", meeting, "REG_DWORD")
            install.Registry.RegWrite(Install.Key & "HideTaskbar", hideTaskbar, "REG_DWORD")
            Dim ribbon = CType(install.Start().Ribbons.Single(), Ribbon1)
            Assert.Equal({clock, meetingMode, hidden}, {ribbon.CheckBox1.Checked, ribbon.CheckBox2.Checked, ribbon.CheckBox3.Checked})
        End Using
    End Sub

    <Fact>
    Public Sub CheckBoxesSwitchTheClockMeetingModeAndTaskbarInTheRegistry()
        Using install As New Install
            install.Registry.RegWrite(Install.Key & "checkvalue", "111100000011")
            Dim host = install.Start()
            ' The box toggles before Click, so each click flips only the leading digit:
            ' 111100000011 to 011100000011 and back.
            host.Run("click CheckBox1")
            Assert.Equal("011100000011", install.Reg("checkvalue"))
            host.Run("click CheckBox1")
            Assert.Equal("111100000011", install.Reg("checkvalue"))
            ' From an emptied value, the third click unchecks the box and writes the full
            ' 011100000010, so the earlier tail is not kept.
            install.Registry.RegWrite(Install.Key & "checkvalue", "")
            host.Run("click CheckBox1")
            Assert.Equal("011100000010", install.Reg("checkvalue"))
            ' Each entry is a check box and its registry value joined by a bar; clicks write
            ' REG_DWORD 1, then 0.
            For Each box In {"CheckBox2|meeting", "CheckBox3|HideTaskbar"}
                host.Run("click " & box.Split("|"c)(0))
                Assert.Equal(1, install.Reg(box.Split("|"c)(1)))
                host.Run("click " & box.Split("|"c)(0))
                Assert.Equal(0, install.Reg(box.Split("|"c)(1)))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub SettingsButtonChecksTheFolderTheVersionAndTheRegistration()
        Using install As New Install
            Dim host = install.Start()
            ' Moving the settings program away gives the folder notice; moving it back, without
            ' pptvision, gives the install notice.
            IO.File.Move(install.Folder & "PPT时钟设置.exe", install.Folder & "moved.exe")
            Assert.Contains("全部程序需在同一文件夹下", install.Notices(Sub() host.Run("click Button1")))
            IO.File.Move(install.Folder & "moved.exe", install.Folder & "PPT时钟设置.exe")
            Assert.Contains("请运行一次PPT时钟设置.exe完成安装", install.Notices(Sub() host.Run("click Button1")))
            Assert.Empty(host.Messages)
            ' With pptvision at 1 the button shows a message box instead of a notice.
            install.Registry.RegWrite(Install.Key & "pptvision", 1, "REG_DWORD")
            host.Run("click Button1")
            host.Wait(0.3)
            Assert.StartsWith("注册提醒: 有注册U盘请插入", Assert.Single(host.Messages))
        End Using
    End Sub
End Class
