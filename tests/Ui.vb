Imports System.Reflection
Imports System.Threading

''' <summary>
''' Runs the program's forms on one thread with a message loop, as the program does, and answers
''' each message box they show with OK, keeping its text in Messages.
''' </summary>
Friend Module Ui
    Friend ReadOnly Messages As New List(Of String)
    Private ReadOnly steps As New Queue(Of Action)
    Private host As Form
    Private stepRunning As Boolean
    Private dialogShown As Form

    ''' <summary>Runs the action on the forms' thread and waits for it.</summary>
    Friend Sub Run(ByVal action As Action)
        If host Is Nothing Then Start()
        Dim failure As Exception = Nothing
        Dim done As IAsyncResult = host.BeginInvoke(New Action(Sub()
                                                                     Try
                                                                         action()
                                                                     Catch ex As Exception
                                                                         failure = ex
                                                                     End Try
                                                                 End Sub))
        If Not done.AsyncWaitHandle.WaitOne(120000) Then Throw New TimeoutException("the forms' thread did not answer")
        If failure IsNot Nothing Then Throw New Exception("on the forms' thread", failure)
    End Sub

    ''' <summary>
    ''' Shows the dialog and runs the steps one a tick inside its message loop, a message box
    ''' being answered first. Returns how the dialog closed.
    ''' </summary>
    Friend Function ShowDialogWith(ByVal dialog As Form, ByVal ParamArray actions As Action()) As DialogResult
        Dim result As DialogResult
        Run(Sub()
                steps.Clear()
                For Each a As Action In actions
                    steps.Enqueue(a)
                Next
                ' Whatever the steps leave open is cancelled, so a test never hangs on it.
                steps.Enqueue(Sub()
                                  If dialog.DialogResult = DialogResult.None Then dialog.DialogResult = DialogResult.Cancel
                              End Sub)
                dialogShown = dialog
                result = dialog.ShowDialog()
                dialogShown = Nothing
                steps.Clear()
            End Sub)
        Return result
    End Function

    ''' <summary>A control of the form found by its name, however deep it lies.</summary>
    Friend Function Find(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
        Return CType(parent.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>A member of an object that the program keeps to itself, read by its name.</summary>
    Friend Function Field(ByVal target As Object, ByVal name As String) As Object
        Dim t As Type = target.GetType()
        While t IsNot Nothing
            Dim f As FieldInfo = t.GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
            If f IsNot Nothing Then Return f.GetValue(target)
            t = t.BaseType
        End While
        Throw New MissingFieldException(target.GetType().Name, name)
    End Function

    Private Sub Start()
        Dim ready As New ManualResetEvent(False)
        Dim thread As New Thread(Sub()
                                     host = New Form
                                     Dim handle As IntPtr = host.Handle
                                     Dim timer As New System.Windows.Forms.Timer
                                     timer.Interval = 150
                                     AddHandler timer.Tick, AddressOf Tick
                                     timer.Start()
                                     ready.Set()
                                     Application.Run()
                                 End Sub)
        thread.IsBackground = True
        thread.SetApartmentState(ApartmentState.STA)
        thread.Start()
        ready.WaitOne()
    End Sub

    ''' <summary>
    ''' A step is posted rather than run here, since a timer does not tick again while its own
    ''' handler runs, and a step may open a message box that only a later tick answers.
    ''' </summary>
    Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs)
        For Each f As Form In Application.OpenForms
            If f.GetType().Name = "MessageBoxForm" Then
                Messages.Add(CStr(Field(f, "msgbox_text")))
                f.Close()
                Return
            End If
        Next
        If steps.Count > 0 AndAlso Not stepRunning AndAlso (dialogShown Is Nothing OrElse dialogShown.Visible) Then
            Dim stepToRun As Action = steps.Dequeue()
            stepRunning = True
            host.BeginInvoke(New Action(Sub()
                                            Try
                                                stepToRun()
                                            Catch ex As Exception
                                                Messages.Add("step failed: " & ex.Message)
                                            Finally
                                                stepRunning = False
                                            End Try
                                        End Sub))
        End If
    End Sub
End Module
