' Empty classes that only mark two namespaces and hold no behavior.
Namespace RapidSpell
	Friend Class NamespaceDoc
	End Class
End Namespace

Namespace RapidSpell.Event
	Friend Class NamespaceDoc
	End Class
End Namespace
