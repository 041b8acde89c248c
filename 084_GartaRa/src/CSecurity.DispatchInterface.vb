' Declares the late-bound COM contract for CSecurity as an IDispatch-only interface nested in the
' partial class, and every member is a Sub. One member updates authorization from a library ID, a
' file string and a name. One takes a numeric class ID. The rest each take a key byte array by
' reference plus a PelviLix.CSecurityDescriptor, and differ only in name and DispId. Callers bind
' by DispId, so clients depend on the fixed GUID and the numbers, not on the order of the
' declarations.
Imports System.Runtime.InteropServices

#Region " CSecurity Implementation "


Partial Public Class CSecurity

    ''' <summary>
    ''' The fixed GUID gives the interface a stable COM identity across builds, and changing it or
    ''' the interface type stops registered clients from binding. InterfaceIsIDispatch exposes
    ''' members only through late binding, so callers resolve each method at run time by name or
    ''' DispId rather than through a vtable.
    ''' </summary>
    <Guid("B6D080B2-B3C8-4825-8A00-E1049BFCC6B9"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), ComVisible(True)> Public Interface __CSecurity

        ''' <summary>
        ''' This is the only member without a key array or descriptor. All three arguments are
        ''' ByVal, so the caller gets nothing back through them; it sees only normal completion or
        ''' an exception.
        ''' </summary>
        <DispId(1)> Sub UpdateSystemsAuthorization(ByVal nLibraryID As Integer, ByVal sSysFile As String, ByVal sName As String)

        ''' <summary>
        ''' This is the general form of the authorize calls: nClassID, not the method name, selects
        ''' what is authorized. abKey is ByRef, so an implementation may assign a new array and the
        ''' caller receives it. The descriptor is passed ByVal, but as an object it still hands over
        ''' a reference that the implementation can act on.
        ''' </summary>
        <DispId(2)> Sub AuthorizeSystem(ByRef abKey() As Byte, ByVal nClassID As Integer, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        ''' <summary>
        ''' Every member from DispId 3 through 73 has this exact signature, one per named product. A
        ''' late-bound caller that passes the wrong number of arguments fails when the call is
        ''' dispatched, not when it is compiled.
        ''' </summary>
        <DispId(3)> Sub AuthorizeAdvancedCycleTrader(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(4)> Sub AuthorizeARM2Stocks(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(5)> Sub AuthorizeARM2Futures(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(6)> Sub AuthorizeARM2Funds(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(7)> Sub AuthorizeARM3Stocks(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(8)> Sub AuthorizeARM3Futures(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(9)> Sub AuthorizeARM3Funds(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(10)> Sub AuthorizeARM4Stocks(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(11)> Sub AuthorizeARM4Futures(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(12)> Sub AuthorizeARM4Funds(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(13)> Sub AuthorizeATM3(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(14)> Sub AuthorizeBrokerage(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(15)> Sub AuthorizeCPRM3(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(16)> Sub AuthorizeCPRM4(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(17)> Sub AuthorizeCPRM5(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(18)> Sub AuthorizeDynamicTarget(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(19)> Sub AuthorizeEliteTrader(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(20)> Sub AuthorizeETFTrader(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(21)> Sub AuthorizeFOLIOfn(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(22)> Sub AuthorizeFulcrum(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(23)> Sub AuthorizeFulcrumBlock(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(24)> Sub AuthorizeFutures(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(25)> Sub AuthorizeFuturesTradeCalculator(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(26)> Sub AuthorizeGroupTrader(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(27)> Sub AuthorizeGroupTrader3(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(28)> Sub AuthorizeGroupTrader4(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(29)> Sub AuthorizeGXTrader(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        ''' <summary>
        ''' DispIds run without gaps or repeats from 1 to 73. A repeated number would make two
        ''' members answer to the same dispatch ID, so each member needs a number not used elsewhere
        ''' in this list.
        ''' </summary>
        <DispId(30)> Sub AuthorizeTradeKing(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(31)> Sub AuthorizeHotStrategyFinder(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(32)> Sub AuthorizeITS(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(33)> Sub AuthorizeMoneyZone(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(34)> Sub AuthorizeMoneyZone2(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(35)> Sub AuthorizeDalrizaInternal(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(36)> Sub AuthorizeNSP31(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(37)> Sub AuthorizeNSP33(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(38)> Sub AuthorizeNSP35(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(39)> Sub AuthorizeNSP41(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(40)> Sub AuthorizeOmniFunds(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(41)> Sub AuthorizeTradeEqualizer(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        ''' <summary>
        ''' The numbered variants here, and those of NSP, ARM, CPRM and StrategyWizard, are separate
        ''' methods. The version is part of the name only, so each version is authorized by its own
        ''' call rather than by a parameter.
        ''' </summary>
        <DispId(42)> Sub AuthorizeOptionsModule(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(43)> Sub AuthorizeOptionsModule2(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(44)> Sub AuthorizeOptionsModule3(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(45)> Sub AuthorizeOptionsModule4(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(46)> Sub AuthorizeOptionsModule5(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(47)> Sub AuthorizePairTrader(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(48)> Sub AuthorizePatternRecognition(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(49)> Sub AuthorizePRO(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(50)> Sub AuthorizeProfitView(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(51)> Sub AuthorizeRecurring(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(52)> Sub AuthorizeRT(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(53)> Sub AuthorizeRTM7(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(54)> Sub AuthorizeRTX3(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(55)> Sub AuthorizeSeasonality(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(56)> Sub AuthorizeSeasonality2(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(57)> Sub AuthorizeStrategyBuilder(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(58)> Sub AuthorizeStrategyWizard3(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(59)> Sub AuthorizeStrategyWizard4(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(60)> Sub AuthorizeTradeAdvancedChartTypes(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(61)> Sub AuthorizeTradeScope(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(62)> Sub AuthorizeTradeScope2(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(63)> Sub AuthorizeTradeProcessorClient(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(64)> Sub AuthorizeTradeProcessorServer(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(65)> Sub AuthorizeTradeThrottle(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(66)> Sub AuthorizeMVX15(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(67)> Sub AuthorizeXPress(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(68)> Sub AuthorizeXPS(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(69)> Sub AuthorizeXLS19(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(70)> Sub AuthorizeConnorsRSI(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(71)> Sub AuthorizeMarketVision(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        <DispId(72)> Sub AuthorizeAllIndicators(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)
        ''' <summary>
        ''' DispId 73 is the highest in use, so a further member would take 74. Renumbering or
        ''' removing an existing member changes what already-built late-bound callers invoke,
        ''' because such callers may hold DispIds they looked up earlier.
        ''' </summary>
        <DispId(73)> Sub AuthorizeStrategyWizard5(ByRef abKey() As Byte, ByVal oSecurityDescriptor As PelviLix.CSecurityDescriptor)

    End Interface


End Class


#End Region ' CSecurity Implementation
