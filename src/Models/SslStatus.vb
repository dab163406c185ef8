' Lists the outcomes of a certificate check; NotChecked, zero, is the default value.
Namespace Models
    Public Enum SslStatus
        NotChecked = 0
        NotApplicable = 1
        Valid = 2
        ExpiringSoon = 3
        Expired = 4
        CertificateError = 5
        ConnectionFailed = 6
    End Enum
End Namespace
