' Holds only one DNS record type, MX, with its wire value 15.
Namespace Common.EmailValidator
    Public Enum DnsTypes
        MX = 15
    End Enum
End Namespace
