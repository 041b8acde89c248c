''' <summary>
''' Declares delegate signatures only, with no state or logic: subs taking nothing, one Boolean,
''' Integer, Single or String, or an enuPeriodicity with an Int16, and parameterless functions
''' returning Boolean, Single or String.
''' </summary>
Public Module modDelegates
    Public Delegate Sub DelegateThreadSynchSub()
    Public Delegate Sub DelegateThreadSynchSubBoolean(bValue As Boolean)
    Public Delegate Sub DelegateThreadSynchSubInteger(nValue As Integer)
    Public Delegate Sub DelegateThreadSynchSubSingle(fValue As Single)
    Public Delegate Sub DelegateThreadSynchSubString(sValue As String)
    Public Delegate Sub DelegateThreadSynchSubPC(nPeriodicity As enuPeriodicity, nCompression As Int16)
    Public Delegate Function DelegateGetBoolean() As Boolean
    Public Delegate Function DelegateGetSingle() As Single
    Public Delegate Function DelegateGetString() As String
End Module
