''' <summary>
''' Answers the message boxes that the code under test shows, with OK, and
''' keeps their texts. Needs a display (the test command runs under Xvfb).
''' </summary>
Friend Class Dialogs
    Implements IDisposable

    Friend ReadOnly Texts As New List(Of String)
    Private WithEvents _timer As New Timer With {.Interval = 200}

    Friend Sub New()
        _timer.Start()
    End Sub

    Private Sub Tick(sender As Object, e As EventArgs) Handles _timer.Tick
        For Each form As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().ToList()
            If form.Modal AndAlso form.GetType().Name.Contains("MessageBox") Then
                ' Mono's message box draws its text itself and keeps it in a private field.
                Dim fields = form.GetType().GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                Texts.Add(String.Join(" ", fields.Where(Function(f) f.FieldType Is GetType(String)).Select(Function(f) f.GetValue(form))))
                form.DialogResult = DialogResult.OK
                form.Close()
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Dispose()
    End Sub
End Class
