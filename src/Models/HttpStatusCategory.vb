' Lists the possible outcomes of an HTTP check; NotChecked, zero, is the default.
Namespace Models
    Public Enum HttpStatusCategory
        NotChecked = 0
        Ok = 1
        Redirect = 2
        ClientError = 3
        ServerError = 4
        Timeout = 5
        NetworkError = 6
    End Enum
End Namespace
