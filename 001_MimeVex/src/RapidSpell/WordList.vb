' Loads a named byte-array resource from the resources tied to the RapidSpellMDict type, and turns
' a missing manifest resource into an ApplicationException carrying the original details.
Imports System.Resources

Namespace RapidSpell
Public Class WordList
    Public Shared Function ReadAll(ByVal resourceObjectName As String) As Byte()
        Try
            Dim resourceMgr As ResourceManager = New ResourceManager(GetType(RapidSpellMDict))
            Return CType(resourceMgr.GetObject(resourceObjectName), Byte())
        Catch ex As MissingManifestResourceException
            Throw New ApplicationException("Couldn't find any resources.: " & ex.ToString)
        End Try
    End Function
End Class
End Namespace
