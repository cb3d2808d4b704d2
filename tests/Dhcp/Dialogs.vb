Imports System.Windows.Forms
Imports Xunit

''' <summary>Drives the modal dialogs a user action opens, as a user would answer them.</summary>
Friend Module Dialogs

    ''' <summary>
    ''' Runs act; each form it opens (dialogs and message boxes alike) goes to the next answer in
    ''' turn once shown. A form with no answer left is closed, so a test fails rather than hangs.
    ''' </summary>
    Friend Sub Answering(act As Action, ParamArray answers As Action(Of Form)())
        Dim queue As New Queue(Of Action(Of Form))(answers)
        Dim seen As New HashSet(Of Form)(Application.OpenForms.Cast(Of Form))
        Dim initial As New HashSet(Of Form)(seen)
        Dim busy As Integer = 0, failure As Exception = Nothing
        Using t As New Timer With {.Interval = 30}
            ' An answer runs after the tick that found its form, so that ticks go on inside the
            ' modal loops it opens. A dialog left open once every answer has run (e.g. kept open
            ' by a refusal) is closed.
            AddHandler t.Tick, Sub()
                                   For Each f In Application.OpenForms.Cast(Of Form).ToList
                                       If Not f.Visible OrElse initial.Contains(f) Then Continue For
                                       Dim isNew = seen.Add(f)
                                       If isNew AndAlso queue.Count > 0 Then
                                           Dim answer = queue.Dequeue()
                                           busy += 1
                                           f.BeginInvoke(Sub()
                                                             Try
                                                                 answer(f)
                                                             Catch ex As Exception
                                                                 If failure Is Nothing Then failure = ex
                                                             Finally
                                                                 busy -= 1
                                                             End Try
                                                         End Sub)
                                       ElseIf isNew OrElse (queue.Count = 0 AndAlso busy = 0 AndAlso f.DialogResult = DialogResult.None) Then
                                           f.Close()
                                       End If
                                   Next
                               End Sub
            t.Start()
            act()
        End Using
        If failure IsNot Nothing Then Throw New Exception("An answer failed", failure)
        Assert.Equal(0, queue.Count)
    End Sub

    ''' <summary>An answer for a message box: keeps its text in texts and closes it.</summary>
    Friend Function MessageInto(texts As List(Of String)) As Action(Of Form)
        Return Sub(f)
                   texts.Add(CStr(f.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)))
                   f.Close()
               End Sub
    End Function

    ''' <summary>Clicks the dialog's OK button (its AcceptButton).</summary>
    Friend Sub ClickOK(f As Form)
        CType(f.AcceptButton, Button).PerformClick()
    End Sub

    ''' <summary>Clicks a button of an Add/Edit/Remove strip: 0 Add, 1 Edit, 2 Remove.</summary>
    Friend Sub ClickStrip(strip As ctlAddEditRemove, index As Integer)
        CType(strip.Controls(index), Button).PerformClick()
    End Sub

End Module
