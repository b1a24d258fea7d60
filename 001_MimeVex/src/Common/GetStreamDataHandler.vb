' Delegate type that takes an Ole2Stream and returns a byte array for it.
Namespace Common
    Friend Delegate Function GetStreamDataHandler(ByVal stream As Ole2Stream) As Byte()
End Namespace
