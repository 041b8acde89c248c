''' <summary>
''' Gathers module-level pieces for the indicator library: naming constants, a COM error code, a
''' global CSecurity reference, Declare bindings into the native OSIndi.dll, and helpers. Each
''' native routine works on arrays passed as the first element by reference, plus a record count.
''' The CopyArray overloads hand back detached copies of Single, Integer and Date arrays. GetClose
''' reads a close series through PelviLix's shared cache. Of these pieces, only goSecurity holds
''' state. It starts as Nothing and must be assigned before anything dereferences it.
''' </summary>
Module modMain
    ''' <summary>
    ''' Long and short names for the library, plus its namespace string. Friend keeps them inside
    ''' this assembly.
    ''' </summary>
    Friend Const PROJECT_NAME As String = "Indicator Library"
    Friend Const PROJECT_NAME_SHORT As String = "Indi"
    Friend Const PROJECT_NAMESPACE As String = "GartaRa"
    ''' <summary>
    ''' Holds an absolute file path to a key file, so it only resolves on a machine with that
    ''' directory layout.
    ''' </summary>
    Friend Const PROJECT_ASSEMBLY_KEY As String = "C:\Dev\BriviNor\VB60\Dlls\Indicators.snk"
    ''' <summary>COM's "not implemented" error, raised by the members a calculation does not support.</summary>
    Friend Const E_NOTIMPL As Integer = &H80004001

    ''' <summary>
    ''' Public module field, so a single reference is shared by every caller in the assembly. It has
    ''' no initializer and stays Nothing until some code assigns it.
    ''' </summary>
    Public goSecurity As CSecurity

    ''' <summary>
    ''' Each ByRef Single parameter passes an address. A caller hands in the first element of each
    ''' array, and the native routine reads or writes lNumRec consecutive values from there. Every
    ''' output array must therefore already hold at least lNumRec elements, or the routine runs past
    ''' its end. The Integer return value comes straight from the DLL and is not interpreted here.
    ''' </summary>
    Friend Declare Function indAccumDistCPP Lib "OSIndi.dll" Alias "indAccumDist" (ByRef afHigh As Single, ByRef afLow As Single, ByRef afClose As Single, ByRef afVolume As Single, ByRef afAccumDist As Single, ByVal lNumRec As Integer) As Integer
    Friend Declare Function indADXCPP Lib "OSIndi.dll" Alias "indADX" (ByRef afHigh As Single, ByRef afLow As Single, ByRef afClose As Single, ByVal nPeriods As Integer, ByRef afAccumDist As Single, ByRef afPlusDIp As Single, ByRef afMinusDIp As Single, ByRef afADXR As Single, ByVal lNumRec As Integer) As Integer
    Friend Declare Function indBearPowerCPP Lib "OSIndi.dll" Alias "indBearPower" (ByRef afLow As Single, ByRef afExpMovAvg As Single, ByRef afBearPower As Single, ByVal lNumRec As Integer) As Integer
    Friend Declare Function indBullPowerCPP Lib "OSIndi.dll" Alias "indBullPower" (ByRef afHigh As Single, ByRef afExpMovAvg As Single, ByRef afBullPower As Single, ByVal lNumRec As Integer) As Integer
    Friend Declare Function indCCICPP Lib "OSIndi.dll" Alias "indCci" (ByRef afHigh As Single, ByRef afLow As Single, ByRef afClose As Single, ByVal nPeriods As Integer, ByRef afCCI As Single, ByVal lNumRec As Integer) As Integer
    Friend Declare Function indCCIDalrizaCPP Lib "OSIndi.dll" Alias "indCciDalriza" (ByRef afHigh As Single, ByRef afLow As Single, ByRef afClose As Single, ByVal nPeriods As Integer, ByRef afCCI As Single, ByVal lNumRec As Integer) As Integer
    Friend Declare Function indChaikinOscCPP Lib "OSIndi.dll" Alias "indChaikinOsc" (ByRef afHigh As Single, ByRef afLow As Single, ByRef afClose As Single, ByRef afVolume As Single, ByRef afChaikinOsc As Single, ByVal lNumRec As Integer) As Integer
    Friend Declare Function indExpMovAvgCPP Lib "OSIndi.dll" Alias "indExpMovAvg" (ByRef afHigh As Single, ByVal lPeriod As Integer, ByRef afExpMovAvg As Single, ByVal lNumRec As Integer) As Integer
    Friend Declare Function indMacdCPP Lib "OSIndi.dll" Alias "indMacd" (ByRef afHigh As Single, ByVal nPeriod1 As Integer, ByVal nPeriod2 As Integer, ByRef afMACD As Single, ByVal lNumRec As Integer) As Integer
    Friend Declare Function indMomentumCPP Lib "OSIndi.dll" Alias "indMomentum" (ByRef afClose As Single, ByVal nPeriods As Integer, ByRef afMomentum As Single, ByVal lNumRec As Integer) As Integer
    Friend Declare Function indMoneyFlowIndexCPP Lib "OSIndi.dll" Alias "indMoneyFlowIndex" (ByRef afHigh As Single, ByRef afLow As Single, ByRef afClose As Single, ByRef afVolume As Single, ByVal nPeriods As Integer, ByRef afMOneyFlowIndex As Single, ByVal lNumRec As Integer) As Integer
    Friend Declare Function indNegVolIndexCPP Lib "OSIndi.dll" Alias "indNegVolIndex" (ByRef afClose As Single, ByRef afVolume As Single, ByRef afNegVolIndex As Single, ByVal lNumRec As Integer) As Integer
    Friend Declare Function indPosVolIndexCPP Lib "OSIndi.dll" Alias "indPosVolIndex" (ByRef afClose As Single, ByRef afVolume As Single, ByRef afPosVolIndex As Single, ByVal lNumRec As Integer) As Integer
    Friend Declare Function indOnBalanceVolCPP Lib "OSIndi.dll" Alias "indOnBalanceVol" (ByRef afClose As Single, ByRef afVolume As Single, ByRef afOnBalanceVol As Single, ByVal lNumRec As Integer) As Integer
    Friend Declare Function indPriceRateOfChangeCPP Lib "OSIndi.dll" Alias "indPriceRateOfChange" (ByRef afClose As Single, ByVal nPeriods As Integer, ByRef afPriceRateOfChange As Single, ByVal lNumRec As Integer) As Integer
    Friend Declare Function indRelStrengthIndexCPP Lib "OSIndi.dll" Alias "indRelStrengthIndex" (ByRef afClose As Single, ByVal nPeriods As Integer, ByRef afRelStrengthIndex As Single, ByVal lNumRec As Integer) As Integer
    Friend Declare Function indSimpleMovAvgCPP Lib "OSIndi.dll" Alias "indSimpleMovAvg" (ByRef afHigh As Single, ByVal lPeriod As Integer, ByRef afMovAvg As Single, ByVal lNumRec As Integer) As Integer
    Friend Declare Function indStdErrRegCPP Lib "OSIndi.dll" Alias "indStdErrReg" (ByRef afClose As Single, ByVal nPeriods As Integer, ByRef afStdErrReg As Single, ByVal lNumRec As Integer) As Integer
    ''' <summary>
    ''' Two periods shape %K (nKPeriods, nKSlowingPeriods) and one shapes %D. Both output arrays are
    ''' filled in one call, so each must be sized for lNumRec.
    ''' </summary>
    Friend Declare Function indStochasticCPP Lib "OSIndi.dll" Alias "indStochastic" (ByRef afHigh As Single, ByRef afLow As Single, ByRef afClose As Single, ByVal nKPeriods As Integer, ByVal nKSlowingPeriods As Integer, ByVal nDPeriods As Integer, ByRef afPercK As Single, ByRef afPercD As Single, ByVal lNumRec As Integer) As Integer
    Friend Declare Function indTrixCPP Lib "OSIndi.dll" Alias "indTrix" (ByRef afClose As Single, ByVal nPeriods As Integer, ByRef afTrix As Single, ByVal lNumRec As Integer) As Integer
    Friend Declare Function indTrixMomentumCPP Lib "OSIndi.dll" Alias "indTrixMomentum" (ByRef afClose As Single, ByVal nPeriods As Integer, ByRef afTrixMomentum As Single, ByVal lNumRec As Integer) As Integer
    ''' <summary>
    ''' Unlike the other routines, this one takes open, close, high and low in that order, plus an
    ''' extra nType selector passed through unchanged.
    ''' </summary>
    Friend Declare Function indVolAccumulationCPP Lib "OSIndi.dll" Alias "indVolAccumulation" (ByRef afOpen As Single, ByRef afClose As Single, ByRef afHigh As Single, ByRef afLow As Single, ByRef afVolume As Single, ByVal nPeriods As Integer, ByRef afVolAccumulation As Single, ByVal lNumRec As Integer, ByVal nType As Integer) As Integer
    Friend Declare Function indVolOscCPP Lib "OSIndi.dll" Alias "indVolOsc" (ByRef afVolume As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByRef afVolOsc As Single, ByVal lNumRec As Integer) As Integer
    Friend Declare Function indWeightedMovAvgCPP Lib "OSIndi.dll" Alias "indWeightedMovAvg" (ByRef afHigh As Single, ByVal lPeriod As Integer, ByRef afWeightedMovAvg As Single, ByVal lNumRec As Integer) As Integer
    Friend Declare Function indWILLRCPP Lib "OSIndi.dll" Alias "indWILLR" (ByRef afHigh As Single, ByRef afLow As Single, ByRef afClose As Single, ByVal nPeriods As Integer, ByRef afExpMovAvg As Single, ByVal lNumRec As Integer) As Integer
    ''' <summary>
    ''' Outputs go to Integer arrays (anPeaks, anValleys) rather than Single series. fScalePercent
    ''' is passed by value, and only the high and low series are read.
    ''' </summary>
    Friend Declare Function indZigZagOldCPP Lib "OSIndi.dll" Alias "indZigZagOld" (ByRef afHigh As Single, ByRef afLow As Single, ByVal fScalePercent As Single, ByRef anPeaks As Integer, ByRef anValleys As Integer, ByVal lNumRec As Integer) As Integer


    ''' <summary>
    ''' Returns Nothing for Nothing, otherwise a new array of the same length with every element
    ''' copied. Because Single is a value type, changes to the copy never reach the source. An empty
    ''' input yields a new empty array, not Nothing.
    ''' </summary>
    Public Function CopyArray(ByVal afData() As Single) As Single()
        If afData Is Nothing Then
            Return Nothing
        Else
            Dim afRet() As Single
            ' The upper bound is Length - 1 because VB's ReDim takes a bound, not a count. For
            ' example, 5 elements give bound 4 and 5 slots. With Length 0 the bound is -1, which
            ' makes a zero-length array, and the following Copy moves nothing.
            ReDim afRet(afData.Length - 1)
            System.Array.Copy(afData, afRet, afData.Length)
            Return afRet
        End If
    End Function

    ''' <summary>
    ''' Same as the Single overload for Integer arrays: Nothing stays Nothing, and empty stays
    ''' empty.
    ''' </summary>
    Public Function CopyArray(ByVal anData() As Integer) As Integer()
        If anData Is Nothing Then
            Return Nothing
        Else
            Dim anRet() As Integer
            ReDim anRet(anData.Length - 1)
            System.Array.Copy(anData, anRet, anData.Length)
            Return anRet
        End If
    End Function

    ''' <summary>
    ''' Same pattern for Date arrays. Date is a value type, so the copied elements are independent
    ''' of the source.
    ''' </summary>
    Public Function CopyArray(ByVal adData() As Date) As Date()
        If adData Is Nothing Then
            Return Nothing
        Else
            Dim adRet() As Date
            ReDim adRet(adData.Length - 1)
            System.Array.Copy(adData, adRet, adData.Length)
            Return adRet
        End If
    End Function

    ''' <summary>
    ''' Reads the close series for one symbol through the shared data cache in PelviLix. The
    ''' symbol type is passed as -1 converted to the enumeration rather than as a named member,
    ''' and only the close price field is requested.
    ''' </summary>
    Public Function GetClose(ByVal oMainDP As CallaRo.CNSDPBase, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String) As Single()
        ' Assigning to the function name sets the return value. The arguments go to the cache
        ' unchecked, and whatever it returns, including Nothing, comes back unchanged. CopyArray
        ' is not applied here.
        GetClose = PelviLix.modUtilityMain.goDataArraysCache.GetData(oMainDP, sSymbol, sCountry, sExchange, CType(-1, CallaRo.enuSymbolType), PelviLix.CCustomDataCache.enuField.futClosePrice)
    End Function
End Module
