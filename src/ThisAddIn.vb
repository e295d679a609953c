' Connects a PowerPoint host to a floating timer form (Frm_tixing) through application events and
' shared registry values under HKEY_CURRENT_USER\PPTandtime. The base class runs the generated
' Initialize, data-binding and FinishInitialization steps, and the last of these raises Startup.
' Startup adds right-click menu items and shows the form, and Shutdown removes them and clears
' session values. SlideShowBegin and SlideShowEnd read the handmode and meeting flags and count
' slideshow windows to decide whether to start the external pptclock.exe, write session keys and
' switch the form's timers. Every handler runs under On Error Resume Next, so any failing call is
' skipped.
Option Explicit On
Imports System.Windows.Forms
Imports Microsoft.Office.Interop
<Microsoft.VisualStudio.Tools.Applications.Runtime.StartupObjectAttribute(0), _
 Global.System.Security.Permissions.PermissionSetAttribute(Global.System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
Public NotInheritable Class ThisAddIn
    Inherits Microsoft.Office.Tools.AddInBase

    ''' <summary>
    ''' Created in InitializeControls; BeginInitialization, EndInitialization and OnShutdown all use
    ''' it, so it must exist before any of them runs.
    ''' </summary>
    Friend WithEvents CustomTaskPanes As Microsoft.Office.Tools.CustomTaskPaneCollection
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0")> _
    Friend WithEvents Application As PowerPoint.Application
    ''' <summary>
    ''' A single form instance is created with the add-in object; Startup shows it, the slideshow
    ''' handlers drive its timers and labels, and Shutdown closes it.
    ''' </summary>
    Dim myform1 As New Frm_tixing

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Sub New(ByVal factory As Global.Microsoft.Office.Tools.Factory, ByVal serviceProvider As Global.System.IServiceProvider)
        MyBase.New(factory, serviceProvider, "AddIn", "ThisAddIn")
        ' Globals.Factory is stored here because InitializeControls uses it later to build the
        ' task pane collection.
        Globals.Factory = factory
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Protected Overrides Sub Initialize()
        MyBase.Initialize()
        ' The host application object is fetched first, so later steps and the event handlers all
        ' see the same instance.
        Me.Application = Me.GetHostItem(Of PowerPoint.Application)(GetType(PowerPoint.Application), "Application")
        Globals.ThisAddIn = Me
        Global.System.Windows.Forms.Application.EnableVisualStyles()
        ' Cached data is filled before controls and components are created; InitializeData and
        ' InitializeComponents are empty here.
        Me.InitializeCachedData()
        Me.InitializeControls()
        Me.InitializeComponents()
        Me.InitializeData()
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Protected Overrides Sub FinishInitialization()
        ' OnStartup raises the Startup event, which runs ThisAddIn_Startup.
        Me.OnStartup()
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Protected Overrides Sub InitializeDataBindings()
        ' BeginInit and EndInit wrap the (empty) BindToData step and must stay paired;
        ' BeginInitialization reads CustomTaskPanes, so InitializeControls must already have run.
        Me.BeginInitialization()
        Me.BindToData()
        Me.EndInitialization()
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Sub InitializeCachedData()
        ' With no DataHost there is nothing to restore, and cached data is filled only once the
        ' host reports its cache as initialized.
        If (Me.DataHost Is Nothing) Then
        Else
            If Me.DataHost.IsCacheInitialized Then
                Me.DataHost.FillCachedData(Me)
            End If
        End If
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Sub InitializeData()
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Sub BindToData()
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Sub StartCaching(ByVal MemberName As String)
        ' Unlike InitializeCachedData, this wrapper and the other cache helpers do not check
        ' DataHost for Nothing.
        Me.DataHost.StartCaching(Me, MemberName)
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Sub StopCaching(ByVal MemberName As String)
        Me.DataHost.StopCaching(Me, MemberName)
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Function IsCached(ByVal MemberName As String) As Boolean
        Return Me.DataHost.IsCached(Me, MemberName)
    End Function

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Sub BeginInitialization()
        Me.BeginInit()
        Me.CustomTaskPanes.BeginInit()
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Sub EndInitialization()
        Me.CustomTaskPanes.EndInit()
        Me.EndInit()
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Sub InitializeControls()
        Me.CustomTaskPanes = Globals.Factory.CreateCustomTaskPaneCollection(Nothing, Nothing, "CustomTaskPanes", "CustomTaskPanes", Me)
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Sub InitializeComponents()
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Function NeedsFill(ByVal MemberName As String) As Boolean
        Return Me.DataHost.NeedsFill(Me, MemberName)
    End Function

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Protected Overrides Sub OnShutdown()
        ' The task panes are disposed before the base shutdown runs, while the add-in is still
        ' alive.
        CType(Me.CustomTaskPanes, Global.System.IDisposable).Dispose()
        MyBase.OnShutdown()
    End Sub

    Private Sub ThisAddIn_Startup() Handles Me.Startup
        On Error Resume Next
        ' pptAppl is a shared variable that the slideshow handlers use later, so it is set here
        ' before any slideshow can begin.
        pptAppl = Application
        Select Case pptAppl.Version
            Case "16.0", "15.0", "14.0", "13.0", "12.0"
                ' Both groups of version strings call the same routine; the split only lists which
                ' versions count as supported.
                Call addright_menu()
            Case "11.0", "10.0"
                Call addright_menu()
            Case Else
                ' For any other version the message is shown and the sub exits, so the timer form
                ' is never displayed.
                MsgBox("不支持该版本，请与作者联系", , "PPT计时时钟")
                Exit Sub
        End Select
        myform1.Show() '界面
    End Sub
    Private Sub ThisAddIn_Shutdown() Handles Me.Shutdown
        On Error Resume Next
        pptAppl = Application
        ' Any version outside the listed strings exits here, leaving the form and the registry
        ' values as they are.
        Select Case pptAppl.Version
            Case "16.0", "15.0", "14.0", "13.0", "12.0"
                Call delright_menu()
            Case "11.0", "10.0"
                Call delright_menu()
            Case Else
                Exit Sub
        End Select
        myform1.Close() '界面
        Dim mdbRun As Integer
        Dim mdb As Object
        mdb = CreateObject("WSCRIPT.SHELL")
        ' If handmode is 1 the session values are kept; if the read fails, Resume Next leaves
        ' mdbRun at 0 and they are deleted.
        mdbRun = mdb.RegRead("HKEY_CURRENT_USER\PPTandtime\handmode")
        mdb = Nothing
        If mdbRun = 1 Then Exit Sub
        mdb = CreateObject("WSCRIPT.SHELL")
        ' These keys hold per-session state that SlideShowBegin writes, so they are removed when
        ' PowerPoint closes.
        mdb.RegDelete("HKEY_CURRENT_USER\PPTandtime\clockopen")
        mdb.RegDelete("HKEY_CURRENT_USER\PPTandtime\exitpptpd")
        mdb.RegDelete("HKEY_CURRENT_USER\PPTandtime\exitpagepd")
        mdb.RegDelete("HKEY_CURRENT_USER\PPTandtime\pptname")
        mdb.RegDelete("HKEY_CURRENT_USER\PPTandtime\timershow")
        mdb.RegDelete("HKEY_CURRENT_USER\PPTandtime\timerpause")
        mdb.RegDelete("HKEY_CURRENT_USER\PPTandtime\time")
        mdb = Nothing
        pptAppl = Nothing
    End Sub

    Private Sub Application_SlideShowBegin(ByVal Wn As PowerPoint.SlideShowWindow) Handles Application.SlideShowBegin
        On Error Resume Next
        '全屏打开PPT
        Dim mdbRun As Integer
        Dim exePath As String
        Dim shellResult As Integer
        Dim showWindowCount As Integer
        ' The window count is taken first because it decides below whether this slideshow is the
        ' one that drives the timer.
        showWindowCount = pptAppl.SlideShowWindows.Count
        Dim pathStr As String
        ' pathStr is joined directly to file names such as pptclock.exe and TimeData.db.
        pathStr = pathget()
        Dim mdb As Object
        mdb = CreateObject("WSCRIPT.SHELL")
        mdbRun = mdb.RegRead("HKEY_CURRENT_USER\PPTandtime\handmode")
        mdb = Nothing
        If mdbRun = 1 Then Exit Sub

        ' Nothing is launched when pptclock.exe exists and is already running; otherwise it is
        ' started only if its length equals getfilesize("left").
        If Dir$(pathStr + "pptclock.exe") <> "" And IsFileRun(pathStr + "pptclock.exe") = True Then
        Else
            '判断文件是否被占用
            exePath = pathStr + "pptclock.exe"
            Dim fileSize As Integer
            fileSize = FileLen(exePath)
            If fileSize = getfilesize("left") Then
                ' ShellExecute returns 32 or less on failure, so Shell is then tried with a normal
                ' window that does not take focus.
                shellResult = ShellExecute(0, "Open", pathStr + "pptclock.exe", "", "", SW_SHOWNORMAL)
                If shellResult <= 32 Then Shell(pathStr + "pptclock.exe", AppWinStyle.NormalNoFocus)
            End If
            ' After the launch branch the count is forced to 1, so the meeting checks below treat
            ' this show as the first window.
            showWindowCount = 1
        End If


        If dllexist() = False Then Exit Sub
        Dim mtsh As Integer
        mdb = CreateObject("WSCRIPT.SHELL")
        mtsh = mdb.RegRead("HKEY_CURRENT_USER\PPTandtime\meeting")
        checkvalue = mdb.RegRead("HKEY_CURRENT_USER\PPTandtime\checkvalue")
        mdb.RegDelete("HKEY_CURRENT_USER\Software\MDBsettings\currentppt")
        mdb.RegDelete("HKEY_CURRENT_USER\Software\MDBsettings\currentpage")
        ' exitpptpd and exitpagepd are set to 1 here, and the MDBsettings current-ppt and
        ' current-page keys are cleared.
        mdb.RegWrite("HKEY_CURRENT_USER\PPTandtime\exitpptpd", 1, "REG_DWORD")
        mdb.RegWrite("HKEY_CURRENT_USER\PPTandtime\exitpagepd", 1, "REG_DWORD")
        mdb = Nothing
        ' When checkvalue starts with "0" and getTimeData finds nothing for this presentation,
        ' getfiletimenostart runs and the shared aaa flag decides whether only Timer6 is started.
        If Left(checkvalue, 1) = "0" And getTimeData(pptAppl.ActivePresentation.Name) = False Then
            getfiletimenostart()
            If aaa = False Then Exit Sub
            myform1.Label3.Text = 0
            myform1.Timer5.Enabled = False
            myform1.Timer6.Enabled = True
            Exit Sub
        ElseIf mtsh = 0 Then
            If showWindowCount > 1 Then Exit Sub
        Else
            ' In meeting mode the first show (count 1) records meetname and exits at the next
            ' check, and only the second (count 2) goes on to start the timer.
            If showWindowCount = 1 Then
                mdb = CreateObject("WSCRIPT.SHELL")
                mdb.RegWrite("HKEY_CURRENT_USER\PPTandtime\meetname", pptAppl.ActivePresentation.Name, "REG_SZ")
                mdb = Nothing
            End If
            If showWindowCount <> 2 Then Exit Sub
        End If
        mdb = CreateObject("WSCRIPT.SHELL")
        aaa = mdb.RegRead("HKEY_CURRENT_USER\Software\MDBsettings\register")
        mdb = Nothing
        Dim FilePartString As String
        FilePartString = pathStr + "TimeData.db"
        ' If the registry flag reads False, the Serial section of TimeData.db is tried as a second
        ' source before gameProcess is called.
        If aaa = False Then aaa = Trim(inifile("readpart", FilePartString, "Serial", "register", "False")) '从文件中读取
        If aaa = False Then
            gameProcess()
        End If
        mdb = CreateObject("WSCRIPT.SHELL")
        mdb.RegWrite("HKEY_CURRENT_USER\PPTandtime\pptname", pptAppl.ActivePresentation.Name, "REG_SZ")
        mdb = Nothing
        mdb = CreateObject("WSCRIPT.SHELL")
        mdb.RegWrite("HKEY_CURRENT_USER\PPTandtime\exitpptpd", 1, "REG_DWORD")
        mdb = Nothing
        ' timershow is set to False in both TimeData.db and the registry, so readers of either
        ' store see the same value.
        inifile("write", FilePartString, "timer", "timershow", "False")
        mdb = CreateObject("WSCRIPT.SHELL")
        mdb.RegWrite("HKEY_CURRENT_USER\PPTandtime\timershow", False, "REG_SZ")
        mdb = Nothing
        ' Timer1 and Timer6 are enabled and Timer2 through Timer5 are stopped, and Label3 is reset
        ' to 0.
        myform1.Timer1.Enabled = True
        myform1.Timer2.Enabled = False
        myform1.Timer3.Enabled = False
        myform1.Timer4.Enabled = False
        myform1.Timer5.Enabled = False
        myform1.Timer6.Enabled = True
        myform1.Label3.Text = 0
    End Sub
    Private Sub Application_SlideShowEnd(ByVal Pres As PowerPoint.Presentation) Handles Application.SlideShowEnd
        On Error Resume Next
        Dim showWindowCount As Integer
        ' The window count is read as the event fires and is checked against the meeting flag
        ' below.
        showWindowCount = Application.SlideShowWindows.Count
        Dim mdbRun As Integer
        Dim mdb As Object
        mdb = CreateObject("WSCRIPT.SHELL")
        mdbRun = mdb.RegRead("HKEY_CURRENT_USER\PPTandtime\handmode")
        mdb = Nothing
        If mdbRun = 1 Then Exit Sub
        mdb = CreateObject("WSCRIPT.SHELL")
        Dim mtsh1 As Integer
        mtsh1 = mdb.RegRead("HKEY_CURRENT_USER\PPTandtime\meeting")
        mdb = Nothing
        ' With meeting = 0 the timers stop only when the count is 1 or less; in meeting mode they
        ' stop when it is 2 or less.
        If mtsh1 = 0 Then
            If showWindowCount > 1 Then Exit Sub
        Else
            If showWindowCount > 2 Then Exit Sub
        End If
        ' Timer3 is the only timer enabled here; the labels are reset before the session keys are
        ' deleted.
        myform1.Timer1.Enabled = False
        myform1.Timer2.Enabled = False
        myform1.Timer3.Enabled = True
        myform1.Timer5.Enabled = False
        myform1.Timer6.Enabled = False
        myform1.Label2.Text = ""
        myform1.Label3.Text = 0
        mdb = CreateObject("WSCRIPT.SHELL")
        mdb.RegDelete("HKEY_CURRENT_USER\PPTandtime\exitpptpd")
        mdb.RegDelete("HKEY_CURRENT_USER\PPTandtime\exitpagepd")
        mdb.RegDelete("HKEY_CURRENT_USER\PPTandtime\pptname")
        mdb.RegDelete("HKEY_CURRENT_USER\PPTandtime\timershow")
        mdb.RegDelete("HKEY_CURRENT_USER\PPTandtime\timerpause")
        mdb.RegDelete("HKEY_CURRENT_USER\PPTandtime\time")
        ' meetname is removed only when a single window remains, so an open meeting keeps its
        ' recorded name.
        If showWindowCount = 1 Then mdb.RegDelete("HKEY_CURRENT_USER\PPTandtime\meetname")
        mdb = Nothing
        ' Timer4 starts only when EndEvent is 2, checkvalue starts with "1" and meeting mode is
        ' off.
        If EndEvent = 2 And Mid(checkvalue, 1, 1) = "1" And mtsh1 = 0 Then
            myform1.Timer4.Enabled = True '时间重置操作
        End If
    End Sub
End Class
