' Unchecked is zero; Healthy, Warning and Critical implicitly take 1, 2 and 3.
Namespace Models
    Public Enum OverallHealthStatus
        Unchecked = 0

        Healthy

        Warning

        Critical
    End Enum
End Namespace
