' Stand-in for the maker's licence and order server, so that Features On Demand can be run and
' tested on this machine. It answers the requests FeaturesOnDemand.Features and frmPurchase make,
' computed from each request alone, and never activates anything: no payment ever arrives here.
' Start: mono LicenceServer.exe PORT (listens on http://127.0.0.1:PORT/ only).
Imports System.IO
Imports System.Net
Imports System.Text

Module LicenceServer

    Sub Main(ByVal args() As String)
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & CInt(args(0)) & "/")
        listener.Start()
        Console.WriteLine("Licence stand-in listening on http://127.0.0.1:" & args(0) & "/")
        Do
            Dim ctx = listener.GetContext()
            Try
                Answer(ctx)
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
        Loop
    End Sub

    Private Sub Answer(ByVal ctx As HttpListenerContext)
        Dim form As New Dictionary(Of String, String)
        Using sr As New StreamReader(ctx.Request.InputStream, Encoding.UTF8)
            For Each pair In sr.ReadToEnd().Split("&"c)
                Dim kv = pair.Split(New Char() {"="c}, 2)
                If kv.Length = 2 Then form(kv(0)) = Uri.UnescapeDataString(kv(1).Replace("+", " "))
            Next
        End Using
        Dim sText As String
        Select Case ctx.Request.Url.AbsolutePath.ToLower
            Case "/orderbyproductguid.aspx"
                ' The order page: plain text naming what the URL asks for.
                Dim q = ctx.Request.QueryString
                sText = "Order page (licence server stand-in)" & vbCrLf & vbCrLf & _
                        "Product: " & q("productguid") & vbCrLf & "Instance: " & q("instanceguid") & vbCrLf & _
                        "Feature: " & q("featureguid") & vbCrLf & "Purchase: " & q("uniqueguid") & vbCrLf & vbCrLf & _
                        "No payment is taken here, so a purchase stays Pending."
            Case "/featurestatus.aspx"
                ' Every entry comes back Not Activated, save a Pending one (no payment has arrived),
                ' and the entry named in resetuniqueguid becomes Not Activated.
                sText = "INSTANCE|OK" & vbLf & "FEATURES" & vbLf
                For Each sLine In form("features").Replace(vbCr, "").Split(CChar(vbLf))
                    Dim a() As String = (sLine & "|||||||||").Split("|"c)
                    If a(0) = "" Then Continue For
                    If a(4).ToUpper = "PENDING" AndAlso a(1) <> form("resetuniqueguid") Then
                        sText = sText & sLine & vbLf
                    Else
                        sText = sText & String.Join("|", a(0), a(1), a(2), a(3), "Not Activated", "", "", "", "0", "") & vbLf
                    End If
                Next
            Case "/instanceresets.aspx"
                sText = "0"
            Case "/resetinstance.aspx"
                sText = "REFUSED"
            Case Else
                ctx.Response.StatusCode = 404
                sText = "Not found"
        End Select
        Dim b = Encoding.UTF8.GetBytes(sText)
        ctx.Response.ContentType = "text/plain; charset=utf-8"
        ctx.Response.ContentLength64 = b.Length
        ctx.Response.OutputStream.Write(b, 0, b.Length)
        ctx.Response.Close()
    End Sub

End Module
