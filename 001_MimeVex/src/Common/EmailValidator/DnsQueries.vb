' Numbers DNS header opcodes: standard query 0, inverse query 1, status 2.
Namespace Common.EmailValidator
    Enum DnsQueries
        QUERY = 0
        IQUERY = 1
        STATUS = 2
    End Enum
End Namespace
