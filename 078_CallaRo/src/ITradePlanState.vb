' State of one trade plan at a periodicity and compression, holding entry price, flags, and step,
' stop and order entries. Those entries are added through AddStepRecord, AddStop and AddOrder and
' read back by index through parallel read-only properties. NumSteps, NumStops and NumOrders are
' separate read-write properties.
Imports System
Imports System.Runtime.InteropServices

<Guid("84D77889-4F7F-4EFD-995A-F28A3307C0EF")> Public Interface ITradePlanState
    Sub AddStepRecord(ByVal nRec As Integer)
    ''' <summary>
    ''' fStopLevel enters as Single but StopLevel returns Double, so values keep only Single
    ''' precision: 10.1 comes back as 10.1000003814697.
    ''' </summary>
    Sub AddStop(ByVal nStopIndex As Integer, ByVal nStopStep As Integer, ByVal sStopAbbrev As String, ByVal fStopLevel As Single, ByVal bPriceBased As Boolean, ByVal bStopLossType As Boolean)
    Sub AddOrder(ByVal nOrderIndex As Integer, ByVal nOrderStep As Integer, ByVal sOrderAbbrev As String, ByVal dOrderLevel As Double, ByVal bOrderError As Boolean, ByVal bOrderLossType As Boolean)
    Sub Terminate()

    Property Periodicity() As enuPeriodicity
    Property Compression() As Short
    Property LastEntryPrice() As Double
    Property LastOrderAbbrev() As String 'Last order placed on chart

    Property Active() As Boolean
    Property InitialError() As Boolean
    Property EditMode() As Boolean

    Property NumSteps() As Integer
    Property NumOrders() As Integer
    Property NumStops() As Integer
    Property IsLong() As Boolean
    Property Exists() As Boolean
    Property CurrentStep() As Integer 'Current step for all conditions
    Property CurrentCondition() As Integer

    ''' <summary>
    ''' Default property, so state(i) reads OrderAbbrev(i).
    ''' </summary>
    Default ReadOnly Property OrderAbbrev(ByVal nIndex As Integer) As String
    ReadOnly Property OrderIndexes(ByVal nIndex As Integer) As Integer
    ReadOnly Property OrderLevel(ByVal nIndex As Integer) As Double
    ReadOnly Property OrderLossType(ByVal nIndex As Integer) As Boolean 'As a percentage or as raw amount 
    ReadOnly Property OrderError(ByVal nIndex As Integer) As Boolean
    ReadOnly Property StopAbbrev(ByVal nIndex As Integer) As String
    ReadOnly Property StopIndexes(ByVal nIndex As Integer) As Integer
    ReadOnly Property StopLevel(ByVal nIndex As Integer) As Double
    ReadOnly Property StopLossType(ByVal nIndex As Integer) As Boolean
    ReadOnly Property PriceBased(ByVal nIndex As Integer) As Boolean
    ReadOnly Property StepRecs(ByVal nIndex As Integer) As Integer
    ReadOnly Property OrderSteps(ByVal nIndex As Integer) As Integer
    ReadOnly Property StopSteps(ByVal nIndex As Integer) As Integer
End Interface
