Imports Microsoft.Office.Core
Imports PPT计时时钟

Public Class StartupTests

    <Fact>
    Public Sub SupportedVersionPutsTheMenuButtonOnTheSlideShowBarAndShowsTheForm()
        Using install As New Install
            ' With version 14.0 the menu button goes on CommandBars(2) with FaceId 33 and
            ' parameter "showtime", not on CommandBars(1), and the form is shown. Looking up an
            ' absent control throws ArgumentException.
            Dim host = install.Start("14.0")
            Dim button = CType(host.Application.CommandBars(2).Controls("显示计时时钟"), CommandBarButton)
            Assert.Equal({33, "showtime", "PPT计时时钟"}, {button.FaceId, button.Parameter, button.Tag})
            Assert.Throws(Of ArgumentException)(Function() host.Application.CommandBars(1).Controls("显示计时时钟"))
            Assert.True(install.Form.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub OtherVersionOnlySaysItIsNotSupported()
        Using install As New Install
            ' Version 9.0 gets only the unsupported-version message, with no button and no form.
            Dim host = install.Start("9.0")
            Assert.Equal({"PPT计时时钟: 不支持该版本，请与作者联系"}, host.Messages)
            Assert.Throws(Of ArgumentException)(Function() host.Application.CommandBars(2).Controls("显示计时时钟"))
            Assert.Null(install.Form)
        End Using
    End Sub

    <Fact>
    Public Sub RibbonXmlIsTheEmbeddedCustomUI()
        ' GetCustomUI returns the embedded XML, whose onLoad names Ribbon_Load.
        Dim xml = New Ribbon().GetCustomUI("Microsoft.PowerPoint.Presentation")
        Assert.Contains("<customUI", xml)
        Assert.Contains("onLoad=""Ribbon_Load""", xml)
    End Sub
End Class
