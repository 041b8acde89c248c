Option Strict On
Option Explicit On

Imports CallaRo

''' <summary>
''' COM-visible symbol descriptor. Its identity is the Key built from symbol, country, exchange and
''' type.
''' </summary>
<Microsoft.VisualBasic.ComClass("35AF1680-1C8F-4326-9364-5F9E59F23B74", "6F9C8687-7CF5-436B-8FAD-24F1A9BC82BD", "3F0927BA-31AF-4C30-B2B6-941E230B4DA5")> _
Public Class CNSSymbol

#Region "Public Members"

    ' Symbol id
    Private msSymbol As String
    Private msCountry As String
    Private msExchange As String
    Private mnSymbolType As enuSymbolType

    ' Symbol key -> sSymbol;sCountry;sExchange;nSymbolType
    Private msKey As String

    ' Symbol groups
    Private mcolGroups As Specialized.StringCollection

    ' Dynamic fields needed for certain scans
    Public Weight As Single      ' Weight Percantage of the symbol in QuickLookup.aspx
    Public GCorr As Single       ' The correlation between this symbol and the GENERIC benchmark
    Public GBeta As Single       ' The relationship between this symbol and the GENERIC benchmark (Not used right now)
    Public GRelStr As Single     ' Y-AVG(X)/AVG(X) * 100(%) Y is the symbol, X is the GENERIC, (Not used right now)

#End Region

#Region "Public Methods"

    ' Constructors
    Public Sub New()
        ' The empty descriptor gets type -1, so its key is ";;;-1".
        Initialize("", "", "", CType(-1, CallaRo.enuSymbolType))
    End Sub

    Public Sub New(ByVal sSymbol As String,
                   ByVal sCountry As String,
                   ByVal sExchange As String,
                   ByVal nSymbolType As enuSymbolType)
        Initialize(sSymbol, sCountry, sExchange, nSymbolType)
    End Sub

    ' Initializer
    Public Sub Initialize(ByVal sSymbol As String,
                          ByVal sCountry As String,
                          ByVal sExchange As String,
                          ByVal nSymbolType As enuSymbolType)
        ' Symbol info
        msSymbol = sSymbol
        ' The key is rebuilt from these four fields, and any groups are discarded. Example: "IBM",
        ' "US", "NYSE" gives "IBM;US;NYSE;" followed by the numeric type.
        msCountry = sCountry
        msExchange = sExchange
        mnSymbolType = nSymbolType

        ' Key
        msKey = msSymbol & ";" & msCountry & ";" & msExchange & ";" & CStr(mnSymbolType)

        ' Groups
        mcolGroups = Nothing
    End Sub

    ' Add symbol group
    Public Sub AddGroup(ByVal sGroup As String)
        ' Ensure collection has been created
        If mcolGroups Is Nothing Then mcolGroups = New Specialized.StringCollection

        ' Check for group in collection
        If Not mcolGroups.Contains(sGroup) Then
            ' Add new group
            mcolGroups.Add(sGroup)
        End If
    End Sub

    ' Get symbol groups
    Public Function GetGroups(ByRef asGroups() As String) As Integer
        ' Ensure groups collection exists
        If mcolGroups Is Nothing OrElse mcolGroups.Count = 0 Then Return 0

        ' Copy group info
        ReDim asGroups(mcolGroups.Count - 1)
        ' asGroups is reallocated only when at least one group exists. With none it is left as
        ' passed in, so callers should rely on the returned count.
        mcolGroups.CopyTo(asGroups, 0)
        Return mcolGroups.Count
    End Function

    ' Get symbol type from symbol
    Public Shared Function TypeFromSymbol(ByVal sSymbol As String) As enuSymbolType
        ' The prefixes are checked in this order. Any other symbol gets the shared default type,
        ' and sSymbol must not be Nothing.
        If sSymbol.StartsWith("$") Then
            Return enuSymbolType.enuIndex
        ElseIf sSymbol.StartsWith(".") Then
            Return enuSymbolType.enuFutsTemp
        Else
            Return CCustomGroupManager.mnDefSymbolType
        End If
    End Function

    ' Get symbol name (Dependent on the current DPMgr)
    Public Function GetSymbolName(sCountry As String, sSymbol As String) As String
        ' Uses only its arguments, not this instance's country or symbol. It returns Nothing when
        ' the lookup fails.
        Dim tMapInfo As TypeHistoryInfo
        ' Ask the DPMgr to map the virtual symbol to NN symbol
        If modDataGlobal.GetSymbolInfo(sCountry, sSymbol, tMapInfo) Then
            Return tMapInfo.tSymbol.sName
        Else
            Return Nothing
        End If

    End Function

#End Region

#Region "Public Properties"

    Public ReadOnly Property Symbol() As String
        Get
            Return msSymbol
        End Get
    End Property

    Public ReadOnly Property Country() As String
        Get
            Return msCountry
        End Get
    End Property

    Public ReadOnly Property Exchange() As String
        Get
            Return msExchange
        End Get
    End Property

    Public ReadOnly Property SymbolType() As enuSymbolType
        Get
            Return mnSymbolType
        End Get
    End Property

    Public ReadOnly Property Key() As String
        Get
            Return msKey
        End Get
    End Property

    ''' <summary>
    ''' Counts distinct groups, because AddGroup skips exact, case-sensitive duplicates. It is zero
    ''' before the first AddGroup.
    ''' </summary>
    Public ReadOnly Property NumGroups() As Integer
        Get
            If mcolGroups Is Nothing Then
                Return 0
            Else
                Return mcolGroups.Count
            End If
        End Get
    End Property

#End Region

End Class
