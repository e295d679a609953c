''' <summary>
''' Holds the "显示计时时钟" menu button, so that clicking it runs showtime.
''' </summary>
Public Class cbEvents
    Public WithEvents Button As Microsoft.Office.Core.CommandBarButton

    Private Sub Button_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles Button.Click
        showtime()
    End Sub
End Class
