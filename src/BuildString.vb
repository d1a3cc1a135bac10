''' <summary>
''' Passes a string between two programs as window messages, one character a message in lParam and
''' then a 0. Form1 hands every incoming message 1024 to c and handles StringOK.
''' </summary>
Public Class BuildString
    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" ( _
            ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr

    Public Event StringOK(ByVal s As String)
    Private received As New System.Text.StringBuilder

    ''' <summary>
    ''' Collects one character. A 0 ends the string and raises StringOK with it.
    ''' </summary>
    Public Sub c(ByVal lParam As IntPtr)
        If lParam = IntPtr.Zero Then
            Dim s As String = received.ToString
            received.Clear()
            RaiseEvent StringOK(s)
        Else
            received.Append(Chr(lParam.ToInt32))
        End If
    End Sub

    Public Sub SendStringPublic(ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal s As String)
        For Each ch As Char In s
            SendMessage(hwnd, wMsg, wParam, Asc(ch))
        Next
        SendMessage(hwnd, wMsg, wParam, 0)
    End Sub
End Class
