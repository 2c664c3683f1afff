' PLACEHOLDER: to be written (issue 3)
Public Class DialogAbout
    Inherits System.Windows.Forms.Form
End Class
