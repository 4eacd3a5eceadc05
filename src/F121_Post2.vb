Imports System.Data.OleDb

Public Class F121_Post2

    '   戻る
    Private Sub btnBack_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBack.Click
        ' Closing raises Form_Closing, which brings the menu back.
        Me.Close()
    End Sub

    '   次へ：転記先テーブルと転記元フィールドを渡して F122 へ
    Private Sub btnNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNext.Click
        If lbxTable.SelectedIndex < 0 Then
            CC.ShowMsg("転記先テーブルを選択してください。", "EXC")
            Exit Sub
        End If
        ' F122 selects its first field at once, so at least one is needed.
        If lbxField.CheckedItems.Count < 1 Then
            CC.ShowMsg("転記元フィールドを選択してください。", "EXC")
            Exit Sub
        End If

        ' Overwrites the shared hand-over values that F122_Post3 reads, with the fields in
        ' lbxField's order.
        CC.ToTable120 = lbxTable.SelectedItem.ToString
        CC.ListSelected = New List(Of String)
        For Each itm As Object In lbxField.CheckedItems
            CC.ListSelected.Add(itm.ToString)
        Next
        CC.CntListSelected = CC.ListSelected.Count

        ' Hide rather than Close, so Form_Closing does not bring the menu back; F122 can later
        ' show this screen again.
        Me.Hide()
        F122_Post3.Show()
    End Sub

    '   フォームクロージング
    Private Sub Form_Closing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Runs on every close, whether by 戻る or the title bar, so the menu always returns.
        F050_Menu.Show()
    End Sub

    '   フォームロード
    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        CC.SetForm(Me)
        ' If loading fails (no database, or no TF120), the message is shown and the screen stays
        ' open with whatever lists were filled.
        Try
            InitializeForm()
        Catch ex As Exception
            CC.ShowMsg(ex.Message, "EXC")
        End Try
    End Sub

    '   フォーム初期化：転記先テーブル一覧と TF120(ローカル)のフィールド一覧
    Private Sub InitializeForm()
        lbxTable.Items.AddRange(CC.GetTableList().ToArray)

        Using cn As New OleDbConnection(CC.PreCnStAc & CC.AccessOP) ' ローカル
            ' SELECT * reads all of TF120's rows, though only its column names, in table order,
            ' are used.
            Dim ad As New OleDbDataAdapter("SELECT * FROM TF120", cn)
            Dim dt As New DataTable
            ad.Fill(dt)
            For Each clm As DataColumn In dt.Columns
                lbxField.Items.Add(clm.ColumnName)
            Next
        End Using
    End Sub

End Class
