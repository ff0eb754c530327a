''' <summary>
''' Lists the property names of System.Windows.SystemColors as MainWindow's colour index holds
''' them. OK or a double-click hands the chosen name back in ChoicedName with DialogResult True.
''' </summary>
Public Class WindowSystemColors

    ''' <summary>
    ''' The name selected on opening, when the list holds it, and the chosen name after OK.
    ''' </summary>
    Public Property ChoicedName As String = ""

    Private Sub WindowSystemColors_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Dim Names = GetType(SystemColors).GetProperties.Select(Function(item) item.Name).OrderBy(Function(name) name).ToArray
        Me.lstNames.ItemsSource = Names
        If Names.Contains(ChoicedName) Then
            Me.lstNames.SelectedItem = ChoicedName
            Me.lstNames.ScrollIntoView(ChoicedName)
        End If
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click, lstNames.MouseDoubleClick
        If Me.lstNames.SelectedItem Is Nothing Then Exit Sub
        ChoicedName = Me.lstNames.SelectedItem
        Me.DialogResult = True
    End Sub

End Class
