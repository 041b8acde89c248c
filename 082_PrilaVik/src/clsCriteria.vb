' Models stock-screening criteria. Each CCriteriaRule keeps two matching texts: a readable rule
' text and a SQL WHERE fragment. The constructors build both texts at once from a field name and
' its bounds, or store formula text as given. A later read of SQLText may rebuild the fragment
' from live field data when percentage mode is on. Script turns a rule into a single XML element,
' and CopyTo copies every setting onto another instance. CCriteriaRuleCollection is a typed list
' whose AddRule_ methods construct, type and append rules in one call.
Imports System.IO
Imports System.Xml
Imports CallaRo
Imports PelviLix
Imports CallaRo.enuPeriodicity
Imports CallaRo.enuTradingSession
Imports PelviLix.modUtility
Imports PelviLix.modDBUtils

''' <summary>
''' The three GUIDs passed to ComClass are the class, interface and event identifiers that COM
''' clients bind to.
''' </summary>
<ComClass("89E85DA4-4FF4-4F3D-B1E2-CC6591EFC16B", "5F1C3587-6AE8-47E1-A9BC-13A9231FF823", "14245CDF-6A66-4E9B-8AB8-D55542E826DD")>
Public Class CCriteriaRule

    Private msName As String = ""
    ''' <summary>
    ''' The text shown to the user. For formula rules it is also the text written into the Script
    ''' element.
    ''' </summary>
    Private msRuleText As String = ""
    ''' <summary>
    ''' The stored WHERE fragment. SQLText returns it except for non-technical rules in percentage
    ''' mode, where it is rebuilt instead.
    ''' </summary>
    Private msSQLText As String = ""

    Private msFieldShortName As String = ""
    Private msFieldDisplayName As String = ""
    Private msDescription As String = ""

    Private msSymbol As String = ""
    Private moTimeframe As CPeriod
    Private mbUseCurrentSessionOnly As Boolean
    Private mnTradingSession As enuTradingSession
    Private mdecUpperValue, mdecLowerValue As Decimal

    Private mnSymbolCount As Integer

    Private mnCriteriaType As enuCriteriaRuleType
    ''' <summary>
    ''' Carried only through CopyTo here. SQLText and Script never read it.
    ''' </summary>
    Private mnCriteriaTypeTemp As enuCriteriaRuleType
    ''' <summary>
    ''' All four permission flags start True and percentage mode starts False. No constructor
    ''' changes these, so callers must set them afterwards.
    ''' </summary>
    Private mbIsDeletable As Boolean = True
    Private mbIsEditable As Boolean = True
    Private mbIsViewable As Boolean = True
    Private mbIsClonable As Boolean = True
    Private mbIsUsingPercentage As Boolean = False

    ''' <summary>
    ''' Formula constructor: one string serves as both the display text and the SQL.
    ''' CriteriaRuleType keeps its default value until the caller assigns it, as the collection's
    ''' AddRule_ methods do right after construction.
    ''' </summary>
    Public Sub New(sSQLText As String)

        Me.msSQLText = sSQLText
        Me.msRuleText = sSQLText
        ' Every constructor assigns a daily compression-1 timeframe. This keeps Timeframe non-null
        ' for CopyTo and Script, which both read its members.
        Me.moTimeframe = New CPeriod(timeDaily, 1)
        Me.mnTradingSession = enuTradingSession.enuTradingSession_Regular

    End Sub

    'Full range value criteria
    Public Sub New(sFieldShortName As String, sFieldDisplayName As String, decUpperValue As Decimal, decLowerValue As Decimal)
        ' Delegates with percentage mode off.
        Me.New(sFieldShortName, sFieldDisplayName, decUpperValue, decLowerValue, False)
    End Sub

    Public Sub New(sFieldShortName As String, sFieldDisplayName As String, decUpperValue As Decimal, decLowerValue As Decimal, bIsUsingPercent As Boolean)

        ' The stored SQL below always uses the literal bounds. In percentage mode the SQLText
        ' getter ignores that text and rebuilds it from data points on each read.
        Me.IsUsingPercentage = bIsUsingPercent
        Me.msFieldShortName = sFieldShortName
        Me.msFieldDisplayName = sFieldDisplayName

        Me.mdecUpperValue = decUpperValue
        Me.mdecLowerValue = decLowerValue

        Me.CriteriaRuleType = enuCriteriaRuleType.enuFundamentalRangeBoth
        ' Example: PE, "P/E", upper 20, lower 5 gives "[PE] >= 5 AND [PE] <= 20 AND [PE] IS NOT
        ' NULL". Note that the lower bound comes first even though the parameter order is upper
        ' then lower.
        Me.SQLText = String.Format("[{0}] >= {1} AND [{0}] <= {2} AND [{0}] IS NOT NULL", sFieldShortName, NumericToUS(decLowerValue), NumericToUS(decUpperValue))
        If Me.IsUsingPercentage = True Then
            ' The display text uses Decimal.ToString in the current culture, while the SQL goes
            ' through NumericToUS, so the two may format numbers differently.
            msRuleText = String.Format("{0} {1}% To {2}%", sFieldDisplayName, decLowerValue.ToString(), decUpperValue.ToString())
        Else
            msRuleText = sFieldDisplayName & " " & decLowerValue.ToString & " To " & decUpperValue.ToString
        End If


        Me.moTimeframe = New CPeriod(timeDaily, 1)
        Me.mnTradingSession = enuTradingSession.enuTradingSession_Regular

    End Sub

    'One sided range value criteria
    Public Sub New(sFieldShortName As String, sFieldDisplayName As String, decValue As Decimal, bForUpperRangeOnly As Boolean)
        Me.New(sFieldShortName, sFieldDisplayName, decValue, bForUpperRangeOnly, False)
    End Sub

    ''' <summary>
    ''' Only one bound is assigned; the other stays zero. The rule type records which side applies,
    ''' and Script and CreateDynamicSQLText use that type to decide which bound to read.
    ''' </summary>
    Public Sub New(sFieldShortName As String, sFieldDisplayName As String, decValue As Decimal, bForUpperRangeOnly As Boolean, bIsUsingPercent As Boolean)

        Me.IsUsingPercentage = bIsUsingPercent

        Me.moTimeframe = New CPeriod(timeDaily, 1)
        Me.mnTradingSession = enuTradingSession.enuTradingSession_Regular

        Me.msFieldShortName = sFieldShortName
        Me.msFieldDisplayName = sFieldDisplayName

        ' True means "at most". For example, Yield, "Dividend Yield", 3 with percentage mode gives
        ' rule text "Dividend Yield <= 3%" and SQL "[Yield] <= 3 AND [Yield] IS NOT NULL".
        If bForUpperRangeOnly = True Then
            Me.mdecUpperValue = decValue
            Me.CriteriaRuleType = enuCriteriaRuleType.enuFundamentalRangeUpperOnly
            If Me.IsUsingPercentage = True Then
                msRuleText = String.Format("{0} <= {1}%", sFieldDisplayName, decValue.ToString)
            Else
                msRuleText = sFieldDisplayName & " <= " & decValue.ToString
            End If

            Me.SQLText = String.Format("[{0}] <= {1} AND [{0}] IS NOT NULL", sFieldShortName, NumericToUS(decValue))
        Else
            ' False means "at least", using the lower bound and >=.
            Me.mdecLowerValue = decValue
            Me.CriteriaRuleType = enuCriteriaRuleType.enuFundamentalRangeLowerOnly
            If Me.IsUsingPercentage Then
                msRuleText = String.Format("{0} >= {1}%", sFieldDisplayName, decValue.ToString())
            Else
                msRuleText = sFieldDisplayName & " >= " & decValue.ToString
            End If


            Me.SQLText = String.Format("[{0}] >= {1} AND [{0}] IS NOT NULL", sFieldShortName, NumericToUS(decValue))
        End If
    End Sub

    'Field has no range specified
    Public Sub New(sFieldShortName As String, sFieldDisplayName As String)

        Me.msFieldShortName = sFieldShortName
        Me.msRuleText = sFieldShortName
        Me.msSQLText = sFieldShortName
        Me.msFieldDisplayName = sFieldDisplayName

        Me.moTimeframe = New CPeriod(timeDaily, 1)
        Me.mnTradingSession = enuTradingSession.enuTradingSession_Regular

        Me.CriteriaRuleType = enuCriteriaRuleType.enuFundamentalField

    End Sub

    ''' <summary>
    ''' The caller supplies display text, SQL and type as they are. No field names or bounds are
    ''' recorded.
    ''' </summary>
    Public Sub New(sRuleText As String, sSQLText As String, nRuleType As enuCriteriaRuleType)

        Me.msSQLText = sSQLText
        Me.msRuleText = sRuleText
        Me.CriteriaRuleType = nRuleType

        Me.moTimeframe = New CPeriod(timeDaily, 1)
        Me.mnTradingSession = enuTradingSession.enuTradingSession_Regular

    End Sub

    Public Property Name As String
        Set(ByVal Value As String)
            Me.msName = Value
        End Set
        Get
            Return Me.msName
        End Get
    End Property

    Public ReadOnly Property IsNamed As Boolean
        Get
            ' True when a non-empty name has been assigned; msName starts as "".
            Return Me.Name.Length > 0
        End Get
    End Property

    Public Property RuleText As String
        Set(ByVal Value As String)
            Me.msRuleText = Value
        End Set
        Get
            Return Me.msRuleText
        End Get
    End Property

    Public Property SQLText As String
        Set(Value As String)
            Me.msSQLText = Value
        End Set

        Get
            ' Technical rules always return the stored text. Any other type in percentage mode is
            ' recomputed on every read. For types other than the three range kinds, that
            ' recomputation returns "" once the data points load.
            If Not Me.IsTechnicalRule AndAlso Me.IsUsingPercentage Then
                Return Me.CreateDynamicSQLText()
            Else
                Return Me.msSQLText
            End If
        End Get
    End Property

    Public ReadOnly Property RuleDisplayText As String
        Get
            ' Swaps only CR-LF pairs for spaces so multi-line rule text fits on one line. A lone
            ' LF or CR stays as it is.
            Return Me.msRuleText.Replace(vbCrLf, " ")
        End Get
    End Property

    Public Property Symbol As String
        Set(Value As String)
            Me.msSymbol = Value
        End Set

        Get
            Return Me.msSymbol
        End Get
    End Property

    Public Property Timeframe As CPeriod
        Set(Value As CPeriod)
            Me.moTimeframe = Value
        End Set

        Get
            Return Me.moTimeframe
        End Get
    End Property

    Public Property UseCurrentSessionOnly As Boolean
        Set(value As Boolean)
            mbUseCurrentSessionOnly = value
        End Set

        Get
            Return mbUseCurrentSessionOnly
        End Get
    End Property


    Public Property TradingSession As enuTradingSession
        Set(Value As enuTradingSession)
            Me.mnTradingSession = Value
        End Set

        Get
            Return Me.mnTradingSession
        End Get
    End Property

    Public ReadOnly Property TradingSessionDisplay As String
        Get
            ' PreMarket and PostMarket map directly. Every other session, Regular included, shows
            ' "CurrentOnly" when the current-session flag is set and "Regular" otherwise.
            Select Case mnTradingSession

                Case enuTradingSession_Premarket
                    Return "PreMarket"
                Case enuTradingSession_PostMarket
                    Return "PostMarket"
                Case Else
                    If mbUseCurrentSessionOnly Then
                        Return "CurrentOnly"
                    Else
                        Return "Regular"
                    End If


            End Select
        End Get
    End Property

    Public ReadOnly Property SymbolDisplay As String
        Get

            ' An empty symbol is displayed as "Current".
            Return IIf(Me.msSymbol.Length > 0, Me.msSymbol, "Current")


        End Get
    End Property

    Public Property SymbolCount As Integer
        Set(Value As Integer)
            Me.mnSymbolCount = Value
        End Set

        Get
            Return Me.mnSymbolCount
        End Get
    End Property

    Public ReadOnly Property SymbolCountText As String
        Get

            Return Convert.ToString(Me.mnSymbolCount)

        End Get
    End Property

    Public Property CriteriaRuleType As enuCriteriaRuleType
        Set(Value As enuCriteriaRuleType)
            mnCriteriaType = Value
        End Set

        Get
            Return mnCriteriaType
        End Get
    End Property

    Public Property CriteriaRuleTypeTemp As enuCriteriaRuleType
        Set(Value As enuCriteriaRuleType)
            mnCriteriaTypeTemp = Value
        End Set

        Get
            Return mnCriteriaTypeTemp
        End Get
    End Property

    Public Property IsUsingPercentage As Boolean
        Set(Value As Boolean)
            mbIsUsingPercentage = Value
        End Set

        Get
            Return mbIsUsingPercentage
        End Get
    End Property

    Public ReadOnly Property IsTechnicalRule As Boolean
        Get
            Return Me.CriteriaRuleType = enuCriteriaRuleType.enuTechnicalFormula
        End Get
    End Property

    Public ReadOnly Property IsFundamentalRule As Boolean
        Get
            ' Covers only the three range types. enuFundamentalField and enuFundamentalFormula are
            ' not counted as fundamental here.
            Return Me.CriteriaRuleType = enuCriteriaRuleType.enuFundamentalRangeBoth OrElse Me.CriteriaRuleType = enuCriteriaRuleType.enuFundamentalRangeUpperOnly OrElse Me.CriteriaRuleType = enuCriteriaRuleType.enuFundamentalRangeLowerOnly
        End Get
    End Property

    Public ReadOnly Property IsBlankRule As Boolean
        Get
            Return Me.CriteriaRuleType = enuCriteriaRuleType.enuBlank
        End Get
    End Property

    Public Property FieldShortName As String
        Set(Value As String)
            Me.msFieldShortName = Value
        End Set

        Get
            Return Me.msFieldShortName
        End Get
    End Property

    Public Property FieldDisplayName As String
        Set(Value As String)
            Me.msFieldDisplayName = Value
        End Set

        Get
            Return Me.msFieldDisplayName
        End Get
    End Property

    Public Property Description As String
        Set(Value As String)
            Me.msDescription = Value
        End Set

        Get
            Return Me.msDescription
        End Get
    End Property

    Public Property UpperValue As Decimal
        Set(Value As Decimal)
            Me.mdecUpperValue = Value
        End Set

        Get
            Return Me.mdecUpperValue
        End Get
    End Property

    Public Property LowerValue As Decimal
        Set(Value As Decimal)
            Me.mdecLowerValue = Value
        End Set

        Get
            Return Me.mdecLowerValue
        End Get
    End Property

    Public Property IsEditable As Boolean
        Set(Value As Boolean)
            Me.mbIsEditable = Value
        End Set

        Get
            Return Me.mbIsEditable
        End Get
    End Property

    Public Property IsViewable As Boolean
        Set(Value As Boolean)
            Me.mbIsViewable = Value
        End Set

        Get
            Return Me.mbIsViewable
        End Get
    End Property

    Public Property IsDeletable As Boolean
        Set(Value As Boolean)
            Me.mbIsDeletable = Value
        End Set

        Get
            Return Me.mbIsDeletable
        End Get
    End Property

    Public Property IsClonable As Boolean
        Set(Value As Boolean)
            Me.mbIsClonable = Value
        End Set

        Get
            Return Me.mbIsClonable
        End Get
    End Property

    ''' <summary>
    ''' Copies every setting except, optionally, the name, so a clone can receive a new name. The
    ''' SQL text is read through the SQLText getter, so in percentage mode the target stores the
    ''' freshly computed fragment. The target still recomputes on its own reads because its
    ''' percentage flag is copied too.
    ''' </summary>
    Public Sub CopyTo(oCriteriaRule As CCriteriaRule, bIncludeName As Boolean)

        With oCriteriaRule

            If bIncludeName Then
                .Name = Me.Name
            End If

            ' Writes the private field directly, which is allowed because the target is the same
            ' class.
            .msRuleText = Me.RuleText
            .SQLText = Me.SQLText
            .SymbolCount = Me.SymbolCount
            .UpperValue = Me.UpperValue
            .LowerValue = Me.LowerValue
            .CriteriaRuleType = Me.CriteriaRuleType
            .CriteriaRuleTypeTemp = Me.CriteriaRuleTypeTemp
            .Description = Me.Description
            .FieldDisplayName = Me.FieldDisplayName
            .FieldShortName = Me.FieldShortName
            .IsClonable = Me.IsClonable
            .IsDeletable = Me.IsDeletable
            .IsEditable = Me.IsEditable
            .IsViewable = Me.IsViewable
            .IsUsingPercentage = Me.IsUsingPercentage
            .Symbol = Me.Symbol
            ' Builds a separate CPeriod from periodicity and compression instead of assigning the
            ' source's instance to the target.
            .Timeframe = New CPeriod(Me.Timeframe.Periodicity, Me.Timeframe.Compression)
            .TradingSession = Me.TradingSession
            .UseCurrentSessionOnly = Me.UseCurrentSessionOnly

        End With
    End Sub

    ''' <summary>
    ''' Resolves the stored bounds through the shared symbol list manager. dblData starts unassigned
    ''' and is handed to GetFieldDataPoints to fill. Each bound is then converted by
    ''' GetDataPointValue against that data, and the same WHERE pattern as the constructors is
    ''' rebuilt with the converted numbers. This runs on every SQLText read, so its cost repeats.
    ''' </summary>
    Private Function CreateDynamicSQLText() As String
        Dim strWhere As String = ""
        Dim dblData As Double()
        Dim dUpperValue As Double
        Dim dLowerValue As Double

        With modPrilaVikMain.goSymbolListManager
            If Not .GetFieldDataPoints(dblData, Me.FieldShortName) Then
                ' When the field's data points cannot be obtained, the condition becomes the
                ' literal text False instead of a range.
                Return "False"
            End If

            ' Only the three range types build a clause. Any other type falls through and returns
            ' the empty strWhere.
            Select Case Me.CriteriaRuleType
                Case enuCriteriaRuleType.enuFundamentalRangeBoth

                    dUpperValue = .GetDataPointValue(dblData, Me.UpperValue)
                    dLowerValue = .GetDataPointValue(dblData, Me.LowerValue)

                    strWhere = String.Format("[{0}] >= {1} AND [{0}] <= {2} AND [{0}] IS NOT NULL", Me.FieldShortName, NumericToUS(dLowerValue), NumericToUS(dUpperValue))

                Case enuCriteriaRuleType.enuFundamentalRangeUpperOnly
                    dUpperValue = .GetDataPointValue(dblData, Me.UpperValue)
                    strWhere = String.Format("[{0}] <= {1} AND [{0}] IS NOT NULL", Me.FieldShortName, NumericToUS(dUpperValue))

                Case enuCriteriaRuleType.enuFundamentalRangeLowerOnly
                    dLowerValue = .GetDataPointValue(dblData, Me.LowerValue)
                    strWhere = String.Format("[{0}] >= {1} AND [{0}] IS NOT NULL", Me.FieldShortName, NumericToUS(dLowerValue))

            End Select
        End With

        Return strWhere
    End Function

    ''' <summary>
    ''' Serializes the rule as one CriteriaRule element with no XML declaration, since
    ''' WriteStartDocument is never called. Common attributes come first, then content chosen by
    ''' type. SQLText is never written, so a reader must rebuild the SQL from the field, bounds and
    ''' type.
    ''' </summary>
    Public ReadOnly Property Script As String
        Get
            Dim oMemoryStream As MemoryStream = New MemoryStream
            Dim oXmlWrtierTextWriter As XmlTextWriter = New XmlTextWriter(oMemoryStream, System.Text.Encoding.UTF8)


            With oXmlWrtierTextWriter


                .WriteStartElement("CriteriaRule")
                .WriteAttributeString("name", Name)
                ' The type, count, periodicity and compression are written as numbers through
                ' NumericToUS. A reader must map them back to the enum values.
                .WriteAttributeString("type", NumericToUS(CInt(mnCriteriaType)))
                .WriteAttributeString("count", NumericToUS(mnSymbolCount))
                .WriteAttributeString("desc", Description)
                .WriteAttributeString("symbol", Symbol)
                .WriteAttributeString("periodicity", NumericToUS(CInt(Me.Timeframe.Periodicity)))
                .WriteAttributeString("compression", NumericToUS(CInt(Me.Timeframe.Compression)))
                .WriteAttributeString("currentSessionOnly", TIIf(Me.mbUseCurrentSessionOnly, 1, 0).ToString())
                .WriteAttributeString("tradingSession", CInt(Me.mnTradingSession).ToString())

                Select Case Me.CriteriaRuleType

                    ' Both formula types store their rule text as element content and carry no
                    ' field attributes.
                    Case enuCriteriaRuleType.enuFundamentalFormula 'Formula
                        .WriteString(Me.msRuleText)
                    Case enuCriteriaRuleType.enuTechnicalFormula
                        .WriteString(Me.msRuleText)
                    ' Field rules store only the two names and have no text content.
                    Case enuCriteriaRuleType.enuFundamentalField 'Field
                        .WriteAttributeString("field", Me.FieldShortName)
                        .WriteAttributeString("fieldDisplay", Me.FieldDisplayName)
                    ' Range rules write only the bounds their type uses. A one-sided rule
                    ' therefore round-trips without its unused zero bound.
                    Case enuCriteriaRuleType.enuFundamentalRangeUpperOnly, enuCriteriaRuleType.enuFundamentalRangeLowerOnly, enuCriteriaRuleType.enuFundamentalRangeBoth
                        .WriteAttributeString("field", Me.FieldShortName)
                        .WriteAttributeString("fieldDisplay", Me.FieldDisplayName)
                        .WriteAttributeString("usePercent", TIIf(Me.IsUsingPercentage, "1", "0"))

                        Select Case Me.CriteriaRuleType
                            Case enuCriteriaRuleType.enuFundamentalRangeBoth
                                .WriteAttributeString("upperValue", NumericToUS(Me.UpperValue))
                                .WriteAttributeString("lowerValue", NumericToUS(Me.LowerValue))
                            Case enuCriteriaRuleType.enuFundamentalRangeUpperOnly
                                .WriteAttributeString("upperValue", NumericToUS(Me.UpperValue))
                            Case enuCriteriaRuleType.enuFundamentalRangeLowerOnly
                                .WriteAttributeString("lowerValue", NumericToUS(Me.LowerValue))
                        End Select
                        .WriteString(Me.msRuleText)
                    ' Blank rules emit only the common attributes.
                    Case enuCriteriaRuleType.enuBlank
                End Select

                .WriteEndElement()

            End With

            ' The writer buffers its output, so it must be flushed before the stream holds the
            ' full element.
            oXmlWrtierTextWriter.Flush()

            Dim moTextReader As StreamReader = New StreamReader(oMemoryStream)

            ' Writing left the stream position at the end; rewinding makes ReadToEnd return the
            ' whole document. The StreamReader also handles the UTF-8 byte-order mark that
            ' Encoding.UTF8 writes.
            oMemoryStream.Seek(0, SeekOrigin.Begin)

            Dim sXML As String = moTextReader.ReadToEnd()
            ' Closed only after reading, because closing the writer also closes the memory stream
            ' beneath it.
            oXmlWrtierTextWriter.Close()

            Return sXML

        End Get

    End Property
