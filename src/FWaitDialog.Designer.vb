<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FWaitDialog
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblMainMsg = New System.Windows.Forms.Label
        Me.lblSubMsg = New System.Windows.Forms.Label
        Me.lblProgressMsg = New System.Windows.Forms.Label
        Me.pgbProgress = New System.Windows.Forms.ProgressBar
        Me.btnAbort = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblMainMsg
        '
        Me.lblMainMsg.Location = New System.Drawing.Point(16, 14)
        Me.lblMainMsg.Name = "lblMainMsg"
        Me.lblMainMsg.Size = New System.Drawing.Size(400, 20)
        Me.lblMainMsg.TabIndex = 0
        '
        'lblSubMsg
        '
        Me.lblSubMsg.Location = New System.Drawing.Point(16, 40)
        Me.lblSubMsg.Name = "lblSubMsg"
        Me.lblSubMsg.Size = New System.Drawing.Size(400, 20)
        Me.lblSubMsg.TabIndex = 1
        '
        'lblProgressMsg
        '
        Me.lblProgressMsg.Location = New System.Drawing.Point(16, 66)
        Me.lblProgressMsg.Name = "lblProgressMsg"
        Me.lblProgressMsg.Size = New System.Drawing.Size(400, 20)
        Me.lblProgressMsg.TabIndex = 2
        '
        'pgbProgress
        '
        Me.pgbProgress.Location = New System.Drawing.Point(16, 94)
        Me.pgbProgress.Name = "pgbProgress"
        Me.pgbProgress.Size = New System.Drawing.Size(400, 22)
        Me.pgbProgress.TabIndex = 3
        '
        'btnAbort
        '
        Me.btnAbort.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAbort.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnAbort.Location = New System.Drawing.Point(316, 128)
        Me.btnAbort.Name = "btnAbort"
        Me.btnAbort.Size = New System.Drawing.Size(100, 32)
        Me.btnAbort.TabIndex = 4
        Me.btnAbort.Text = "中 止"
        '
        'FWaitDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(432, 172)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblMainMsg)
        Me.Controls.Add(Me.lblSubMsg)
        Me.Controls.Add(Me.lblProgressMsg)
        Me.Controls.Add(Me.pgbProgress)
        Me.Controls.Add(Me.btnAbort)
        Me.Font = New System.Drawing.Font("ＭＳ ゴシック", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "FWaitDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents lblMainMsg As System.Windows.Forms.Label
    Public WithEvents lblSubMsg As System.Windows.Forms.Label
    Public WithEvents lblProgressMsg As System.Windows.Forms.Label
    Public WithEvents pgbProgress As System.Windows.Forms.ProgressBar
    Public WithEvents btnAbort As System.Windows.Forms.Button
End Class
