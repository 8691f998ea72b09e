''' <summary>
''' Partial class; the grid, label and buttons are built in the designer file.
''' </summary>
Public Class Form2
End Class
