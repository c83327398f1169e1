''' <summary>
''' Provides a form whose single button closes it.
''' </summary>
Public Class Form2
    
    ''' <summary>
    ''' Close disposes a form opened with Show but only hides one opened with ShowDialog.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.Close()
    End Sub
End Class
