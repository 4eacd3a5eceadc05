Imports NorneTix
Imports NPOI.HSSF.UserModel

Public Class TableReadTests
    Public Sub New()
        Ui.Reset()
        ' ITEM has two columns and three rows, which the viewer and the saved workbook are
        ' expected to show.
        Db.Exec(Db.Oracle, "CREATE TABLE ITEM (ID NUMBER(5), NAME VARCHAR2(20), PRIMARY KEY(ID))" _
                , "INSERT INTO ITEM VALUES (1, 'apple')", "INSERT INTO ITEM VALUES (2, 'pear')", "INSERT INTO ITEM VALUES (3, 'plum')")
    End Sub

    Private Shared Function Open() As F110_TableRead
        Dim r As F110_TableRead = Ui.Form(Of F110_TableRead)()
        r.Show()
        Return r
    End Function

    ''' <summary>Opens F110 and reads with the SQL it builds at first.</summary>
    Private Shared Sub ReadWithDefaults()
        Ui.Run(Sub()
                   Dim r As F110_TableRead = Open()
                   Ui.Click(r, "btnRead")
                   r.Close()
               End Sub)
    End Sub

    ''' <summary>Waits for the viewer to finish loading, reads what it shows, then closes it.</summary>
    Private Shared Sub OnViewer(ByVal read As Action(Of F111_TableView))
        ' The function returns False until the form is an enabled F111_TableView with no
        ' FWaitDialog visible, that is, until loading is over. It then runs read, closes the
        ' viewer and returns True.
        Ui.Handlers.Add(Function(f)
                            Dim v As F111_TableView = TryCast(f, F111_TableView)
                            If v Is Nothing OrElse Not v.Enabled _
                                    OrElse Application.OpenForms.OfType(Of FWaitDialog).Any(Function(w) w.Visible) Then Return False
                            read(v)
                            v.Close()
                            Return True
                        End Function)
    End Sub

    Private Shared Function Cells(ByVal v As F111_TableView) As List(Of String)
        Return Ui.Ctl(Of DataGridView)(v, "grdView").Rows.Cast(Of DataGridViewRow) _
                .Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.Value)))).ToList
    End Function

    <Fact>
    Public Sub BuildsTheSelectFromTheChoices()
        Dim sqls As New List(Of String), auto As Boolean = True
        Ui.Run(Sub()
                   Dim r As F110_TableRead = Open()
                   ' Opening lists ITEM and builds "SELECT * FROM ITEM " with a trailing space for
                   ' the empty condition.
                   sqls.Add(r.txtSQL.Text)
                   ' Index 0 is "*", so index 2 is NAME, and the name is written in double quotes.
                   r.lbxField.SetItemChecked(2, True) : r.lbxField.SelectedIndex = 2
                   sqls.Add(r.txtSQL.Text)
                   ' Ticking ID after NAME still gives "ID","NAME", so columns follow list order,
                   ' not tick order.
                   r.lbxField.SetItemChecked(1, True) : Application.DoEvents()
                   sqls.Add(r.txtSQL.Text)
                   ' Index 1 of cbxSelect adds DISTINCT.
                   r.cbxSelect.SelectedIndex = 1
                   sqls.Add(r.txtSQL.Text)
                   r.txtCondition.Text = "WHERE ID = 1"
                   sqls.Add(r.txtSQL.Text)
                   ' Typing SQL by hand turns chkAutoSql off, so the later condition change leaves
                   ' the typed text alone.
                   r.txtSQL.Text = "SELECT ID FROM ITEM"
                   auto = Ui.Ctl(Of CheckBox)(r, "chkAutoSql").Checked
                   r.txtCondition.Text = "WHERE ID = 2"
                   sqls.Add(r.txtSQL.Text)
                   ' SQLクリア empties the SQL text.
                   Ui.Click(r, "btnClearSQL")
                   sqls.Add(r.txtSQL.Text)
                   r.Close()
               End Sub)
        Assert.Equal({"SELECT * FROM ITEM ", "SELECT ""NAME"" FROM ITEM ", "SELECT ""ID"",""NAME"" FROM ITEM ", "SELECT DISTINCT ""ID"",""NAME"" FROM ITEM ", _
                      "SELECT DISTINCT ""ID"",""NAME"" FROM ITEM WHERE ID = 1", "SELECT ID FROM ITEM", ""}, sqls)
        Assert.False(auto)
    End Sub

    <Fact>
    Public Sub ReadRefusesBadSqlAndSaysWhenThereAreNoRowsOrNoDatabase()
        Dim enabled As Boolean
        Ui.Run(Sub()
                   Dim r As F110_TableRead = Open()
                   ' The four inputs are empty, not SELECT, containing DROP, and matching no row;
                   ' they give the four messages in that order.
                   For Each text As String In {"", "UPDATE ITEM SET ID = 9", "SELECT * FROM ITEM; DROP TABLE ITEM", "SELECT * FROM ITEM WHERE ID < 0"}
                       r.txtSQL.Text = text
                       Ui.Click(r, "btnRead")
                   Next
                   ' ITEM still has its 3 rows, so neither the UPDATE nor the DROP ran.
                   Assert.Equal(3, Db.Rows(Db.Oracle, "SELECT * FROM ITEM").Count)
                   IO.File.WriteAllText(Db.Oracle, New String("x"c, 200))
                   ' The read on a file that is not a database must report the error and leave the
                   ' screen enabled.
                   Ui.Click(r, "btnRead")
                   enabled = r.Enabled
                   r.Close()
               End Sub)
        Assert.Equal({"SQL文を入力してください。", "SQL文は「SELECT(select)」から始めてください。", _
                      "[DROP] を含むSQL文は取り扱えません。", "テーブルデータがありません。"}, Ui.Messages.Take(4))
        Assert.Contains("not a database", Ui.Messages(4))
        Assert.True(enabled)
    End Sub

    <Fact>
    Public Sub ViewerShowsTheRowsAndCountsAndSavesThemAsXls()
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath, "NorneTixTest.xls")
        ' The old file is deleted first, so the assertions read only this run's workbook.
        IO.File.Delete(file)
        Dim shown As List(Of String) = Nothing, labels As String = Nothing, proposed As String = Nothing
        OnViewer(Sub(v)
                     shown = Cells(v)
                     labels = v.lblField.Text & " " & v.lblRecord.Text & " " & v.lblTable.Text
                     Ui.Handlers.Add(Function(f)
                                         ' Reaches the save dialog through private fields by name.
                                         ' The handler acts only on the form that dialog shows: it
                                         ' records the proposed name, types the target path and
                                         ' presses save.
                                         Dim dlg As Object = GetType(F111_TableView).GetField("_SaveFileDlg", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(v)
                                         Dim field = Function(n As String) dlg.GetType.BaseType.GetField(n, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(dlg)
                                         If f IsNot field("form") Then Return False
                                         proposed = DirectCast(field("fileNameComboBox"), ComboBox).Text
                                         DirectCast(field("fileNameComboBox"), ComboBox).Text = file
                                         DirectCast(field("openSaveButton"), Button).PerformClick()
                                         Return True
                                     End Function)
                     Ui.Click(v, "btnSave")
                 End Sub)
        ' The handlers are registered first because the viewer opens during the 読出し click.
        ReadWithDefaults()
        Assert.Equal({"1|apple", "2|pear", "3|plum"}, shown)
        Assert.Equal("フィールド数：2 レコード数：3 ITEM", labels)
        ' The proposed file name is the table name plus ".xls".
        Assert.Equal("ITEM.xls", proposed)
        Using fs As New IO.FileStream(file, IO.FileMode.Open)
            Dim sh = New HSSFWorkbook(fs).GetSheetAt(0)
            ' Row 0 holds the column names, and every cell is read as text.
            Dim saved = Enumerable.Range(0, sh.LastRowNum + 1).Select(Function(i) String.Join("|", sh.GetRow(i).Cells.Select(Function(c) c.StringCellValue)))
            Assert.Equal({"ID|NAME", "1|apple", "2|pear", "3|plum"}, saved)
        End Using
        Assert.Empty(Ui.Messages)
    End Sub

    <Fact>
    Public Sub OverFiveThousandRowsAsksAndTheViewerKeepsToTheCount()
        ' Inserts i = 4..5002, which is 4999 rows, making ITEM 5002 rows, just over the 5000
        ' limit.
        Db.Exec(Db.Oracle, "WITH RECURSIVE n(i) AS (SELECT 4 UNION ALL SELECT i + 1 FROM n WHERE i < 5002) INSERT INTO ITEM SELECT i, 'x' FROM n")
        Dim records As New List(Of String)
        ' Three rounds of answers: OK reads 5000 rows; Cancel then OK reads all 5002; Cancel twice
        ' stops the read, so no viewer opens and only two records are collected.
        For Each answers As DialogResult() In {New DialogResult() {DialogResult.OK}, New DialogResult() {DialogResult.Cancel, DialogResult.OK}, New DialogResult() {DialogResult.Cancel, DialogResult.Cancel}}
            For Each a In answers : Ui.Answers.Enqueue(a) : Next
            OnViewer(Sub(v) records.Add(v.lblRecord.Text & " " & Ui.Ctl(Of DataGridView)(v, "grdView").Rows.Count))
            ReadWithDefaults()
        Next
        Assert.Equal({"レコード数：5000 5000", "レコード数：5002 5002"}, records)
        Dim ask As String = "データ数が 5002件と多いので、5000件に絞って読み出しますが、よろしいですか？"
        ' Round 1 asks once; round 2 asks, then asks about reading all; round 3 asks both and then
        ' reports the stop.
        Assert.Equal({ask, ask, "全件のデータを読み出しますか？", ask, "全件のデータを読み出しますか？", "データ読出しを中止します。"}, Ui.Messages)
    End Sub

    <Fact>
    Public Sub AbortStopsTheLoad()
        ' Inserts i = 4..3000 for 3000 rows in all, below the 5000 question, yet enough for the
        ' wait dialog to appear.
        Db.Exec(Db.Oracle, "WITH RECURSIVE n(i) AS (SELECT 4 UNION ALL SELECT i + 1 FROM n WHERE i < 3000) INSERT INTO ITEM SELECT i, 'x' FROM n")
        Dim aborted As Boolean, state As String = Nothing
        ' Presses 中止 as soon as the wait dialog is seen.
        Ui.Handlers.Add(Function(f)
                            If TypeOf f IsNot FWaitDialog Then Return False
                            Ui.Click(f, "btnAbort") : aborted = True
                            Return True
                        End Function)
        OnViewer(Sub(v) state = aborted & " " & v.btnSave.Enabled & " " & v.lblTable.Text)
        ReadWithDefaults()
        ' After the abort, the viewer still opens, but with 保存 disabled and an empty table label.
        Assert.Equal("True False ", state)
    End Sub
End Class
