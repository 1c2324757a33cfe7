''' <summary>
''' Pumps the message loop and answers the dialogs a form opens; shared by the test projects of
''' both programs.
''' </summary>
Module Dialogs

    Public Sub Pump(ByVal ms As Integer)
        Dim until As Date = Date.Now.AddMilliseconds(ms)
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop While Date.Now < until
    End Sub

    ''' <summary>
    ''' Runs action; every modal form that opens meanwhile, on any thread, is passed to answer
    ''' (which may work it) and closed with the result answer returns, unless that is None.
    ''' Returns what each such form showed.
    ''' </summary>
    Public Function Answering(ByVal answer As Func(Of Form, DialogResult), ByVal action As Action) As List(Of String)
        Dim seen As New List(Of String)
        Dim done As Boolean = False
        Dim watcher As New Threading.Thread(
            Sub()
                Dim handled As New HashSet(Of Form)
                Do Until done
                    Threading.Thread.Sleep(200)
                    handled.RemoveWhere(Function(f) Not f.Visible)
                    For Each open As Form In Application.OpenForms.Cast(Of Form).ToList()
                        If Not open.Modal OrElse Not open.Visible OrElse Not handled.Add(open) Then Continue For
                        open.BeginInvoke(New MethodInvoker(
                            Sub()
                                SyncLock seen
                                    seen.Add(describe(open))
                                End SyncLock
                                Dim result As DialogResult = answer(open)
                                If result <> DialogResult.None Then open.DialogResult = result
                            End Sub))
                    Next
                Loop
            End Sub)
        watcher.Start()
        action()
        done = True
        watcher.Join()
        Return seen
    End Function

    ''' <summary>The form's title, its message (a message box's) and the texts of all its controls.</summary>
    Private Function describe(ByVal form As Form) As String
        Dim texts As New List(Of String) From {form.Text}
        Dim message As Reflection.FieldInfo = form.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        If message IsNot Nothing Then texts.Add(CStr(message.GetValue(form)))
        texts.AddRange(AllControls(form).Select(Function(c) c.Text))
        Return String.Join("|", texts)
    End Function

    Public Function AllControls(ByVal form As Form) As List(Of Control)
        Dim all As List(Of Control) = form.Controls.Cast(Of Control).ToList()
        For i As Integer = 0 To Integer.MaxValue
            If i >= all.Count Then Exit For
            all.AddRange(all(i).Controls.Cast(Of Control))
        Next
        Return all
    End Function

End Module
