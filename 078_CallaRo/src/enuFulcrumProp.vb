' Identifies fulcrum line properties with consecutive values 200 to 228, a range clear of
' enuOutRangeProp's 0 to 12 and enuGraphProp's negative codes.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("63E12BF0-6A90-407E-B53B-67609C72AE42")> _
Public Enum enuFulcrumProp
    ''' <summary>
    ''' Trading cushion, fulcrum cushion and fulcrum line each get a width, color and style triplet:
    ''' 200-202, 203-205 and 206-208.
    ''' </summary>
    enuLinePropTradingCushionWidth = 200
    enuLinePropTradingCushionColor = 201
    enuLinePropTradingCushionStyle = 202
    enuLinePropFulcrumCushionWidth = 203
    enuLinePropFulcrumCushionColor = 204
    enuLinePropFulcrumCushionStyle = 205
    enuLinePropFulcrumWidth = 206
    enuLinePropFulcrumColor = 207
    enuLinePropFulcrumStyle = 208
    ''' <summary>
    ''' Two anchor points and a midpoint use the same order twice, dates at 209-211 and prices at
    ''' 212-214.
    ''' </summary>
    enuLinePropDate1 = 209
    enuLinePropDate2 = 210
    enuLinePropDateMid = 211
    enuLinePropPrice1 = 212
    enuLinePropPrice2 = 213
    enuLinePropPriceMid = 214
    enuLinePropTag = 215
    enuLinePropTradingCushion = 216
    enuLinePropFulcrumCushion = 217
    enuLinePropTradingCushionUnit = 218
    enuLinePropFulcrumCushionUnit = 219
    enuLinePropTradingCushionActive = 220
    enuLinePropFulcrumCushionActive = 221
    enuLinePropATRPeriods = 222
    enuLinePropTradeCondition = 223
    enuLinePropDateActivated = 224
    enuLinePropDateExpired = 225
    enuLinePropExpired = 226
    enuLinePropEditingTradingParams = 227
    enuLinePropEndTBO = 228
End Enum
