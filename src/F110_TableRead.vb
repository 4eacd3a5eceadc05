' Lets the user pick an Oracle table and its columns, builds a SELECT statement from that choice,
' and after checking the statement opens a viewer form with it. The table list, column list,
' DISTINCT combo and condition box all feed PutSQL, which rewrites txtSQL only while chkAutoSql is
' checked. Typing in txtSQL directly unchecks chkAutoSql, which hands control of the SQL text to
' the user. The two Boolean flags let changes made by code to the combo and the SQL box skip their
' handlers. On Read the SQL is validated, run once by CheckBeforeRead to count its rows, and the
' count, SQL and table name are set on F111_TableView before it is shown modally.
Imports System.Data.OracleClient

Public Class F110_TableRead
    ''' <summary>
    ''' While False, cbxSelect index changes do not call PutSQL; InitializeForm clears it only while
    ''' the combo is being filled.
    ''' </summary>
    Private _bCbxSelect As Boolean
    Private _cnst As String = My.Settings.CnSt
    ''' <summary>
    ''' The flag is False only while this form's own code writes or clears txtSQL, so those writes
    ''' leave chkAutoSql checked.
    ''' </summary>
    Private _eventTb As Boolean = True          'txtSQL.TextChangedイベント実行用

    ''' <summary>
    ''' 戻るボタンクリック時の処理
    ''' </summary>
    Private Sub btnBack_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBack.Click

        ' Closing this form raises FormClosing, which shows the menu form again.
        Me.Close()

    End Sub

    ''' <summary>
    ''' SQLクリアボタンクリック時の処理
    ''' </summary>
    Private Sub btnClearSQL_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClearSQL.Click
        'SQLテキストクリア
        _eventTb = False
        ' With the flag lowered, clearing the text does not switch off automatic SQL building.
        Me.txtSQL.Clear()
        _eventTb = True
        If Me.chkAutoSql.Checked Then
            'チェックボックスのチェックをクリア
            For itm As Integer = 0 To Me.lbxField.Items.Count - 1
                ' With nothing checked, PutSQL produces an empty string, so the SQL box stays
                ' empty.
                Me.lbxField.SetItemChecked(itm, False)
            Next
        End If

    End Sub

    ''' <summary>
    ''' 読出しボタンクリック時の処理
    ''' テーブル、読出し列、検索条件等に従ってレコードを読み出す
    ''' </summary>
    Private Sub btnRead_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRead.Click
        ' SelectedItem is Nothing when the schema has no tables; the viewer then gets an empty name.
        Dim tbn As String = CC.NullCheck(Me.lbxTable.SelectedItem)
        Dim sql As String = Me.txtSQL.Text.Trim

        If sql.Length = 0 Then
            CC.ShowMsg("SQL文を入力してください。", "EXC")
            Exit Sub
        End If

        ' The length test comes first so that Substring is never called on text shorter than six
        ' characters; ToUpper makes the prefix test case-insensitive.
        If sql.Length < 6 OrElse sql.Substring(0, 6).ToUpper <> "SELECT" Then
            CC.ShowMsg("SQL文は「SELECT(select)」から始めてください。", "EXC")
            Exit Sub
        End If

        ' The test matches the letters DROP anywhere in the upper-cased text, not only as a
        ' keyword.
        If sql.ToUpper().Contains("DROP") Then
            CC.ShowMsg("[DROP] を含むSQL文は取り扱えません。", "EXC")
            Me.txtSQL.Focus()
            Exit Sub
        End If

        Dim dataCount As Integer = 0

        ' The form stays disabled while the query runs and while the modal viewer is open.
        Me.Enabled = False

        ' dataCount goes in as 0 and comes back as the row count to show, capped at 5000 if the
        ' user accepts the cap.
        If Me.CheckBeforeRead(sql, dataCount) Then
            F111_TableView.Count110 = dataCount
            F111_TableView.SQL110 = sql
            F111_TableView.Table110 = tbn
            F111_TableView.ShowDialog()
        End If

        Me.Enabled = True

    End Sub

    ''' <summary>
    ''' cbxSelect_SelectedIndexChangedイベントプロセス
    ''' </summary>
    Private Sub cbxSelect_SIChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbxSelect.SelectedIndexChanged

        ' This is skipped while InitializeForm is filling the combo.
        If Me._bCbxSelect Then PutSQL()

    End Sub

    ''' <summary>
    ''' SQL文の自動作成チェックボックスチェック時の処理
    ''' </summary>
    Private Sub chkAutoSql_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkAutoSql.CheckedChanged

        ' When the box is unchecked, PutSQL returns at once and the SQL text is kept.
        PutSQL()

    End Sub

    ''' <summary>
    ''' フォームクローズ時の処理
    ''' </summary>
    Private Sub Form_Closing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing

        F050_Menu.Show()

    End Sub

    ''' <summary>
    ''' フォームロード時の処理
    ''' </summary>
    Private Sub Form_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load

        CC.SetForm(Me)
        InitializeForm()

    End Sub

    ''' <summary>
    ''' 読出し列のチェック変化時の処理
    ''' </summary>
    Private Sub lbxField_ItemCheck(ByVal sender As Object, ByVal e As ItemCheckEventArgs) Handles lbxField.ItemCheck

        ' Column lists filled by ShowField always start with "*", so "*" and named columns are
        ' kept mutually exclusive.
        If Me.lbxField.Items(0).ToString = "*" Then
            Select Case e.Index
                Case 0
                    '"*"のとき他すべてクリア
                    If e.NewValue = CheckState.Checked Then
                        For i As Integer = 1 To Me.lbxField.Items.Count - 1
                            Me.lbxField.SetItemChecked(i, False)
                        Next
                    End If
                Case Else
                    '"*"以外のとき"*"をクリア
                    If e.NewValue = CheckState.Checked Then Me.lbxField.SetItemChecked(0, False)
            End Select
        End If
        ' The new check state is applied after this event, so the SQL is rebuilt afterwards.
        Me.BeginInvoke(New MethodInvoker(AddressOf PutSQL))

    End Sub

    ''' <summary>
    ''' 読出し列名選択時の処理、イベント
    ''' </summary>
    Private Sub lbxField_SIChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lbxField.SelectedIndexChanged

        PutSQL()

    End Sub

    ''' <summary>
    ''' テーブル名選択時の処理、イベント
    ''' </summary>
    Private Sub lbxTable_SIChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lbxTable.SelectedIndexChanged

        If Me.lbxTable.SelectedIndex < 0 Then
            Exit Sub
        Else
            ' The order matters: ShowField reloads the columns, then PutSQL builds the SQL from
            ' them.
            Me.ShowField()
            Me.PutSQL()
        End If

    End Sub

    ''' <summary>
    ''' テキストボックス　フォーカス時プロセス
    ''' </summary>
    Private Sub TB_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles txtCondition.Enter, txtSQL.Enter

        With CType(sender, TextBox)
            ' All text is selected on entry, so typing replaces the previous contents.
            .SelectAll()
        End With

    End Sub

    ''' <summary>
    ''' 選択条件、ORDER等入力時キー押下処理、Ctrl+C, Ctrl+Z, Ctrl+Vを処理
    ''' </summary>
    Private Sub txtCondition_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtCondition.KeyDown
        CC.CtrlKeyDown(Me, e)
    End Sub

    ''' <summary>
    ''' 選択条件、ORDER等入力時テキスト変化処理
    ''' </summary>
    Private Sub txtCondition_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtCondition.TextChanged

        PutSQL()

    End Sub

    '''<summary>
    ''' SQL文入力時改行キー押下処理
    ''' </summary>
    Private Sub txtSQL_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles txtSQL.KeyPress

        ' Enter is swallowed and focus moves to the Read button, so a carriage return never
        ' reaches the SQL text.
        If e.KeyChar = ControlChars.Cr Then
            e.Handled = True
            Me.btnRead.Focus()
        End If

    End Sub

    ''' <summary>
    ''' txtSQL_TextChanged イベントプロセス
    ''' </summary>
    Private Sub txtSQL_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtSQL.TextChanged

        If _eventTb Then
            ' Only edits made by the user reach this point, and they turn automatic SQL building
            ' off.
            If Me.chkAutoSql.Checked Then Me.chkAutoSql.Checked = False
        End If

    End Sub

    ''' <summary>
    ''' データの読み出し可否を判断する
    ''' データが5000条以上の場合は警告後に最大結果数を5000で再SELECT文実行
    ''' </summary>
    ''' <param name="vsql">SQL文(SELECT)</param>
    ''' <param name="vcount">最大結果行数→実際行数に書き換えetc.</param>
    ''' <returns>True:読出し可否</returns>
    Private Function CheckBeforeRead(ByVal vsql As String, ByRef vcount As Integer) As Boolean
        Dim strMsg As String = String.Empty
        ' The count starts from the caller's value (0 from btnRead_Click) and is increased once
        ' per fetched row.
        Dim DataCount As Integer = vcount

        Using cn As New OracleConnection(Me._cnst)
            Try
                cn.Open()
                Using cmd As New OracleCommand(vsql, cn)

                    Dim reader As OracleDataReader = cmd.ExecuteReader
                    Dim FieldCount As Integer = reader.FieldCount

                    ' A query that returns no columns is refused before any row is read.
                    If FieldCount < 1 Then
                        reader.Close()
                        reader = Nothing
                        CC.ShowMsg("読出す列が存在しません。", "EXC")
                        Return False
                    Else
                        Dim fieldName As String = String.Empty

                        For myi As Integer = 0 To FieldCount - 1
                            fieldName = reader.GetName(myi)
                            ' Column names come from the query itself, so a blank alias is
                            ' reported by its 1-based position, e.g. "2 番目".
                            If fieldName.Trim.Length = 0 Then
                                reader.Close()
                                reader = Nothing
                                CC.ShowMsg((myi + 1).ToString & " 番目の列名が不適切です。", "EXC")
                                Return False
                            End If
                        Next

                        ' Every row is fetched just to count it; the viewer does the real read
                        ' later.
                        While reader.Read()
                            DataCount += 1
                        End While

                        reader.Close()
                        reader = Nothing
                    End If
                End Using

            Catch ex As Exception
                'データの型が変換できない場合はエラーが返されるのでメッセージ
                CC.ShowMsg(ex.Message, "EXC")
                ' The form is re-enabled here because focus cannot move to txtSQL while the form
                ' is disabled.
                Me.Enabled = True
                Me.txtSQL.Focus()
                Return False
            Finally
                cn.Close()
            End Try

        End Using

        ''データ0件の場合
        If DataCount = 0 Then
            ' An empty result is treated as a failure, so the viewer is not opened.
            CC.ShowMsg("テーブルデータがありません。", "EXC")
            Return False
        End If

        ''５０００件以上データがある場合は警告
        If 5000 < DataCount Then
            strMsg = "データ数が " & DataCount.ToString & _
                     "件と多いので、5000件に絞って読み出しますが、よろしいですか？"
            ' If the first question returns True, a second question decides: True aborts the read,
            ' and anything else keeps the full count, e.g. 7200.
            If CC.MsgCanceled(strMsg) Then
                Select Case CC.MsgCanceled("全件のデータを読み出しますか？", True)
                    Case True
                        CC.ShowMsg("データ読出しを中止します。", "INF")
                        Return False
                    Case Else
                End Select
            Else        '[OK]かどうか判定するため、[OK]がFalse判定となっているので要注意！！
                ' Accepting the cap passes 5000 back as the count even when, say, 7200 rows exist.
                DataCount = 5000
            End If
        End If
        vcount = DataCount

        Return True
    End Function

    ''' <summary>
    ''' テーブル一覧リストボックスにテーブル名を表示
    ''' </summary>
    Private Sub FillLbxTable()

        Dim astrTable As List(Of String)

        astrTable = CC.GetTableList()

        If 0 < astrTable.Count Then
            Dim i As Integer
            For i = 0 To astrTable.Count - 1
                lbxTable.Items.Add(astrTable(i))
            Next i

            ' Selecting the first table raises SelectedIndexChanged, which loads its columns and
            ' builds the SQL; an empty list leaves nothing selected.
            lbxTable.SelectedIndex = 0
        End If

    End Sub

    ''' <summary>
    ''' フォーム表示初期処理
    ''' </summary>
    Private Sub InitializeForm()

        lbxField.CheckOnClick = True

        ' The combo is filled before the tables are loaded because ShowField resets cbxSelect to
        ' index 0.
        Me._bCbxSelect = False
        Me.cbxSelect.Items.Add("なし")
        Me.cbxSelect.Items.Add("DISTINCT")
        Me.cbxSelect.SelectedIndex = 0
        Me._bCbxSelect = True

        FillLbxTable()                      'テーブル一覧

        ' This is set after the tables are loaded, so its CheckedChanged handler builds the SQL
        ' from the first table's columns.
        Me.chkAutoSql.Checked = True        'SQL文自動作成

    End Sub

    ''' <summary>
    ''' テーブル名、読出し列名、選択条件等からSQL文を作成
    ''' </summary>
    Private Sub PutSQL()

        If Not Me.chkAutoSql.Checked Then Exit Sub

        Dim strResult As String = String.Empty
        ' If nothing is checked, strResult stays empty and the SQL box is cleared.
        If 0 < Me.lbxField.CheckedItems.Count Then

            Dim strTb As String = Me.lbxTable.SelectedItem.ToString
            Dim strWhere As String = Me.txtCondition.Text.Trim

            If Me.lbxField.GetItemChecked(0) Then
                ' The condition text is appended as typed, so it must carry its own WHERE or ORDER
                ' BY keywords.
                strResult = "SELECT * FROM " & strTb & " " & strWhere
            Else
                Dim strFields As String = String.Empty
                Dim strSelect As String = Me.cbxSelect.Text
                If strSelect = "なし" Then
                    strSelect = " "
                Else
                    strSelect = " " & strSelect & " "
                End If

                For i As Integer = 0 To Me.lbxField.Items.Count - 1
                    ' Each column name is double-quoted and preceded by a comma, e.g. checked A
                    ' and C give ,"A","C".
                    If Me.lbxField.GetItemChecked(i) Then strFields &= ",""" & Me.lbxField.Items(i).ToString & """"
                Next
                If 1 < strFields.Length Then
                    ' Dropping the leading comma turns the example into "A","C", and with DISTINCT
                    ' the result is SELECT DISTINCT "A","C" FROM T followed by the condition.
                    strFields = strFields.Substring(1)
                    strResult = "SELECT" & strSelect & strFields & " FROM " & strTb & " " & strWhere
                End If
            End If

        End If

        ' The flag stops this write from unchecking chkAutoSql through txtSQL_TextChanged.
        _eventTb = False
        Me.txtSQL.Text = strResult
        _eventTb = True

    End Sub

    ''' <summary>
    ''' 選択されたテーブルのフィールド一覧表示
    ''' </summary>
    Private Sub ShowField()

        Dim astrFields As List(Of String)
        Dim strTableName As String

        ' Clearing the condition and resetting the combo each fire their handlers, which may call
        ' PutSQL while the previous table's columns are still listed.
        txtCondition.Clear()

        Me.cbxSelect.SelectedIndex = 0

        strTableName = lbxTable.SelectedItem.ToString

        lbxField.Items.Clear()

        astrFields = CC.GetFieldList(strTableName)

        If 0 < astrFields.Count Then

            ' "*" is added only when the table has columns, so index 0 is "*" whenever the list is
            ' not empty.
            Me.lbxField.Items.Add("*")

            Dim i As Integer

            For i = 0 To astrFields.Count - 1

                lbxField.Items.Add(astrFields(i))

            Next i

            '"*" をチェック状態にする
            lbxField.SetItemChecked(0, True)

        End If

    End Sub

End Class
