' Runs a countdown clock over a PowerPoint slide show and coordinates with other processes through
' values under HKEY_CURRENT_USER\PPTandtime and Software\MDBsettings, mirroring most of them into
' TimeData.db through iniset.inifile. Timer1 either reloads the total time from Menu_ppt when
' Label2 is empty or counts down one second through Label_change. Timer2 reacts to the remaining
' seconds and applies the configured end event, Timer6 tracks the current slide and the last-page
' rule, and Timer5 handles per-page time flags. Clearing Label2 and re-enabling Timer1 is how the
' other routines ask for a fresh start. Timer3 and Timer4 clean up registry values, and Timer4
' exits the application.
Imports System.Runtime.InteropServices          '引入处理API调用的命名空间
Public Class Frm_tixing
    ''' <summary>
    ''' RegisterHotKey is declared with the Auto charset and the hotkey is bound to this form's
    ''' window handle, so WM_HOTKEY arrives in WndProc below.
    ''' </summary>
    Declare Auto Function RegisterHotKey Lib "user32.dll" Alias "RegisterHotKey" (ByVal hwnd As IntPtr, ByVal id As Integer, ByVal fsModifiers As Integer, ByVal vk As Integer) As Boolean
    Declare Auto Function UnRegisterHotKey Lib "user32.dll" Alias "UnregisterHotKey" (ByVal hwnd As IntPtr, ByVal id As Integer) As Boolean
    Public Const WM_HOTKEY As Integer = &H312
    Public Const MOD_ALT As Integer = &H1
    Public Const MOD_CONTROL As Integer = &H2
    Public Const MOD_SHIFT As Integer = &H4
    Public Const GWL_WNDPROC As Integer = (-4)

    ''' <summary>
    ''' Holds the remaining time as a time of day. Only its hour, minute and second parts are used,
    ''' through datatoint, and Label2 displays it as HH:mm:ss.
    ''' </summary>
    Private Lab_Time As Date
    ''' <summary>
    ''' Hours, Minutes and Seconds are scratch values shared by Timer1_Tick and Label_change while
    ''' rebuilding Lab_Time.
    ''' </summary>
    Private Hours As Integer
    Private Minutes As Integer
    Private Seconds As Integer
    ''' <summary>
    ''' Set once the end-of-time message box has been shown, so Timer6 does not show it again for
    ''' the same run.
    ''' </summary>
    Private EndEventshown As Boolean

    Private Sub Frm_tixing_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '这里是关键，使用API函数注册一个系统热键ID以避免和他人的冲突，modifier设置为0，表示不用跟其他的键组合。
        Dim R As Boolean
        ' The hotkey uses id 0 with no modifier keys, so a bare F2 triggers it. FormClosed
        ' unregisters the same id on the same handle.
        R = RegisterHotKey(Me.Handle, 0, 0, Keys.F2)
        If R = False Then MsgBox("注册热键F2失败，请在时钟上右键单击选择暂停计时/开始计时命令")
        ' 0:02:35 gives datatoint = 155 seconds, the same value Timer2 assigns to Totaltime when
        ' it resets the clock.
        Lab_Time = #12:02:35 AM#
        EndEventshown = False
    End Sub

    Private Sub Frm_tixing_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        '使用完后利用UnregisterHotKey注销热键
        Dim R As Boolean
        ' The result is stored but not checked, so a failed unregister passes silently.
        R = UnRegisterHotKey(Me.Handle, 0)
    End Sub
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' Only one hotkey is registered, so any WM_HOTKEY here is F2 and the id is not checked.
        If (m.Msg = WM_HOTKEY) Then
            On Error Resume Next
            Dim Sh As Object, pausecheck As Integer
            Sh = CreateObject("WSCRIPT.SHELL") '创建一个shell对象
            ' If the value is missing, RegRead raises an error. Under On Error Resume Next the
            ' assignment is then skipped, and the Err check below forces 0.
            pausecheck = Sh.RegRead("HKEY_CURRENT_USER\PPTandtime\exitpptpd")
            If Err.Number <> 0 Then
                pausecheck = 0
            End If
            Sh = Nothing
            ' The pause is recorded only when exitpptpd is 1 and the 12th character of checkvalue
            ' is "1". It is written both to TimeData.db and to the registry value timerpause.
            If pausecheck = 1 And Mid(checkvalue, 12, 1) = "1" Then
                Dim pptfilepath As String, timefilpath As String, pausewrite As Boolean
                pptfilepath = Menu_ppt.pathget()
                timefilpath = pptfilepath + "TimeData.db"
                pausewrite = iniset.inifile("write", timefilpath, "timerpause", "timerpause", True)

                Sh = CreateObject("WSCRIPT.SHELL") '创建一个shell对象
                Sh.RegWrite("HKEY_CURRENT_USER\PPTandtime\timerpause", True, "REG_SZ")
                Sh = Nothing
            End If

        End If
        ' The base handler runs for every message, including the hotkey, so normal window
        ' processing is never skipped.
        MyBase.WndProc(m)


    End Sub
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        ' An empty Label2 is the signal to load a fresh total from Menu_ppt. Otherwise the tick
        ' only counts down one second through Label_change.
        If Len(Label2.Text) = 0 Then
            Menu_ppt.getfiletime()
            Dim Settime As Boolean, timefilpath As String, pptfilepath As String, Sh As Object
            pptfilepath = Menu_ppt.pathget()
            timefilpath = pptfilepath + "TimeData.db"
            ' A "1" as the first character of checkvalue takes the running branch. Any other value
            ' stops the clock and clears the shared show state.
            If Mid(Menu_ppt.checkvalue, 1, 1) = "1" Then '状态运行
                ' timershow is written as True only when the ninth character of checkvalue is "0".
                If Mid(Menu_ppt.checkvalue, 9, 1) = "0" Then
                    Settime = iniset.inifile("write", timefilpath, "timer", "timershow", True)

                    Sh = CreateObject("WSCRIPT.SHELL") '创建一个shell对象
                    Sh.RegWrite("HKEY_CURRENT_USER\PPTandtime\timershow", True, "REG_SZ")
                    Sh = Nothing
                End If
                Hours = Hour(Menu_ppt.Time_all) 'Hours属性
                ' When aaa is False, the loaded time is capped. For example, a Time_all of 1:30:45
                ' becomes 0:02:45: hours drop to 0 and minutes stay at 2 or lower.
                If Not aaa And Hours > 0 Then Hours = 0
                Minutes = Minute(Menu_ppt.Time_all) 'Minutes属性
                If Not aaa And Minutes > 2 Then Minutes = 2
                Seconds = Second(Menu_ppt.Time_all) 'Seconds属性
                Lab_Time = TimeSerial(Hours, Minutes, Seconds) 'Lab_Time是我全局定义的
                ' Once Label2 is filled, later ticks take the Label_change branch instead of
                ' reloading.
                Label2.Text = Format(Lab_Time, "HH") & ":" & Format(Lab_Time, "mm") & ":" & Format(Lab_Time, "ss")
                Sh = CreateObject("WSCRIPT.SHELL") '创建一个shell对象
                ' Clearing EndEventclose and EndEventshown starts a new run with no end message
                ' shown yet.
                Sh.RegDelete("HKEY_CURRENT_USER\PPTandtime\EndEventclose")
                Sh = Nothing
                EndEventshown = False
                Timer2.Enabled = True
                Timer6.Enabled = True '中途刷新加载滚动时间
                ' Label4 is reset to "0" so Timer2's EndEvent 3 branch may show its message again.
                ' Timer6 sets it to "1" after the last-page rule fires.
                Label4.Text = "0"
            Else
                Settime = iniset.inifile("write", timefilpath, "timer", "timershow", False)
                Sh = CreateObject("WSCRIPT.SHELL") '创建一个shell对象
                Sh.RegWrite("HKEY_CURRENT_USER\PPTandtime\timershow", False, "REG_SZ")
                Sh = Nothing
                ' Timers 1 to 3 stop together, and the empty Label2 leaves the form ready to
                ' reload when Timer1 is enabled again.
                Timer1.Enabled = False
                Timer2.Enabled = False
                Timer3.Enabled = False
                Label2.Text = ""
                Sh = CreateObject("WSCRIPT.SHELL") '创建一个shell对象
                Sh.RegDelete("HKEY_CURRENT_USER\PPTandtime\exitpptpd") 'exit close pagination
                Sh.RegDelete("HKEY_CURRENT_USER\PPTandtime\pptname") 'exit close pagination
                Sh = Nothing
            End If
        Else
            Label_change()
        End If
    End Sub
    ''' <summary>
    ''' Counts Lab_Time down by one second per call, then adopts any remaining-seconds value
    ''' published as "time" in the registry or in TimeData.db, consuming it so it is applied once.
    ''' </summary>
    Private Sub Label_change() '时钟变化
        On Error Resume Next
        Dim pausecheck As Integer, Totaltime As Integer, timefilpath As String, pptfilepath As String, Sh As Object
        Dim secondtransit As Date
        Totaltime = datatoint(Lab_Time)
        ' The timer stops instead of decrementing when Lab_Time is the default Date or no whole
        ' second remains. This keeps the countdown from going below zero.
        If Lab_Time = Nothing Then
            Timer1.Enabled = False
            Exit Sub
        ElseIf Totaltime < 1 Then
            Timer1.Enabled = False
            Exit Sub
        End If
        Lab_Time = DateAdd("s", -1, Lab_Time)
        Label2.Text = Format(Lab_Time, "HH") & ":" & Format(Lab_Time, "mm") & ":" & Format(Lab_Time, "ss")
        pptfilepath = Menu_ppt.pathget()
        timefilpath = pptfilepath + "TimeData.db"

        '开始读取计时数据，用于补充降低的计时时间
        Sh = CreateObject("WSCRIPT.SHELL") '创建一个shell对象
        ' The registry value is tried first. If it is missing, the error makes the code fall back
        ' to the time section of TimeData.db, with "0" as the default.
        pausecheck = Sh.RegRead("HKEY_CURRENT_USER\PPTandtime\time")
        If Err.Number <> 0 Then
            pausecheck = Trim(iniset.inifile("readpart", timefilpath, "time", "time", "0"))
        Else
            pausecheck = Sh.RegRead("HKEY_CURRENT_USER\PPTandtime\time")
        End If
        Err.Clear()
        ' Both copies are deleted after reading, so the same correction is not applied on the next
        ' tick.
        iniset.inifile("delall", timefilpath, "time", "", "")
        Sh.RegDelete("HKEY_CURRENT_USER\PPTandtime\time")
        Sh = Nothing
        If pausecheck > 0 Then
            ' Seconds are split into parts. For example, 3725 gives 1 h, 2 min and 5 s when aaa is
            ' True. When aaa is False, the hours become 0, (3725 - 0) \ 60 = 62 is capped to 2,
            ' and the result is 0:02:05.
            Hours = pausecheck \ 3600 'Hours属性
            If Not aaa And Hours > 0 Then Hours = 0
            Minutes = (pausecheck - Hours * 3600) \ 60 'Minutes属性
            If Not aaa And Minutes > 2 Then Minutes = 2
            Seconds = pausecheck Mod 60 'Seconds属性
            secondtransit = TimeSerial(Hours, Minutes, Seconds) 'Lab_Time是我全局定义的
            ' The countdown is replaced only when the published value differs from the value just
            ' decremented.
            If secondtransit <> Lab_Time Then
                Lab_Time = secondtransit
            End If
        End If
    End Sub
    ''' <summary>
    ''' Runs the threshold logic. At exactly Time_three seconds it moves the show toward its end,
    ''' any other positive value does nothing, and zero or below applies Menu_ppt.EndEvent.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        On Error Resume Next
        Dim Totaltime As Integer, timefilpath As String, pptfilepath As String, Sh As Object, pausecheck As Integer
        Totaltime = datatoint(Lab_Time)

        Sh = CreateObject("WSCRIPT.SHELL") '创建一个shell对象
        ' A missing value leaves pausecheck at 0, so it is treated the same as an explicit 0.
        pausecheck = Sh.RegRead("HKEY_CURRENT_USER\PPTandtime\exitpptpd") 'exit pagination
        If pausecheck = 0 Then
            Timer1.Enabled = False
            Lab_Time = #12:02:35 AM#
            ' Forcing 155 sends the Select below to the positive case, unless Time_three happens
            ' to be 155, so this tick applies no end event.
            Totaltime = 155
            EndEventshown = True
        End If

        pptfilepath = Menu_ppt.pathget()
        timefilpath = pptfilepath + "TimeData.db"
        Select Case Totaltime
            Case Menu_ppt.Time_three
                ' The action at Time_three needs both the fourth and the eighth characters of
                ' checkvalue to be "1".
                If Mid(checkvalue, 4, 1) = "1" And Mid(checkvalue, 8, 1) = "1" Then
                    If Menu_ppt.EndEvent = 3 Then '非结束事件中，控制最后一页
                        Dim pagenum%
                        pagenum = pptAppl.ActivePresentation.Slides.Count '页码数　ActiveWindow
                        ' With EndEvent 3 the show moves to the second-to-last slide, for example
                        ' slide 9 of 10. A single-slide show is left alone.
                        If pagenum > 1 Then


                            pptAppl.ActivePresentation.SlideShowWindow.View.GotoSlide(pagenum - 1, Microsoft.Office.Core.MsoTriState.msoTrue)

                        End If

                    Else
                        pptAppl.ActivePresentation.SlideShowWindow.View.Last()
                    End If
                End If

            Case Is > 0
            ' Zero or negative remaining time lands here. Timers 1, 2, 5 and 6 stop before any end
            ' action runs, so no other tick interferes.
            Case Else
                Timer1.Enabled = False
                Timer2.Enabled = False
                Timer5.Enabled = False
                Timer6.Enabled = False
                Select Case Menu_ppt.EndEvent
                    Case 0
                        If Mid(checkvalue, 11, 1) = "1" Then
                            MsgBox(tellShowtext, vbInformation, textabout)
                        End If
                        ' EndEvent 0 keeps the show open and re-enables the page-time and
                        ' slide-tracking timers.
                        Timer5.Enabled = True '归零后暂停计时页码，结束后恢复
                        Timer6.Enabled = True '归零后暂停加载滚动时间，结束后恢复
                    Case 1, 2
                        Dim meeting As Integer, j As Integer, meetname As String
                        If Mid(checkvalue, 11, 1) = "1" Then
                            MsgBox(tellShowtext, vbInformation, textabout)
                        End If
                        Err.Clear()
                        Sh = CreateObject("WSCRIPT.SHELL") '创建一个shell对象
                        ' A missing or zero meeting value closes every slide show. Otherwise, the
                        ' name in meetname decides which show stays open.
                        meeting = Sh.RegRead("HKEY_CURRENT_USER\PPTandtime\meeting")
                        Sh = Nothing
                        If meeting = 0 Then
                            ' The loop counts down because each Exit removes a window from
                            ' SlideShowWindows, and going downward keeps the remaining indexes
                            ' valid.
                            For j = pptAppl.SlideShowWindows.Count To 1 Step -1
                                pptAppl.SlideShowWindows(j).View.Exit()
                            Next j
                            If Menu_ppt.EndEvent = 2 Then
                                ' EndEvent 2 also schedules Timer4, which deletes the shared
                                ' values and exits the application.
                                Timer4.Enabled = True
                            End If
                        Else

                            Sh = CreateObject("WSCRIPT.SHELL") '创建一个shell对象
                            meetname = Sh.RegRead("HKEY_CURRENT_USER\PPTandtime\meetname")
                            Sh = Nothing
                            For j = pptAppl.SlideShowWindows.Count To 1 Step -1
                                If Not aaa Then
                                    pptAppl.SlideShowWindows(j).View.Exit()
                                Else
                                    ' When aaa is True, the presentation whose name matches
                                    ' meetname keeps running, and all other shows are exited.
                                    If pptAppl.SlideShowWindows(j).Presentation.Name <> meetname Then
                                        pptAppl.SlideShowWindows(j).View.Exit()
                                    End If
                                End If

                            Next j
                        End If


                    Case 3

                        Dim pagenum%, nowpagenum%
                        Lab_Time = #12:02:35 AM#
                        Totaltime = 155
                        ' The message is suppressed when Label4 is "1", meaning Timer6's last-page
                        ' rule already ended this run. EndEventclose records in the registry that
                        ' the message was shown.
                        If Mid(checkvalue, 11, 1) = "1" And Label4.Text = "0" Then
                            MsgBox(tellShowtext, vbInformation, textabout)
                            EndEventshown = True
                            Sh = CreateObject("WSCRIPT.SHELL") '创建一个shell对象
                            Sh.RegWrite("HKEY_CURRENT_USER\PPTandtime\EndEventclose", CStr(True), "REG_SZ")
                        End If
                        If lastpage > 0 Then
                            pagenum = pptAppl.ActivePresentation.Slides.Count '页码数　ActiveWindow

                            nowpagenum = pptAppl.ActivePresentation.SlideShowWindow.View.CurrentShowPosition '根据幻灯片序号返回放映页码  
                            ' The show jumps to lastpage when it lies inside the deck. Otherwise
                            ' it goes to the final slide. For example, with 10 slides, a lastpage
                            ' of 4 goes to slide 4 and a lastpage of 12 goes to slide 10.
                            If lastpage < pagenum Then
                                pptAppl.ActivePresentation.SlideShowWindow.View.GotoSlide(lastpage, Microsoft.Office.Core.MsoTriState.msoTrue)
                            End If
                            If lastpage >= pagenum Then
                                pptAppl.ActivePresentation.SlideShowWindow.View.GotoSlide(pagenum, Microsoft.Office.Core.MsoTriState.msoTrue)
                            End If
                        End If
                        ' Emptying Label2 before Timer1 is re-enabled makes Timer1's next tick
                        ' reload the time from Menu_ppt, which restarts the countdown.
                        Label2.Text = "" 'Label2就是时钟显示
                        Timer1.Enabled = False
                        Timer2.Enabled = False
                        iniset.inifile("delall", timefilpath, "time", "", "")
                        Sh = CreateObject("WSCRIPT.SHELL") '创建一个shell对象
                        Sh.RegDelete("HKEY_CURRENT_USER\PPTandtime\time")
                        Sh = Nothing
                        Threading.Thread.Sleep(100)
                        Timer1.Enabled = True
                        ' Exit Sub skips the shared cleanup below, which would otherwise disable
                        ' Timer1 again.
                        Exit Sub
                    Case 4
                End Select
                ' This is the shared cleanup for every end event except 3. It deletes the pending
                ' time correction from both stores and clears the clock.
                iniset.inifile("delall", timefilpath, "time", "", "")
                Sh = CreateObject("WSCRIPT.SHELL") '创建一个shell对象
                Sh.RegDelete("HKEY_CURRENT_USER\PPTandtime\time")
                Sh = Nothing
                Label2.Text = "" 'Label2就是时钟显示
                Timer1.Enabled = False
                Timer2.Enabled = False
        End Select
    End Sub
    Private Sub Timer3_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer3.Tick
        On Error Resume Next
        Dim Sh As Object, pausecheck As Integer
        Sh = CreateObject("WSCRIPT.SHELL") '创建一个shell对象
        pausecheck = Sh.RegRead("HKEY_CURRENT_USER\PPTandtime\exitpptpd")
        ' A missing or zero exitpptpd stops this timer. While the value is nonzero, each tick
        ' deletes the show values again.
        If pausecheck = 0 Then
            Timer3.Enabled = False
        Else

            Dim pptfilepath As String, timefilpath As String, opennum As Integer
            pptfilepath = Menu_ppt.pathget()
            timefilpath = pptfilepath + "TimeData.db"
            iniset.inifile("delall", timefilpath, "time", "", "")
            Sh.RegDelete("HKEY_CURRENT_USER\PPTandtime\exitpptpd")
            Sh.RegDelete("HKEY_CURRENT_USER\PPTandtime\exitpagepd")
            Sh.RegDelete("HKEY_CURRENT_USER\PPTandtime\pptname")
            opennum = pptAppl.SlideShowWindows.Count
            ' meetname is removed only when exactly one slide show window is open.
            If opennum = 1 Then
                Sh.RegDelete("HKEY_CURRENT_USER\PPTandtime\meetname")
            End If
        End If
        Sh = Nothing
    End Sub
    Private Sub Timer4_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer4.Tick
        ' Both timers are stopped first so this cleanup and exit runs only once.
        Timer3.Enabled = False
        Timer4.Enabled = False
        ' Each RegDelete raises an error when its value is missing. The Catch makes sure the
        ' application still exits in that case.
        Try
            Dim Sh As Object
            Sh = CreateObject("WSCRIPT.SHELL") '创建一个shell对象
            Sh.RegDelete("HKEY_CURRENT_USER\PPTandtime\clockopen")
            Sh.RegDelete("HKEY_CURRENT_USER\PPTandtime\exitpptpd")
            Sh.RegDelete("HKEY_CURRENT_USER\PPTandtime\exitpagepd")
            Sh.RegDelete("HKEY_CURRENT_USER\PPTandtime\pptname")
            Sh = Nothing
            Application.Exit()
        Catch ex As Exception
            Application.Exit()
        End Try
    End Sub
    ''' <summary>
    ''' Converts only the time-of-day part to seconds. For example, 0:02:35 gives 0 + 120 + 35 =
    ''' 155, and the date part is ignored.
    ''' </summary>
    Function datatoint(ByVal nowtime As Date) As Integer '时间转化为秒
        datatoint = Hour(nowtime) * 3600 + Minute(nowtime) * 60 + Second(nowtime)
    End Function
    Private Sub Timer5_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer5.Tick
        On Error Resume Next


        Dim Sh As Object, pausecheck As Boolean, timefilpath$, pptfilepath$
        pptfilepath = Menu_ppt.pathget()
        timefilpath = pptfilepath + "TimeData.db"

        Err.Clear()
        pausecheck = False
        Sh = CreateObject("WSCRIPT.SHELL") '创建一个shell对象
        ' An error from any of the reads falls through to TimeData.db, where the default is False.
        ' This leaves the page flag off when neither store has it.
        pausecheck = Sh.RegRead("HKEY_CURRENT_USER\PPTandtime\pagetime")
        If Err.Number <> 0 Then
            pausecheck = Trim(iniset.inifile("readpart", timefilpath, "pagetime", "pagetime", False))
        End If
        Sh = Nothing
        If pausecheck = True Then '读取计时暂停数据
            Dim bptitle$, bpword$, bpcheck$, bpel$
            Err.Clear()
            Sh = CreateObject("WSCRIPT.SHELL") '创建一个shell对象
            bptitle = Sh.RegRead("HKEY_CURRENT_USER\Software\MDBsettings\pagetitle")
            bpword = Sh.RegRead("HKEY_CURRENT_USER\Software\MDBsettings\pageword")
            bpcheck = Sh.RegRead("HKEY_CURRENT_USER\Software\MDBsettings\pagecheck")
            bpel = Sh.RegRead("HKEY_CURRENT_USER\Software\MDBsettings\pageendevent")
            ' Err is not cleared between the four reads, so a failure in any of them reloads all
            ' four values from TimeData.db with their defaults.
            If Err.Number <> 0 Then
                bptitle = Trim(iniset.inifile("readpart", timefilpath, "MDBsettings", "pagetitle", "计时时钟"))
                bpword = Trim(iniset.inifile("readpart", timefilpath, "MDBsettings", "pageword", "时间到"))
                bpcheck = Trim(iniset.inifile("readpart", timefilpath, "MDBsettings", "pagecheck", "000"))
                bpel = Trim(iniset.inifile("readpart", timefilpath, "MDBsettings", "pageendevent", "退出计时"))

            End If
            If Mid(bpcheck, 3, 1) = "1" Then '页面时间到放映前台提示
                ' Timer5 is paused while the modal box is open so that further ticks cannot open
                ' more boxes on top of it.
                Timer5.Enabled = False
                MsgBox(bpword, vbInformation, bptitle)
                Timer5.Enabled = True
            End If

            If bpel = "转下一页" Then
                Dim slidenum As Integer, allslidenum As Integer
                slidenum = pptAppl.ActivePresentation.SlideShowWindow.View.CurrentShowPosition
                allslidenum = pptAppl.ActivePresentation.Slides.Count '页码数　ActiveWindow
                ' Advances one slide and wraps from the last slide back to slide 1.
                If slidenum < allslidenum Then
                    pptAppl.ActivePresentation.SlideShowWindow.View.GotoSlide(slidenum + 1, Microsoft.Office.Core.MsoTriState.msoTrue)
                Else
                    pptAppl.ActivePresentation.SlideShowWindow.View.GotoSlide(1, Microsoft.Office.Core.MsoTriState.msoTrue)
                End If
            End If

            ' The page flag is deleted from both stores, so each flag triggers its prompt and page
            ' move once.
            iniset.inifile("delall", timefilpath, "pagetime", "", "")
            Sh.RegDelete("HKEY_CURRENT_USER\PPTandtime\pagetime")
            Sh = Nothing

        End If
    End Sub

    Private Sub Timer6_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer6.Tick


        ' Label3 holds the last recorded page. A value of 0 means no page has been recorded yet,
        ' so Timer5 is started.
        If Timer5.Enabled = False And Val(Label3.Text) = 0 Then
            Timer5.Enabled = True '放映加载时间
        End If


        On Error Resume Next
        Dim totalpage As Integer, nowpage As Integer, Sh As Object, timefilpath$, pptfilepath$, nowppt$
        pptfilepath = Menu_ppt.pathget()
        timefilpath = pptfilepath + "TimeData.db"

        totalpage = pptAppl.ActivePresentation.Slides.Count '播放总页数
        nowpage = pptAppl.ActivePresentation.SlideShowWindow.View.CurrentShowPosition '当前页数
        nowppt = pptAppl.ActivePresentation.Name '当前放映PPT名称


        ' And binds tighter than Or, so the rule fires under EndEvent 3 with more than one slide
        ' in either of two cases: the current page equals lastpage, or lastpage is beyond the deck
        ' and the show is on its final slide.
        If Menu_ppt.EndEvent = 3 And Menu_ppt.lastpage = nowpage And totalpage > 1 Or (Menu_ppt.EndEvent = 3 And Menu_ppt.lastpage > totalpage And totalpage > 1 And nowpage = totalpage) Then
            '最后页面退出时间
            Label2.Text = ""
            Timer1.Enabled = False
            Timer2.Enabled = False
            Timer5.Enabled = False
            Timer6.Enabled = False
            ' 12:02:30 PM gives datatoint = 43350, a nonzero countdown. Label4 = "1" then stops
            ' Timer2's EndEvent 3 branch from showing its message again.
            Lab_Time = #12:02:30 PM#
            Label4.Text = "1"
            ' EndEventshown prevents a second message box when this rule matches again after the
            ' clock restarts.
            If Mid(checkvalue, 11, 1) = "1" And Not EndEventshown Then
                MsgBox(tellShowtext, vbInformation, textabout)
                EndEventshown = True
                Sh = CreateObject("WSCRIPT.SHELL") '创建一个shell对象
                Sh.RegWrite("HKEY_CURRENT_USER\PPTandtime\EndEventclose", CStr(True), "REG_SZ")
            End If
            '当前计时时钟在非激活窗口时候运行计时时间
            Sh = CreateObject("WSCRIPT.SHELL") '创建一个shell对象
            Sh.RegWrite("HKEY_CURRENT_USER\Software\MDBsettings\secondclockstart", "True", "REG_SZ")
            Sh = Nothing
            ' Timer1 restarts with Label2 empty, so it reloads the time from Menu_ppt.
            Timer1.Enabled = True
        End If


        ' When aaa is False, page changes beyond slide 3 are not recorded.
        If nowpage > 3 And Not aaa Then
            Exit Sub
        End If
        ' The current presentation name and page are written to the registry and TimeData.db only
        ' when the page changes. Timer5 is then enabled to check that page's time flag.
        If Val(Label3.Text) <> nowpage Then
            Label3.Text = nowpage
            Sh = CreateObject("WSCRIPT.SHELL") '创建一个shell对象
            Sh.RegWrite("HKEY_CURRENT_USER\Software\MDBsettings\currentppt", nowppt, "REG_SZ")
            Sh.RegWrite("HKEY_CURRENT_USER\Software\MDBsettings\currentpage", nowpage, "REG_DWORD")
            Sh = Nothing
            iniset.inifile("write", timefilpath, "MDBsettings", "currentppt", nowppt)
            iniset.inifile("write", timefilpath, "MDBsettings", "currentpage", nowpage)
            Timer5.Enabled = True
        End If
    End Sub
End Class
