Imports System.Net
Imports System.Security.Cryptography.X509Certificates

''' <summary>
''' Certificate policy for the Project Server calls: the server's certificate is accepted, unless
''' DefaultValidate is on, when only a certificate without problems passes.
''' </summary>
Public Class MyCertificateValidation
    Implements ICertificatePolicy

    Public Shared DefaultValidate As Boolean = False

    Public Function CheckValidationResult(ByVal srvPoint As ServicePoint, ByVal certificate As X509Certificate, ByVal request As WebRequest, ByVal certificateProblem As Integer) As Boolean Implements ICertificatePolicy.CheckValidationResult
        Return Not DefaultValidate OrElse certificateProblem = 0
    End Function
End Class
