Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
''' <summary>
''' Creating this makes the FtpWebRequests with EnableSsl accept the bulk server's own certificate.
''' </summary>
Public Class clsSSL
    Public Sub New()
        ServicePointManager.ServerCertificateValidationCallback = AddressOf AcceptServerCertificate
    End Sub

    Private Function AcceptServerCertificate(ByVal sender As Object, ByVal certificate As X509Certificate, ByVal chain As X509Chain, ByVal sslPolicyErrors As SslPolicyErrors) As Boolean
        Return True
    End Function
End Class
