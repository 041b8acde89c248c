' Declares the service that owns fulcrums. It creates them from a chart, edits and deletes them by
' Integer ID, lists them, and runs the analysis steps: computing levels, testing whether a fulcrum
' is armed, and choosing an order action for a record. It inherits IDisposable.
Imports System.Runtime.InteropServices
<Guid("2C2ED85B-99DF-418F-8114-11B6E36F810E")> _
Public Interface IFulcrumManager
  Inherits System.IDisposable

  ''' <summary>
  ''' Checks for a fulcrum by the four-part symbol key; bActiveOnly narrows the check.
  ''' </summary>
  Function FulcrumExists(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                         ByVal bActiveOnly As Boolean) As Boolean
  ''' <summary>
  ''' Creation takes a graph, a LandeBex, a series, a creation date and a profile name.
  ''' </summary>
  Sub AddFulcrum(ByVal oGraph As IOTGraph, ByVal oSymbol As LandeBex, ByVal oDP As CNSDPBase, _
                 ByVal dCreationDate As Date, ByVal sProfile As String)
  Sub BringEditorToFront()
  Function UpdateFulcrum(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean
  Function EditFulcrum(ByVal nFulcrumID As Integer, ByVal oSymbol As LandeBex, ByVal oDP As CNSDPBase, ByVal sProfile As String) As Boolean
  ''' <summary>
  ''' The fulcrum, template, entry type and both position strings are ByRef, so the editor can
  ''' replace any of them in the caller. The delegate adds strategy finder parameters, and
  ''' bBlockReadOnly is an input flag.
  ''' </summary>
  Function EditStrategyFulcrum(ByRef oFulcrum As IFulcrum, ByRef oTemplate As ITradePlanTemplate, _
                          ByRef nEntryType As ITradePlan.enuEntryType, ByRef sPositionLong As String, ByRef sPositionShort As String, _
                          ByVal sPath As String, ByVal sUniqueID As String, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, ByVal bBlockReadOnly As Boolean) As Boolean
  Function InitializeFulcrum() As IFulcrum
  ''' <summary>
  ''' Returns an IOrder.enuOrderAction for the current record, given the record where the fulcrum
  ''' was activated, and passes back an order cushion level through fOrderCushionLevel.
  ''' </summary>
  Function AnalyzeFulcrum(ByVal oFulcrum As IFulcrum, ByVal oDP As CNSDPBase, ByVal nActivatedRec As Integer, ByVal nCurrentRec As Integer, _
                          ByVal bStrategyBlock As Boolean, ByRef fOrderCushionLevel As Single) As IOrder.enuOrderAction
  ''' <summary>
  ''' Tests one price against the lower and upper fulcrum cushion levels for the side chosen by
  ''' bLong.
  ''' </summary>
  Function Armed(ByVal oFulcrum As IFulcrum, ByVal fPrice As Single, ByVal fFulcrumLowerCushionLevel As Single, ByVal fFulcrumUpperCushionLevel As Single, ByVal bLong As Boolean) As Boolean
  ''' <summary>
  ''' CalculateFulcrumLevels works from a date and an activation record and returns a Boolean.
  ''' EstablishFulcrumLevels works at a record with long and short positions, and its fulcrum
  ''' argument is ByRef.
  ''' </summary>
  Function CalculateFulcrumLevels(ByVal oFulcrum As IFulcrum, ByVal oDP As CNSDPBase, ByVal dCalcDate As Date, ByVal nActivatedRec As Integer) As Boolean
  Sub EstablishFulcrumLevels(ByVal oDP As CNSDPBase, ByVal nRec As Integer, _
                                          ByVal fPositionLong As Single, ByVal fPositionShort As Single, _
                                          ByRef oFulcrum As IFulcrum)
  Function DeleteFulcrum(ByVal nFulcrumID As Integer) As Boolean
  Function ClearFulcrums() As Boolean
  Sub ShowFulcrumList()
  Sub CloseEditSession(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
  Sub CloseAnyEditSession()
  ''' <summary>
  ''' Passes the result back through tStateInfo and returns nothing.
  ''' </summary>
  Sub FulcrumState(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                   ByVal bActiveOnly As Boolean, ByRef tStateInfo As ITradePlan.TypeTradePlanState)

  Function FulcrumLoaded(ByVal nFulcrumID As Integer) As Boolean
  Function UpdateGraph(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean

  Function Fulcrums() As SortedList

End Interface
