Imports NorneTix

Public Class PostTests
    ''' <summary>
    ''' date() brings DAY to YYYY-MM-DD; hex() shows BIN as hex digits, and "" for NULL.
    ''' </summary>
    Private Const DEST_ROWS As String = "SELECT NO, date(DAY), NAME, QTY, hex(BIN) FROM DEST ORDER BY NO"

    Public Sub New()
        Ui.Reset()
        ' The CHECK on QTY lets one row fail on purpose. Row 99 is the old data that appending
        ' keeps and replacing removes.
        Db.Exec(Db.Oracle, "CREATE TABLE DEST (NO NUMBER(5), DAY DATE, NAME VARCHAR2(20), QTY NUMBER(5) CHECK(QTY < 100), BIN RAW(4))" _
                , "INSERT INTO DEST VALUES (99, '2020-01-01', 'old', 1, NULL)")
    End Sub

    ''' <summary>Menu → データ転記 → step 2 with the table and fields chosen → 次へ.</summary>
    Private Shared Function ToStep3(ByVal table As String, ByVal ParamArray fields() As String) As F122_Post3
        Dim menu As F050_Menu = Ui.Form(Of F050_Menu)()
        menu.Show()
        Ui.Click(menu, "btnPost")
        Dim p2 As F121_Post2 = Ui.Form(Of F121_Post2)()
        p2.lbxTable.SelectedItem = table
        For Each f As String In fields
            ' A field missing from lbxField gives index -1, and SetItemChecked throws.
            p2.lbxField.SetItemChecked(p2.lbxField.Items.IndexOf(f), True)
        Next
        Ui.Click(p2, "btnNext")
        Return Ui.Form(Of F122_Post3)()
    End Function

    ''' <summary>Pairs the next List-B slots with these List-C fields (＜).</summary>
    Private Shared Sub Pair(ByVal p3 As F122_Post3, ByVal ParamArray dest() As String)
        For Each d As String In dest
            ' Each name picked in List C and sent with ＜ fills the next empty List-B slot.
            p3.lbxFieldToAvailable.SelectedItem = d
            Ui.Click(p3, "btnSelect")
        Next
    End Sub

    Private Shared Function Items(ByVal lb As ListBox) As String
        Return String.Join(",", lb.Items.Cast(Of Object))
    End Function

    <Fact>
    Public Sub PostsTf120RowsAppendingThenReplacing()
        Db.Exec(CC.AccessOP, "CREATE TABLE TF120 (F_NO TEXT, F_DAY TEXT, F_NAME TEXT, F_QTY TEXT)" _
                , "INSERT INTO TF120 VALUES ('1', '2024-01-05', 'apple', '3')", "INSERT INTO TF120 VALUES ('2', '2024-02-10', 'pear', '4')")
        Dim seen As New List(Of String), appended As List(Of String) = Nothing, replaced As List(Of String) = Nothing
        Ui.Run(Sub()
                   Dim p3 As F122_Post3 = ToStep3("DEST", "F_NO", "F_DAY", "F_NAME")
                   ' List A numbers the chosen fields, List C lists DEST's columns in table order,
                   ' and the record label shows TF120's 2 rows.
                   seen.Add(Items(p3.lbxFieldFrom)) : seen.Add(Items(p3.lbxFieldToAvailable)) : seen.Add(p3.lblCntRecord.Text)
                   ' QTY and BIN stay unpaired, so the posted rows get NULL there.
                   Pair(p3, "NO", "DAY", "NAME")
                   seen.Add(Items(p3.lbxFieldTo))
                   Ui.Click(p3, "btnPost")
                   appended = Db.Rows(Db.Oracle, DEST_ROWS)
                   p3.rdoReplace.Checked = True
                   Ui.Click(p3, "btnPost")
                   replaced = Db.Rows(Db.Oracle, DEST_ROWS)
                   Ui.Click(p3, "btnBack")
                   Dim p2 As F121_Post2 = Ui.Form(Of F121_Post2)()
                   seen.Add(p2.Visible.ToString)
                   Ui.Click(p2, "btnBack")
                   seen.Add(Ui.Form(Of F050_Menu)().Visible.ToString)
               End Sub)
        Assert.Equal({"  1  F_NO,  2  F_DAY,  3  F_NAME", "NO,DAY,NAME,QTY,BIN", "2", "  1  NO,  2  DAY,  3  NAME", "True", "True"}, seen)
        ' Appending keeps row 99 beside the two new rows.
        Assert.Equal({"1|2024-01-05|apple||", "2|2024-02-10|pear||", "99|2020-01-01|old|1|"}, appended)
        ' Replacing removes row 99 before posting the same two rows again.
        Assert.Equal({"1|2024-01-05|apple||", "2|2024-02-10|pear||"}, replaced)
        ' Each post asks first and then reports "OK  ", with two trailing spaces.
        Assert.Equal({"データを転記を実行します。", "OK  ", "データを転記を実行します。", "OK  "}, Ui.Messages)
    End Sub

    <Fact>
    Public Sub RefusesAnUnpairedSlotRollsBackAFailingRowNullsANonNumberAndRecoversFromNoDatabase()
        Db.Exec(CC.AccessOP, "CREATE TABLE TF120 (F_NO TEXT, F_QTY TEXT, F_BIN BLOB)" _
                , "INSERT INTO TF120 VALUES ('1', 'abc', X'00FF')", "INSERT INTO TF120 VALUES ('2', '150', X'01')")
        Dim failed As List(Of String) = Nothing, posted As List(Of String) = Nothing, state As String = Nothing
        Ui.Run(Sub()
                   Dim p3 As F122_Post3 = ToStep3("DEST", "F_NO", "F_QTY", "F_BIN")
                   Pair(p3, "NO")
                   ' Only one of three slots is paired, so the post is refused with the message
                   ' about slot 2 before anything is written.
                   Ui.Click(p3, "btnPost")
                   Pair(p3, "QTY", "BIN")
                   p3.rdoReplace.Checked = True
                   ' Row 1's QTY 'abc' is not a number, and row 2's 150 breaks QTY < 100. The
                   ' failing second row rolls back the whole post, including the replace delete,
                   ' so only row 99 remains.
                   Ui.Click(p3, "btnPost")
                   failed = Db.Rows(Db.Oracle, DEST_ROWS)
                   Db.Exec(CC.AccessOP, "DELETE FROM TF120 WHERE F_NO = '2'")
                   ' With only row 1 left, the post succeeds: the non-number QTY becomes NULL and
                   ' the BLOB's bytes arrive as 00FF.
                   Ui.Click(p3, "btnPost")
                   posted = Db.Rows(Db.Oracle, DEST_ROWS)
                   ' Overwrites the Oracle file with bytes that are not a database, so the next
                   ' post must fail, leave 転記 enabled and not keep the wait cursor.
                   IO.File.WriteAllText(Db.Oracle, New String("x"c, 200))
                   Ui.Click(p3, "btnPost")
                   state = p3.btnPost.Enabled & " " & (p3.Cursor Is Cursors.WaitCursor)
                   Db.Exec(CC.AccessOP, "DELETE FROM TF120")
                   p3.Close()
               End Sub)
        Assert.Equal({"99|2020-01-01|old|1|"}, failed)
        Assert.Equal({"1||||00FF"}, posted)
        Assert.Equal("True False", state)
        Assert.Equal("List-Bの 2 番目のフィールド名が入力されていません。" & vbNewLine & vbNewLine _
                     & "他のフィールド名の入力も確認して、再実施してください。", Ui.Messages(0))
        Assert.StartsWith("2 番目のデータ転記の操作中にエラーが発生しました。", Ui.Messages(2))
        ' The seven messages trace as: 0 refused slot, 1 ask, 2 row-2 error, 3 ask, 4 OK, 5 ask, 6
        ' database error.
        Assert.Contains("not a database", Ui.Messages(6))
        Assert.Equal(7, Ui.Messages.Count)
    End Sub
End Class
