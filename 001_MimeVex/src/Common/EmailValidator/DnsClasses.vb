' Numbers DNS record classes with their wire values, from IN = 1 to ANY = 255.
Namespace Common.EmailValidator
    Enum DnsClasses
        [IN] = 1
        CS = 2
        CH = 3
        HS = 4
        ANY = 255
    End Enum
End Namespace
