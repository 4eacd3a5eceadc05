Imports System.Data.OracleClient

''' <summary>
''' 共通モジュール：メッセージ、フォーム設定、テーブル・フィールド一覧、色、画面間の受け渡し値
''' </summary>
Public Module CC

#Region "定数 - Constant"

    ''' <summary>
    ''' Caption shared by every box that ShowMsg and MsgCanceled open.
    ''' </summary>
    Const MSG_TITLE As String = "Oracle DB"

    Public ReadOnly COL_WIN As Color = SystemColors.Window
    Public ReadOnly COL_CTR As Color = SystemColors.Control
    Public ReadOnly COL_YLW As Color = Color.Yellow

    ''' <summary>
    ''' Access(ローカル)接続文字列の "Data Source=" まで。AccessOP を続けて使う。
    ''' </summary>
    Public ReadOnly PreCnStAc As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source="
    ''' <summary>
    ''' TF120 を持つローカル作業データベース(プログラムのフォルダ)
    ''' </summary>
    Public ReadOnly AccessOP As String = _
            IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "NorneTixLocal.db")

#End Region

#Region "受け渡し値 - Hand-over"

    Public Form120 As EF120
    ''' <summary>
    ''' F121_Post2's 次へ sets ToTable120, ListSelected and CntListSelected just before it shows
    ''' F122_Post3. Nothing here clears them, so they keep the last hand-over until the next 次へ.
    ''' </summary>
    Public ToTable120 As String = String.Empty
    ''' <summary>
    ''' F121_Post2 assigns a fresh list on each hand-over, so a reference taken earlier keeps the
    ''' old contents.
    ''' </summary>
    Public ListSelected As New List(Of String)
    ''' <summary>
    ''' Holds the count taken at hand-over time; it does not follow later changes to ListSelected.
    ''' </summary>
    Public CntListSelected As Integer

#End Region

#Region "メッセージ - Message"

    Public Sub ShowMsg(ByVal msg As String, ByVal kind As String)
        ' Only the exact text "EXC" gives the exclamation icon. Any other kind, including "exc" or
        ' Nothing, shows the information icon.
        Dim icon As MessageBoxIcon = If(kind = "EXC" _
                , MessageBoxIcon.Exclamation, MessageBoxIcon.Information)
        MessageBox.Show(msg, MSG_TITLE, MessageBoxButtons.OK, icon)
    End Sub

    ''' <summary>
    ''' OK/キャンセルの確認。キャンセル時 True。second が True ならキャンセルが既定のボタン
    ''' </summary>
    Public Function MsgCanceled(ByVal msg As String _
            , Optional ByVal second As Boolean = False) As Boolean
        ' Button2 of an OKCancel box is Cancel, so with second = True a plain Enter cancels.
        Dim dbtn As MessageBoxDefaultButton = If(second _
                , MessageBoxDefaultButton.Button2, MessageBoxDefaultButton.Button1)
        ' Esc and the close box also return Cancel, so they count as cancelling too.
        Return MessageBox.Show(msg, MSG_TITLE, MessageBoxButtons.OKCancel _
                , MessageBoxIcon.Question, dbtn) = DialogResult.Cancel
    End Function

#End Region

