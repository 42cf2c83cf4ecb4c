Option Strict Off
Option Explicit On

Namespace Global.NnsTextBox

    '入力をバイト数（Shift_JIS）で制限するテキストボックス
    Public Class NnsTextBox
        Inherits System.Windows.Forms.TextBox

        ''' <summary>
        ''' A value of 0 or less means no limit.
        ''' </summary>
        Public MaxByte As Integer

        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            ' Counts the bytes the text would have after the keystroke replaces the selection;
            ' control keys such as Backspace are always allowed. With MaxByte 4, "ab" plus one
            ' 2-byte character fits, but a further character is rejected.
            If MaxByte > 0 AndAlso Not Char.IsControl(e.KeyChar) AndAlso _
               Encoding.GetEncoding("Shift_JIS").GetByteCount(Text.Remove(SelectionStart, SelectionLength) & e.KeyChar) > MaxByte Then
                e.Handled = True
            End If
            MyBase.OnKeyPress(e)
        End Sub

    End Class

End Namespace
