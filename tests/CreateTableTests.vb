Imports NorneTix

Public Class CreateTableTests
    Public Sub New()
        Ui.Reset()
    End Sub

    ''' <summary>
    ''' Each array fills a new grid row in column order (name, type, size, key, NOT NULL and UNIQUE
    ''' flags, default, check); a shorter array leaves the remaining cells empty.
    ''' </summary>
    Private Shared Function Open(ByVal table As String, ByVal ParamArray rows()() As Object) As F100_CreateTable
        Dim f As F100_CreateTable = Ui.Form(Of F100_CreateTable)()
        f.Show()
        Ui.Ctl(Of TextBox)(f, "txtTable").Text = table
        Dim g As DataGridView = Ui.Ctl(Of DataGridView)(f, "grdView")
        For Each r As Object() In rows
            g.Rows.Add(r)
        Next
        Return f
    End Function

    ''' <summary>Chooses the first row's type in its drop-down, as a user does.</summary>
    Private Shared Sub ChooseType(ByVal g As DataGridView, ByVal type As String)
        ' Goes through the drop-down editing control, not Cell.Value, so the form reacts as it
        ' would to a user's choice.
        g.CurrentCell = g.Rows(0).Cells("clmType")
        g.BeginEdit(True)
        DirectCast(g.EditingControl, ComboBox).SelectedItem = type
        g.EndEdit()
    End Sub

    <Fact>
    Public Sub CreatesTheTableThatF110ThenLists()
        Dim tables As New List(Of String), fields As New List(Of String)
        Ui.Run(Sub()
                   Dim f As F100_CreateTable = Open("ITEM" _
                           , New Object() {"ID", "NUMBER", "5", True, False, False, "", ""} _
                           , New Object() {"NAME", "VARCHAR2", "20", False, True, False, "", ""} _
                           , New Object() {"PRICE", "NUMBER", "10,2", False, False, False, "0", ""})
                   Ui.Click(f, "btnCreate")
                   f.Close()
                   Dim r As F110_TableRead = Ui.Form(Of F110_TableRead)()
                   r.Show()
                   tables.AddRange(r.lbxTable.Items.Cast(Of String))
                   fields.AddRange(r.lbxField.Items.Cast(Of String))
                   r.Close()
               End Sub)
        ' A successful create gives exactly two messages: the confirmation and then "OK".
        Assert.Equal({"表示されているテーブルを作成します。", "OK"}, Ui.Messages)
        Assert.Equal({"ITEM"}, tables)
        ' F110's field list starts with "*" before the table's columns, in table order.
        Assert.Equal({"*", "ID", "NAME", "PRICE"}, fields)
    End Sub

    <Fact>
    Public Sub GridRowsMoveDeleteClearAndTheTypeLocksSize()
        Dim names As New List(Of String), locked As New List(Of Boolean)
        Ui.Run(Sub()
                   Dim f As F100_CreateTable = Open("T" _
                           , New Object() {"A", "NUMBER"}, New Object() {"B", "NUMBER"}, New Object() {"C", "NUMBER"})
                   Dim g As DataGridView = Ui.Ctl(Of DataGridView)(f, "grdView")
                   Dim order As Action = Sub() names.Add(String.Join(",", g.Rows.Cast(Of DataGridViewRow) _
                           .Where(Function(r) Not r.IsNewRow).Select(Function(r) CStr(r.Cells(0).Value))))
                   ' Moving row A down and then up again gives B,A,C and then A,B,C, which shows
                   ' the selection follows the moved row.
                   g.Rows(0).Selected = True
                   Ui.Click(f, "btnDown") : order()
                   Ui.Click(f, "btnUp") : order()
                   g.ClearSelection() : g.Rows(1).Selected = True
                   ' Only the selected row B is deleted, leaving A,C.
                   Ui.Click(f, "btnDelete") : order()

                   g.Rows(0).Cells("clmSize").Value = "5"
                   ChooseType(g, "DATE")
                   locked.Add(g.Rows(0).Cells("clmSize").ReadOnly)
                   ' The size typed as "5" comes back as "", so choosing DATE clears it as well as
                   ' locking it.
                   names.Add(CStr(g.Rows(0).Cells("clmSize").Value))
                   ChooseType(g, "VARCHAR2")
                   ' Choosing VARCHAR2 unlocks the size again.
                   locked.Add(g.Rows(0).Cells("clmSize").ReadOnly)

                   Ui.Click(f, "btnClear")
                   ' After 画面をクリアー, one row is counted; the new-row line is not filtered out here.
                   names.Add(g.Rows.Count.ToString)
                   f.Close()
               End Sub)
        Assert.Equal({"B,A,C", "A,B,C", "A,C", "", "1"}, names)
        Assert.Equal({True, False}, locked)
        Assert.Equal({"選択されている行を削除します。", "画面をクリアーします。"}, Ui.Messages)
    End Sub

    <Fact>
    Public Sub RefusesBadDefinitions()
        ' ITEM exists, so the lowercase "item" case shows the existence check ignores case.
        Db.Exec(Db.Oracle, "CREATE TABLE ITEM (ID NUMBER)")
        Dim cases As New List(Of Tuple(Of String, Object(), String)) From {
            Tuple.Create("", New Object() {"A", "NUMBER"}, "作成テーブル名を入力してください。"),
            Tuple.Create("item", New Object() {"A", "NUMBER"}, "[item] は作成済みです。"),
            Tuple.Create("T", New Object() {"A", ""}, "[A]カラムのデータ型が設定されていません。"),
            Tuple.Create("T", New Object() {"A", "VARCHAR2"}, "[A]カラムのサイズを入力してください。"),
            Tuple.Create("T", New Object() {"A", "NUMBER", "", False, False, True, "1"}, "[A]カラムで、DEFAULT値が設定されていて、UNIQUEがチェックされていますが、" & vbCrLf & "この設定でよろしいですか。")}
        For Each c In cases
            Ui.Messages.Clear()
            ' A Cancel is queued for every case, but only the fifth message is a question.
            ' Clearing after each case keeps an unused Cancel from reaching the next one.
            Ui.Answers.Enqueue(DialogResult.Cancel)
            Ui.Run(Sub()
                       Dim f As F100_CreateTable = Open(c.Item1, c.Item2)
                       Ui.Click(f, "btnCreate")
                       f.Close()
                   End Sub)
            ' Each bad definition yields only its own message, with no confirmation before it.
            Assert.Equal({c.Item3}, Ui.Messages)
            Ui.Answers.Clear()
        Next

        Ui.Messages.Clear()
        Ui.Run(Sub()
                   ' "A" and "a" count as duplicates, and the message names the later one.
                   Dim f As F100_CreateTable = Open("T", New Object() {"A", "NUMBER"}, New Object() {"a", "NUMBER"})
                   Ui.Click(f, "btnCreate")
                   Dim g As DataGridView = Ui.Ctl(Of DataGridView)(f, "grdView")
                   ' Each bad size is typed, then the current cell moves away; the message is
                   ' expected on leaving, and CancelEdit then drops the text.
                   For Each s In {New String() {"VARCHAR2", "4001"}, New String() {"NUMBER", "2,2"}}
                       ChooseType(g, s(0))
                       f.ActiveControl = g
                       g.CurrentCell = g.Rows(0).Cells("clmSize")
                       g.BeginEdit(True)
                       g.EditingControl.Text = s(1)
                       g.CurrentCell = g.Rows(0).Cells("clmName")
                       g.CancelEdit()
                   Next
                   f.Close()
               End Sub)
        Assert.Equal({"複数個の[a]列が存在します。", "[Size]は 1～4000 の整数で入力してください。", "NUMBER型の[Size]の形式が不適切です。"}, Ui.Messages)
        ' After all the refusals, ITEM is still the only table.
        Assert.Equal({"ITEM"}, Db.Rows(Db.Oracle, "SELECT name FROM sqlite_master WHERE type = 'table'"))
    End Sub

    <Fact>
    Public Sub WritesKeyClauseQuotedDefaultAndCheck()
        Dim sql As String = Nothing
        Ui.Run(Sub()
                   Dim f As F100_CreateTable = Open("T2" _
                           , New Object() {"ID", "NUMBER", "5", True, True, True, "9", ""} _
                           , New Object() {"NM", "VARCHAR2", "20", False, True, False, "O'Neil", ""} _
                           , New Object() {"QTY", "INTEGER", "", False, False, False, "", "QTY > 0"})
                   Ui.Click(f, "btnCreate")
                   sql = Ui.Ctl(Of Label)(f, "lblTest").Text
                   f.Close()
               End Sub)
        ' The key column writes no DEFAULT, NOT NULL or UNIQUE even though they are set, and goes
        ' into the trailing PRIMARY KEY clause. The quote in O'Neil is doubled, INTEGER gets no
        ' size, and the check text is copied inside CHECK().
        Assert.Equal("CREATE TABLE T2 (ID NUMBER(5),NM VARCHAR2(20) DEFAULT 'O''Neil' NOT NULL,QTY INTEGER CHECK(QTY > 0), PRIMARY KEY(ID))", sql)
        Db.Exec(Db.Oracle, "INSERT INTO T2 (ID, QTY) VALUES (1, 2)")
        ' The insert leaves out NM, so the written DEFAULT supplies O'Neil.
        Assert.Equal({"1|O'Neil|2"}, Db.Rows(Db.Oracle, "SELECT * FROM T2"))
    End Sub
End Class