#Region "フォーム - Form"

    ''' <summary>
    ''' Form共通(初期表示位置：画面中央)
    ''' </summary>
    Public Sub SetForm(ByVal frm As Form)
        ' Centres on the working area (taskbar excluded) of the screen the form is on, using
        ' integer division. For example, an area of 1920x1040 at 0,0 and a form of 800x600 gives
        ' Location (560, 220). A form larger than the area gets a position above or left of it.
        Dim wa As Rectangle = Screen.FromControl(frm).WorkingArea
        ' Without Manual the form's StartPosition could override the Location set next.
        frm.StartPosition = FormStartPosition.Manual
        frm.Location = New Point(wa.Left + (wa.Width - frm.Width) \ 2 _
                , wa.Top + (wa.Height - frm.Height) \ 2)
    End Sub

    ''' <summary>
    ''' アクティブなテキストボックスで Ctrl+C, Ctrl+Z, Ctrl+V を処理
    ''' </summary>
    Public Sub CtrlKeyDown(ByVal frm As Form, ByVal e As KeyEventArgs)
        ' Only a focused TextBox is handled; any other control, or a key pressed without Ctrl,
        ' passes through untouched.
        Dim tb As TextBox = TryCast(frm.ActiveControl, TextBox)
        If tb Is Nothing OrElse Not e.Control Then Exit Sub

        Select Case e.KeyCode
            Case Keys.C : tb.Copy()
            Case Keys.Z : tb.Undo()
            Case Keys.V : tb.Paste()
            Case Else : Exit Sub
        End Select
        ' Reached only for C, Z and V, and marks the key handled so the text box does not act on
        ' it a second time.
        e.SuppressKeyPress = True
    End Sub

    ''' <summary>
    ''' Turns the grid into a display: no cell editing, no new-row line and no row deleting.
    ''' </summary>
    Public Sub SetGridProperty(ByVal grid As DataGridView)
        grid.ReadOnly = True
        grid.AllowUserToAddRows = False
        grid.AllowUserToDeleteRows = False
    End Sub

#End Region

#Region "データベース - Database"

    ''' <summary>
    ''' スキーマのテーブル名一覧(USER_TABLES)。エラーは呼出し元へ
    ''' </summary>
    Public Function GetTableList() As List(Of String)
        ' USER_TABLES lists only the tables of the connected user, sorted by name. Errors are not
        ' caught here.
        Return GetList("SELECT TABLE_NAME FROM USER_TABLES ORDER BY TABLE_NAME", Nothing)
    End Function

    ''' <summary>
    ''' テーブルのカラム名一覧(USER_TAB_COLUMNS、COLUMN_ID順)
    ''' </summary>
    Public Function GetFieldList(ByVal table As String) As List(Of String)
        ' The name is matched exactly through the :tbl bind, so an unknown or differently spelled
        ' name gives an empty list.
        Return GetList("SELECT COLUMN_NAME FROM USER_TAB_COLUMNS" _
                & " WHERE TABLE_NAME = :tbl ORDER BY COLUMN_ID", table)
    End Function

    ''' <summary>
    ''' Opens a new connection from My.Settings.CnSt on each call and binds tbl only when table is
    ''' not Nothing. Each first-column value goes through ToString, so a null becomes "". Open or
    ''' query errors reach the caller, and the Using blocks still release the reader, command and
    ''' connection.
    ''' </summary>
    Private Function GetList(ByVal sql As String, ByVal table As String) As List(Of String)
        Dim lst As New List(Of String)
        Using cn As New OracleConnection(My.Settings.CnSt)
            cn.Open()
            Using cmd As New OracleCommand(sql, cn)
                If table IsNot Nothing Then cmd.Parameters.AddWithValue("tbl", table)
                Using dr As OracleDataReader = cmd.ExecuteReader
                    While dr.Read
                        lst.Add(dr(0).ToString)
                    End While
                End Using
            End Using
            cn.Close()
        End Using
        Return lst
    End Function

#End Region

#Region "文字列 - String"

    ''' <summary>
    ''' 半角・全角スペースを除去
    ''' </summary>
    Public Function RemoveSpace(ByVal s As String) As String
        ' Removes only U+0020 and the full-width U+3000. Tabs and line breaks stay, and Nothing
        ' throws.
        Return s.Replace(" ", String.Empty).Replace("　", String.Empty)
    End Function

    Public Function NullCheck(ByVal o As Object) As String
        ' Both Nothing and DBNull give "", so callers never see "Nothing" text.
        If o Is Nothing OrElse IsDBNull(o) Then Return String.Empty
        Return o.ToString
    End Function

    ''' <summary>
    ''' 0-9 だけの空でない文字列なら True
    ''' </summary>
    Public Function IsDigit(ByVal s As String) As Boolean
        ' An empty string is False; Nothing throws at Length.
        If s.Length = 0 Then Return False
        For Each c As Char In s
            ' Only ASCII 0-9 pass. "0123" is True, while "-1", "1.5" and full-width "１" are False.
            If c < "0"c OrElse "9"c < c Then Return False
        Next
        Return True
    End Function

    Public Function PadLeft0(ByVal s As String, ByVal n As Integer) As String
        ' Pads but never truncates: ("7", 3) gives "007", and ("12345", 3) stays "12345".
        Return s.PadLeft(n, "0"c)
    End Function

#End Region

End Module

''' <summary>
''' データ転記画面
''' </summary>
Public Enum EF120
    Frm121
    Frm122
End Enum
