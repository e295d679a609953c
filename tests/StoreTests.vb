Imports PPT计时时钟

''' <summary>TimeData.db through iniset, the settings that getfiletime loads, and IsFileRun.</summary>
Public Class StoreTests

    <Fact>
    Public Sub InifileReadsWritesAndDeletesKeysAndSections()
        Using install As New Install
            Dim file = install.Folder & "new.db"
            ' inifile takes an action, a file, a section and a key; the last argument is the value
            ' to write, or the default a read returns when nothing is found.
            inifile("write", file, "flieall", "file", "a.pptx,b.pptx")
            inifile("write", file, "flieall", "count", "2")
            Assert.Equal("a.pptx,b.pptx", inifile("readpart", file, "flieall", "file", "none"))
            Assert.Equal("none", inifile("readpart", file, "flieall", "other", "none"))
            ' readall joins the section's entries as key=value with commas, in the order written.
            ' delpart then removes one key and delall the whole section, after which readall gives
            ' the default.
            Assert.Equal("file=a.pptx,b.pptx,count=2", inifile("readall", file, "flieall", "", "empty"))
            inifile("delpart", file, "flieall", "file", "")
            Assert.Equal("count=2", inifile("readall", file, "flieall", "", "empty"))
            inifile("delall", file, "flieall", "", "")
            Assert.Equal("empty", inifile("readall", file, "flieall", "", "empty"))
        End Using
    End Sub

    <Fact>
    Public Sub GetfiletimeReadsTheRegistryElseTimeDataWithTheCodesDefaults()
        Using install As New Install
            ' With register present, getfiletime takes all seven checked values from these
            ' Settings entries.
            For Each value In {"Time_all|00:01:30", "Time_three|7", "checkvalue|100000000000", "EndEvent|3", "textabout|t", "tellShowtext|s", "lastpage|2", "register|False"}
                install.Registry.RegWrite(Install.Settings & value.Split("|"c)(0), value.Split("|"c)(1))
            Next
            getfiletime()
            Assert.Equal({"00:01:30", "7", "100000000000", "3", "t", "s", "2"}, {Time_all.ToString("HH:mm:ss"), CStr(Time_three), checkvalue, CStr(EndEvent), textabout, tellShowtext, CStr(lastpage)})

            ' With register removed, the values come from TimeData.db, whose EndEvent is now 2,
            ' and from the code's defaults. The deleted textabout falls back to 计时时钟, and aaa ends
            ' up False.
            install.Registry.RegDelete(Install.Settings & "register")
            inifile("delpart", install.Folder & "TimeData.db", "MDBsettings", "textabout", "")
            install.SetIni("MDBsettings", "EndEvent", "2")
            getfiletime()
            Assert.Equal({"00:02:35", "5", "111100000010", "2", "计时时钟", "时间到!", "0"}, {Time_all.ToString("HH:mm:ss"), CStr(Time_three), checkvalue, CStr(EndEvent), textabout, tellShowtext, CStr(lastpage)})
            Assert.False(aaa)
        End Using
    End Sub

    <Fact>
    Public Sub IsFileRunIsTrueForAMissingFileOrARunningProgramOnly()
        Using install As New Install
            ' IsFileRun is True for a path that does not exist, False for pptclock.exe before
            ' RunClock, and True once RunClock has it running.
            Assert.True(IsFileRun(install.Folder & "missing.exe"))
            Assert.False(IsFileRun(install.Folder & "pptclock.exe"))
            install.RunClock()
            Assert.True(IsFileRun(install.Folder & "pptclock.exe"))
        End Using
    End Sub
End Class
