Option Explicit On
Option Strict On

Imports CallaRo

''' <summary>
''' Class used to communicate characteristics about the Stop requirements
''' ( number of stops , units, etc. ) to the VotingEngine for areas
''' of the application
''' that need the information ( Stops Pane, Trading, Reporting, etc. )
''' </summary>
''' <remarks>
'''  Microsoft.VisualBasic.ComClass below will modify the class UUIDs, CLASSID and 
'''  INTERFACEIDs, using the family name of the component as the prefix.
''' </remarks>
<ComClass("8978F831-214A-4E4A-85DD-2166E3CDDDEE", "ABB60BDD-FC8B-47B6-88B2-45AB93A87396")>
Public Class CStopInfo
  Inherits CStopInfoBase

#Region "Stops Information"
  ''' <summary>
  ''' Holds the stop count and the next free index. Every array below has exactly this many entries,
  ''' and the same index means the same stop in all of them.
  ''' </summary>
  Private mnNumStops As Integer
  Private masStopNames() As String
  Private manStopUnits() As CallaRo.enuPriceUnit
  Private manEntryCalcOptions() As INorriVo.enuEntryCalcOptions
  Private mabStopClose() As Boolean
  Private manStopNumParams() As Integer
  Private mcolStopParams As New ArrayList
#End Region


#Region "Disposal"
  ''' <summary>
  ''' Method to clean up all memory
  ''' </summary>
  ''' <remarks>8/29/07</remarks>

  Overrides Sub Dispose()

    ' Only the arrays are released. Once mcolStopParams is Nothing, AddStop and ParamValue can no
    ' longer be used.
    Erase masStopNames
    Erase manStopUnits
    Erase manEntryCalcOptions
    Erase mabStopClose
    Erase manStopNumParams
    mcolStopParams = Nothing
    GC.SuppressFinalize(Me)

  End Sub

#End Region

#Region "Add Stop Method"

  ''' <summary>
  ''' Allow the user to add Stops to the Stop Information
  ''' </summary>
  ''' <param name="oStop">Reference to the Stop set</param>
  ''' <remarks></remarks>
  Overrides Sub AddStop(oStop As CStopBase)
    Dim nParam As Integer
    Dim aParamValues() As Single

    ' Set dimensions of arrays for p-code=native
    ' Preserves current values
    ReDim Preserve masStopNames(mnNumStops)
    ' Each call grows every array by one slot and copies the old contents, so all the arrays stay
    ' the same length.
    ReDim Preserve manStopUnits(mnNumStops)
    ReDim Preserve manEntryCalcOptions(mnNumStops)
    ReDim Preserve mabStopClose(mnNumStops)
    ReDim Preserve manStopNumParams(mnNumStops)

    ' Load names and units for stops
    masStopNames(mnNumStops) = oStop.Name
    manStopUnits(mnNumStops) = oStop.Unit
    manEntryCalcOptions(mnNumStops) = oStop.EntryCalcOption
    mabStopClose(mnNumStops) = oStop.UseClosePrice
    manStopNumParams(mnNumStops) = oStop.NumParameters

    ' Save the stop parameters
    If oStop.NumParameters > 0 Then
      ReDim aParamValues(oStop.NumParameters - 1)
      For nParam = 0 To oStop.NumParameters - 1
        ' The parameter values are read once, when the stop is added. Later changes to oStop do
        ' not show up here.
        aParamValues(nParam) = oStop.ParameterValue(nParam)
      Next nParam
    End If
    ' This is added even when the stop has no parameters, in which case the array is Nothing. That
    ' keeps list positions matched to stop indexes.
    mcolStopParams.Add(aParamValues)

    ' Increment the stop counter
    mnNumStops += 1

  End Sub

  ''' <summary>
  ''' Allow the user to add stops to the Stop Information
  ''' </summary>
  ''' <param name="oStop">Reference to the Stop set</param>
  ''' <remarks>VB6 version to maintain common Interface</remarks>
  Sub AddStopVB(oStop As INSPlottable)

    ' Throws InvalidCastException if oStop is not a CStopBase.
    AddStop(CType(oStop, CStopBase))

  End Sub

#End Region

#Region "Properties"

  ''' <summary>
  ''' Number of Stops in the Internal array
  ''' </summary>
  ''' <value></value>
  ''' <returns>Number of stops</returns>
  ''' <remarks>8/16/07</remarks>
  Overloads Overrides ReadOnly Property NumStops() As Integer
    Get
      Return mnNumStops
    End Get
  End Property

  ''' <summary>
  ''' Name of the requested Stop
  ''' </summary>
  ''' <param name="nStop">Index of requested stop</param>
  ''' <value></value>
  ''' <returns>Name of the requested stop</returns>
  ''' <remarks>8/16/07</remarks>
  Overloads Overrides ReadOnly Property Name(ByVal nStop As Integer) As String
    Get
      ' nStop runs from zero to NumStops - 1. If no stop has been added yet, the array is Nothing.
      Return masStopNames(nStop)
    End Get
  End Property

  ''' <summary>
  ''' Price unit of the requested Stop
  ''' </summary>
  ''' <param name="nStop">Index of requested stop</param>
  ''' <value></value>
  ''' <returns>Unit of the requeste stop</returns>
  ''' <remarks>8/16/07</remarks>
  Overloads Overrides ReadOnly Property Unit(ByVal nStop As Integer) As CallaRo.enuPriceUnit
    Get
      Return manStopUnits(nStop)
    End Get
  End Property

  ''' <summary>
  ''' Close Option of the requested Stop
  ''' </summary>
  ''' <param name="nStop">Index of requested stop</param>
  ''' <value></value>
  ''' <returns>Returns the type of Prices used for the Stop</returns>
  ''' <remarks></remarks>
  Overloads Overrides ReadOnly Property UsesClose(ByVal nStop As Integer) As Boolean
    Get
      Return mabStopClose(nStop)
    End Get
  End Property

  ''' <summary>
  ''' Entry Calc Option of the requested Stop
  ''' </summary>
  ''' <param name="nStop">Index of requested stop</param>
  ''' <value></value>
  ''' <returns>Entry Option used for the stop</returns>
  ''' <remarks>11/03/07</remarks>
  Overloads Overrides ReadOnly Property EntryCalcOption(ByVal nStop As Integer) As INorriVo.enuEntryCalcOptions
    Get
      Return manEntryCalcOptions(nStop)
    End Get
  End Property

  ''' <summary>
  ''' Number of Parameters for the Requested Stop
  ''' </summary>
  ''' <param name="nStop">Index of requested stop</param>
  ''' <value></value>
  ''' <returns>Number of parameters for this stop</returns>
  ''' <remarks>8/16/07</remarks>
  Overloads Overrides ReadOnly Property NumParams(ByVal nStop As Integer) As Integer
    Get
      Return manStopNumParams(nStop)
    End Get
  End Property

  ''' <summary>
  ''' Retrieve the value of the requested parameter of the requested Stop
  ''' </summary>
  ''' <param name="nStop">Index of requested stop</param>
  ''' <param name="nParam">Index of requested parameter</param>
  ''' <value></value>
  ''' <returns>Return the parameter value of the parameter</returns>
  ''' <remarks>8/29/07</remarks>
  Overloads Overrides ReadOnly Property ParamValue(ByVal nStop As Integer, ByVal nParam As Integer) As Single
    Get
      Dim aParamValues() As Single

      ' A stop with zero parameters stored Nothing here, so nParam must be below NumParams(nStop).
      aParamValues = CType(mcolStopParams.Item(nStop), Single())
      Return aParamValues(nParam)
    End Get
  End Property

#End Region

End Class
