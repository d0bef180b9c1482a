' Shows a modal frmMsgBox set up with caption, icon, message, three button captions, an image
' number and a text-box flag, then returns its Result string.
Namespace GenericDialog

    Public Module Dialogs

        Function PrivateMsgBox(ByRef frmCallingForm As System.Windows.Forms.Form, ByVal TitleBarIcon As System.Drawing.Icon, ByVal caption As String, ByVal message As String, ByVal button1 As String, ByVal button2 As String, ByVal button3 As String, ByVal imageNumber As Integer, ByVal UseTextBox As Boolean)
            Dim sResult As String = ""
            Dim frmMB As New frmMsgBox
            frmMB.Text = caption
            frmMB.Icon = TitleBarIcon
            frmMB.Message = message
            frmMB.Button1Caption = button1
            frmMB.Button2Caption = button2
            frmMB.Button3Caption = button3
            frmMB.ImageNumber = imageNumber
            frmMB.UseTextBox = UseTextBox

            frmMB.ShowDialog()

            sResult = frmMB.Result
            ' Cancellation replaces any Result with the literal CANCELLED.
            If frmMB.Cancelled Then
                sResult = "CANCELLED"
            End If
            ' The form is disposed only after Result and Cancelled are read, because ShowDialog
            ' does not dispose it.
            frmMB.Dispose()
            frmMB = Nothing
            Return sResult
        End Function
    End Module

End Namespace
