' Holds one cached DNS entry: a name, its record type, and a list of resources.
Imports MimeVex.Common.EmailValidator

Namespace Common.EmailValidator.Dns
    Structure CacheRecord
        Public name As String
        Public type As DnsTypes
        Public resources As ArrayList
    End Structure
End Namespace
