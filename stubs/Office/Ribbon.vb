' Stand-in for the VSTO designer ribbon (Microsoft.Office.Tools.Ribbon), with only the members the add-in calls;
' RaiseLoad and PerformClick are what the host does when it loads a ribbon and when the user clicks a control.
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Tools.Ribbon

    Public Enum RibbonControlIdType
        Custom
        Office
    End Enum

    Public Class RibbonControlId
        Public Property ControlIdType As RibbonControlIdType
        Public Property OfficeId As String
    End Class

    Public Class RibbonUIEventArgs
        Inherits EventArgs
    End Class

    Public Class RibbonControlEventArgs
        Inherits EventArgs
    End Class

    Public Class RibbonFactory
        Friend ReadOnly Ribbons As New List(Of RibbonBase)

        Public Function CreateRibbonTab() As RibbonTab
            Return New RibbonTab
        End Function

        Public Function CreateRibbonGroup() As RibbonGroup
            Return New RibbonGroup
        End Function

        Public Function CreateRibbonCheckBox() As RibbonCheckBox
            Return New RibbonCheckBox
        End Function

        Public Function CreateRibbonButton() As RibbonButton
            Return New RibbonButton
        End Function
    End Class

    Public Class RibbonBase
        Inherits System.ComponentModel.Component

        Public Event Load(ByVal sender As Object, ByVal e As RibbonUIEventArgs)

        Public Sub New(ByVal factory As RibbonFactory)
            Me.Factory = factory
            factory.Ribbons.Add(Me)
        End Sub

        Public ReadOnly Property Factory As RibbonFactory
        Public Property Name As String
        Public Property RibbonType As String
        Public ReadOnly Property Tabs As New List(Of RibbonTab)

        Public Sub RaiseLoad()
            RaiseEvent Load(Me, New RibbonUIEventArgs)
        End Sub
    End Class

    Public Class RibbonCollectionBase
        Private ReadOnly factory As RibbonFactory

        Public Sub New(ByVal factory As RibbonFactory)
            Me.factory = factory
        End Sub

        Protected Function GetRibbon(Of T As RibbonBase)() As T
            Return factory.Ribbons.OfType(Of T)().FirstOrDefault()
        End Function
    End Class

    Public Class RibbonComponent
        Public Property Name As String
        Public Property Label As String

        ''' <summary>
        ''' These layout calls have empty bodies in this stub, so nothing is laid out.
        ''' </summary>
        Public Sub SuspendLayout()
        End Sub

        Public Sub ResumeLayout(ByVal performLayout As Boolean)
        End Sub

        Public Sub PerformLayout()
        End Sub
    End Class

    Public Class RibbonTab
        Inherits RibbonComponent
        Public ReadOnly Property ControlId As New RibbonControlId
        Public ReadOnly Property Groups As New List(Of RibbonGroup)
    End Class

    Public Class RibbonGroup
        Inherits RibbonComponent
        Public ReadOnly Property Items As New List(Of RibbonControl)
    End Class

    Public Class RibbonControl
        Inherits RibbonComponent
        Public Event Click(ByVal sender As Object, ByVal e As RibbonControlEventArgs)

        Public Overridable Sub PerformClick()
            RaiseEvent Click(Me, New RibbonControlEventArgs)
        End Sub
    End Class

    Public Class RibbonCheckBox
        Inherits RibbonControl
        Public Property Checked As Boolean

        ''' <summary>A check box toggles before its Click is raised.</summary>
        Public Overrides Sub PerformClick()
            Checked = Not Checked
            MyBase.PerformClick()
        End Sub
    End Class

    Public Class RibbonButton
        Inherits RibbonControl
        Public Property ControlSize As RibbonControlSize
        Public Property Image As System.Drawing.Image
        Public Property ShowImage As Boolean
    End Class
End Namespace
