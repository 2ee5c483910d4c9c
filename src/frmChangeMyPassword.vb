''' <summary>
''' Declares the window class frmChangeMyPassword; this declaration adds no members.
''' </summary>
Public Class frmChangeMyPassword
End Class
