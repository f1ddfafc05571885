''' <summary>
''' Shows an OK message box over owner; each MessageType value casts directly to its MessageBoxIcon.
''' </summary>
Public Class Util

    Public Enum MessageType
        [Error] = MessageBoxIcon.Error
    End Enum

    Public Shared Sub ShowMessage(type As MessageType, message As String, title As String, owner As IWin32Window)
        MessageBox.Show(owner, message, title, MessageBoxButtons.OK, CType(type, MessageBoxIcon))
    End Sub

End Class
