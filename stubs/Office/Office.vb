' Stand-in for Office's shared object model (Microsoft.Office.Core), with only the members the add-in calls.
Namespace Microsoft.Office.Core

    Public Enum MsoControlType
        msoControlButton = 1
    End Enum

    Public Enum MsoTriState
        msoFalse = 0
        msoTrue = -1
    End Enum

    Public Enum RibbonControlSize
        RibbonControlSizeRegular = 0
        RibbonControlSizeLarge = 1
    End Enum

    Public Interface IRibbonExtensibility
        Function GetCustomUI(ByVal RibbonID As String) As String
    End Interface

    Public Interface IRibbonUI
    End Interface

    Public Class CommandBars
        Friend ReadOnly List As New List(Of CommandBar)

        ''' <summary>Bars are counted from 1; an index past the last bar throws, as Office does.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As CommandBar
            Get
                ' A bar name passed as the index throws a cast error in this stub; Office also
                ' accepts a bar's name.
                Return List(CInt(Index) - 1)
            End Get
        End Property
    End Class

    Public Class CommandBar
        Public Property Name As String
        Public ReadOnly Property Controls As New CommandBarControls
    End Class

    Public Class CommandBarControls
        Friend ReadOnly List As New List(Of CommandBarControl)

        ''' <summary>
        ''' Type, Id, Parameter and Temporary are ignored here and the new control is always a
        ''' button; Office makes a control of the given Type.
        ''' </summary>
        Public Function Add(Optional ByVal Type As Object = Nothing, Optional ByVal Id As Object = Nothing, Optional ByVal Parameter As Object = Nothing, Optional ByVal Before As Object = Nothing, Optional ByVal Temporary As Object = Nothing) As CommandBarControl
            Dim control As New CommandBarButton With {.Parent = Me}
            List.Insert(If(Before Is Nothing, List.Count, Math.Min(CInt(Before), List.Count + 1) - 1), control)
            Return control
        End Function

        ''' <summary>Finds a control by its caption; one that is not there throws, as Office does.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As CommandBarControl
            Get
                Dim found = List.Find(Function(c) c.Caption = CStr(Index))
                If found Is Nothing Then Throw New ArgumentException("No control is captioned " & CStr(Index))
                Return found
            End Get
        End Property
    End Class

    Public Class CommandBarControl
        Friend Parent As CommandBarControls
        Public Property Caption As String
        Public Property Visible As Boolean
        Public Property Parameter As String
        Public Property Tag As String

        Public Sub Delete()
            Parent.List.Remove(Me)
        End Sub
    End Class

    Public Class CommandBarButton
        Inherits CommandBarControl
        Public Event Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)
        Public Property FaceId As Integer

        ''' <summary>What Office does when the user clicks the button.</summary>
        Public Sub Execute()
            RaiseEvent Click(Me, False)
        End Sub
    End Class
End Namespace
