''' <summary>
''' Form whose buttons each pass the same fixed hardware address string to a helper routine, while
''' Button6 only shows a message box. Button2 and Button3 also pass a "0" or "1" argument to
''' fnIOpin, and the Load handler is empty.
''' </summary>
Public Class frmM
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        subReset("00:08:DC:56:5A:F3")
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' Button2 and Button3 differ only in this second argument, "0" here and "1" in Button3.
        fnIOpin("00:08:DC:56:5A:F3", "0")
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        fnIOpin("00:08:DC:56:5A:F3", "1")
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        ' Both baud buttons pass this same hardware address, so pointing the panel at another
        ' device means changing it in each handler.
        s9600("00:08:DC:56:5A:F3")
    End Sub

    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        s115("00:08:DC:56:5A:F3")
    End Sub

    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        MsgBox("ok")
    End Sub

    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles Button7.Click
        subUstawPeryferia("00:08:DC:56:5A:F3")
    End Sub

    ''' <summary>
    ''' The Load handler runs no setup.
    ''' </summary>
    Private Sub frmM_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub
End Class
