#Region "Using"

Imports System.Drawing
Imports System.ComponentModel.Design

#End Region

Namespace RapidSpell.Design
''' <summary>
''' A doc class used to document which namespace the classes in this file are in.
''' </summary>
Friend Class NamespaceDoc

End Class
End Namespace
