' Stand-in for PowerPoint: the program that loads the add-in, then takes typed commands, one a line, from standard
' input, while its message loop runs the add-in's timers. It prints what the add-in does to the shows and each
' message box it shows. "quit", the end of input or the add-in's own exit closes PowerPoint.
Imports System.Threading

Module Program
    <STAThread>
    Sub Main(ByVal args() As String)
        Dim host As New Host(If(args.Length > 0, args(0), "16.0"))
        AddHandler host.Application.Acted, AddressOf Console.WriteLine
        AddHandler host.MessageShown, Sub(text) Console.WriteLine("message " & text.Replace(vbCr, " "))
        Dim ui As New WindowsFormsSynchronizationContext()
        ' The add-in is loaded in the message loop, with commands read, so that a box it shows at Startup can be closed.
        ui.Post(Sub() host.Load(), Nothing)
        Dim reader As New Thread(
            Sub()
                Dim line = Console.ReadLine()
                Do While line IsNot Nothing AndAlso line.Trim() <> "quit"
                    Dim command = line.Trim()
                    If command.StartsWith("wait ") Then
                        Thread.Sleep(CInt(CDbl(command.Substring(5)) * 1000))
                    ElseIf command <> "" Then
                        ui.Post(Sub()
                                    Try
                                        host.Run(command)
                                    Catch ex As Exception
                                        Console.WriteLine("error " & ex.Message)
                                    End Try
                                End Sub, Nothing)
                    End If
                    line = Console.ReadLine()
                Loop
                ' A message box's own loop takes the quit that Exit posts while the box is open or closing, so
                ' it is posted again until PowerPoint's loop has taken it too.
                Dim quit As SendOrPostCallback = Nothing
                quit = Sub()
                           Application.Exit()
                           ui.Post(quit, Nothing)
                       End Sub
                ui.Post(quit, Nothing)
            End Sub) With {.IsBackground = True}
        reader.Start()
        Application.Run()
        host.Close()
    End Sub
End Module
