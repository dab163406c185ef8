' Lists the states of a tamper check; NotChecked, zero, is the default value.
Namespace Models
    Public Enum TamperStatus
        NotChecked = 0
        Skipped = 1
        BaselineInitialized = 2
        Normal = 3
        Tampered = 4
    End Enum
End Namespace
