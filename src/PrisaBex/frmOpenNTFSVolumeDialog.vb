Namespace PrisaBex
' STUB: to be written.
Public Class frmOpenNTFSVolumeDialog
    Inherits System.Windows.Forms.Form
    Public SelectedDrives As New ArrayList
    Public Cancelled As Boolean
End Class
End Namespace
