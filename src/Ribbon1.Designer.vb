<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Ribbon1
    Inherits Microsoft.Office.Tools.Ribbon.RibbonBase

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()

        '
        'Windows 窗体设计器支持所必需的
        '
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If

    End Sub

    '组件设计器所必需的
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New(Globals.Factory.GetRibbonFactory())

        '此调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

    End Sub

    'Ribbon 重写 Dispose 以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    '组件设计器所必需的
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Ribbon1))
        Me.Tab1 = Me.Factory.CreateRibbonTab()
        Me.Group1 = Me.Factory.CreateRibbonGroup()
        Me.CheckBox1 = Me.Factory.CreateRibbonCheckBox()
        Me.CheckBox2 = Me.Factory.CreateRibbonCheckBox()
        Me.CheckBox3 = Me.Factory.CreateRibbonCheckBox()
        Me.Button1 = Me.Factory.CreateRibbonButton()
        Me.Tab1.SuspendLayout()
        Me.Group1.SuspendLayout()
        '
        'Tab1
        '
        Me.Tab1.ControlId.ControlIdType = Microsoft.Office.Tools.Ribbon.RibbonControlIdType.Office
        Me.Tab1.ControlId.OfficeId = "TabSlideShow"
        Me.Tab1.Groups.Add(Me.Group1)
        Me.Tab1.Label = "TabSlideShow"
        Me.Tab1.Name = "Tab1"
        '
        'Group1
        '
        Me.Group1.Items.Add(Me.CheckBox1)
        Me.Group1.Items.Add(Me.CheckBox2)
        Me.Group1.Items.Add(Me.CheckBox3)
        Me.Group1.Items.Add(Me.Button1)
        Me.Group1.Label = "计时时钟"
        Me.Group1.Name = "Group1"
        '
        'CheckBox1
        '
        Me.CheckBox1.Label = "启用时钟"
        Me.CheckBox1.Name = "CheckBox1"
        '
        'CheckBox2
        '
        Me.CheckBox2.Label = "会议模式"
        Me.CheckBox2.Name = "CheckBox2"
        '
        'CheckBox3
        '
        Me.CheckBox3.Label = "隐藏任务栏"
        Me.CheckBox3.Name = "CheckBox3"
        '
        'Button1
        '
        Me.Button1.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.Button1.Image = CType(resources.GetObject("Button1.Image"), System.Drawing.Image)
        Me.Button1.Label = "时钟设置"
        Me.Button1.Name = "Button1"
        Me.Button1.ShowImage = True
        '
        'Ribbon1
        '
        Me.Name = "Ribbon1"
        Me.RibbonType = "Microsoft.PowerPoint.Presentation"
        Me.Tabs.Add(Me.Tab1)
        Me.Tab1.ResumeLayout(False)
        Me.Tab1.PerformLayout()
        Me.Group1.ResumeLayout(False)
        Me.Group1.PerformLayout()

    End Sub

    Friend WithEvents Tab1 As Microsoft.Office.Tools.Ribbon.RibbonTab
    Friend WithEvents Group1 As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents CheckBox1 As Microsoft.Office.Tools.Ribbon.RibbonCheckBox
    Friend WithEvents Button1 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents CheckBox2 As Microsoft.Office.Tools.Ribbon.RibbonCheckBox
    Friend WithEvents CheckBox3 As Microsoft.Office.Tools.Ribbon.RibbonCheckBox
End Class

<System.Diagnostics.DebuggerNonUserCode()> _
<System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "10.0.0.0")> _
Friend NotInheritable Class ThisRibbonCollection
    Inherits Microsoft.Office.Tools.Ribbon.RibbonCollectionBase

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Friend ReadOnly Property Ribbon1() As Ribbon1
        Get
            Return Me.GetRibbon(Of Ribbon1)()
        End Get
    End Property

    Friend Sub New(ByVal factory As Microsoft.Office.Tools.Ribbon.RibbonFactory)
        MyBase.New(factory)
    End Sub
End Class
