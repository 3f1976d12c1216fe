''' <summary>
''' Shows a text read-only, such as the text file chosen in the loader window.
''' </summary>
Public Class frmInfo

End Class
