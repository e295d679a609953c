''' <summary>
''' The part VSTO generates beside ThisAddIn: the add-in and its factory, for the parts that are not handed them.
''' </summary>
Friend NotInheritable Class Globals
    Friend Shared ThisAddIn As ThisAddIn
    Friend Shared Factory As Microsoft.Office.Tools.Factory
End Class
