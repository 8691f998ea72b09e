' Adds the minimize box to the form's window style; Button1 runs the update check in
' VerificaAggiornamenti, and Button2 and Button3 both close the form.
Imports Microsoft.VisualBasic.Logging

Public Class Form1
#Region "Mouse Drag and Resize"
    Protected Overrides ReadOnly Property CreateParams As CreateParams
        Get
            Const WS_MINIMIZEBOX As Int32 = &H20000
            Dim Params As CreateParams = MyBase.CreateParams
            ' OR-ing the bit keeps every style bit the base form already built and only adds the
            ' minimize box.
            Params.Style = Params.Style Or WS_MINIMIZEBOX
            Return Params
        End Get
    End Property

    Dim DR_FOS_X As Integer
    Dim DR_FOS_Y As Integer
    Dim DrafDrag As Boolean

#End Region

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        VerificaAggiornamenti()
    End Sub

    Private Sub Esci_Click(sender As Object, e As EventArgs) Handles Button3.Click, Button2.Click
        Close()
    End Sub

End Class
