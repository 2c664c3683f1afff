<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Closes the modal message boxes that the program shows while a test runs on this thread, and
''' keeps their texts. A WinForms timer ticks inside the modal loop and closes every open form that
''' was not open when the catcher was made.
''' </summary>
Public Class DialogCatcher
    Implements IDisposable
    Public ReadOnly Texts As New List(Of String)
    Private ReadOnly timer As New Timer With {.Interval = 50}
    Private ReadOnly before As New List(Of Form)

    Public Sub New()
        For Each f As Form In Application.OpenForms
            before.Add(f)
        Next
        AddHandler timer.Tick, AddressOf CloseNew
        timer.Start()
    End Sub

    Private Sub CloseNew(ByVal sender As Object, ByVal e As EventArgs)
        For Each f As Form In New List(Of Form)(Application.OpenForms.Cast(Of Form))
            If Not before.Contains(f) AndAlso f.Modal Then
                ' Mono's message box draws its text itself and keeps it in a private field.
                Dim fields = f.GetType().GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Where(Function(fi) fi.FieldType Is GetType(String))
                Texts.Add(f.Text & ": " & String.Join(" ", fields.Select(Function(fi) CStr(fi.GetValue(f)))))
                f.Close()
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        timer.Stop()
        timer.Dispose()
    End Sub
End Class
