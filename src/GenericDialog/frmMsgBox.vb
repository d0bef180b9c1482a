Namespace GenericDialog
' STUB: to be written.
Public Class frmMsgBox
    Inherits System.Windows.Forms.Form
    Public Message As String = ""
    Public Button1Caption As String = ""
    Public Button2Caption As String = ""
    Public Button3Caption As String = ""
    Public ImageNumber As Integer
    Public UseTextBox As Boolean
    Public Result As String = ""
    Public Cancelled As Boolean
End Class
End Namespace
