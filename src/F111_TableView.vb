' Shows the rows of an Oracle query in a grid and lets the user save them as an .xls file. The
' caller sets Count110, SQL110 and Table110 before the form is shown. When the form is first
' shown, ShowGrid reads at most Count110 rows into a DataTable of text columns while a wait dialog
' reports progress. The save button works from that same table. On close, the grid is unbound and
' the table is released.
Imports CKExcelLB.Util.ExcelUtil
Imports System.Data.OracleClient

Public Class F111_TableView
    Private _cnst As String
    Private _count As Integer
    Private _dt As DataTable
    Private _sql As String
    Private _table As String

    ''' <summary>
    ''' Upper limit on rows read. It also scales the progress dialog, so it should match the
    ''' expected row count.
    ''' </summary>
    Public WriteOnly Property Count110() As Integer
        Set(ByVal Value As Integer)
            _count = Value
        End Set
    End Property

    Public WriteOnly Property SQL110() As String
        Set(ByVal Value As String)
            _sql = Value
        End Set
    End Property

    Public WriteOnly Property Table110() As String
        Set(ByVal Value As String)
            _table = Value
        End Set
    End Property


    ''' <summary>
    ''' The write-only properties are only read inside ShowGrid. Assigning them after the form is
    ''' shown has no effect.
    ''' </summary>
    Private Sub btnBack_Click( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs _
    ) Handles btnBack.Click
        Me.Close()
    End Sub

    Private Sub btnSave_Click( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs _
    ) Handles btnSave.Click
        ' The name comes from lblTable, which is filled only after a load succeeds; a failed or
        ' aborted load also disables this button.
        Dim FileName As String = lblTable.Text & ".xls"
        CEx.ExcelSave(Me, FileName, SaveFileDlg, _dt)
    End Sub

    Private Sub Form_Closing( _
    ByVal sender As Object, _
    ByVal e As FormClosingEventArgs _
    ) Handles Me.FormClosing
        Me.Text = "テーブル表示・保存...終了中"
        Me.Enabled = False

        ' Unbinds the grid before the table is cleared, so the grid is not left bound to rows that
        ' are being removed.
        grdView.DataSource = Nothing
        If _dt Is Nothing = False Then
            _dt.Clear()
            _dt = Nothing
        End If

        Me.Enabled = True
    End Sub

    Private Sub Form_Load( _
    ByVal sender As Object, _
    ByVal e As System.EventArgs _
    ) Handles Me.Load
        Me.WindowState = FormWindowState.Maximized

        lblField.Text = String.Empty
        lblRecord.Text = String.Empty
        lblTable.Text = String.Empty
    End Sub

    Private Sub Form_Resize( _
    ByVal sender As Object, _
    ByVal e As System.EventArgs _
    ) Handles Me.Resize
        ' Keeps the title centred using integer division; for example, a 1000-wide client area and
        ' a 300-wide label give Left = 350.
        Me.lblTitle.Left = (Me.ClientRectangle.Width - Me.lblTitle.Width) \ 2
    End Sub

    Private Sub Form_Shown( _
    ByVal sender As Object, _
    ByVal e As System.EventArgs _
    ) Handles Me.Shown
        Me.Text = "テーブル表示・保存...テーブル読取り中"
        _cnst = My.Settings.CnSt

        ' Runs here rather than in Load so the maximized form is already visible behind the wait
        ' dialog.
        Call ShowGrid()

        Me.Text = "テーブル表示・保存"
    End Sub


    Private Sub ShowGrid()
        Const pstrTitle As String = "読取り中・・・"
        Const pstrMainMsg As String = "進行状況を表示しています……"
        Const pstrSubMsg As String = "50件ごとに表示を更新しています……："

        Dim intFc As Integer
        Dim blnAbortClick As Boolean = False
        Dim intFieldCount As Integer = 0
        Dim intRecordCount As Integer = 0

        Dim wd As New FWaitDialog
        Try
            wd.Text = pstrTitle
            wd.Owner = Me
            wd.MainMsg = pstrMainMsg
            wd.ProgressMax = _count
            wd.ProgressMin = 0
            wd.ProgressStep = _count * 0.05
            wd.ProgressValue = 0

            ' Disposes the reader, command and connection before the grid is bound, so no Oracle
            ' resources stay open while the user views the data.
            Using cn As New OracleConnection(_cnst)
                cn.Open()
                Using cm As New OracleCommand(_sql, cn)
                    Using dr As OracleDataReader = cm.ExecuteReader
                        If dr.HasRows = True Then
                            ' Blocks input to this form while DoEvents below pumps messages; every
                            ' exit path re-enables it.
                            Me.Enabled = False
                            _dt = New DataTable
                            intFieldCount = dr.FieldCount
                            wd.Show()

                            Dim intRc As Integer = 0
                            Try
                                For intFc = 0 To intFieldCount - 1
                                    ' Columns.Add with no arguments creates a String column, so
                                    ' every value is stored as text. A duplicate source column
                                    ' name throws, and the catch reports the 1-based column
                                    ' position.
                                    _dt.Columns.Add()
                                    _dt.Columns(intFc).ColumnName = dr.GetName(intFc)
                                Next
                            Catch exp As Exception
                                wd.Close()
                                Dim msg As String = String.Concat((intFc + 1).ToString, " 番目の列に問題があるので表示できません。")
                                CC.ShowMsg(msg, "EXC")
                                btnSave.Enabled = False
                                Me.Enabled = True
                                Exit Sub
                            End Try

                            While dr.Read
                                _dt.Rows.Add()
                                For fc As Integer = 0 To intFieldCount - 1
                                    ' Null fields are skipped, so those cells keep the table's
                                    ' default DBNull.
                                    If IsDBNull(dr(fc)) = False Then
                                        _dt.Rows(intRc).Item(fc) = dr(fc).ToString
                                    End If
                                Next

                                intRc += 1

                                ' Stops once Count110 rows are stored; with Count110 = 100, the
                                ' loop exits after the 100th row.
                                If intRc > _count - 1 Then
                                    Exit While
                                End If

                                If wd.IsAborting Then
                                    blnAbortClick = True
                                    Exit While
                                End If

                                ' And binds tighter than Or, and intRc is at least 1 here. So the
                                ' message changes at rows 51, 101 and so on; at 101,
                                ' Convert.ToInt32(2.02) + 1 shows 3.
                                If intRc = 0 Or intRc <> 1 And intRc Mod 50 = 1 Then
                                    wd.SubMsg = String.Concat(pstrSubMsg, (Convert.ToInt32(intRc / 50) + 1).ToString)
                                End If

                                ' Percentage of the row limit; for example, 25 rows of 100 gives
                                ' 25%.
                                wd.ProgressMsg = String.Concat( _
                                Convert.ToInt32(intRc * 100 / _count).ToString, _
                                "%　（", _
                                intRc.ToString, _
                                " / ", _
                                _count.ToString, " 件）")

                                ' Lets the dialog repaint and its abort button be clicked during
                                ' the read loop.
                                System.Windows.Forms.Application.DoEvents()

                                '進捗バーは必要ない
                                If _count > 20 AndAlso intRc Mod Convert.ToInt32(_count * 0.05) = 1 Then
                                    wd.PerformStep()
                                End If
                            End While
                            intRecordCount = intRc
                        End If
                    End Using
                End Using
                cn.Close()
            End Using

            ' An aborted read leaves the partial table unbound and the save button disabled.
            If blnAbortClick = True Then
                wd.Close()
                btnSave.Enabled = False
                Me.Enabled = True
                Exit Sub
            End If

            wd.Text = "読取り処理完了中・・・"
            wd.MainMsg = "表示の準備をしています　　　　　　　　"
            wd.SubMsg = "．．．このまましばらくお待ちください"
            wd.ProgressMsg = String.Empty
            ' The dialog's button is disabled here, so the user cannot abort while the grid is
            ' being bound.
            wd.DisableBtn()
            wd.PerformStep()

            System.Windows.Forms.Application.DoEvents()

            '待機中にフォームが前に出てくるのを防ぐ
            Me.Enabled = True
            grdView.DataSource = _dt

            wd.Close()

            lblField.Text = "フィールド数：" & intFieldCount.ToString
            lblRecord.Text = "レコード数：" & intRecordCount.ToString
            lblTable.Text = _table

            Me.Activate()
            CC.SetGridProperty(grdView)

            grdView.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
            grdView.ClearSelection()
            btnSave.Enabled = True
        Catch exp As Exception
            ' Closing the dialog may itself fail; that error is swallowed so the original
            ' exception message is the one shown.
            Try
                wd.Close()
            Catch exp2 As Exception

            End Try
            CC.ShowMsg(exp.Message, "EXC")
            btnSave.Enabled = False
            Me.Enabled = True
        End Try
    End Sub


End Class
