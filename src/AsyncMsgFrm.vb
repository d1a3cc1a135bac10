''' <summary>
''' Shows messages in AsyncMsgLst and lets the user copy them, each followed by a newline: a button
''' copies every item and Ctrl+C copies the selected ones. OK empties the list and hides the form
''' instead of closing it.
''' </summary>
Public Class AsyncMsgFrm
    Private Sub OkBtn_Click(sender As Object, e As EventArgs) Handles OkBtn.Click
        Me.AsyncMsgLst.Items.Clear()
        Me.Hide()
    End Sub

    Private Sub CopyAllBtn_Click(sender As Object, e As EventArgs) Handles CopyAllBtn.Click
        Dim sb As New Text.StringBuilder()

        For i As Integer = 0 To Me.AsyncMsgLst.Items.Count - 1
            sb.Append(Me.AsyncMsgLst.Items(i).ToString)
            sb.Append(Environment.NewLine)
        Next

        ' The clipboard is cleared even when there is nothing to copy.
        Clipboard.Clear()
        If sb.Length > 0 Then
            Clipboard.SetText(sb.ToString)
        End If
    End Sub
    Private Sub AsyncMsgLst_KeyPress(sender As Object, e As KeyPressEventArgs) Handles AsyncMsgLst.KeyPress
        Dim item As Object
        Dim sb As New Text.StringBuilder()
        'copy
        If Asc(e.KeyChar) = 3 Then
            For Each item In Me.AsyncMsgLst.SelectedItems
                ' DirectCast throws if a selected item is not a String.
                sb.Append(DirectCast(item, String))
                sb.Append(Environment.NewLine)
            Next
            Clipboard.Clear()
            If sb.Length > 0 Then
                Clipboard.SetText(sb.ToString)
            End If
            Me.AsyncMsgLst.SelectedItems.Clear()
            e.Handled = True
        End If
    End Sub
End Class
