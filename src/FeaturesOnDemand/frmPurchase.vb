Namespace FeaturesOnDemand
' STUB: to be written.
Public Class frmPurchase
    Inherits System.Windows.Forms.Form
    Public URL As String = ""
    Public BuyClicked As Boolean
End Class
End Namespace
