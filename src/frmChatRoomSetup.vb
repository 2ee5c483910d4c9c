''' <summary>
''' Declares the window class frmChatRoomSetup; this declaration adds no members.
''' </summary>
Public Class frmChatRoomSetup
End Class
