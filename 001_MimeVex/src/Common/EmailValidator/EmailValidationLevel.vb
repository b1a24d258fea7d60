' Bit flags for validation depth, where Syntax 1 and MailBox 2 combine into SyntaxAndMailBox 3.
Namespace Common.EmailValidator
    Public Enum EmailValidationLevel
        MailBox = &H2
        Syntax = &H1
        SyntaxAndMailBox = &H3
    End Enum
End Namespace
