''' <summary>
''' Shown by AcadOut while the user picks the table's place in the CAD.
''' </summary>
Public Class Form6
End Class
