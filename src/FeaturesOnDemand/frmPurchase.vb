Imports System.IO
Imports System.Net
Imports System.Text

Namespace FeaturesOnDemand
''' <summary>
''' The order page of one feature. The page at URL is downloaded and its text shown (a
''' WebBrowser control does not work under Mono). The caller reads BuyClicked after ShowDialog and
''' then calls Close.
''' </summary>
Public Class frmPurchase

    Public URL As String = ""
    ''' <summary>
    ''' True only after the Buy button was clicked.
    ''' </summary>
    Public BuyClicked As Boolean = False

    Private Sub frmPurchase_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim req As HttpWebRequest = CType(WebRequest.Create(URL), HttpWebRequest)
            req.Timeout = Features.WebTimeoutMilliseconds
            req.ReadWriteTimeout = Features.WebTimeoutMilliseconds
            Using resp = req.GetResponse(), sr As New StreamReader(resp.GetResponseStream(), Encoding.UTF8)
                ' Line ends are made vbCrLf so the multi-line TextBox breaks lines everywhere.
                txtPage.Text = sr.ReadToEnd().Replace(vbCr, "").Replace(vbLf, vbCrLf)
            End Using
        Catch ex As Exception
            txtPage.Text = "The order page could not be loaded: " & ex.Message
        End Try
        txtPage.SelectionStart = 0
    End Sub

    Private Sub btnBuy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBuy.Click
        BuyClicked = True
        ' Closing a modal dialog only hides it, so the caller can still read BuyClicked. Hide
        ' would leave the other windows disabled under Mono.
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

End Class
End Namespace
