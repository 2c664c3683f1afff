<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Answers the modal dialogs that the program shows while a test runs on this thread. A WinForms
''' timer ticks inside the modal loop; on each new modal form it keeps the texts, then presses the
''' named button (Open, Save, OK...) if the form has one, or closes it.
''' </summary>
Public Class DialogCatcher
    Implements IDisposable
    Public ReadOnly Texts As New List(Of String)
    Private ReadOnly button As String
    Private ReadOnly timer As New Timer With {.Interval = 50}
    Private ReadOnly before As New List(Of Form)

    Public Sub New(Optional ByVal button As String = "")
        Me.button = button
        before.AddRange(Application.OpenForms.Cast(Of Form))
        AddHandler timer.Tick, AddressOf Answer
        timer.Start()
    End Sub

    Private Sub Answer(ByVal sender As Object, ByVal e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If before.Contains(f) OrElse Not f.Modal Then Continue For
            before.Add(f)
            Dim controls As New List(Of Control)
            Dim todo As New Stack(Of Control)(f.Controls.Cast(Of Control))
            While todo.Count > 0
                Dim c As Control = todo.Pop()
                controls.Add(c)
                For Each child As Control In c.Controls : todo.Push(child) : Next
            End While
            ' Mono's message box draws its text itself and keeps it in a private field.
            Dim fields = f.GetType().GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Where(Function(fi) fi.FieldType Is GetType(String))
            Texts.Add(f.Text & ": " & String.Join(" ", fields.Select(Function(fi) CStr(fi.GetValue(f))).Concat(controls.Select(Function(c) c.Text))))
            Dim b As Button = controls.OfType(Of Button).FirstOrDefault(Function(x) x.Text = button)
            If b IsNot Nothing Then b.PerformClick() Else f.Close()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        timer.Stop()
        timer.Dispose()
    End Sub
End Class
