''' <summary>
''' Drives the program's modal forms: the action runs (showing its dialogs and windows) while the
''' steps, tried in turn on a timer of the same thread, act on the forms that are open.
''' </summary>
Friend Module Ui

    Private Failure As Exception
    Private ReadOnly Answers As New HashSet(Of Func(Of Boolean))

    Public Sub Drive(action As Action, ParamArray steps As Func(Of Boolean)())
        Dim index = 0
        Failure = Nothing
        Dim started = DateTime.Now
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                If Failure Is Nothing Then
                    If index < steps.Length AndAlso steps(index)() Then
                        index += 1
                    ElseIf OpenMessageBox() IsNot Nothing AndAlso (index = steps.Length OrElse Not Answers.Contains(steps(index))) Then
                        Failure = New Exception("unexpected message: " & MessageText(OpenMessageBox()))
                    ElseIf index < steps.Length AndAlso (DateTime.Now - started).TotalSeconds > 60 Then
                        Failure = New TimeoutException("step " & index & " never found its form")
                    End If
                End If
                If Failure IsNot Nothing Then
                    For Each f In Application.OpenForms.Cast(Of Form)().ToList()
                        f.Close()
                    Next
                End If
            End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Stop()
        End Try
        If Failure IsNot Nothing Then Throw New Exception("UI step failed", Failure)
        Assert.Equal(steps.Length, index)
    End Sub

    ''' <summary>Runs act from the form's message queue, so that the dialogs it opens get the timer too.</summary>
    Private Sub Post(f As Form, act As Action)
        f.BeginInvoke(New MethodInvoker(Sub()
                                            Try
                                                act()
                                            Catch ex As Exception
                                                Failure = ex
                                            End Try
                                        End Sub))
    End Sub

    ''' <summary>A step that acts on the open, visible form of type T.</summary>
    Public Function Form(Of T As Form)(act As Action(Of T)) As Func(Of Boolean)
        Return Function()
                   Dim f = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(x) x.Visible)
                   If f Is Nothing Then Return False
                   Post(f, Sub() act(f))
                   Return True
               End Function
    End Function

    ''' <summary>A step that answers the open message box with the result and gives its text to check.</summary>
    Public Function Answer(result As DialogResult, Optional check As Action(Of String) = Nothing) As Func(Of Boolean)
        Dim stepFunction As Func(Of Boolean) =
               Function()
                   Dim box = OpenMessageBox()
                   If box Is Nothing Then Return False
                   Dim text = MessageText(box)
                   Post(box, Sub()
                                 check?.Invoke(CStr(text))
                                 box.DialogResult = result
                             End Sub)
                   Return True
               End Function
        Answers.Add(stepFunction)
        Return stepFunction
    End Function

    Private Function OpenMessageBox() As Form
        Return Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(x) x.Visible AndAlso x.GetType().Name.Contains("MessageBox"))
    End Function

    Private Function MessageText(box As Form) As String
        Return CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(box))
    End Function

    ''' <summary>A new, empty settings folder for the program.</summary>
    Public Function NewHome() As String
        Dim home = Path.Combine(Path.GetTempPath(), "lds-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(home)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", home)
        Return home
    End Function

End Module
