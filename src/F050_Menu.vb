Public Class F050_Menu

    ' Each screen shows the menu again when it closes.
    Private Sub btnCreate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCreate.Click
        OpenForm(F100_CreateTable)
    End Sub

    Private Sub btnRead_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRead.Click
        OpenForm(F110_TableRead)
    End Sub

    Private Sub btnPost_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPost.Click
        OpenForm(F121_Post2)
    End Sub

    ' The menu is the main form, so closing it ends the program.
    Private Sub btnEnd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnEnd.Click
        Me.Close()
    End Sub

    Private Sub Form_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        CC.SetForm(Me)
    End Sub

    Private Sub OpenForm(ByVal frm As Form)
        Me.Hide()
        frm.Show()
    End Sub

End Class
