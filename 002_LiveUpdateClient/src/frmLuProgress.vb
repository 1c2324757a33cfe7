''' <summary>
''' Topmost progress window shown while searching; controls live in the designer file.
''' </summary>
Public Class frmLuProgress

End Class
