Imports NorneTix

Public Class MenuTests
    Public Sub New()
        Ui.Reset()
        ' F121_Post2 reads TF120 on load; without it, that screen would show an error, and the
        ' empty-messages assertion would fail.
        Db.Exec(CC.AccessOP, "CREATE TABLE TF120 (A TEXT)")
    End Sub

    <Fact>
    Public Sub EachButtonOpensItsScreenAndClosingShowsTheMenu()
        Dim cases As New Dictionary(Of String, Type) From {
            {"btnCreate", GetType(F100_CreateTable)}, {"btnRead", GetType(F110_TableRead)}, {"btnPost", GetType(F121_Post2)}}
        For Each c In cases
            Dim opened As Form = Nothing, menuHidden As Boolean, menuBack As Boolean
            Ui.Run(Sub()
                       Dim menu As F050_Menu = Ui.Form(Of F050_Menu)()
                       menu.Show()
                       Ui.Click(menu, c.Key)
                       menuHidden = Not menu.Visible
                       ' The opened screen is found among visible open forms by its type.
                       opened = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType Is c.Value AndAlso f.Visible)
                       ' Every screen has a 戻る button named btnBack, whose close must show the
                       ' menu again.
                       Ui.Click(opened, "btnBack")
                       menuBack = menu.Visible
                   End Sub)
            Assert.NotNull(opened)
            Assert.True(menuHidden, c.Key)
            Assert.True(menuBack, c.Key)
        Next
        Assert.Empty(Ui.Messages)
    End Sub
End Class
