' Option Explicit with no argument turns explicit declaration on. Declares shared enumerations for
' optimization periods, analysis kinds, and the indicators, systems, strategies, scan controls and
' plot controls. Every enum here takes implicit values counting up from 0, so a member's value is
' its position.
Option Explicit

#Region "Shared Enumerations"

#Region "Indicators Strategies Systems"

'==============================================================================
' File:   IndicatorsStrategies.bas
' Module: IndicatorsStrategies
'
' Description: Some enumerations shared between PCD and Install relating
' to Indicators and Strategies.
'==============================================================================


Public Enum enuOptimizePeriod

  enuAll
  enuRecent
  enuLastTuesday
  enuLast2Tuesdays

End Enum

#Region "PCD enums"
''' <summary>
''' enuNone is 0, which is also the value of an uninitialized variable of this type.
''' </summary>
Public Enum enuPCDAnalysis
   enuNone
   enuVoting
   enuStrategyCalculations
   enuStrategyScans
   enuStrategyPlots
End Enum

Public Enum enuTechnicalIndicators
    enuAccumulationDistribution
    enuATR
    enuBollinger
    enuBollingerBandWidth
    enuChaikinOscillator
    enuChaikinVolatility
    enuCybercycles
    enuCycleChannels
    enuCyclicLine
    enuETrSwings
    enuFastStochastics
    enuFasterPhaseA
    enuFirstDerivative
    enuFisherTransform
    enuForceIndex
    enuFourierRays
    enuMACD
    enuMedianTrend
    enuMesaGroupPeriod
    enuMesaIPhase
    enuMesaIQPhase
    enuMesaITrend
    enuMesaPhase
    enuMovingAverage
    enuMesaFilter
    enuMesaIPower
    enuMesaIQPower
    enuMesaSNR
    enuMesaPrev
    enuMesaPrevIPhase
    enuMesaPrevIQPhase
    enuMesaSampleRate
    enuMesaVec
    enuMOD
    enuMoneyFlow
    enuMomentum
    enuMomentumPivot
    enuNRTR
    enuNCReversal
    enuOTThermo
    enuOscillator9540
    enuParabolicBrake
    enuProjectedAtrBands
    enuRateOfChange
    enuRelativeStrengthIndex
    enuSecondDerivative
    enuSlowStochastics
    enuSMASlope
    enuSwingStochastics
    enuThreeLineBreak
    enuVelocity
    enuVolumeOscillator
    enuWilliamsAccumulationDistribution
    enuLinRegChannel
    ''' <summary>
    ''' Takes the value 54, equal to the number of members above it (0 through 53). Adding a member
    ''' anywhere above it moves this value and every value after the insertion point.
    ''' </summary>
    enuLastPCDFreeTechIndicator
End Enum

Public Enum enuTechnicalSystems
    enuBOP
    enuPsar
    enuPriceChannels
    enuPriceOscillators
    enuVolHistorical
    enuVolImplied
    enuNVI
    enuSVCTR
    enuExhaustion
    enuDirectionalMovement
    enuCatapult
    ''' <summary>
    ''' Equals 11, one past the last system, enuCatapult, which is 10.
    ''' </summary>
    enuLastPCDFreeSystem
End Enum

Public Enum enuTechnicalStrategies
    enuAMDATrend
    enuAMDATrendWBails
    enuCatapultWBails
    enuCEWCWSTrailToBE
    enuPriceChannelsTrail
    enuFirstCrudeTrail
    enuFirstCBETrail
    enuFirstCEWCWS
    enuFirstBubbleTrail
    ''' <summary>
    ''' Equals 9, one past the last strategy, enuFirstBubbleTrail, which is 8.
    ''' </summary>
    enuLastPCDFreeStrategy
End Enum

Public Enum enuTechnicalStrategyScanCtls

    enuBuiltIn

End Enum

Public Enum enuTechnicalPlotCtls

    ''' <summary>
    ''' enuvsVoteLine is 0, enuDisabledFund is 1 and enuStockQuote is 2; the blank line does not
    ''' skip a value.
    ''' </summary>
    enuvsVoteLine

    enuDisabledFund
    enuStockQuote

End Enum

#End Region ' PCD enums

#End Region ' Indicators Strategies Systems

#End Region ' Shared Enumerations
