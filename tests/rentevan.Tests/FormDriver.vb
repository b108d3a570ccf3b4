<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives modal forms from timers: each step runs from a timer of its own, started before the step
''' runs, so a step that opens another modal form is followed, inside that form's loop, by the next
''' step. Forms still open a while after the last step are closed and the test fails.
''' </summary>
Module FormDriver

  Sub Drive(ByVal show As Action, ByVal ParamArray steps() As Action)
    Dim done As Integer
    Dim failure As Exception = Nothing
    Dim schedule As Action = Nothing
    Dim t As Timer = Nothing
    schedule = Sub()
                 t = New Timer With {.Interval = If(done < steps.Length, 300, 5000)}
                 AddHandler t.Tick, Sub(sender, e)
                                      DirectCast(sender, Timer).Dispose()
                                      Try
                                        If done = steps.Length Then Throw New Exception("forms left open")
                                        done += 1
                                        schedule()
                                        steps(done - 1)()
                                      Catch ex As Exception
                                        If failure Is Nothing Then failure = ex
                                        For Each f As Form In Application.OpenForms.Cast(Of Form).Reverse.ToArray
                                          f.Close()
                                        Next
                                      End Try
                                    End Sub
                 t.Start()
               End Sub
    schedule()
    show()
    t.Dispose()
    If failure IsNot Nothing Then Throw New Exception("step " & done & " failed", failure)
    Assert.Equal(steps.Length, done)
  End Sub

  Function TopForm(ByVal name As String) As Form
    Return Application.OpenForms.Cast(Of Form).Last(Function(f) f.Name = name)
  End Function

  Function Ctl(Of T As Control)(ByVal form As Form, ByVal name As String) As T
    Return DirectCast(form.Controls.Find(name, True)(0), T)
  End Function

  Sub Click(ByVal form As Form, ByVal name As String)
    Ctl(Of Button)(form, name).PerformClick()
  End Sub

End Module
