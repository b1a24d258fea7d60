' Declares an empty public class that has no members or behavior.
Option Strict On
Option Explicit On

Namespace RapidSpell
Public Class WordListInfo

End Class
End Namespace
