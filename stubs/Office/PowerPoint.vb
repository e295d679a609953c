' Stand-in for PowerPoint's object model (Microsoft.Office.Interop.PowerPoint), with only the members the add-in calls.
' A show that starts is counted in SlideShowWindows before SlideShowBegin is raised; a show that ends raises
' SlideShowEnd while it is still counted, then leaves the list.
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.PowerPoint

    Public Class Application
        Public Event SlideShowBegin(ByVal Wn As SlideShowWindow)
        Public Event SlideShowEnd(ByVal Pres As Presentation)
        ''' <summary>Raised for each slide a show is moved to and each show that ends, for the host to print.</summary>
        Public Event Acted(ByVal text As String)

        Private ReadOnly presentations As New List(Of Presentation)

        Public Sub New(ByVal version As String, ByVal ParamArray barNames() As String)
            Me.Version = version
            For Each barName In barNames
                CommandBars.List.Add(New CommandBar With {.Name = barName})
            Next
        End Sub

        Public ReadOnly Property Version As String
        Public ReadOnly Property CommandBars As New CommandBars
        Public ReadOnly Property SlideShowWindows As New SlideShowWindows
        Public Property ActivePresentation As Presentation

        ''' <summary>Opens the presentation (or takes it, if open), makes it active and starts its show at slide 1.</summary>
        Public Function StartShow(ByVal name As String, ByVal slides As Integer) As SlideShowWindow
            ActivePresentation = presentations.Find(Function(p) p.Name = name)
            If ActivePresentation Is Nothing Then
                ActivePresentation = New Presentation With {.Name = name}
                ActivePresentation.Slides.Count = slides
                presentations.Add(ActivePresentation)
            End If
            Dim window As New SlideShowWindow(Me, ActivePresentation)
            ActivePresentation.SlideShowWindow = window
            SlideShowWindows.List.Add(window)
            RaiseEvent SlideShowBegin(window)
            Return window
        End Function

        Friend Sub EndShow(ByVal window As SlideShowWindow)
            RaiseEvent SlideShowEnd(window.Presentation)
            SlideShowWindows.List.Remove(window)
            window.Presentation.SlideShowWindow = Nothing
            RaiseEvent Acted("ended " & window.Presentation.Name)
        End Sub

        Friend Sub Report(ByVal text As String)
            RaiseEvent Acted(text)
        End Sub
    End Class

    Public Class Presentation
        Public Property Name As String
        Public ReadOnly Property Slides As New Slides
        Public Property SlideShowWindow As SlideShowWindow
    End Class

    Public Class Slides
        ''' <summary>
        ''' Settable in this stub so StartShow can size a presentation; in PowerPoint Slides.Count
        ''' is read-only.
        ''' </summary>
        Public Property Count As Integer
    End Class

    Public Class SlideShowWindows
        Friend ReadOnly List As New List(Of SlideShowWindow)

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As SlideShowWindow
            Get
                Return List(index - 1)
            End Get
        End Property
    End Class

    Public Class SlideShowWindow
        Friend Sub New(ByVal application As Application, ByVal presentation As Presentation)
            Me.Presentation = presentation
            View = New SlideShowView(application, Me)
        End Sub

        Public ReadOnly Property Presentation As Presentation
        Public ReadOnly Property View As SlideShowView
    End Class

    Public Class SlideShowView
        Private ReadOnly application As Application
        Private ReadOnly window As SlideShowWindow

        Friend Sub New(ByVal application As Application, ByVal window As SlideShowWindow)
            Me.application = application
            Me.window = window
        End Sub

        ''' <summary>
        ''' Settable here, so the host can move a show without a report; in PowerPoint
        ''' CurrentShowPosition is read-only.
        ''' </summary>
        Public Property CurrentShowPosition As Integer = 1

        ''' <summary>
        ''' ResetSlide is ignored in this stub.
        ''' </summary>
        Public Sub GotoSlide(ByVal index As Integer, Optional ByVal ResetSlide As MsoTriState = MsoTriState.msoTrue)
            CurrentShowPosition = index
            application.Report(window.Presentation.Name & " slide " & index)
        End Sub

        Public Sub Last()
            GotoSlide(window.Presentation.Slides.Count)
        End Sub

        Public Sub [Exit]()
            application.EndShow(window)
        End Sub
    End Class
End Namespace
