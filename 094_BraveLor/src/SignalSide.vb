''' <summary>The side of the last crossing signal (SystemsD.vb's momentum systems); in no folder of the project.</summary>
Friend Enum SignalSide
    None
    [Long]
    [Short]
End Enum