End Class

''' <summary>
''' A typed wrapper over CollectionBase's list. Lookups use the default Equals, which CCriteriaRule
''' does not override, so rules are matched by reference.
''' </summary>
<ComClass("DEA73F9B-FFA3-4A5A-83D5-714D60FC6A9A", "807DFD92-8CEF-453A-933C-511F4BD7B736", "7271E3BA-994F-4C07-AF19-B143629A9157")>
Public Class CCriteriaRuleCollection
    Inherits CollectionBase

    Default Public Property Item(ByVal index As Integer) As CCriteriaRule
        Get
            ' Out-of-range indexes throw ArgumentOutOfRangeException from the underlying list.
            Return CType(MyBase.List(index), CCriteriaRule)
        End Get
        Set(ByVal Value As CCriteriaRule)
            MyBase.List(index) = Value
        End Set
    End Property

    Public Function Add(ByVal value As CCriteriaRule) As CCriteriaRule
        MyBase.List.Add(value)
        Return value
    End Function

    Public Function AddRule_Blank() As CCriteriaRule
        ' The placeholder text "[New Criteria]" becomes both the display text and the SQL text,
        ' and the symbol count starts at zero.
        Dim oCriteriaRule As CCriteriaRule = New CCriteriaRule("[New Criteria]")
        oCriteriaRule.CriteriaRuleType = enuCriteriaRuleType.enuBlank
        oCriteriaRule.SymbolCount = 0
        MyBase.List.Add(oCriteriaRule)
        Return oCriteriaRule
    End Function

    Public Function AddRule_FundamentalFormula(sRuleText As String) As CCriteriaRule
        Dim oCriteriaRule As CCriteriaRule = New CCriteriaRule(sRuleText)
        ' The type is set after construction because the single-string constructor leaves it
        ' unassigned.
        oCriteriaRule.CriteriaRuleType = enuCriteriaRuleType.enuFundamentalFormula
        MyBase.List.Add(oCriteriaRule)
        Return oCriteriaRule
    End Function

    Public Function AddRule_TechnicalFormula(sRuleText As String) As CCriteriaRule
        Dim oCriteriaRule As CCriteriaRule = New CCriteriaRule(sRuleText)
        ' Technical formulas always return their stored text from SQLText, whatever the percentage
        ' flag says.
        oCriteriaRule.CriteriaRuleType = enuCriteriaRuleType.enuTechnicalFormula
        MyBase.List.Add(oCriteriaRule)
        Return oCriteriaRule
    End Function

    Public Function AddRule_UpperRange(sFieldShortName As String, sFieldDisplayName As String, decUpperValue As Decimal) As CCriteriaRule
        ' True selects the upper-only branch of the one-sided constructor.
        Dim oCriteriaRule As CCriteriaRule = New CCriteriaRule(sFieldShortName, sFieldDisplayName, decUpperValue, True)
        MyBase.List.Add(oCriteriaRule)
        Return oCriteriaRule
    End Function

    Public Function AddRule_LowerRange(sFieldShortName As String, sFieldDisplayName As String, decLowerValue As Decimal) As CCriteriaRule
        Dim oCriteriaRule As CCriteriaRule = New CCriteriaRule(sFieldShortName, sFieldDisplayName, decLowerValue, False)
        MyBase.List.Add(oCriteriaRule)
        Return oCriteriaRule
    End Function

    Public Function AddRule_Range(sFieldShortName As String, sFieldDisplayName As String, decLowerValue As Decimal, decUpperValue As Decimal) As CCriteriaRule
        ' Takes lower then upper but passes them to the constructor as upper then lower. For
        ' example, AddRule_Range("PE", "P/E", 5, 20) yields lower 5 and upper 20.
        Dim oCriteriaRule As CCriteriaRule = New CCriteriaRule(sFieldShortName, sFieldDisplayName, decUpperValue, decLowerValue)
        MyBase.List.Add(oCriteriaRule)
        Return oCriteriaRule
    End Function

    Public Function IndexOf(ByVal oCriteriaRule As CCriteriaRule) As Integer
        ' Returns -1 when the instance is absent. A copy made with CopyTo is not found, because
        ' matching is by reference.
        Return MyBase.List.IndexOf(oCriteriaRule)
    End Function

    Public Sub Insert(ByVal index As Integer, ByVal oCriteriaRule As CCriteriaRule)
        ' The index must be between 0 and Count; otherwise the list throws
        ' ArgumentOutOfRangeException.
        MyBase.List.Insert(index, oCriteriaRule)
    End Sub

    Public Function Remove(ByVal oCriteriaRule As CCriteriaRule) As Boolean
        Try
            ' CollectionBase throws when the item is not in the list or is Nothing. Catching that
            ' turns both cases into a False result instead of an exception.
            MyBase.List.Remove(oCriteriaRule)
            Return True
        Catch
            Return False
        End Try
    End Function

    Public Function Contains(ByVal oCriteriaRule As CCriteriaRule) As Boolean
        ' Compares by reference, so an equal-looking copy returns False.
        Return MyBase.List.Contains(oCriteriaRule)
    End Function
End Class
