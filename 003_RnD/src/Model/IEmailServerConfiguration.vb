' Read-only settings for reaching a mail server: host, port and domain; whether default
' credentials or a global account with password and display name are used; SSL, either explicit or
' implicit; timeout and maximum idle time as integers; and certificate subject and issuer strings.
Namespace Model
    Namespace Configuration
        Public Interface IEmailServerConfiguration
            ReadOnly Property UseDefaultCredentials As Boolean
            ReadOnly Property Domain As String
            ReadOnly Property Port As Integer
            ReadOnly Property Host As String
            ReadOnly Property GlobalEmail As String
            ReadOnly Property GlobalEmailPassword As String
            ReadOnly Property GlobalEmailDisplayName As String
            ReadOnly Property MaxIdleTime As Integer
            ReadOnly Property EnableSSL As Boolean
            ReadOnly Property Timeout As Integer
            ReadOnly Property IsImplicitSSLUsed As Boolean
            ReadOnly Property CertificateSubject As String
            ReadOnly Property CertificateIssuer As String
        End Interface
    End Namespace
End Namespace
