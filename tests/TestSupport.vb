' The dialogs, the registry folder and the log files are shared by the whole process.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Presses a button of the next dialog that the calling thread shows, as a person would, so the
''' dialog tests run unattended. Caption stays Nothing when no dialog appeared.
''' </summary>
Friend NotInheritable Class DialogAnswer
    Implements IDisposable

    Private ReadOnly _timer As New Timer With {.Interval = 100}
    Public Caption As String

    Public Sub New(button As String)
        AddHandler _timer.Tick,
            Sub()
                Dim dialog As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault()
                If dialog Is Nothing Then Return
                _timer.Stop()
                Caption = dialog.Text
                dialog.Controls.OfType(Of Button)().First(Function(b) b.Text = button).PerformClick()
            End Sub
        _timer.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Dispose()
    End Sub
End Class

''' <summary>
''' A fresh folder under the temp path for each test, removed after it.
''' </summary>
Public MustInherit Class TempFolderTest
    Implements IDisposable

    Protected ReadOnly Folder As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())).FullName

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.Directory.Delete(Folder, True)
    End Sub
End Class
