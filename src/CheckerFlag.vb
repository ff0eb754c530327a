''' <summary>
''' Keeps check boxes in Add order and writes their states as a flag text, one "1" (checked) or
''' "0" a box, so that a duplicate window can be opened with the same boxes checked.
''' </summary>
Public Class CheckerFlag

    Private ReadOnly Boxes As New List(Of CheckBox)

    Public Sub Add(Box As CheckBox)
        Boxes.Add(Box)
    End Sub

    Public Function GetFlag() As String
        Return String.Concat(Boxes.Select(Function(Box) If(Box.IsChecked, "1", "0")))
    End Function

    ''' <summary>
    ''' A text of another length, or with a character other than "0" and "1", changes nothing.
    ''' </summary>
    Public Sub SetFlag(Flag As String)
        If Flag.Length <> Boxes.Count OrElse Flag.Trim("0"c, "1"c) <> "" Then Exit Sub
        For Index As Integer = 0 To Boxes.Count - 1
            Boxes(Index).IsChecked = (Flag(Index) = "1"c)
        Next
    End Sub

End Class
