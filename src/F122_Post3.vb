' Copies the chosen columns of the local Access table TF120 into a destination Oracle table,
' pairing each source column with a destination column picked by the user. At load, the source
' columns from CC.ListSelected are listed in numbered order beside an equally long list of empty
' numbered slots. A third list holds the destination table's field names. The select and deselect
' buttons move names between that third list and the slots, and _lidx tracks the current slot.
' Posting pairs slot i with source column i, reads the destination column types, optionally
' empties the destination table, inserts row by row with typed parameters, and commits once at the
' end.
Imports System.Data.OleDb
Imports System.Data.OracleClient

Public Class F122_Post3
    ''' <summary>
    ''' Oracle connection string for the destination, read from settings when the form is created.
    ''' </summary>
    Dim _cnst As String = My.Settings.CnSt
    ''' <summary>
    ''' Index of the current slot in lbxFieldTo, kept in step with its selection by
    ''' lbxFieldTo_SIChanged and moved by the select and deselect buttons.
    ''' </summary>
    Dim _lidx As Integer
    ''' <summary>
    ''' Row count of TF120 taken at load; Post uses it only to size the progress steps, not to limit
    ''' the copy.
    ''' </summary>
    Dim _record As Integer

    '   戻る
    Private Sub btnBack_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBack.Click
        Me.Close()
    End Sub

    '   選択済み解除
    Private Sub btnDisSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDisSelect.Click
        If lbxFieldTo.Items.Count < 1 Then
            Exit Sub
        End If
        Dim wstr As String = lbxFieldTo.SelectedItem.ToString

        With lbxFieldTo
            If wstr.Length < 6 Then
                Exit Sub
            Else
                ' Slot text is a number right-aligned in three characters, then two spaces, then
                ' the field name, e.g. "  1  CODE"; an empty slot such as "  1" is shorter than
                ' six characters, and keeping the first three restores that bare form.
                .Items(_lidx) = wstr.Substring(0, 3)
            End If
            ' Steps the selection back one slot so repeated clicks clear slots upward; at slot 0
            ' the selection stays put.
            If _lidx > 0 Then
                _lidx -= 1
                .SelectedIndex = _lidx
            End If
        End With

        ' Substring(5) skips the number and the two spaces, recovering the name, which goes back
        ' to the end of the available list.
        wstr = wstr.Substring(5).Trim
        With lbxFieldToAvailable
            .Items.Add(wstr)
            .SelectedIndex = .Items.Count - 1
        End With
    End Sub

    '   転記処理
    Private Sub btnPost_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPost.Click
        Try
            Post()
        Catch ex As Exception
            ' Post can leave the button disabled and the wait cursor set, so both are restored
            ' here before the error is shown.
            lblMsg.Text = "メッセージ ："
            Me.Cursor = Cursors.Default
            CC.ShowMsg(ex.Message, "EXC")
            btnPost.Enabled = True
        End Try
    End Sub

    '   選択
    Private Sub btnSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelect.Click
        If lbxFieldToAvailable.Items.Count < 1 Then
            Exit Sub
        End If
        ' Reads the slot at _lidx rather than the selection; a slot text longer than three
        ' characters already carries a name.
        Dim wstr As String = lbxFieldTo.Items(_lidx).ToString

        If wstr.Length > 3 Then             '   選択されているフィールドは選択できない
            CC.ShowMsg("選択済みフィールドへの上書きはできません。", "EXC")
            Exit Sub
        End If
        Dim wfld As String = lbxFieldToAvailable.SelectedItem.ToString      '   List-Cの要素

        With lbxFieldToAvailable
            Dim wInd As Integer = .SelectedIndex
            If wInd < 0 Then
                Exit Sub
            End If
            ' After removal the selection stays at the same position so the next name is ready; if
            ' the last item was removed it moves up one, and an emptied list keeps no selection.
            .Items.RemoveAt(wInd)
            If wInd < .Items.Count Then
                .SelectedIndex = wInd
            ElseIf .Items.Count > 0 Then
                .SelectedIndex = wInd - 1
            End If
        End With

        Dim wstr2 As String = (_lidx + 1).ToString.Trim
        ' Example: _lidx 11 gives "12", padded to " 12", so the slot becomes " 12  NAME"; the
        ' fixed width is what the Length and Substring(5) checks elsewhere rely on.
        wfld = Space(3 - wstr2.Length) & wstr2 & Space(2) & wfld
        With lbxFieldTo
            .Items(_lidx) = wfld
            ' Advances to the next slot so consecutive clicks fill slots in order; on the last
            ' slot the selection stays.
            If _lidx < .Items.Count - 1 Then
                _lidx += 1
                .SelectedIndex = _lidx
            End If
        End With
    End Sub

    '   フォームクロージング
    Private Sub Form_Closing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Runs on every close, including the Back button, so control always returns to F121_Post2.
        CC.Form120 = EF120.Frm122
        F121_Post2.Show()
    End Sub

    '   フォームロード
    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' CC.SetForm runs before InitializeForm fills the lists.
        CC.SetForm(Me)
        InitializeForm()
    End Sub

    '   選択済みリストボックスインデックスチェンジ(From)
    Private Sub lbxFieldFrom_SIChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbxFieldFrom.SelectedIndexChanged
        With lbxFieldFrom
            ' Clears any selection at once so this list is for display only; the -1 assignment
            ' raises the event again, and the guard stops it there.
            If .SelectedIndex >= 0 Then
                .SelectedIndex = -1
            End If
        End With
    End Sub

    '   選択済みリストボックスインデックスチェンジ(To)
    Private Sub lbxFieldTo_SIChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbxFieldTo.SelectedIndexChanged
        ' Also fires when code sets SelectedIndex, so _lidx follows both user clicks and the
        ' button moves.
        _lidx = lbxFieldTo.SelectedIndex
    End Sub

    '   複数ラジオボタン色設定コードの統一
    Private Sub RBtn_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoReplace.CheckedChanged, rdoAddData.CheckedChanged
        Dim rb As RadioButton = CType(sender, RadioButton)

        If rb.Checked Then
            rb.BackColor = COL_YLW
        Else
            rb.BackColor = COL_CTR
        End If
    End Sub

    '   フォーム初期化
    Private Sub InitializeForm()
        lblTable2.Text = CC.ToTable120

        '   転記元フィールドリストボックス設定
        With lbxFieldFrom
            .Items.Clear()
        End With
        With lbxFieldTo                             '   転記先フィールドリストボックス設定（選択済み）
            .Items.Clear()
        End With
        Dim wstr As String = String.Empty
        Dim wstr2 As String = String.Empty
        ' Adds one source entry and one empty slot per selected column with the same numbering, so
        ' row i of both lists corresponds to ListSelected(i).
        For i As Integer = 0 To CC.CntListSelected - 1
            wstr = (i + 1).ToString.Trim
            wstr2 = Space(3 - wstr.Length) & wstr & Space(2) & CC.ListSelected(i).Trim
            lbxFieldFrom.Items.Add(wstr2)
            lbxFieldTo.Items.Add(Space(3 - wstr.Length) & wstr)
        Next
        lbxFieldTo.SelectedIndex = 0

        '   転記先テーブルフィールドリストボックス群設定
        Dim lst As List(Of String) = CC.GetFieldList(CC.ToTable120)

        If lst.Count > 0 Then
            For i As Integer = 0 To lst.Count - 1
                lbxFieldToAvailable.Items.Add(lst.Item(i))
            Next
        End If

        _lidx = 0
        If lbxFieldToAvailable.Items.Count > 0 Then
            lbxFieldToAvailable.SelectedIndex = 0
        End If

        ' Fills the whole of TF120 only to count its rows; the count is shown and kept in _record.
        Using cn As New OleDbConnection(CC.PreCnStAc & CC.AccessOP) ' ローカル
            Dim ad As New OleDbDataAdapter("SELECT * FROM TF120", cn)
            Dim dt As New DataTable
            ad.Fill(dt)
            _record = dt.Rows.Count
            lblCntRecord.Text = _record.ToString
            ' Appending to the destination is the default mode.
            rdoAddData.Checked = True
            dt = Nothing
        End Using
    End Sub

    '   転記処理
    Private Sub Post()
        Dim cntSlct As Integer = CC.CntListSelected
        Dim progressStep As Integer

        '   転記先フィールド名リスト作成
        Dim wField As String = String.Empty
        Dim wmsg As String = String.Empty
        Dim wName As String = String.Empty
        ' Every slot must hold a name; the first empty one is reported by its 1-based number, and
        ' the method stops before any database is touched.
        For i As Integer = 0 To cntSlct - 1
            wName = lbxFieldTo.Items(i).ToString
            If wName.Length < 6 Then
                wmsg = "List-B" & "の " & (i + 1).ToString & " 番目のフィールド名が入力されていません。" _
                        & vbNewLine & vbNewLine & "他のフィールド名の入力も確認して、再実施してください。"
                CC.ShowMsg(wmsg, "EXC")
                Exit Sub
            End If
            wName = wName.Substring(5).Trim
            ' Double quotes make the names quoted identifiers, so Oracle matches them exactly as
            ' listed, including case.
            wField &= """" & wName & """" & ", "
        Next

        '   処理確認メッセージ(メッセージキャンセル)
        If CC.MsgCanceled("データを転記を実行します。") Then
            Exit Sub
        End If
        btnPost.Enabled = False                         '   転記処理ボタン不可時
        lblMsg.Text = "メッセージ ： 転記操作を開始"
        Application.DoEvents()
        '   末尾の不正文字を切り落とし！
        wField = wField.Trim
        ' Example: "A", "B", with a trailing space is trimmed, then its final comma is cut,
        ' leaving "A", "B".
        wField = wField.Substring(0, wField.Length - 1)
        Me.Cursor = Cursors.WaitCursor
        '   ノーマルフィールド名リスト[List-A]取得(ACCESS:TF120)
        Dim wSrc As String = String.Empty
        Dim wColName As String = String.Empty
        For i As Integer = 0 To cntSlct - 1
            wColName = CC.ListSelected(i).Trim
            ' Access names are bracketed; the order matches wField, so ordinal i lines up across
            ' the source reader, the type array and the insert parameters.
            wSrc &= "[" & wColName & "], "
        Next
        wSrc = wSrc.Trim
        wSrc = wSrc.Substring(0, wSrc.Length - 1)

        Dim cnA As New OleDbConnection(CC.PreCnStAc & CC.AccessOP)
        Dim drA As OleDbDataReader = Nothing
        Dim cn As OracleConnection = Nothing
        Try
            cnA.Open()

            '   TF120:Access(Local)SELECT用データリーダー取得
            Dim cmdA As New OleDbCommand("SELECT " & wSrc & " FROM TF120", cnA)
            drA = cmdA.ExecuteReader
            ' Step for the 10% progress messages, rounded up so they stay within 100%: 100 rows gives
            ' 10, 14 rows gives 2, and 0 rows gives 0, which is raised to 1.
            progressStep = CInt(Math.Ceiling(_record / 10))
            If progressStep < 1 Then progressStep = 1

            '   転記先(Oracle)接続
            cn = New OracleConnection(_cnst)
            cn.Open()

            '   転記先テーブルのフィールドタイプ配列作成
            '       先頭1レコードを SELECT して取得
            Dim type(cntSlct - 1) As String
            ' ROWNUM <= 1 keeps the probe to at most one row; only the column types are read
            ' through GetFieldType.
            Dim sql As String = "SELECT " & wField & " FROM " & CC.ToTable120 & " WHERE ROWNUM <= 1"
            Using cmd As New OracleCommand(sql, cn)
                Using dr As OracleDataReader = cmd.ExecuteReader
                    For i As Integer = 0 To cntSlct - 1
                        wColName = dr.GetFieldType(i).ToString             'フィールドタイプ名取得
                        If wColName.ToLower = "system.byte[]" Then      'BIN フィールド
                            type(i) = "BIN"
                        Else                                            'INT  DEC  CHR DAT TIM 
                            ' Takes the three letters after "System.": System.Decimal gives "DEC",
                            ' System.DateTime gives "DAT", and System.String gives "STR", which
                            ' falls to Case Else when inserting.
                            type(i) = wColName.Substring(7, 3).ToUpper
                        End If
                    Next
                    dr.Close()
                End Using
            End Using

            '   トランザクション開始
            Dim tran As OracleTransaction = cn.BeginTransaction   '   トランザクション定義

            '   「現在のデータを削除して転記」チェック時にテーブルの全データを削除（トランザクション対象）
            If rdoReplace.Checked Then
                '   転記先テーブルの全件 DELETE
                Dim cmd As New OracleCommand("DELETE FROM " & CC.ToTable120, cn)
                Using cmd
                    cmd.Transaction = tran              '   トランザクション取込
                    Try
                        cmd.ExecuteNonQuery()
                    Catch myException As Exception
                        ' On failure it closes the Access side, rolls back and resets the screen;
                        ' setting the objects to Nothing keeps the outer Catch from closing them
                        ' again.
                        drA.Close()
                        drA = Nothing
                        cnA.Close()
                        cnA = Nothing
                        tran.Rollback()                         '   ロールバック
                        cn.Close()
                        cn = Nothing
                        lblMsg.Text = "メッセージ ："
                        Application.DoEvents()
                        Me.Cursor = Cursors.Default
                        CC.ShowMsg(myException.Message, "EXC")
                        btnPost.Enabled = True
                        Exit Sub
                    End Try
                End Using
            End If

            '   INSERT INTO 転記先テーブル
            Dim strInsert As String = "INSERT INTO " & CC.ToTable120 & " (" & wField & ") VALUES ("
            Dim s As String
            For i As Integer = 0 To cntSlct - 1
                ' Placeholders are built with the same prefix and CC.PadLeft0 call as the
                ' parameter names below, so each placeholder matches its parameter.
                s = ":p_" & CC.PadLeft0(i.ToString, 3)
                strInsert &= s & ","
            Next
            strInsert = strInsert.Substring(0, strInsert.Length - 1)
            strInsert &= ")"

            ' 1-based row counter used in the error message and the progress display.
            Dim co As Integer = 1
            Do Until drA.Read = False
                ' A new command is built per row, so each row gets a fresh parameter set.
                Dim cmd As New OracleCommand(strInsert, cn)
                '   パラメータ追加
                Dim prmName As String
                For i As Integer = 0 To cntSlct - 1
                    prmName = "p_" & CC.PadLeft0(i.ToString, 3)
                    If drA.IsDBNull(i) Then         'NULL
                        cmd.Parameters.AddWithValue(prmName, DBNull.Value)
                        Continue For
                    End If
                    Dim value As Object = drA.Item(i)                     'データタイプに対応させて

                    Select Case type(i)
                        Case "DEC", "INT"
                            ' Non-numeric values are stored as NULL rather than failing the row.
                            If IsNumeric(value) Then
                                cmd.Parameters.AddWithValue(prmName, value)
                            Else
                                cmd.Parameters.AddWithValue(prmName, DBNull.Value)
                            End If
                        Case "DAT", "TIM"
                            Dim dt As Date
                            ' Dates are parsed from their text form; unparsable values become
                            ' NULL.
                            If Date.TryParse(value.ToString, dt) Then
                                cmd.Parameters.AddWithValue(prmName, dt)
                            Else
                                cmd.Parameters.AddWithValue(prmName, DBNull.Value)
                            End If
                        Case "BIN"
                            ' Binary data is copied as it is; text is converted with the system ANSI code page.
                            Dim buf() As Byte = If(TypeOf value Is Byte(), DirectCast(value, Byte()) _
                                    , System.Text.Encoding.Default.GetBytes(value.ToString))
                            cmd.Parameters.AddWithValue(prmName, buf)
                        Case Else
                            cmd.Parameters.AddWithValue(prmName, value)
                    End Select
                Next
                cmd.Transaction = tran              '   トランザクション取込
                Try
                    'パラメータ付きINSERTコマンドの実行
                    cmd.ExecuteNonQuery()
                Catch myException As Exception      'エラー発生
                    ' Rolling back here also undoes the DELETE of replace mode, since it ran in
                    ' the same transaction; the message names the failing row by co.
                    drA.Close()
                    drA = Nothing
                    cnA.Close()
                    cnA = Nothing
                    tran.Rollback()                         '   ロールバック
                    cn.Close()
                    cn = Nothing
                    lblMsg.Text = "メッセージ ："
                    Application.DoEvents()
                    Me.Cursor = Cursors.Default
                    wmsg = co.ToString & " 番目のデータ転記の操作中にエラーが発生しました。" _
                            & vbNewLine & vbNewLine & myException.Message
                    CC.ShowMsg(wmsg, "EXC")
                    btnPost.Enabled = True
                    Exit Sub
                End Try
                cmd = Nothing

                '   進捗表示
                If co Mod progressStep = 0 Then
                    lblMsg.Text = "メッセージ ：" & ((co \ progressStep) * 10).ToString & " ％まで、転記終了"
                    Application.DoEvents()
                End If
                co += 1
            Loop

            ' The Access side is released before the Oracle commit.
            drA.Close()
            drA = Nothing
            cnA.Close()
            cnA = Nothing

            '   トランザクション終了
            tran.Commit()                                   '   コミット()
        Catch
            ' Closes what is still open; closing the destination also rolls back its transaction.
            If drA IsNot Nothing Then drA.Close()
            ' Each close is guarded because the inner handlers set these objects to Nothing.
            If cnA IsNot Nothing Then cnA.Close()
            If cn IsNot Nothing Then cn.Close()
            ' Rethrows to btnPost_Click, which resets the label, cursor and button.
            Throw
        End Try
        ' Reached only after the commit succeeds.
        cn.Close()
        cn = Nothing
        lblMsg.Text = "メッセージ ："
        Application.DoEvents()
        Me.Cursor = Cursors.Arrow
        CC.ShowMsg("OK  ", "INF")
        btnPost.Enabled = True                          '   転記処理ボタン可
    End Sub

End Class
