''' <summary>
''' An up button over a down button. Both repeat while held, and each press raises Click with its
''' direction.
''' </summary>
Public Class UpDownButton

    Public Event Click(sender As Object, e As UpDownEventArgs)

    Private Sub rptUp_Click(sender As Object, e As RoutedEventArgs) Handles rptUp.Click
        RaiseEvent Click(Me, New UpDownEventArgs(UpDownDirection.Up))
    End Sub

    Private Sub rptDown_Click(sender As Object, e As RoutedEventArgs) Handles rptDown.Click
        RaiseEvent Click(Me, New UpDownEventArgs(UpDownDirection.Down))
    End Sub

End Class

''' <summary>
''' The sign of a step: CInt(UpDown) * step moves a value up or down by one step.
''' </summary>
Public Enum UpDownDirection
    Up = 1
    Down = -1
End Enum

Public Class UpDownEventArgs
    Inherits EventArgs

    Public ReadOnly Property UpDown As UpDownDirection

    Sub New(direction As UpDownDirection)
        UpDown = direction
    End Sub

End Class
