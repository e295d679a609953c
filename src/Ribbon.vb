' Supplies Office with the add-in's ribbon markup by returning the text of an embedded XML
' resource, and keeps the ribbon interface handed over when the ribbon loads.
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Core

<ComVisible(True)>
Public Class Ribbon
    Implements IRibbonExtensibility

    Private ribbon As IRibbonUI

    Public Sub New()
    End Sub

    Public Function GetCustomUI(ribbonID As String) As String Implements IRibbonExtensibility.GetCustomUI
        ' Returns Nothing when no embedded resource matches this name.
        Return GetResourceText("PPT计时时钟.Ribbon.xml")
    End Function

    Public Sub Ribbon_Load(ribbonUI As IRibbonUI)
        Me.ribbon = ribbonUI
    End Sub

    Private Shared Function GetResourceText(resourceName As String) As String
        Dim asm As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim resourceNames() As String = asm.GetManifestResourceNames()
        For i As Integer = 0 To resourceNames.Length - 1
            ' Names are matched without regard to case, and the first match found in the manifest
            ' list is the one read.
            If String.Compare(resourceName, resourceNames(i), StringComparison.OrdinalIgnoreCase) = 0 Then
                Using resourceReader As IO.StreamReader = New IO.StreamReader(asm.GetManifestResourceStream(resourceNames(i)))
                    If resourceReader IsNot Nothing Then
                        Return resourceReader.ReadToEnd()
                    End If
                End Using
            End If
        Next
        Return Nothing
    End Function

End Class
