' Callback type that takes a single VisitDirectoryEntryArgs and returns nothing.
Namespace Common
    Friend Delegate Sub VisitDirectoryEntryHandler(ByVal args As VisitDirectoryEntryArgs)
End Namespace
