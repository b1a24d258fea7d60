' Validation outcomes: Success 0, InvalidSyntax 1, InvalidMailBox 2, Error 3.
Namespace Common.EmailValidator
    Public Enum ValidationResponse
        Success = 0
        InvalidSyntax = 1
        InvalidMailBox = 2
        [Error] = 3
    End Enum
End Namespace
