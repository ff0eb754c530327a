''' <summary>
''' Shows the program's assembly information. MainWindow's DataContext is My.Application.Info, and
''' this window takes it from its owner. OK is the cancel button, so clicking it closes the dialog.
''' </summary>
Public Class WindowAbout

    Private Sub WindowAbout_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.DataContext = Me.Owner.DataContext
    End Sub

End Class
