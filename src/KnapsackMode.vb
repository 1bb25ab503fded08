''' <summary>
''' Chooses the per-item copy limit: one, up to Quantity, or unlimited.
''' </summary>
Public Enum KnapsackMode
    ZeroOne = 0
    Bounded = 1
    Unbounded = 2
End Enum
