' Stand-in for the VSTO runtime (Microsoft.Office.Tools): the add-in base class with the lifecycle that the host runs,
' the factory and the task pane collection, with only the members the add-in calls.
Namespace Microsoft.Office.Tools

    Public MustInherit Class AddInBase
        Private ReadOnly serviceProvider As IServiceProvider

        Public Event Startup As EventHandler
        Public Event Shutdown As EventHandler

        Protected Sub New(ByVal factory As Factory, ByVal serviceProvider As IServiceProvider, ByVal primaryCookie As String, ByVal identifier As String)
            Me.serviceProvider = serviceProvider
        End Sub

        ''' <summary>An add-in has no cached data, so this is Nothing.</summary>
        Protected ReadOnly Property DataHost As Object

        ''' <summary>What the host does when it loads the add-in: the lifecycle up to Startup.</summary>
        Public Sub RunStartup()
            Initialize()
            InitializeDataBindings()
            FinishInitialization()
        End Sub

        ''' <summary>What the host does when it closes.</summary>
        Public Sub RunShutdown()
            OnShutdown()
        End Sub

        ''' <summary>Creates each designer ribbon of the add-in's assembly, as VSTO does.</summary>
        Public Function CreateRibbonObjects() As Ribbon.RibbonBase()
            Return (From type In Me.GetType().Assembly.GetTypes()
                    Where type.IsSubclassOf(GetType(Ribbon.RibbonBase)) AndAlso type.GetConstructor(Type.EmptyTypes) IsNot Nothing
                    Select CType(Activator.CreateInstance(type), Ribbon.RibbonBase)).ToArray()
        End Function

        Protected Overridable Sub Initialize()
        End Sub

        Protected Overridable Sub InitializeDataBindings()
        End Sub

        Protected Overridable Sub FinishInitialization()
        End Sub

        Protected Overridable Sub OnStartup()
            RaiseEvent Startup(Me, EventArgs.Empty)
        End Sub

        Protected Overridable Sub OnShutdown()
            RaiseEvent Shutdown(Me, EventArgs.Empty)
        End Sub

        Protected Function GetHostItem(Of T)(ByVal type As Type, ByVal primaryCookie As String) As T
            Return CType(serviceProvider.GetService(type), T)
        End Function

        Protected Sub BeginInit()
        End Sub

        Protected Sub EndInit()
        End Sub
    End Class

    Public Class Factory
        Private ReadOnly ribbonFactory As New Ribbon.RibbonFactory

        Public Function CreateCustomTaskPaneCollection(ByVal hostItemProvider As Object, ByVal runtimeCallback As Object, ByVal primaryCookie As String, ByVal identifier As String, ByVal containerComponent As Object) As CustomTaskPaneCollection
            Return New CustomTaskPaneCollection
        End Function

        Public Function GetRibbonFactory() As Ribbon.RibbonFactory
            Return ribbonFactory
        End Function
    End Class

    Public Class CustomTaskPaneCollection
        Implements IDisposable

        Public Sub BeginInit()
        End Sub

        Public Sub EndInit()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace

Namespace Microsoft.VisualStudio.Tools.Applications.Runtime
    Public Class StartupObjectAttribute
        Inherits Attribute

        Public Sub New(ByVal index As Integer)
        End Sub
    End Class
End Namespace
