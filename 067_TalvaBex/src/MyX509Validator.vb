Imports System.IdentityModel.Selectors
Imports System.IdentityModel.Tokens
Imports System.Security.Cryptography.X509Certificates

Public Class MyX509Validator
  Inherits X509CertificateValidator

    Private oResManager As New VestLocalization.ResManager

    Public Overrides Sub Validate(ByVal certificate As X509Certificate2)

        If certificate Is Nothing Then
            Throw New ArgumentNullException(oResManager.GetString("Certificate"))
        End If

        If certificate.SubjectName.Name <> "CN=HyDrawDataServiceCertificate" Then

            ' If the certificate is not valid, throw an error that will exit the program or exception handler.
            ' New SecurityTokenValidationException throws an exception and exits from current code
            Throw New SecurityTokenValidationException(oResManager.GetString("CertificateWasNotIssuedByThrustedIssuer"))
        End If

    End Sub
End Class
