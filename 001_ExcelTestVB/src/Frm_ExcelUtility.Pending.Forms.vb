' Other screens of the program, not written yet.
Public Class frmcsidate
    Inherits Form
End Class
