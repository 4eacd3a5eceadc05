Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports System.Threading
Imports Mono.Data.Sqlite

''' <summary>
''' Runs the program's forms on one UI thread, as the program does, answers its message boxes
''' (OK unless a test queues another answer) and records their text.
''' </summary>
Public Module Ui
    ''' <summary>
    ''' Text of each message box the timer answers, in the order the boxes were answered.
    ''' </summary>
    Public ReadOnly Messages As New List(Of String)
    ''' <summary>
    ''' One answer is dequeued for each message box; when the queue is empty the box gets OK.
    ''' </summary>
    Public ReadOnly Answers As New Queue(Of DialogResult)
    ''' <summary>Each is offered every open form until it returns True; for modal screens.</summary>
    Public ReadOnly Handlers As New List(Of Func(Of Form, Boolean))

    ''' <summary>
    ''' A window-less control created on the UI thread, so Invoke and BeginInvoke on it run code
    ''' there; it stays Nothing until Start runs.
    ''' </summary>
    Private _pump As Control

    ''' <summary>
    ''' Runs the action on the UI thread and waits for it; the exception is caught there and
    ''' rethrown here through ExceptionDispatchInfo, which keeps its original stack trace.
    ''' </summary>
    Public Sub Run(ByVal action As Action)
        If _pump Is Nothing Then Start()
        Dim err As Exception = Nothing
        _pump.Invoke(New MethodInvoker(Sub()
                                           Try
                                               action()
                                           Catch ex As Exception
                                               err = ex
                                           End Try
                                       End Sub))
        If err IsNot Nothing Then ExceptionDispatchInfo.Capture(err).Throw()
    End Sub

    ''' <summary>The program's default instance of a form (My.Forms), on the UI thread.</summary>
    Public Function Form(Of T As Form)() As T
        ' Forms is a non-public static property, so it is read by reflection; the property named
        ' like T on that object returns the program's default instance of T.
        Dim my As Type = GetType(NorneTix.CC).Assembly.GetType("NorneTix.My.MyProject")
        Dim forms As Object = my.GetProperty("Forms", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        Return DirectCast(forms.GetType.GetProperty(GetType(T).Name).GetValue(forms), T)
    End Function

    Public Function Ctl(Of T As Control)(ByVal frm As Control, ByVal name As String) As T
        ' Searches nested controls too; when no control has the name, indexing the empty result
        ' throws, and when several match, the first found is used.
        Return DirectCast(frm.Controls.Find(name, True)(0), T)
    End Function

    Public Sub Click(ByVal frm As Control, ByVal name As String)
        Ctl(Of Button)(frm, name).PerformClick()
    End Sub

    Public Sub Reset()
        ' Clearing first keeps leftover answers and handlers from acting on the next test's boxes.
        Messages.Clear() : Answers.Clear() : Handlers.Clear()
        Run(Sub()
                ' ToList takes a copy because disposing a form removes it from OpenForms during
                ' the loop.
                For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
                    f.Dispose()
                Next
            End Sub)
        ' Removes both data files so that the next test starts without data.
        IO.File.Delete(Db.Oracle) : IO.File.Delete(NorneTix.CC.AccessOP)
    End Sub

    Private Sub Start()
        ' Start returns only after _pump has a handle, so Run's Invoke always has a target.
        Dim ready As New ManualResetEvent(False)
        Dim t As New Thread(Sub()
                                ' With this mode, exceptions in UI event handlers are thrown
                                ' instead of going to the ThreadException handler.
                                Application.SetUnhandledExceptionMode(UnhandledExceptionMode.ThrowException)
                                _pump = New Control
                                ' Reading Handle creates the window, which Invoke needs.
                                Dim h As IntPtr = _pump.Handle
                                ' The timer fires every 40 ms on the UI thread, also inside the
                                ' modal loops of message boxes and dialogs.
                                Dim tm As New Windows.Forms.Timer With {.Interval = 40}
                                AddHandler tm.Tick, AddressOf Tick
                                tm.Start()
                                ready.Set()
                                Application.Run()
                            End Sub)
        ' Windows Forms needs a single-threaded apartment.
        t.SetApartmentState(ApartmentState.STA)
        t.IsBackground = True
        t.Start()
        ready.WaitOne()
    End Sub

    Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
            ' A message box whose DialogResult is still None has not been answered; setting it
            ' closes the box, and only one box is answered per tick.
            If f.GetType.Name = "MessageBoxForm" AndAlso f.DialogResult = DialogResult.None Then
                Messages.Add(CStr(f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                f.DialogResult = If(Answers.Count > 0, Answers.Dequeue, DialogResult.OK)
                Exit Sub
            End If
        Next
        ' A handler runs after the tick, since a tick does not come again while one runs.
        For Each h As Func(Of Form, Boolean) In Handlers.ToList
            ' Each handler is removed before it is queued and added back if no visible form
            ' accepted it, so it is offered again on a later tick.
            Handlers.Remove(h)
            _pump.BeginInvoke(New MethodInvoker(Sub()
                                                    If Not Application.OpenForms.Cast(Of Form).ToList _
                                                            .Any(Function(f) f.Visible AndAlso h(f)) Then Handlers.Add(h)
                                                End Sub))
        Next
    End Sub
End Module

''' <summary>The two data files, as the program names them.</summary>
Public Module Db
    Public ReadOnly Oracle As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "NorneTix.db")

    ''' <summary>
    ''' Statements run in order on one connection, and each runs as a separate command.
    ''' </summary>
    Public Sub Exec(ByVal file As String, ByVal ParamArray sql() As String)
        Using cn As New SqliteConnection("Data Source=" & file)
            cn.Open()
            For Each s As String In sql
                Using cmd As New SqliteCommand(s, cn)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    ''' <summary>Each row's values joined with "|".</summary>
    Public Function Rows(ByVal file As String, ByVal sql As String) As List(Of String)
        Dim lst As New List(Of String)
        Using cn As New SqliteConnection("Data Source=" & file)
            cn.Open()
            Using cmd As New SqliteCommand(sql, cn), dr As SqliteDataReader = cmd.ExecuteReader
                While dr.Read
                    ' For example, a row holding 1 and "a" becomes "1|a".
                    lst.Add(String.Join("|", Enumerable.Range(0, dr.FieldCount).Select(Function(i) dr.GetValue(i).ToString)))
                End While
            End Using
        End Using
        Return lst
    End Function
End Module
