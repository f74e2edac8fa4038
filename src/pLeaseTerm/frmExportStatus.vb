' Declares the frmExportStatus form class, with no members of its own.
Namespace pLeaseTerm
Public Class frmExportStatus

End Class
End Namespace
