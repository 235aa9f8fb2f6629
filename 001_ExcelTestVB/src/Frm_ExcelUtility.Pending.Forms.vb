' Other screens of the program, not written yet.
Public Class FormAbout
    Inherits Form
End Class
Public Class FrmFileMerger
    Inherits Form
End Class
Public Class Frm_WebCore
    Inherits Form
End Class
Public Class RecentFileList
    Inherits Form
End Class
