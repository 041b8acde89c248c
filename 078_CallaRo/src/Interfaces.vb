' Declares COM-identified enums for database update modes, plus interfaces for a trade step and
' for an engine that creates indicator, plottable and system objects by name. A trade step writes
' itself with ToBinary and is rebuilt with FromBinary or Clone, and both of those take a stop
' collection and a utility object.
Imports CallaRo.SystemCommon.Interfaces
Imports CallaRo.SystemCommon
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Drawing

#Region "CIExportDatabase"

<Guid("CB805918-2015-4421-917C-E7BDCC0FE14E")>
Public Enum enuUpdateMode
    ''' <summary>
    ''' Values run from 0 to 5. The first four use the same rule names as
    ''' enuHammerForge2XUpdateMode's 0 to 3, with a CreateAll prefix.
    ''' </summary>
    enuCreateAllLastBarUpdatedWins
    enuCreateAllNewBarWins
    enuCreateAllNewerDateWins
    enuCreateAllOlderDateWins
    enuUpdateNewer
    enuUpdateOlder
End Enum

<Guid("CDEB54A6-A372-43ad-9258-59378C72C565")>
Public Enum enuHammerForge2XUpdateMode
    enuLastBarUpdatedWins
    enuNewBarWins
    enuNewerDateWins
    enuOlderDateWins
End Enum

#End Region ' INSExportDataBase

<Guid("D9698556-D9E9-499E-95C1-FA96E0A231A8")>
Public Interface ITradeStep

    Sub ToBinary(ByVal oWriter As BinaryWriter)
    ''' <summary>
    ''' Must read fields in the same order and with the same types that ToBinary wrote them, because
    ''' a BinaryReader stream carries no field markers.
    ''' </summary>
    Sub FromBinary(ByVal oReader As BinaryReader,
                   ByVal colStops As SortedList,
                   ByVal oOTUtility As IOTUtility)
    Function Clone(ByVal colStops As SortedList,
                   ByVal oOTUtility As IOTUtility) As ITradeStep
    Function CompareTo(ByVal oTradeStep As ITradeStep,
                       ByVal bInvertVBAFormulae As Boolean) As Integer

    Sub Clean()
    Function HasFilledOrder() As Boolean
    Function HasSubmittedOrder() As Boolean
    ''' <summary>
    ''' Returns the matching condition and order positions through the two ByRef arguments,
    ''' alongside the Boolean.
    ''' </summary>
    Function HasOneOrderCondition(ByRef nConditionIndex As Integer,
                                  ByRef nOrderIndex As Integer) As Boolean

    ''' <summary>
    ''' Reports failure text through sError by reference, alongside the Boolean result.
    ''' </summary>
    Function Validate(ByVal nCurrentStep As Integer,
                      ByVal nTotalSteps As Integer,
                      ByVal bStarted As Boolean,
                      ByVal bCustom As Boolean,
                      ByVal bPaperBased As Boolean,
                      ByVal sSymbol As String,
                      ByVal sExchange As String,
                      ByRef sError As String) As Boolean

    ReadOnly Property Conditions As List(Of ITradeCondition)
    Property Started As Boolean
    Property Completed As Boolean
    Property StartDate As Date
    Property CompletedDate As Date
    Property UnderlyerClose As Single


End Interface

<Guid("5EFAE2D7-92BC-4287-ADAE-D7E78B5ED20F")>
Public Interface IVotingEngineLib '08400F28-1675-41a1-B540-1C70413B4889

    Function CreateIndicatorObjectByName(ByVal sIndicatorName As String) As CIndicatorBase
    Function CreateVBAPlottableObject(ByVal sPath As String,
                                              ByVal sProgID As String,
                                              ByVal bLoadUserSettings As Boolean) As CPlottableBase

    Function CreateSystemObjectByShortName(ByVal sSystemShortName As String) As CSystemBase

End Interface
