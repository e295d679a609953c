Imports PPT计时时钟

''' <summary>A slide show from its start to its end, with the form's timers running in real time.</summary>
Public Class ShowTests
    ''' <summary>
    ''' Prefix of the message a show start posts; later tests either expect it as the only message
    ''' or filter it out.
    ''' </summary>
    Private Const Registration = "注册提醒: 有注册U盘请插入"

    ''' <summary>
    ''' Reuses the host when the install has already started one, so a second call opens another
    ''' window in the same PowerPoint. The default of five slides is what the slide-position checks
    ''' count on.
    ''' </summary>
    Private Shared Function Show(ByVal install As Install, Optional ByVal slides As Integer = 5) As Host
        Dim host = If(install.Host, install.Start())
        host.Run("show lesson.pptx " & slides)
        Return host
    End Function

    <Fact>
    Public Sub ShowStartSetsUpTheCountdown()
        Using install As New Install
            Dim host = Show(install)
            ' A show start writes 1 to both exit keys and names the presentation. timershow stays
            ' "False" in the ini and the registry until the first tick. Timer1 and Timer6 run
            ' while Timer2 waits, and Label3 starts at "0".
            Assert.Equal({1, 1}, {install.Reg("exitpptpd"), install.Reg("exitpagepd")})
            Assert.StartsWith(Registration, Assert.Single(host.Messages))
            Assert.Equal("lesson.pptx", install.Reg("pptname"))
            Assert.Equal({"False", "False"}, {install.Ini("timer", "timershow"), install.Reg("timershow")})
            Assert.Equal({True, True, False, "0"}, {install.Form.Timer1.Enabled, install.Form.Timer6.Enabled, install.Form.Timer2.Enabled, install.Form.Label3.Text})
        End Using
    End Sub

    <Fact>
    Public Sub ShowStartDoesNothingInHandModeOrWithAnInstallFileMissing()
        Using install As New Install
            ' With handmode at 1, a show start posts nothing and writes no keys.
            install.Registry.RegWrite(Install.Key & "handmode", 1, "REG_DWORD")
            Dim host = Show(install)
            Assert.Empty(host.Messages)
            Assert.Null(install.Reg("exitpptpd"))
            install.Registry.RegDelete(Install.Key & "handmode")
            ' Once handmode is gone, deleting testData.db from the install folder makes the next
            ' start post only the integrity message, again without writing exitpptpd.
            IO.File.Delete(install.Folder & "testData.db")
            host.Run("show other.pptx 3")
            Assert.Equal({"PPT计时时钟: 请保持程序的完整"}, host.Messages)
            Assert.Null(install.Reg("exitpptpd"))
        End Using
    End Sub

    <Theory>
    <InlineData("", False)>
    <InlineData("a.pptx,lesson.pptx", True)>
    Public Sub ClockSwitchedOffStartsOnlyListedPresentations(ByVal listed As String, ByVal starts As Boolean)
        Using install As New Install
            ' This checkvalue goes to the registry key rather than MDBsettings. With it, a show
            ' starts only when flieall/file lists the presentation: the empty list blocks it, and
            ' the comma list holding lesson.pptx lets it start. pptname is written either way.
            install.Registry.RegWrite(Install.Key & "checkvalue", "011100000010")
            install.SetIni("flieall", "file", listed)
            Dim host = Show(install)
            Assert.Equal("lesson.pptx", install.Reg("pptname"))
            Assert.Equal(starts, host.Messages.Any())
            Assert.Equal(starts, install.Form.Timer1.Enabled)
        End Using
    End Sub

    <Theory>
    <InlineData(0, "lesson.pptx")>
    <InlineData(1, "second.pptx")>
    Public Sub MeetingModeSetsUpOnTheSecondWindowAndOtherwiseOnlyTheFirst(ByVal meeting As Integer, ByVal setUp As String)
        Using install As New Install
            ' RunClock has pptclock.exe running first. With meeting at 1, the first show records
            ' meetname and the second window takes pptname. At 0, meetname stays absent and
            ' pptname keeps the first name. Only one message appears in both cases.
            install.Registry.RegWrite(Install.Key & "meeting", meeting, "REG_DWORD")
            install.RunClock()
            Dim host = Show(install)
            Assert.Equal(If(meeting = 1, "lesson.pptx", Nothing), install.Reg("meetname"))
            host.Run("show second.pptx 3")
            Assert.Equal(setUp, install.Reg("pptname"))
            Assert.Single(host.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub CountdownLoadsTheTimeCappedUnregisteredAndTakesATimeValueOnce()
        Using install As New Install
            ' After 1.5 s the unregistered countdown shows 00:02:07 for this 01:05:07 setting, and
            ' timershow has turned "True".
            install.SetIni("MDBsettings", "Time_all", "01:05:07")
            Show(install).Wait(1.5)
            Assert.Equal("00:02:07", install.Form.Label2.Text)
            Assert.Equal("True", install.Reg("timershow"))
            ' Writing 100 to the time key replaces the remaining time: 100 s is 00:01:40, and the
            ' label is one second lower after the wait. The key is deleted once read, so it
            ' applies only once.
            install.Registry.RegWrite(Install.Key & "time", 100, "REG_DWORD")
            install.Host.Wait(2)
            Assert.Equal("00:01:39", install.Form.Label2.Text)
            Assert.Null(install.Reg("time"))
        End Using
    End Sub

    <Fact>
    Public Sub CountdownStopsWhenTheClockIsSwitchedOffOrTheShowFlagIsGone()
        Using install As New Install
            ' Here checkvalue comes from MDBsettings. After the first tick Timer1 is off,
            ' timershow is "False", and exitpptpd and pptname are removed.
            install.SetIni("MDBsettings", "checkvalue", "011100000010")
            Show(install).Wait(1.5)
            Assert.False(install.Form.Timer1.Enabled)
            Assert.Equal("False", install.Reg("timershow"))
            Assert.Equal({Nothing, Nothing}, {install.Reg("exitpptpd"), install.Reg("pptname")})
        End Using
        Using install As New Install
            Show(install).Wait(1.5)
            Assert.True(install.Form.Timer1.Enabled)
            ' Deleting exitpptpd during a running countdown stops Timer1 within half a second.
            install.Registry.RegDelete(Install.Key & "exitpptpd")
            install.Host.Wait(0.5)
            Assert.False(install.Form.Timer1.Enabled)
        End Using
    End Sub

    <Theory>
    <InlineData(0, 5)>
    <InlineData(3, 4)>
    Public Sub WarningTimeMovesTheShowToItsEnd(ByVal endEvent As Integer, ByVal slide As Integer)
        Using install As New Install
            ' With a 4 s countdown and Time_three at 2, the show is still on slide 1 at 2.5 s and
            ' has moved by 3.7 s. It goes to the last slide (5) for EndEvent 0 and to slide 4 for
            ' EndEvent 3.
            install.SetIni("MDBsettings", "Time_all", "00:00:04")
            install.SetIni("MDBsettings", "Time_three", "2")
            install.SetIni("MDBsettings", "checkvalue", "111100010010")
            install.SetIni("MDBsettings", "EndEvent", CStr(endEvent))
            Dim host = Show(install)
            host.Wait(2.5)
            Assert.Equal(1, host.Application.ActivePresentation.SlideShowWindow.View.CurrentShowPosition)
            host.Wait(1.2)
            Assert.Equal(slide, host.Application.ActivePresentation.SlideShowWindow.View.CurrentShowPosition)
        End Using
    End Sub

    <Theory>
    <InlineData(0)>
    <InlineData(1)>
    <InlineData(3)>
    Public Sub TimeUpActsOnTheEndEvent(ByVal endEvent As Integer)
        Using install As New Install
            install.SetIni("MDBsettings", "Time_all", "00:00:02")
            install.SetIni("MDBsettings", "EndEvent", CStr(endEvent))
            ' lastpage 9 lies beyond the five slides, so reaching it cannot trigger the end here.
            ' The ini time value set after the start is emptied when the 2 s run out.
            install.SetIni("MDBsettings", "lastpage", "9")
            Dim host = Show(install)
            install.SetIni("time", "time", "0")
            host.Wait(3.6)
            Assert.Contains("计时时钟: 时间到!", host.Messages)
            Assert.Equal("", install.Ini("time", "time"))
            ' EndEvent 1 closes the show window, while 0 and 3 keep it. With 0, Timer1 stops while
            ' Timer5 and Timer6 run. With 3, the show sits on slide 5 with Timer1 still running.
            Assert.Equal(If(endEvent = 1, 0, 1), host.Application.SlideShowWindows.Count)
            If endEvent = 0 Then Assert.Equal({True, True, False}, {install.Form.Timer5.Enabled, install.Form.Timer6.Enabled, install.Form.Timer1.Enabled})
            If endEvent = 3 Then
                Assert.Equal(5, host.Application.SlideShowWindows(1).View.CurrentShowPosition)
                Assert.True(install.Form.Timer1.Enabled)
            End If
        End Using
    End Sub

    <Fact>
    Public Sub TimeUpWithEndEventTwoEndsTheShowsAndQuits()
        Using install As New Install
            install.SetIni("MDBsettings", "Time_all", "00:00:02")
            install.SetIni("MDBsettings", "EndEvent", "2")
            ' With EndEvent 2, time-up ends every show and closes the form, and removes clockopen,
            ' exitpptpd and pptname.
            install.Registry.RegWrite(Install.Key & "clockopen", 1, "REG_DWORD")
            Dim host = Show(install)
            host.Wait(3.6)
            Assert.Equal(0, host.Application.SlideShowWindows.Count)
            Assert.Null(install.Form)
            Assert.Equal({Nothing, Nothing, Nothing}, {install.Reg("clockopen"), install.Reg("exitpptpd"), install.Reg("pptname")})
        End Using
    End Sub

    <Fact>
    Public Sub PageTimeShowsThePageWordAndMovesToTheNextSlideWrappingAtTheEnd()
        Using install As New Install
            ' Each entry is name|value written under Settings; the page message is "pagetitle:
            ' pageword", here "页: 下一页".
            For Each value In {"pagetitle|页", "pageword|下一页", "pagecheck|001", "pageendevent|转下一页"}
                install.Registry.RegWrite(Install.Settings & value.Split("|"c)(0), value.Split("|"c)(1))
            Next
            Dim host = Show(install, 3)
            ' The pagetime flag acts from the registry key and from the ini alike and is removed
            ' once acted on. From slide 3 of 3, the next page wraps to slide 1.
            install.Registry.RegWrite(Install.Key & "pagetime", "True")
            host.Wait(0.8)
            Assert.Equal(2, host.Application.ActivePresentation.SlideShowWindow.View.CurrentShowPosition)
            Assert.Contains("页: 下一页", host.Messages)
            Assert.Null(install.Reg("pagetime"))
            host.Run("goto 3")
            install.SetIni("pagetime", "pagetime", "True")
            host.Wait(0.8)
            Assert.Equal(1, host.Application.ActivePresentation.SlideShowWindow.View.CurrentShowPosition)
        End Using
    End Sub

    <Fact>
    Public Sub SlideTrackingRecordsEachNewSlideUpToTheThirdUnregistered()
        Using install As New Install
            Dim host = Show(install)
            ' Each goto waits half a second so the form sees every slide. After slides 2, 3 and 4
            ' the recorded page stays at 3, stored as a number in the registry and as text in the
            ' ini.
            For Each slide In {2, 3, 4}
                host.Run("goto " & slide)
                host.Wait(0.5)
            Next
            Assert.Equal({3, "lesson.pptx", "3"}, {install.Reg(Install.Settings & "currentpage"), install.Reg(Install.Settings & "currentppt"), install.Ini("MDBsettings", "currentpage")})
        End Using
    End Sub

    <Fact>
    Public Sub ReachingTheLastPageWithEndEventThreeRestartsTheCountdown()
        Using install As New Install
            ' The 30 s countdown shows 00:00:29 after 2.3 s. Going to slide 2, the lastpage, with
            ' EndEvent 3 posts one time-up message and sets secondclockstart. It then restarts
            ' with an empty label and Timer1 running.
            install.SetIni("MDBsettings", "Time_all", "00:00:30")
            install.SetIni("MDBsettings", "EndEvent", "3")
            install.SetIni("MDBsettings", "lastpage", "2")
            Dim host = Show(install)
            host.Wait(2.3)
            Assert.Equal("00:00:29", install.Form.Label2.Text)
            host.Run("goto 2")
            host.Wait(0.5)
            Assert.Equal("True", install.Reg(Install.Settings & "secondclockstart"))
            Assert.Equal({"计时时钟: 时间到!"}, host.Messages.Where(Function(m) Not m.StartsWith(Registration)))
            Assert.Equal({True, ""}, {install.Form.Timer1.Enabled, install.Form.Label2.Text})
        End Using
    End Sub

    <Fact>
    Public Sub F2PausesOnlyDuringAShowWithPauseSwitchedOn()
        Using install As New Install
            ' F2 before any show writes nothing. During a show with this checkvalue it writes
            ' timerpause "True" to both the ini and the registry.
            install.Registry.RegWrite(Install.Key & "checkvalue", "111100000011")
            Dim host = install.Start()
            host.Run("key F2")
            Assert.Null(install.Reg("timerpause"))
            Show(install).Run("key F2")
            Assert.Equal({"True", "True"}, {install.Ini("timerpause", "timerpause"), install.Reg("timerpause")})
        End Using
    End Sub

    <Fact>
    Public Sub ShowEndStopsTheCountdownAndClearsTheShowKeys()
        Using install As New Install
            Dim host = Show(install)
            host.Wait(1.3)
            ' timerpause is set so the test can see that ending the show removes it along with the
            ' other show keys. Timer3 is checked 0.3 s after the end.
            install.Registry.RegWrite(Install.Key & "timerpause", "True")
            host.Run("end")
            Assert.Equal({False, False, ""}, {install.Form.Timer1.Enabled, install.Form.Timer2.Enabled, install.Form.Label2.Text})
            Assert.All({"exitpptpd", "exitpagepd", "pptname", "timershow", "timerpause"}, Sub(name) Assert.Null(install.Reg(name)))
            host.Wait(0.3)
            Assert.False(install.Form.Timer3.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub ShowEndInMeetingModeKeepsMeetnameUntilTheLastWindow()
        Using install As New Install
            ' Ending one of two windows in meeting mode leaves exitpptpd unset and keeps meetname;
            ' exiting the remaining window removes meetname.
            install.Registry.RegWrite(Install.Key & "meeting", 1, "REG_DWORD")
            install.RunClock()
            Dim host = Show(install)
            host.Run("show second.pptx 3")
            host.Run("end")
            Assert.Null(install.Reg("exitpptpd"))
            Assert.Equal("lesson.pptx", install.Reg("meetname"))
            host.Application.SlideShowWindows(1).View.Exit()
            Assert.Null(install.Reg("meetname"))
        End Using
    End Sub

    <Fact>
    Public Sub ShowEndWithEndEventTwoQuits()
        Using install As New Install
            ' With EndEvent 2, ending the show also closes the form.
            install.SetIni("MDBsettings", "EndEvent", "2")
            Dim host = Show(install)
            host.Wait(1.3)
            host.Run("end")
            host.Wait(0.3)
            Assert.Null(install.Form)
        End Using
    End Sub
End Class
