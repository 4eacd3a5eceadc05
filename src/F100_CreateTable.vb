' Lets the user define a new table's columns in a grid (name, type, size, primary key, NOT NULL,
' UNIQUE, default, check), builds an Oracle CREATE TABLE statement from them and runs it. A create
' request flows from btnCreate_Click through CheckTxtTable, GetLstColumn (which reads each row
' into an SColumn and validates it with ExistSameColumn and CheckSColumn), then GetSql (one
' GetSqlDetail clause per column plus one GetSqlPKey clause for the collected key names), and
' finally CreateTable. While rows are edited, the type combo cells get their items on row add, and
' the type editing control is hooked so that SetDgvColumn unlocks or locks the Size cell;
' _editctrl and _gridRI carry that hook between events. Size input is checked in CellValidating.
' The up, down and delete buttons move rows while the grid's new-row placeholder stays last.
Imports System.Data.OracleClient

Public Class F100_CreateTable

    ''' <summary>
    ''' One grid row's settings as read by GetLstColumn; the string fields hold trimmed text, and an
    ''' empty string means the setting was left blank.
    ''' </summary>
    Private Structure SColumn
        Public clmname As String
        Public clmtype As String
        Public dsize As String
        Public pkey As Boolean
        Public notnull As Boolean
        Public unique As Boolean
        Public def As String
        Public check As String
    End Structure

#Region "定数 - Constant"

    ''' <summary>
    ''' Grid column names used as cell keys in drw.Cells(...); they must match the Name of the
    ''' grid's columns.
    ''' </summary>
    Const CLM_CHK As String = "clmCheck"
    Const CLM_DEF As String = "clmDefault"
    Const CLM_NAM As String = "clmName"
    Const CLM_NNL As String = "clmNNull"
    Const CLM_PKY As String = "clmPKey"
    Const CLM_SIZ As String = "clmSize"
    Const CLM_TYP As String = "clmType"
    Const CLM_UNQ As String = "clmUniq"

    ''' <summary>
    ''' SQL keywords that GetSqlDetail appends to a column clause.
    ''' </summary>
    Const STR_DEF As String = "DEFAULT"
    Const STR_NNL As String = "NOT NULL"
    Const STR_PKY As String = "PRIMARY KEY"
    Const STR_UNQ As String = "UNIQUE"

    Const TYP_BFL As String = "BFILE"
    Const TYP_BLO As String = "BLOB"
    Const TYP_CHR As String = "CHAR"
    Const TYP_CLO As String = "CLOB"
    Const TYP_DAT As String = "DATE"
    Const TYP_INT As String = "INTEGER"
    Const TYP_LNG As String = "LONG"
    Const TYP_NCH As String = "NCHAR"
    Const TYP_NCL As String = "NCLOB"
    Const TYP_NUM As String = "NUMBER"
    Const TYP_NVC As String = "NVARCHAR2"
    Const TYP_RAW As String = "RAW"
    Const TYP_TST As String = "TIMESTAMP"
    Const TYP_VCH As String = "VARCHAR2"

    ''' <summary>
    ''' The type list that every clmType combo cell receives, in this drop-down order.
    ''' </summary>
    Private ReadOnly TYPCOL() As String = { _
            TYP_NUM, TYP_INT _
            , TYP_CHR, TYP_NCH, TYP_VCH, TYP_NVC _
            , TYP_DAT _
            , TYP_BFL, TYP_BLO, TYP_CLO, TYP_LNG, TYP_NCL, TYP_TST, TYP_RAW}

#End Region

#Region "フィールド - Field"

    ''' <summary>
    ''' Connection string read once, when the form is constructed; CreateTable opens a new
    ''' connection with it for each statement.
    ''' </summary>
    Private _cnst As String = My.Settings.CnSt
    ''' <summary>
    ''' _editctrl is the type combo editing control while dgvCbx_SIChanged is attached to it.
    ''' _gridRI is that cell's row index, and it stays -1 until the first type edit.
    ''' </summary>
    Private _editctrl As DataGridViewComboBoxEditingControl
    Private _gridRI As Integer = -1

#End Region

#Region "プロパティ - Property"

    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            ' 仮初期値
            Dim cp As CreateParams = MyBase.CreateParams
            ' System.Windows.Forms.Form.CreateParams
            cp.ClassStyle = cp.ClassStyle Or &H200
            ' Win32定数 CS_NOCLOSE = 0x200
            Return cp
        End Get
    End Property

#End Region

#Region "イベント - Event"

    Private Sub btnBack_Click(ByVal sender As Object _
            , ByVal e As System.EventArgs) Handles btnBack.Click
        Me.Close()
    End Sub
    Private Sub btnClear_Click(ByVal sender As System.Object _
            , ByVal e As System.EventArgs) Handles btnClear.Click
        ' The grid is cleared only when CC.MsgCanceled returns False.
        If Not CC.MsgCanceled("画面をクリアーします。") Then ClearForm()

    End Sub
    Private Sub btnCreate_Click(ByVal sender As System.Object _
            , ByVal e As System.EventArgs) Handles btnCreate.Click
        '2009/xx/xx 

        lblTest.Text = String.Empty

        Dim table As String, strsql As String, ls As List(Of SColumn)

        ' Each step below exits early when it fails, and each helper has already shown its own
        ' message before returning.
        table = txtTable.Text.Trim
        If Not CheckTxtTable(table) Then Exit Sub

        ls = GetLstColumn() : If ls.Count = 0 Then Exit Sub

        strsql = GetSql(ls, table) : If strsql.Length = 0 Then Exit Sub
        ' The statement is placed in lblTest before the confirmation is asked.
        lblTest.Text = strsql

        If Not CC.MsgCanceled("表示されているテーブルを作成します。") Then
            ' CreateTable handles its own errors without rethrowing, so the form is cleared
            ' whether or not the create succeeded.
            CreateTable(strsql) : ClearForm()
        End If

    End Sub
    Private Sub btnDelete_Click(ByVal sender As System.Object _
            , ByVal e As System.EventArgs) Handles btnDelete.Click
        '2009/02/xx 

        Dim ri As Integer = grdView.SelectedRows(0).Index
        ' Rows.Count includes the new-row placeholder at the end. With 3 data rows, Count is 4, so
        ' selecting the placeholder (ri 3) gives 4 < 5 and nothing is deleted.
        If ri < 0 OrElse grdView.Rows.Count < ri + 2 Then _
                Exit Sub ' 選択行が<blank>になる行 OK if...

        ' 2009/02/xx 
        If CC.MsgCanceled("選択されている行を削除します。") Then Exit Sub

        grdView.Rows.RemoveAt(ri)

        Dim ct As Integer = grdView.Rows.Count
        ' Only runs if at least one data row is left. The row that took the deleted one's place is
        ' selected, or the one before it if the last data row was removed: with 3 data rows,
        ' deleting ri 2 leaves ct 3, and because ri = ct - 1, row 1 is selected.
        If 1 < ct Then grdView.Rows( _
                If(ri = ct - 1, ri - 1, ri)).Selected = True

        ' Keeps focus on the button so that several rows can be deleted in a row.
        btnDelete.Focus()

    End Sub
    Private Sub btnDown_Click(ByVal sender As System.Object _
            , ByVal e As System.EventArgs) Handles btnDown.Click

        Dim ri As Integer = _
                grdView.SelectedRows(0).Index, ct As Integer = grdView.Rows.Count
        If ri = -1 Then Exit Sub
        ' ct - 2 is the last data row, so it has no data row below it to swap with.
        If ri = ct - 2 Then Exit Sub ' Blank Rowだから

        Dim drw As DataGridViewRow

        ' The row below is taken out and reinserted at ri, so the selected row ends up at ri + 1.
        drw = grdView.Rows(ri + 1)
        grdView.Rows.RemoveAt(ri + 1)
        grdView.Rows.Insert(ri, drw)

        Dim intFrst As Integer = grdView.FirstDisplayedScrollingRowIndex()
        ' Assumes 16 visible rows. If the moved row falls below the last visible one, the grid
        ' scrolls so that it becomes the bottom row: with first 0 and ri 15, row 16 is past 15, so
        ' first becomes 1.
        If intFrst + 16 - 1 < ri + 1 Then _
                grdView.FirstDisplayedScrollingRowIndex = ri + 2 - 16

        grdView.ClearSelection()
        ' Reselecting raises SelectionChanged, which may disable btnDown once the row reaches the
        ' last data position; that is why focus falls back to btnUp.
        grdView.Rows(ri + 1).Selected = (ri < ct - 2)

        If btnDown.Enabled Then btnDown.Focus() Else btnUp.Focus()

    End Sub
    Private Sub btnUp_Click(ByVal sender As System.Object _
            , ByVal e As System.EventArgs) Handles btnUp.Click

        Dim ri As Integer = grdView.SelectedRows(0).Index
        If ri < 1 Then Exit Sub

        Dim drw As DataGridViewRow

        ' The row above is taken out and reinserted at ri, so the selected row moves up to ri - 1,
        ' and the grid scrolls up if that row is above the first displayed row.
        drw = grdView.Rows(ri - 1)
        grdView.Rows.RemoveAt(ri - 1)
        grdView.Rows.Insert(ri, drw)

        Dim intFrst As Integer = grdView.FirstDisplayedScrollingRowIndex()
        If ri - 1 < intFrst Then grdView.FirstDisplayedScrollingRowIndex = ri - 1

        grdView.ClearSelection()
        grdView.Rows(ri - 1).Selected = True

        If btnUp.Enabled Then btnUp.Focus() Else btnDown.Focus()

    End Sub
    Private Sub Form_Closing(ByVal sender As Object _
            , ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' Every way of closing this form shows F050_Menu again.
        F050_Menu.Show()
    End Sub
    Private Sub Form_Load(ByVal sender As System.Object _
            , ByVal e As System.EventArgs) Handles MyBase.Load
        '-- Form共通(初期表示位置,Iconの設定) --
        CC.SetForm(Me)

        '-- Form初期設定 2009/02/xx
        InitializeForm()

    End Sub
    Private Sub grdView_CellEnter(ByVal sender As Object _
            , ByVal e As DataGridViewCellEventArgs) Handles grdView.CellEnter
        ' F4 opens the type drop-down as soon as the cell is entered.
        If e.ColumnIndex = clmType.Index Then
            SendKeys.Send("{F4}") 'OK! Convenience!? Diabolismus!?
        End If
    End Sub
    Private Sub grdView_CellValidating(ByVal sender As Object _
            , ByVal e As DataGridViewCellValidatingEventArgs) _
            Handles grdView.CellValidating
        'Size入力のcolumnの場合の処理

        If e.ColumnIndex = clmSize.Index Then
            ' When btnBack is the active control, the size check is skipped, so leaving the form
            ' raises no size message and no cancel.
            If Me.ActiveControl.Name = "btnBack" Then Exit Sub
            CheckDgvClmSize(e.RowIndex, e) : Exit Sub
        End If
    End Sub
    Private Sub grdView_RowsAdded(ByVal sender As Object _
            , ByVal e As EventArgs) _
            Handles grdView.RowsAdded, grdView.UserAddedRow

        ' The row at Count - 2 is the last row before the new-row placeholder. clmType has no item
        ' list of its own, so each new row's type cell gets its choices here. Mono raises only
        ' UserAddedRow for a row the user adds, .NET both, so a cell that has its choices is left.
        Dim ct As Integer = grdView.Rows.Count
        ' At least one data row exists besides the placeholder.
        If 1 < ct Then
            Dim drw As DataGridViewRow = grdView.Rows(grdView.Rows.Count - 2)
            SetItems2DgvComboTypeCell(drw.Cells(CLM_TYP))
        End If

    End Sub
    Private Sub grdView_SelectionChanged(ByVal sender As Object _
            , ByVal e As System.EventArgs) Handles grdView.SelectionChanged

        ' idx is -1 when only the placeholder is left or nothing is selected, and EnableBtnUpDown
        ' then disables all three buttons.
        Dim idx As Integer = If(1 < grdView.Rows.Count _
                AndAlso 0 < grdView.SelectedRows.Count _
                , grdView.SelectedRows(0).Index, -1)
        EnableBtnUpDown(idx)

    End Sub
    Private Sub TB_Enter(ByVal sender As System.Object _
            , ByVal e As System.EventArgs) Handles txtTable.Enter
        DirectCast(sender, TextBox).SelectAll()
    End Sub
    Private Sub TB_KeyDown(ByVal sender As System.Object _
            , ByVal e As KeyEventArgs) Handles txtTable.KeyDown
        CC.CtrlKeyDown(Me, e) 'OK!
    End Sub

#End Region

#Region "メソッド - Method"

    ''' <summary>
    ''' Validates one column before it joins the list; returning False makes GetLstColumn discard
    ''' everything. The first two branches reject the column: a missing type, or an empty size for
    ''' NVARCHAR2, VARCHAR2 or RAW (CHAR or NUMBER with no size pass). The third lets the user
    ''' decide. Every branch first selects the offending row, vidx.
    ''' </summary>
    Private Function CheckSColumn(ByVal vidx As Integer _
            , ByVal vclm As SColumn) As Boolean

        Dim bln As Boolean = True

        Dim typ As String = vclm.clmtype
        Dim ssz As String = vclm.dsize
        Dim snm As String = "[" & vclm.clmname & "]カラム"

        If typ.Length = 0 Then

            bln = False
            grdView.ClearSelection() : grdView.Rows(vidx).Selected = True
            CC.ShowMsg(snm & "のデータ型が設定されていません。", "EXC")

        ElseIf (typ = TYP_NVC Or typ = TYP_VCH Or typ = TYP_RAW) AndAlso 0 = ssz.Length Then

            bln = False
            grdView.ClearSelection() : grdView.Rows(vidx).Selected = True
            CC.ShowMsg(snm & "のサイズを入力してください。", "EXC")

        ElseIf 0 < vclm.def.Length And vclm.unique Then
            ' 2009/xx/xx

            grdView.ClearSelection() : grdView.Rows(vidx).Selected = True

            Dim msg As String = snm & "で、DEFAULT値が設定されていて、" _
                    & "UNIQUEがチェックされていますが、" & vbCrLf & "この設定でよろしいですか。"

            ' OK keeps the column with both a default and UNIQUE; Cancel, the default button,
            ' rejects it.
            bln = (MessageBox.Show(msg, "Oracle DB", MessageBoxButtons.OKCancel _
                    , MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = _
                    Windows.Forms.DialogResult.OK)

        End If

        Return bln

    End Function
    ''' <summary>
    ''' Returns False, with focus moved to the name box, when the name is empty or the table already
    ''' exists.
    ''' </summary>
    Private Function CheckTxtTable(ByVal table As String) As Boolean
        '2009/xx/xx

        Dim bln As Boolean = True

        If table.Length = 0 Then
            CC.ShowMsg("作成テーブル名を入力してください。", "EXC")
            txtTable.Focus()
            bln = False
            GoTo DONE
        End If

        If ExistTableInDb(table) Then
            '上のメソッド内にてメッセージを表示している

            txtTable.Focus()
            bln = False
        End If

DONE:
        Return bln

    End Function
    Private Function ExistSameColumn( _
            ByVal lstColumn As List(Of SColumn), ByVal clmname As String) As Boolean

        Dim bln As Boolean = False

        For i As Integer = 0 To lstColumn.Count - 1
            ' The comparison ignores case, so "ID" and "id" count as duplicates.
            If clmname.ToLower = lstColumn(i).clmname.ToLower Then
                bln = True : Exit For
            End If
        Next

        Return bln

    End Function
    ''' <summary>
    ''' Any failure while listing the tables returns True, so a table is never created when its
    ''' existence could not be checked.
    ''' </summary>
    Private Function ExistTableInDb(ByVal table As String) As Boolean

        Dim bln As Boolean = False

        Try
            Dim lstTable As List(Of String) = CC.GetTableList()

            For i As Integer = 0 To lstTable.Count - 1
                If lstTable(i).ToLower = table.ToLower Then
                    CC.ShowMsg("[" & table & "] は作成済みです。", "EXC")
                    bln = True : Exit For
                End If
            Next

        Catch ex As Exception
            bln = True
            CC.ShowMsg(ex.Message, "EXC")
        End Try

        Return bln

    End Function
    ''' <summary>
    ''' Walks every row, the placeholder included; a row whose processed name is empty is skipped. A
    ''' duplicate name, a failed CheckSColumn or an exception empties the list, so callers only need
    ''' to test Count.
    ''' </summary>
    Private Function GetLstColumn() As List(Of SColumn)
        'こんなメソッド要らない(!?)ようなもんだな...

        Dim lst As New List(Of SColumn)
        Dim drw As DataGridViewRow
        Dim clmname As String

        Try
            ' SColumn is a structure, so lst.Add stores a copy. Every field is reassigned before
            ' each Add, so reusing sclm leaves no values from an earlier row.
            Dim sclm As SColumn

            For i As Integer = 0 To grdView.Rows.Count - 1
                drw = grdView.Rows(i)

                clmname = CC.RemoveSpace(CC.NullCheck(drw.Cells(CLM_NAM).Value))
                If 0 < clmname.Length Then

                    If Not ExistSameColumn(lst, clmname) Then
                        '2008/10/xx'実行しなくても、DB側でエラーになる

                        With sclm
                            .clmname = clmname
                            .clmtype = CC.NullCheck(drw.Cells(CLM_TYP).Value)
                            ' Convert.ToBoolean returns False for Nothing, so a checkbox cell that
                            ' was never touched counts as unchecked.
                            .pkey = Convert.ToBoolean(drw.Cells(CLM_PKY).Value)
                            .dsize = CC.NullCheck(drw.Cells(CLM_SIZ).Value).Trim
                            .notnull = Convert.ToBoolean(drw.Cells(CLM_NNL).Value)
                            .unique = Convert.ToBoolean(drw.Cells(CLM_UNQ).Value)
                            .def = CC.NullCheck(drw.Cells(CLM_DEF).Value).Trim
                            .check = CC.NullCheck(drw.Cells(CLM_CHK).Value).Trim
                        End With
                        If Not CheckSColumn(i, sclm) Then
                            lst.Clear() : Return lst
                        End If
                        lst.Add(sclm)

                    Else

                        lst.Clear()
                        CC.ShowMsg("複数個の[" & clmname & "]列が存在します。", "EXC")
                        Return lst
                    End If
                End If
            Next
            If lst.Count = 0 Then
                CC.ShowMsg("カラム設定に有効なデータがありません。", "EXC")
            End If
        Catch ex As Exception
            CC.ShowMsg(ex.Message, "EXC")
            lst.Clear()
        End Try

        Return lst

    End Function
    ''' <summary>
    ''' Each column clause is followed by a comma; the last comma is cut and the key clause is added
    ''' before the closing paren. Example: id NUMBER(10) as key plus name VARCHAR2(20) NOT NULL
    ''' gives "CREATE TABLE t (id NUMBER(10),name VARCHAR2(20) NOT NULL, PRIMARY KEY(id))".
    ''' </summary>
    Private Function GetSql(ByVal lstColumn As List(Of SColumn) _
            , ByVal table As String) As String

        Dim strsql As String = "CREATE TABLE " & table & " ("
        Dim lstPK As New List(Of String)
        Dim rowct As Integer = 0
        Dim sclm As SColumn

        For i As Integer = 0 To lstColumn.Count - 1
            ' A column whose clause throws is left out and not counted; if no column succeeds, an
            ' empty string is returned and btnCreate_Click stops.
            Try
                sclm = lstColumn(i) : strsql &= GetSqlDetail(sclm, lstPK) & ","
                rowct += 1
            Catch
            End Try
        Next

        If 0 < rowct Then

            strsql = strsql.Substring(0, strsql.Length - 1)

            If 0 < lstPK.Count Then
                strsql &= GetSqlPKey(lstPK) & ")"
            Else
                strsql &= ")"
            End If

        Else
            strsql = String.Empty
        End If

        Return strsql

    End Function
    ''' <summary>
    ''' For a key column, only its name goes into lstPK, for the table-level PRIMARY KEY clause; its
    ''' default, NOT NULL and UNIQUE are left out. A CHECK is appended either way.
    ''' </summary>
    Private Function GetSqlDetail(ByVal vclm As SColumn _
            , ByRef lstPK As List(Of String)) As String

        Dim strSql As String = vclm.clmname & " " & vclm.clmtype

        If 0 < vclm.dsize.Length Then strSql &= "(" & vclm.dsize & ")"

        If vclm.pkey Then
            lstPK.Add(vclm.clmname)

        Else

            If 0 < vclm.def.Length Then
                'Default値(定数)

                strSql &= " " & STR_DEF & " "
                ' Only INTEGER and NUMBER defaults go in as written; every other type, DATE
                ' included, gets a quoted literal with its quotes doubled, so O'Neil becomes
                ' 'O''Neil'.
                Select Case vclm.clmtype
                    Case TYP_INT, TYP_NUM ' Number数値型
                        strSql &= vclm.def
                    Case Else '文字列型
                        strSql &= "'" & vclm.def.Replace("'", "''") & "'"
                End Select
            End If

            If vclm.notnull Then strSql &= " " & STR_NNL
            If vclm.unique Then strSql &= " " & STR_UNQ
        End If

        If 0 < vclm.check.Length Then
            strSql &= " " & "CHECK(" & vclm.check & ")"
        End If

        Return strSql

    End Function
    ''' <summary>
    ''' Builds ", PRIMARY KEY(a,b)" in grid order. The leading comma is there because the clause
    ''' follows the last column clause. It is only called with a non-empty list, so the comma cut
    ''' always removes a separator.
    ''' </summary>
    Private Function GetSqlPKey(ByVal lstPK As List(Of String)) As String
        '以下の書式
        'primary key(cust_id)

        Dim stringValue As String = ", PRIMARY KEY("
        For i As Integer = 0 To lstPK.Count - 1
            stringValue &= lstPK(i) & ","
        Next
        stringValue = stringValue.Substring(0, stringValue.Length - 1) & ")"
        Return stringValue
    End Function
    Private Function IsProperNumber(ByVal sizeval As String) As Boolean

        '戻り値：不適切の場合、False
        Dim bln As Boolean = True

        ' Accepted forms are "p" with p not 0, or "p,s" with p greater than s. "10,2" passes,
        ' while "2,2", "0", "1,2,3" and a "p,s" beyond Int32 fail.
        Dim sz() As String = sizeval.Split(New Char() {","c})
        Dim p As Integer, s As Integer

        If sz.Length = 1 Then

            If Not CC.IsDigit(sz(0).Trim) _
                    OrElse sz(0).Trim = "0" Then _
                    bln = False

        ElseIf sz.Length = 2 Then

            ' CC.IsDigit is checked on both parts before TryParse, and TryParse also fails on
            ' values too large for Int32.
            If Not CC.IsDigit(sz(0).Trim) OrElse _
                    Not CC.IsDigit(sz(1).Trim) Then

                bln = False

            ElseIf Not Integer.TryParse(sz(0), p) OrElse Not Integer.TryParse(sz(1), s) OrElse p <= s Then
                bln = False
            End If

        Else
            bln = False
        End If

        Return bln

    End Function
    ''' <summary>
    ''' An empty size is accepted here; CheckSColumn enforces the required sizes at create time. The
    ''' type comes from the type cell's committed value. Character and RAW sizes must be integers
    ''' from 1 to 4000 for VARCHAR2/NVARCHAR2, or 1 to 2000 for the others: "4001" on VARCHAR2, "0"
    ''' and "abc" are all rejected. Setting e.Cancel keeps the user in the cell.
    ''' </summary>
    Private Sub CheckDgvClmSize(ByVal ridx As Integer _
            , ByVal e As DataGridViewCellValidatingEventArgs)
        'Size入力のcolumnの場合

        Dim drw As DataGridViewRow = grdView.Rows(ridx)

        Dim vlu As String = CC.NullCheck(e.FormattedValue).Trim
        If vlu.Length = 0 Then Exit Sub

        Dim typ As String = CC.NullCheck(drw.Cells(CLM_TYP).Value)
        Dim mlen As Integer

        Dim flg As Boolean, ml As Integer, msg As String

        ' Types outside these cases get no check; SetDgvColumn makes their Size cell read-only.
        Select Case typ

            Case TYP_CHR, TYP_NCH, TYP_NVC, TYP_VCH, TYP_RAW

                If typ = TYP_VCH Or typ = TYP_NVC Then
                    mlen = 4000
                Else
                    mlen = 2000
                End If
                ml = 0 : flg = Integer.TryParse(vlu, ml)
                If flg Then
                    If ml <= 0 Then
                        flg = False
                    ElseIf mlen < ml Then
                        flg = False
                    End If
                End If
                '<Length>の単位は"文字数"だとしたら、"Integer"型を超える文字列は無理だ

                If Not flg Then
                    msg = "[Size]は 1～" & mlen.ToString & " の整数で入力してください。"
                    CC.ShowMsg(msg, "EXC") : e.Cancel = True
                End If

            Case TYP_NUM
                If Not IsProperNumber(vlu) Then
                    CC.ShowMsg("NUMBER型の[Size]の形式が不適切です。", "EXC")
                    e.Cancel = True
                End If

        End Select

    End Sub
    Private Sub ClearForm()
        grdView.Rows.Clear() : txtTable.Focus()
    End Sub
    Private Sub CreateTable(ByVal sql As String)
        '2009/0x/xx

        Try
            ' One connection per statement, closed by Using even if ExecuteNonQuery throws; errors
            ' are shown rather than rethrown.
            Using cn As New OracleConnection(_cnst)

                cn.Open()

                Using cmd As New OracleCommand(sql, cn)
                    cmd.ExecuteNonQuery()
                End Using

                cn.Close()

            End Using
            CC.ShowMsg("OK", "INF")
        Catch ex As Exception
            CC.ShowMsg(ex.Message, "EXC")
        End Try

    End Sub
    ''' <summary>
    ''' Data rows are 0 to Count - 2, and Count - 1 is the placeholder. With 3 data rows (Count 4):
    ''' idx 0 disables Up only, idx 2 disables Down only, and idx 3 or -1 disables all three
    ''' buttons.
    ''' </summary>
    Private Sub EnableBtnUpDown(ByVal idx As Integer)
        '2009/02/xx

        If idx = 0 Then

            btnUp.Enabled = False
            ' With a single data row (Count 2), there is nothing below it to move to.
            btnDown.Enabled = If(grdView.Rows.Count <= 2, False, True)
            btnDelete.Enabled = True

        ElseIf idx < 0 OrElse grdView.Rows.Count - 2 < idx Then

            btnUp.Enabled = False : btnDown.Enabled = False : btnDelete.Enabled = False

        ElseIf idx = grdView.Rows.Count - 2 Then
            btnUp.Enabled = True : btnDown.Enabled = False : btnDelete.Enabled = True
        Else
            btnUp.Enabled = True : btnDown.Enabled = True : btnDelete.Enabled = True
        End If

    End Sub
    Private Sub InitializeForm()

        lblTest.Visible = False

        EnableBtnUpDown(-1)

    End Sub
    ''' <summary>
    ''' The cast requires a combo cell. A cell that already has items is left alone, so RowsAdded
    ''' and UserAddedRow both firing for one row do not add the list twice.
    ''' </summary>
    Private Sub SetItems2DgvComboTypeCell( _
            ByVal vcell As DataGridViewCell)

        Dim cel As DataGridViewComboBoxCell

        cel = DirectCast(vcell, DataGridViewComboBoxCell)
        If 0 < cel.Items.Count Then Exit Sub
        For i As Integer = 0 To TYPCOL.Length - 1
            cel.Items.Add(TYPCOL(i))
        Next

    End Sub
    ''' <summary>
    ''' Size is editable only for the types that take one. For the other types it is locked, shaded
    ''' and emptied, because GetSqlDetail appends any non-empty size as "(size)".
    ''' </summary>
    Private Sub SetDgvColumn(ByVal ridx As Integer, ByVal vtype As String)
        'vtype: 事実(!?)上の必須項目

        Dim drw As DataGridViewRow = grdView.Rows(ridx)

        Select Case vtype

            Case TYP_CHR, TYP_NCH, TYP_NUM, TYP_NVC, TYP_VCH, TYP_RAW
                drw.Cells(CLM_SIZ).ReadOnly = False
                drw.Cells(CLM_SIZ).Style.BackColor = CC.COL_WIN

            Case Else
                drw.Cells(CLM_SIZ).ReadOnly = True
                drw.Cells(CLM_SIZ).Style.BackColor = CC.COL_CTR
                drw.Cells(CLM_SIZ).Value = String.Empty

        End Select

    End Sub

    Private Sub grdView_EditCtrlShow(ByVal sender As Object _
            , ByVal e As DataGridViewEditingControlShowingEventArgs) _
            Handles grdView.EditingControlShowing
        ' Hooks only the type column's combo. The grid reuses its editing control, so CellEndEdit
        ' must detach the handler; otherwise handlers would pile up, and other combo columns would
        ' wrongly trigger SetDgvColumn.
        If TypeOf e.Control Is DataGridViewComboBoxEditingControl AndAlso _
                grdView.CurrentCell.OwningColumn.Name = CLM_TYP Then
            _editctrl = DirectCast(e.Control, DataGridViewComboBoxEditingControl)
            _gridRI = grdView.CurrentCellAddress.Y
            AddHandler _editctrl.SelectedIndexChanged, AddressOf dgvCbx_SIChanged
        End If

    End Sub
    Private Sub grdView_CellEndEdit(ByVal sender As Object _
            , ByVal e As DataGridViewCellEventArgs) Handles grdView.CellEndEdit
        If _editctrl IsNot Nothing Then
            RemoveHandler _editctrl.SelectedIndexChanged, AddressOf dgvCbx_SIChanged
            _editctrl = Nothing
        End If

    End Sub
    Private Sub dgvCbx_SIChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim combo As DataGridViewComboBoxEditingControl = DirectCast(sender, DataGridViewComboBoxEditingControl)
        ' Runs on each pick in the drop-down, before the value is committed, so the Size cell
        ' changes at once for row _gridRI.
        SetDgvColumn(_gridRI, combo.SelectedItem.ToString)

    End Sub


#End Region

End Class
