' Computes a seasonally adjusted volume indicator for minute bars. Each bar's volume is divided by
' a factor saying how its time slot compares with its session's mean bar volume. bIsFullBar marks
' the bars that belong to complete sessions. SeasonalAdj seeds per-slot factors from the first
' nPeriods full sessions and then rolls them forward one session at a time. Plot and
' GetEntryFilterData wrap SeasonalAdj for drawing and filtering, and CSystemsLib names the library
' and forwards error-log setup to modOTError.
Imports System.Math
Imports CallaRo

'********************************************************************************
'Seasonally Adusted Volume
'********************************************************************************
Public Class CRTAdjustedVolume
    Inherits CIndicatorBase

    ''' <summary>
    ''' Registers one histogram line and the Periods parameter (default 14, minimum 2): the number
    ''' of full sessions averaged into each slot factor.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'Basic Indicator information
        Dim sDescription = "Adjusts Volume for Seasonal Factors"
        Dim asLineNames() = {"Adjusted Volume"}
        Dim acolDefaultColor() = {Drawing.Color.Black}

        'Plotting methods
        Dim aenuLineStyle(0) As enuLineStyle
        Dim anLineWidth() As Short = {1}

        'Parameters
        Dim asParamNames() = {"Periods"}
        Dim aenuParamTypes() = {enuParamType.Periods}
        Dim afParamDefaults() As Single = {14}
        Dim afParamMin() As Single = {2}
        Dim afParamMax() As Single = {100}
        Dim afParamIncrement() As Single = {2}
        Dim afOptMin() As Single = {2}
        Dim afOptMax() As Single = {100}
        Dim afOptStep() As Single = {1}

        'parameter array definitions
        Dim abOptimize(0) As Boolean
        Dim abAllowMultiples(0) As Boolean '' new parameter for allowing multiples

        MyBase.SeparateArrays = False

        'Now call base class to set the variables we have defined
        MyBase.InitializeIndicator(enuIndicatorType.Value)
        MyBase.InitializeDescription("RT Adjusted Volume", "RT-AdjVol", sDescription)
        MyBase.InitializeDisplaySettings(1, asLineNames, acolDefaultColor, aenuLineStyle, anLineWidth)
        MyBase.InitializeParameters(1, asParamNames, aenuParamTypes, afParamDefaults)
        MyBase.InitializeParameterDisplaySettings(afParamMin, afParamMax, abAllowMultiples)
        MyBase.InitializeOptimization(afOptMin, afOptMax, afOptStep, abOptimize)

    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        If (ParameterValue(0) < 2.0F) Then
            sErrorDescription = "Periods cannot be less than two."
            Return False
        End If
        Return True

    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

        ' One output slot per record, matching ArrDate. Slots that SeasonalAdj never writes stay
        ' 0.
        Dim afIndicator(oDP.ArrDate().Length - 1) As Single
        Dim nLag As Integer

        If oDP.Periodicity = enuPeriodicity.Minute Then
            ' Bars per session is 390 over the bar compression, so 5-minute bars give 78. A
            ' partial last bar still counts, so the quotient is rounded up:
            ' 60-minute bars give 7 (6.5 rounds up).
            nLag = CInt(Ceiling(390 / oDP.Compression))
        Else
            ' Any periodicity other than minute draws nothing.
            Exit Sub
        End If

        ' Drawn only when SeasonalAdj succeeds, that is, when enough full sessions exist to seed
        ' the factors.
        If SeasonalAdj(oDP.ArrVolume, oDP.ArrDate, ParameterValue(0), nLag, afIndicator) Then
            oPlot.PlotFullHistogram(0, (oDP.ArrDate.Length - 1), 1, afIndicator, manLineColor(0), enuLineStyle.Solid, 1, afIndicator, afIndicator)
        End If

    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        Dim nLag As Integer

        If oDP.Periodicity = enuPeriodicity.Minute Then
            nLag = CInt(Ceiling(390 / oDP.Compression))
        Else
            Return False
        End If

        ' Allocated here for SeasonalAdj to fill; the short side then shares the same array.
        ReDim afLongIndicator(oDP.ArrDate.Length - 1)

        If SeasonalAdj(oDP.ArrVolume, oDP.ArrDate, ParameterValue(0), nLag, afLongIndicator) Then
            afShortIndicator = afLongIndicator
        Else
            Return False
        End If

        Return True

    End Function

    Public Overrides ReadOnly Property SupportsTimeframe As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property SupportsMarketVision As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property SupportsHeatmap As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Writes afSeason(k) = volume / factor for the bar's slot, where a slot is a bar's position 0
    ''' to nLag - 1 within a full session. Its factor is the mean, over the last nPeriods full
    ''' sessions, of bar volume divided by that session's mean bar volume. Returns False if
    ''' bIsFullBar fails or fewer than nPeriods full sessions fit, and bars before the rolling phase
    ''' get no output.
    ''' </summary>
    Public Function SeasonalAdj(ByVal afData() As Single, ByVal adDate() As Date, ByVal nPeriods As Integer, ByVal nLag As Integer, ByRef afSeason() As Single) As Boolean
        Dim abIsFullBar() As Boolean
        Dim afSeasonFactor() As Single
        Dim afSeasonUnadj() As Single
        Dim fNext As Single
        Dim afMovingAverage() As Single
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        ' ai holds the first record of each session in the current window, oldest first.
        Dim ai(nPeriods - 1) As Integer

        ReDim abIsFullBar(afData.Length - 1)
        ReDim afSeasonUnadj(afData.Length - 1)
        ReDim afSeasonFactor(nLag - 1)
        ReDim afMovingAverage(afData.Length - 1)

        If Not bIsFullBar(adDate, nLag, abIsFullBar) Then
            Return False
        End If

        ' Seeding phase: with nPeriods 2, slot ratios of 1.4 and then 1.6 each add half, giving a
        ' factor of 1.5.
        While (j < nPeriods)
            If Not i < afData.Length - 1 Then
                Return False
            End If
            If abIsFullBar(i) Then
                fNext = 0
                ai(j) = i
                For k = i To (i + nLag - 1)
                    fNext = fNext + afData(k) / nLag
                Next
                For k = i To (i + nLag - 1)
                    afMovingAverage(k) = fNext
                    afSeasonUnadj(k) = afData(k) / fNext
                    afSeasonFactor(k - i) = afSeasonFactor(k - i) + afSeasonUnadj(k) / nPeriods
                Next
                i = i + nLag
                j = j + 1
            Else
                i = i + 1
            End If
        End While

        ' Rolling phase: each later full session is adjusted with factors built from the sessions
        ' before it, and is then folded into the window.
        While (i < afData.Length - 1)
            If abIsFullBar(i) Then
                fNext = 0
                For k = i To (i + nLag - 1)
                    ' Uses the factor before this session updates it: a factor of 1.5 and a volume
                    ' of 3000 give 2000.
                    afSeason(k) = afData(k) / afSeasonFactor(k - i)
                    fNext = fNext + afData(k) / nLag
                Next

                For k = i To (i + nLag - 1)
                    afMovingAverage(k) = fNext
                    afSeasonUnadj(k) = afData(k) / fNext
                    ' Swaps the oldest session's ratio for this one. Ratios 1.4 and 1.6 give 1.5;
                    ' a new ratio of 1.8 gives 1.5 + (1.8 - 1.4) / 2 = 1.7, the mean of 1.6 and
                    ' 1.8.
                    afSeasonFactor(k - i) = afSeasonFactor(k - i) + (afSeasonUnadj(k) - afSeasonUnadj(ai(0) + k - i)) / nPeriods
                Next

                For k = 1 To nPeriods - 1
                    ai(k - 1) = ai(k)
                Next k

                ai(nPeriods - 1) = i
                i = i + nLag
                j = j + 1
            Else
                ' Bars outside full sessions are adjusted up to the next full bar, using slot (k -
                ' i) Mod nLag counted from the first such bar, so a run longer than nLag wraps
                ' around the slots.
                k = i
                Do While k < adDate.Length - 1 AndAlso Not abIsFullBar(k)
                    afSeason(k) = afData(k) / afSeasonFactor(((k - i) Mod nLag))
                    k = k + 1
                Loop
                i = k
            End If
        End While

        Return True

    End Function

    ''' <summary>
    ''' Marks the records that belong to complete sessions of nLag bars, leaving the first date
    ''' unmarked. A bar starts a full session when the bar nLag records later shows the same time of
    ''' day. Returns False when every record shares one date.
    ''' </summary>
    Private Function bIsFullBar(ByVal adDate() As Date, ByVal nLag As Integer, ByRef abFullBar() As Boolean) As Boolean
        Dim i As Integer
        Dim j As Integer

        j = adDate.Length - 1

        Do While (adDate(i).ToShortDateString = adDate(i + 1).ToShortDateString)
            abFullBar(i) = False
            i = i + 1
            If i = j Then
                Return False
            End If
        Loop

        i = i + 1
        Do While i + nLag < j
            ' Example with 5-minute bars and nLag 78: if a bar and the bar 78 records later both
            ' show 09:35, those 78 bars are marked full. Times are compared as short-time strings,
            ' so only to the minute.
            If adDate(i).ToShortTimeString = adDate(i + nLag).ToShortTimeString Then
                Dim a As Integer
                For a = i To i + nLag - 1
                    abFullBar(a) = True
                Next
                i = i + nLag
            Else
                ' Otherwise advances to the last bar of this date, leaving the day unmarked; the
                ' step below lands on the next date's first bar.
                Do While (i < j AndAlso adDate(i).ToShortDateString = adDate(i + 1).ToShortDateString)
                    i = i + 1
                    abFullBar(i) = False
                Loop
                i = i + 1
            End If
        Loop

        Return True

    End Function

End Class

'********************************************************************************
'Gap Trader
'********************************************************************************
Public Class CSystemsLib
    Inherits CLibraryBase

#Region " Error Handling "

    ''' <summary>
    ''' Hands the log path and file name to modOTError.
    ''' </summary>
    Public Overrides Sub InitError(sPath As String, sLogFile As String)
        modOTError.InitError(sPath, sLogFile)
    End Sub

#End Region

    Public Overrides ReadOnly Property LibraryID As Integer
        Get
            Return 0
        End Get
    End Property

    Public Overrides ReadOnly Property Name As String
        Get
            Return "Gap Trader Systems & Indicators"
        End Get
    End Property

    Public Overrides ReadOnly Property MenuCategory As String
        Get
            Return "Gap Trader"
        End Get
    End Property

End Class
