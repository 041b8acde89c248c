Option Strict Off
Option Explicit On

''' <summary>
''' The plug-in loader hands these to CBaseLib.InitSDK, so that the libraries can create a plottable
''' by its ProgID (class name) and load a strategy block's plottable without referencing the loader.
''' </summary>
Public Delegate Function DelegateCreatePlottable(ByVal sProgID As String) As CPlottableBase

Public Delegate Function DelegateLoadPlottableStrategyBlock(ByVal oPlottable As CPlottableBase) As CPlottableBase
