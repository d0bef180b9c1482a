Namespace PrisaBex
' STUB: to be written.
Public Class frmNTFSExplorerChild
    Inherits System.Windows.Forms.Form
    Public DriveLetter As String = ""
    Public AppName As String = ""

    Public Event ChildResized(ByVal f As Form)
    Public Event ChildClosing(ByVal f As Form)
End Class
End Namespace
