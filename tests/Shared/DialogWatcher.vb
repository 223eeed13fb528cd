' Test helper shared by the Visual Basic test projects: answers the message boxes and dialogs
' that the code under test opens, and keeps their texts for the test to check.
Imports System.Reflection
Imports System.Windows.Forms

Public Class DialogWatcher
    Implements IDisposable

    Public ReadOnly Texts As New List(Of String)
    Private ReadOnly _answer As Func(Of Form, String, DialogResult)
    Private WithEvents _timer As New Timer With {.Interval = 100}
    Private ReadOnly _known As New HashSet(Of Form)

    ''' <summary>answer: what to give a box or dialog (its text is the message box's text, or the form's caption); Nothing answers OK.</summary>
    Public Sub New(Optional answer As Func(Of Form, String, DialogResult) = Nothing)
        _answer = answer
        For Each f As Form In Application.OpenForms
            _known.Add(f)
        Next
        _timer.Start()
    End Sub

    Public Shared Function MessageText(f As Form) As String
        Dim fld = f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
        If fld Is Nothing Then Return f.Text
        Return CStr(fld.GetValue(f))
    End Function

    Private Sub Tick(sender As Object, e As EventArgs) Handles _timer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If _known.Contains(f) OrElse Not f.Modal Then Continue For
            _known.Add(f)
            Dim text = MessageText(f)
            Texts.Add(text)
            Dim r = If(_answer Is Nothing, DialogResult.OK, _answer(f, text))
            If r <> DialogResult.None Then f.DialogResult = r : f.Close()
        Next
    End Sub

    Public ReadOnly Property AllText As String
        Get
            Return String.Join(vbLf, Texts)
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Stop()
        _timer.Dispose()
    End Sub
End Class
