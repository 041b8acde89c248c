''' <summary>
''' Declares an abstract store of typed values for one instrument, identified by the read-only
''' UniqueID, Symbol, Country, Exchange and SymbolType properties; GetResult takes that full
''' identity and returns another instance of this type. Every value is addressed by periodicity,
''' compression, date and item name, so a Save, its matching Load and DeleteItem need identical
''' keys. Scalar loads return a Boolean and fill a ByRef value, array loads return an Integer and
''' fill a ByRef array, SaveResults takes an explicit count beside its array, and LoadBinary returns
''' bytes directly. Dispose is a plain abstract method, not an IDisposable implementation, so
''' callers invoke it explicitly.
''' </summary>
Public MustInherit Class CVotingResultBase

    ' implementation on subclasses
    Public MustOverride Function GetResult(ByVal sUniqueId As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As CVotingResultBase

    'delete entire collector
    Public MustOverride Sub DeleteAll()

    Public MustOverride Sub DeleteItem(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String)

    Public MustOverride Function LoadBoolean(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByRef bValue As Boolean) As Boolean
    Public MustOverride Function LoadDate(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByRef dValue As Date) As Boolean
    Public MustOverride Function LoadFloat(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByRef fValue As Single) As Boolean
    Public MustOverride Function LoadFloatArray(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByRef afValue() As Single) As Integer
    Public MustOverride Function LoadResults(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByRef atResults() As TypeResult) As Integer
    Public MustOverride Function LoadBinary(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String) As Byte()

    Public MustOverride Sub SaveBoolean(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByVal bValue As Boolean)
    Public MustOverride Sub SaveDate(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByVal dValue As Date)
    Public MustOverride Sub SaveFloat(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByVal fValue As Single)
    Public MustOverride Sub SaveFloatArray(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByRef afValue() As Single)
    Public MustOverride Sub SaveResults(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByVal nNumResults As Integer, ByRef atResults() As TypeResult)
    Public MustOverride Sub SaveBinary(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByVal abyData() As Byte)

    Public MustOverride ReadOnly Property Country() As String
    Public MustOverride ReadOnly Property Exchange() As String
    Public MustOverride ReadOnly Property Symbol() As String
    Public MustOverride ReadOnly Property UniqueID() As String
    Public MustOverride ReadOnly Property SymbolType() As enuSymbolType

    Public MustOverride Sub Dispose()

End Class
