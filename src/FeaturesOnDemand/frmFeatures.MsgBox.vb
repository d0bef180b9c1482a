Namespace FeaturesOnDemand
Partial Class frmFeatures

    ''' <summary>
    ''' The message box of the Features On Demand dialog: GenericDialog.Dialogs.PrivateMsgBox,
    ''' returning the clicked button's caption, or "CANCELLED" when the box was closed without
    ''' one. frmFeatures always passes -1 for DefaultButton (no default button) and False for
    ''' TopMost; PrivateMsgBox has neither option, so both are accepted and not used.
    ''' </summary>
    Public Function PrivateFeaturesMsgBox(ByRef frmCallingForm As Form, ByVal TitleBarIcon As Icon, ByVal caption As String, ByVal message As String, ByVal button1 As String, ByVal button2 As String, ByVal button3 As String, ByVal imageNumber As Integer, ByVal UseTextBox As Boolean, ByVal DefaultButton As Integer, ByVal TopMost As Boolean) As String
        Return GenericDialog.Dialogs.PrivateMsgBox(frmCallingForm, TitleBarIcon, caption, message, button1, button2, button3, imageNumber, UseTextBox)
    End Function

End Class
End Namespace
