''' <summary>
''' Module2 fills DataGridView1 and Label1 through the form's default instance.
''' </summary>
Public Class Form6
End Class
