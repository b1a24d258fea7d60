Imports System.Security.Permissions

Namespace Common.EmailChecker
    ''' <summary>
    ''' Each failure is one more than its check in EmailCheck; for example, BadUser 3 pairs with
    ''' User 2.
    ''' </summary>
    Public Enum EmailCheckResult
        'Do not change the order!
        NoErrors = 0
        BadSyntax = 1
        BadDomain = 2
        BadUser = 3
    End Enum
End Namespace
