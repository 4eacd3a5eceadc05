''' <summary>
''' 読取り中の進行状況ダイアログ。中止ボタンで IsAborting が True になる
''' </summary>
Public Class FWaitDialog
    ''' <summary>
    ''' Set only by 中止 and never reset here, so once clicked, this dialog stays aborting.
    ''' </summary>
    Private _aborting As Boolean

    Public WriteOnly Property MainMsg() As String
        Set(ByVal Value As String)
            lblMainMsg.Text = Value
        End Set
    End Property

    Public WriteOnly Property SubMsg() As String
        Set(ByVal Value As String)
            lblSubMsg.Text = Value
        End Set
    End Property

    Public WriteOnly Property ProgressMsg() As String
        Set(ByVal Value As String)
            lblProgressMsg.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' Set Minimum and Maximum before ProgressValue. ProgressBar throws when Value is outside the
    ''' range.
    ''' </summary>
    Public WriteOnly Property ProgressMax() As Integer
        Set(ByVal Value As Integer)
            pgbProgress.Maximum = Value
        End Set
    End Property

    Public WriteOnly Property ProgressMin() As Integer
        Set(ByVal Value As Integer)
            pgbProgress.Minimum = Value
        End Set
    End Property

    Public WriteOnly Property ProgressStep() As Integer
        Set(ByVal Value As Integer)
            pgbProgress.Step = Value
        End Set
    End Property

    Public WriteOnly Property ProgressValue() As Integer
        Set(ByVal Value As Integer)
            ' Throws ArgumentOutOfRangeException for a value outside Minimum..Maximum.
            pgbProgress.Value = Value
        End Set
    End Property

    Public ReadOnly Property IsAborting() As Boolean
        Get
            Return _aborting
        End Get
    End Property

    Public Sub PerformStep()
        ' Adds Step to the value, stopping at Maximum instead of throwing.
        pgbProgress.PerformStep()
    End Sub

    Public Sub DisableBtn()
        ' Nothing here enables the button again.
        btnAbort.Enabled = False
    End Sub

    Private Sub btnAbort_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAbort.Click
        ' Only records the request; loading stops when the caller next reads IsAborting.
        _aborting = True
    End Sub

End Class
