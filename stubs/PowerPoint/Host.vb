' Stand-in for PowerPoint: the host's part in loading and running the add-in, and no more. It makes the Application
' with its command bars, creates ThisAddIn as VSTO does, runs it to Startup and loads its ribbons (Load), and carries out
' what a user of PowerPoint does. It also watches for the add-in's message boxes, so that a user can close them.
Imports System.Reflection
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Tools.Ribbon
Imports PPT计时时钟

Public Class Host
    Implements IServiceProvider

    Public ReadOnly Application As PowerPoint.Application
    Public ReadOnly AddIn As ThisAddIn
    Public Ribbons As RibbonBase()
    ''' <summary>Each message box the add-in has shown, as "caption: text".</summary>
    Public ReadOnly Messages As New List(Of String)
    ''' <summary>When set, each message box is closed as soon as it has been seen, as a user closes it.</summary>
    Public ReadOnly ClosesMessages As Boolean
    Public Event MessageShown(ByVal text As String)

    Private WithEvents watcher As New Timer With {.Interval = 100, .Enabled = True}
    Private ReadOnly boxesSeen As New List(Of Form)

    Public Sub New(ByVal version As String, Optional ByVal closesMessages As Boolean = False)
        Me.ClosesMessages = closesMessages
        Application = New PowerPoint.Application(version, "Standard", "Slide Show", "Formatting")
        AddIn = New ThisAddIn(New Microsoft.Office.Tools.Factory, Me)
    End Sub

    ''' <summary>PowerPoint loads the add-in: runs it to Startup, then loads its ribbons.</summary>
    Public Sub Load()
        AddIn.RunStartup()
        Ribbons = AddIn.CreateRibbonObjects()
        For Each ribbon In Ribbons
            ribbon.RaiseLoad()
        Next
    End Sub

    Public Function GetService(ByVal serviceType As Type) As Object Implements IServiceProvider.GetService
        Return If(serviceType Is GetType(PowerPoint.Application), Application, Nothing)
    End Function

    ''' <summary>Carries out one typed command; "wait" and "quit" belong to whoever runs the host.</summary>
    Public Sub Run(ByVal command As String)
        Dim words = command.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
        Select Case words(0)
            Case "show"
                Application.StartShow(words(1), CInt(words(2)))
            Case "goto"
                Application.ActivePresentation.SlideShowWindow.View.CurrentShowPosition = CInt(words(1))
            Case "end"
                Application.ActivePresentation.SlideShowWindow.View.Exit()
            Case "click"
                Ribbons.SelectMany(Function(r) r.Tabs).SelectMany(Function(t) t.Groups).SelectMany(Function(g) g.Items).First(Function(c) c.Name = words(1)).PerformClick()
            Case "menu"
                CType(Application.CommandBars(2).Controls("显示计时时钟"), CommandBarButton).Execute()
            Case "key"
                PressHotKey()
            Case "ok"
                CloseMessages()
            Case Else
                Throw New ArgumentException("unknown command: " & command)
        End Select
    End Sub

    ''' <summary>Delivers WM_HOTKEY for the registered F2 (id 0) to the add-in's form, as Windows does.</summary>
    Public Sub PressHotKey()
        Const WM_HOTKEY = &H312
        Dim form = System.Windows.Forms.Application.OpenForms.OfType(Of Frm_tixing)().First()
        Dim message = Windows.Forms.Message.Create(form.Handle, WM_HOTKEY, IntPtr.Zero, New IntPtr(Keys.F2 << 16))
        GetType(Control).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {message})
    End Sub

    ''' <summary>Lets the message loop run for that long, as time passing in PowerPoint.</summary>
    Public Sub Wait(ByVal seconds As Double)
        Dim until = Date.Now.AddSeconds(seconds)
        Do While Date.Now < until
            System.Windows.Forms.Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    ''' <summary>PowerPoint closes.</summary>
    Public Sub Close()
        watcher.Enabled = False
        AddIn.RunShutdown()
    End Sub

    Public Sub CloseMessages()
        watcher_Tick(Nothing, EventArgs.Empty) ' a box that the watcher has not seen yet is reported before it closes
        For Each box In OpenMessageBoxes()
            box.Close()
        Next
    End Sub

    Private Function OpenMessageBoxes() As List(Of Form)
        Return System.Windows.Forms.Application.OpenForms.OfType(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
    End Function

    Private Sub watcher_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles watcher.Tick
        For Each box In OpenMessageBoxes()
            If Not boxesSeen.Contains(box) Then
                boxesSeen.Add(box)
                Dim text = box.Text & ": " & CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
                Messages.Add(text)
                RaiseEvent MessageShown(text)
            End If
            If ClosesMessages Then box.Close()
        Next
    End Sub
End Class
