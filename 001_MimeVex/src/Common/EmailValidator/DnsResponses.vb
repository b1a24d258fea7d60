' Numbers DNS response codes 0 to 5, from NO_ERROR through REFUSED.
Namespace Common.EmailValidator
    Enum DnsResponses
        NO_ERROR = 0
        FORMAT_ERROR = 1
        SERVER_FAILURE = 2
        NAME_ERROR = 3
        NOT_IMPLEMENTED = 4
        REFUSED = 5
    End Enum
End Namespace
