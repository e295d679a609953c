' Stand-in for Windows Script Host's WScript.Shell, which the add-in makes with CreateObject("WSCRIPT.SHELL"):
' RegRead, RegWrite and RegDelete on full value paths (HKEY_CURRENT_USER\...). The values live in the plain text
' file that the environment variable WSCRIPT_REGISTRY names, one a line: its path, a tab, its type, a tab, its data.
Namespace WScript

    <Runtime.InteropServices.ProgId("WScript.Shell")>
    Public Class Shell

        ''' <summary>REG_DWORD reads back as an Integer, anything else as a String; a missing value throws.</summary>
        Public Function RegRead(ByVal path As String) As Object
            Dim entry As String() = Nothing
            If Not Load().TryGetValue(path, entry) Then Throw New IO.IOException("Unable to open registry key """ & path & """ for reading.")
            If entry(0) = "REG_DWORD" Then Return CInt(entry(1))
            Return entry(1)
        End Function

        Public Sub RegWrite(ByVal path As String, ByVal value As Object, Optional ByVal type As String = "REG_SZ")
            Dim values = Load()
            values(path) = {type, CStr(value)}
            Save(values)
        End Sub

        Public Sub RegDelete(ByVal path As String)
            Dim values = Load()
            If Not values.Remove(path) Then Throw New IO.IOException("Unable to remove registry key """ & path & """.")
            Save(values)
        End Sub

        Private Shared Function Load() As Dictionary(Of String, String())
            Dim values As New Dictionary(Of String, String())(StringComparer.OrdinalIgnoreCase)
            Dim file = Environment.GetEnvironmentVariable("WSCRIPT_REGISTRY")
            If IO.File.Exists(file) Then
                For Each line In IO.File.ReadAllLines(file)
                    Dim fields = line.Split({ControlChars.Tab}, 3)
                    If fields.Length = 3 Then values(fields(0)) = {fields(1), fields(2)}
                Next
            End If
            Return values
        End Function

        Private Shared Sub Save(ByVal values As Dictionary(Of String, String()))
            IO.File.WriteAllLines(Environment.GetEnvironmentVariable("WSCRIPT_REGISTRY"),
                                  values.Select(Function(v) v.Key & ControlChars.Tab & v.Value(0) & ControlChars.Tab & v.Value(1)))
        End Sub
    End Class
End Namespace
