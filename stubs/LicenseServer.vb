' Stand-in for the vendor's licence server: listens on this machine at the address the add-in posts keys to
' (DELEGATOR_LICENSE_URI) and refuses every key it is sent.
Namespace StandIn
    Public Class LicenseServer
        Public Shared Sub Start(sUri As String)
            Dim oUri As New Uri(sUri)
            Dim oListener As New Net.HttpListener
            oListener.Prefixes.Add(oUri.GetLeftPart(UriPartial.Authority) & "/")
            oListener.Start()
            Dim oThread As New Threading.Thread(
                Sub()
                    Do
                        Dim oContext = oListener.GetContext()
                        Dim aAnswer = Text.Encoding.UTF8.GetBytes("License key not valid")
                        oContext.Response.OutputStream.Write(aAnswer, 0, aAnswer.Length)
                        oContext.Response.Close()
                    Loop
                End Sub) With {.IsBackground = True}
            oThread.Start()
        End Sub
    End Class
End Namespace
