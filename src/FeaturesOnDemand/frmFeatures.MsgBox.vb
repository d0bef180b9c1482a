Namespace FeaturesOnDemand
' STUB: to be written.
Partial Class frmFeatures
    Public Function PrivateFeaturesMsgBox(ByRef frmCallingForm As Form, ByVal TitleBarIcon As Icon, ByVal caption As String, ByVal message As String, ByVal button1 As String, ByVal button2 As String, ByVal button3 As String, ByVal imageNumber As Integer, ByVal UseTextBox As Boolean, ByVal a As Integer, ByVal b As Boolean) As String
        Return ""
    End Function
End Class
End Namespace
