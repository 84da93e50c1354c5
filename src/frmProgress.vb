''' <summary>
''' Declares the frmProgress form class with an empty body and no members.
''' </summary>
Public Class frmProgress

End Class
