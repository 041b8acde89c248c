' Starts at 1, so ActualLast is 2, ActualBidAsk 3, MeanBidAsk 4; the last three names alias these.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("CB498A2D-AFCE-4493-89D1-1408B2FD60F9")> _
Public Enum enuOptionsSimData
    enuModeling = 1
    enuActualLast
    enuActualBidAsk
    enuMeanBidAsk
    eBidAskMag = enuActualBidAsk
    eBidAskMid = enuMeanBidAsk
    kEODData = enuActualLast
End Enum
