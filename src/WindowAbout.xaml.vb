''' <summary>
''' Shows the program's assembly information. MainWindow's DataContext is My.Application.Info, and
''' this window takes it from its owner.
''' </summary>
Public Class WindowAbout

    Private Sub WindowAbout_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.DataContext = Me.Owner.DataContext
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

End Class
