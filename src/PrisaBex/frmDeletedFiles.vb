Namespace PrisaBex
' STUB: to be written.
Public Class frmDeletedFiles
    Inherits System.Windows.Forms.Form
    Public DriveLetter As String = ""
    Public AppName As String = ""
    Public oFeatures As FeaturesOnDemand.Features
    Public Event ChildResized(ByVal f As Form)
    Public Event ChildClosing(ByVal f As Form)
End Class
End Namespace
