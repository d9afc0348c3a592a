' Declares the frmBodies class with an empty body.
Namespace SyroTec
Friend Class frmBodies

End Class
End Namespace
