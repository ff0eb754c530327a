''' <summary>
''' Modeless window that follows the edited colour live. MainWindow sets its DataContext to the
''' EditColorParameter being edited, and the XAML binds to it.
''' </summary>
Public Class WindowExporter

End Class
