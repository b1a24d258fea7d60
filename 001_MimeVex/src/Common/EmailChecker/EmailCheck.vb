Imports System.Security.Permissions

Namespace Common.EmailChecker
    ''' <summary>
    ''' Each check is one less than its matching failure in EmailCheckResult; for example, Domain 1
    ''' pairs with BadDomain 2.
    ''' </summary>
    Public Enum EmailCheck
        'Do not change the order!
        Syntax = 0
        Domain = 1
        User = 2
    End Enum
End Namespace
