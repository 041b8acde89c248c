''' <summary>
''' Provides the shared base for pattern detectors. Subclasses find patterns in a data provider,
''' plot them, compute system measurements and map keys and codes to descriptions. The base holds a
''' list of measurement names and two default strength arrays. Subclasses fill these through the
''' protected Initialize methods, and NumMeasurements, MeasurementName, MinHitsDefault,
''' MinProfitDefault and GetMeasurementIndex read them afterwards. MakePatternKey builds keys as
''' term letter, pattern, slope and time code joined by hyphens. TypePatternData is a plain record
''' of one found pattern. TypePatternResult carries result statistics, writes and reads itself in a
''' fixed binary field order and sorts field by field.
''' </summary>
Public MustInherit Class CPatternBase
    Inherits CPlottableBase

#Region "Instance parameters"
    <Runtime.InteropServices.Guid("C1C9F95A-D4BB-4328-9C2C-89419490E740")>
    Public Enum enuSignalSign
        enuNone = 0
        enuLong = 1
        enuShort = -1
        am_Up = enuLong
        Bearish = enuShort
        Bottom = enuLong
        Bull = enuLong
        Bullish = enuLong
        Buy = enuLong
        eLong = enuLong
        enuSignalSignNegative = enuShort
        enuSignalSignPositive = enuLong
        enuSignalSignValid = enuLong
        ePositive = enuLong
        fPositive = enuLong
        [Long] = enuLong
        Negative = enuShort
        None = enuNone
        NOSIGNAL = enuNone
        Positive = enuLong
        Sell = enuShort
        [Short] = enuShort
        spPOSITIVE = enuLong
        Top = enuShort
        UndefinedDirection = enuNone
        Up = enuLong
    End Enum

    <Runtime.InteropServices.Guid("374837E0-1424-4123-A42B-0EDB6BD5B8B3")>
    Public Enum enuPatternType
        enuPatternForming = 0
        enuPatternFormed = 1
        enuPatternExpired = 3
        enuPatternTypeCANDLE = 4
        enuPatternTypePATTERN = 5
        enuPatternTypeSIGNAL = 6
        am_CandlePattern = enuPatternFormed
        Bounce = enuPatternExpired
        BREAK = enuPatternFormed
        Breakout = enuPatternFormed
        Constructed = enuPatternForming
        eFormed = enuPatternFormed
        eForming = enuPatternForming
        EndType = enuPatternFormed
        EntryPattern = enuPatternFormed
        enuDeducted = enuPatternForming
        enuExpired = enuPatternExpired
        enuFinalPattern = enuPatternFormed
        enuFormed = enuPatternFormed
        enuPatFormed = enuPatternFormed
        enuPatForming = enuPatternForming
        enuTypeFormed = enuPatternFormed
        enuTypeForming = enuPatternForming
        enuTypeMain = enuPatternFormed
        Expired = enuPatternExpired
        FORMING = enuPatternForming
        InProgress = enuPatternForming
        OVERAGED = enuPatternExpired
        ptPOSITIVE = enuPatternFormed
        Reversal = enuPatternFormed
        SingleTimeFrame = enuPatternFormed
        Stable = enuPatternFormed
        Term1 = enuPatternFormed
        Trending = enuPatternFormed
        TypePattern = enuPatternFormed
    End Enum

    ''' <summary>
    ''' This is set only by InitializeSystemMeasurements. It drives the search loop in
    ''' GetMeasurementIndex, so masSystemMeasurements must hold at least this many names.
    ''' </summary>
    Private mnNumMeasurements As Integer
    Private masSystemMeasurements() As String
    ''' <summary>
    ''' These stay Nothing until InitializeDefaultStrengthSettings runs. After that they are indexed
    ''' directly by MinHitsDefault and MinProfitDefault.
    ''' </summary>
    Private manMinHitsDefault() As Integer
    Private mafMinProfitDefault() As Single
    Private mbCPRM3 As Boolean
    Private mbCustom As Boolean
    Private msCustomName As String
    Private mbSystemRun As Boolean

    ''' <summary>
    ''' This is Protected so subclasses can read the bar count directly while NumBarsToRun exposes
    ''' it publicly.
    ''' </summary>
    Protected mnNumBarsToRun As Integer

#End Region

    Public Sub New()
        ' Sets the inherited signals-based flag to True for every pattern built through this
        ' constructor.
        mbSignalsBased = True
    End Sub

#Region "Instance methods"

    ''' <summary>
    ''' The array reference is stored, not copied, so later changes the caller makes to the array
    ''' show through MeasurementName and GetMeasurementIndex. nNumber is trusted as the count, not
    ''' taken from the array length.
    ''' </summary>
    Protected Sub InitializeSystemMeasurements(ByVal nNumber As Integer, ByVal asMeasurementNames() As String)
        mnNumMeasurements = nNumber
        masSystemMeasurements = asMeasurementNames
    End Sub

    ''' <summary>
    ''' Both array references are kept as given. The index ranges of MinHitsDefault and
    ''' MinProfitDefault are the bounds of these arrays.
    ''' </summary>
    Protected Sub InitializeDefaultStrengthSettings(ByVal anMinHits() As Integer, ByVal afMinProfit() As Single)
        manMinHitsDefault = anMinHits
        mafMinProfitDefault = afMinProfit
    End Sub

#End Region

#Region "Instance Properties"

    ''' <summary>
    ''' Returns the pattern stats, in long form (for use in spreadsheet displays).
    ''' </summary>
    ''' <returns>A String.</returns>
    Public Overridable Default ReadOnly Property PatternDescription(ByVal sKey As String) As String
        Get
            ' This takes two steps, both implemented by the subclass: GetPatternCodeFromKey turns
            ' the key into a code, then PatternDescriptionFromCode turns that code into the
            ' description text.
            Return PatternDescriptionFromCode(GetPatternCodeFromKey(sKey))
        End Get
    End Property

    ''' <summary>
    ''' Flags a pattern code as displayable or not.
    ''' </summary>
    Public Overridable ReadOnly Property SubPatternVisible(ByVal sCode As String) As Boolean
        Get
            ' By default every code is shown. Subclasses override this to hide some codes.
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Flag to check if the pattern had been tested in the pattern tester.
    ''' </summary>
    Public Overridable Property SystemRun As Boolean
        Get
            Return mbSystemRun
        End Get
        Set(ByVal value As Boolean)
            mbSystemRun = value
        End Set
    End Property

    ''' <summary>
    ''' Indicates whether the system uses the term filters or not.
    ''' </summary>
    Public Overridable ReadOnly Property UsesTerm() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' By default a pattern does not use prior results. Subclasses override this where they do.
    ''' </summary>
    Public Overridable ReadOnly Property UsesPriorResults() As Boolean
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property NumMeasurements() As Integer
        Get
            Return mnNumMeasurements
        End Get
    End Property

    Public ReadOnly Property MeasurementName(ByVal nIndex As Integer) As String
        Get
            ' An index outside the array throws IndexOutOfRangeException. Before
            ' InitializeSystemMeasurements runs, the field is Nothing and this throws
            ' NullReferenceException.
            Return masSystemMeasurements(nIndex)
        End Get
    End Property

    Public ReadOnly Property MinHitsDefault(ByVal nIndex As Integer) As Integer
        Get
            Return manMinHitsDefault(nIndex)
        End Get
    End Property

    Public ReadOnly Property MinProfitDefault(ByVal nIndex As Integer) As Single
        Get
            Return mafMinProfitDefault(nIndex)
        End Get
    End Property

    Public Property NumBarsToRun() As Integer
        Get
            Return mnNumBarsToRun
        End Get
        Set(ByVal Value As Integer)
            mnNumBarsToRun = Value
        End Set
    End Property

    Public Property CPRM3() As Boolean
        Get
            Return mbCPRM3
        End Get
        Set(ByVal Value As Boolean)
            mbCPRM3 = Value
        End Set
    End Property

    Public Property Custom() As Boolean
        Get
            Return mbCustom
        End Get
        Set(ByVal Value As Boolean)
            mbCustom = Value
        End Set
    End Property

    Public Property CustomName() As String
        Get
            Return msCustomName
        End Get
        Set(ByVal Value As String)
            msCustomName = Value
        End Set
    End Property

    Public Overridable ReadOnly Property UniqueID() As String
        Get
            ' Returns the type's short name, without its namespace. For example, a class CFoo in
            ' namespace A.B gives "CFoo".
            Return Me.GetType().Name
        End Get
    End Property
#End Region

#Region "Private methods"
    ''' <summary>
    ''' Make a key from the pattern parameters.
    ''' </summary>
    ''' <returns>A String.</returns>
    Protected Function MakePatternKey(ByVal nTerm As enuTerm, ByVal sPatternCode As String, ByVal sSlopeCode As String, ByVal sTimeCode As String) As String
        ' Worked example: enuTermLong with codes "HS", "UP" and "W" gives "L-HS-UP-W". The codes
        ' are joined as they are, and Nothing strings join as empty.
        Return TermToString(nTerm) + "-" + sPatternCode + "-" + sSlopeCode + "-" + sTimeCode
    End Function

    ''' <summary>
    ''' Convert from the nTerm value to a single character: L, S or M
    ''' </summary>
    ''' <returns>A String representation of Term type.</returns>
    Protected Function TermToString(ByVal nTerm As enuTerm) As String
        Select Case nTerm
            Case enuTerm.enuTermLong
                Return "L"
            Case enuTerm.enuTermMedium
                Return "M"
            Case enuTerm.enuTermShort
                Return "S"
            Case Else
                ' Any other term value falls through to this case. Concatenating an enum in VB
                ' uses its numeric value, so 9 gives "Unknown term(9)", not a single letter.
                Return "Unknown term(" & nTerm & ")"
        End Select
    End Function

#End Region

#Region "CPlottable overrides"
    ''' <summary>
    ''' Return the measurement index given its name.
    ''' </summary>
    ''' <param name="sMeasurementName">The measurement name.</param>
    ''' <returns>An Integer.</returns>
    Public Overloads Function GetMeasurementIndex(ByVal sMeasurementName As String) As Integer
        Dim i As Integer

        ' This is a linear scan over the first mnNumMeasurements names, and the first match wins.
        ' The = operator follows the project's Option Compare setting for case. With a count of
        ' zero the loop is skipped and the result is -1.
        For i = 0 To mnNumMeasurements - 1
            If masSystemMeasurements(i) = sMeasurementName Then
                Return i
            End If
        Next i
        Return -1
    End Function
#End Region

#Region "Interface"
    ''' <summary>
    ''' Subclass contract: FindAllPatterns returns raw pattern records for the whole data set.
    ''' FindPatterns works within nStartRec to nEndRec and takes an existing results array. The Plot
    ''' members draw either all patterns or a single result over a record range.
    ''' </summary>
    Public MustOverride Function FindAllPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase) As CPatternBase.TypePatternData()
    Public MustOverride Function FindPatterns(ByVal oDP As CNSDPBase, _
                                                    ByVal oIndicatorLib As CIndicatorLibBase, _
                                                    ByVal atResults As CPatternBase.TypePatternResult(), _
                                                    ByVal nStartRec As Integer, _
                                                    ByVal nEndRec As Integer) As CPatternBase.TypePatternResult()
    Public MustOverride Sub PlotAllPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
    Public MustOverride Sub PlotSpecificPattern(ByVal oDP As CNSDPBase, _
                                                      ByVal oIndicatorLib As CIndicatorLibBase, _
                                                      ByVal oPlot As CSystemPlotBase, _
                                                      ByVal tResult As CPatternBase.TypePatternResult, _
                                                      ByVal nStartRec As Integer, _
                                                      ByVal nEndRec As Integer)
    Public MustOverride Function CalculateSystemMeasurements(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal nIndex As Integer) As Single()

    Public MustOverride Function PatternDescriptionFromCode(ByVal sCode As String) As String

    Public MustOverride Function GetAllPatternCodes() As String()
    Public MustOverride Function GetPatternCodeFromKey(ByVal sKey As String) As String

    Public MustOverride ReadOnly Property ParameterEditable(ByVal nIndex As Integer) As Boolean

    ''' <summary>
    ''' One found pattern: its record and date span, term, direction, the three codes that
    ''' MakePatternKey combines, and its forming, formed or expired state.
    ''' </summary>
    <Runtime.InteropServices.Guid("A7581D02-1784-4E03-988A-BEA9E5A1E474")> Public Structure TypePatternData
        Public nStartRec As Integer
        Public dStartDate As Date
        Public nEndRec As Integer
        Public dEndDate As Date
        Public nTerm As enuTerm
        Public nDirection As enuSignalSign
        Public sPatternCode As String
        Public sSlopeCode As String
        Public sTimeCode As String
        Public nType As enuPatternType

        Public Sub New(ByVal nStartRec As Integer, _
                       ByVal dStartDate As Date, _
                       ByVal nEndRec As Integer, _
                       ByVal dEndDate As Date, _
                       ByVal nTerm As enuTerm, _
                       ByVal nDirection As enuSignalSign, _
                       ByVal sPatternCode As String, _
                       ByVal sSlopeCode As String, _
                       ByVal sTimeCode As String, _
                       ByVal nType As enuPatternType)

            Me.nStartRec = nStartRec
            Me.dStartDate = dStartDate
            Me.nEndRec = nEndRec
            Me.dEndDate = dEndDate
            Me.nTerm = nTerm
            Me.nDirection = nDirection
            Me.sPatternCode = sPatternCode
            Me.sSlopeCode = sSlopeCode
            Me.sTimeCode = sTimeCode
            Me.nType = nType
        End Sub

        Public Overloads Function Equals(ByVal tObj As Object) As Boolean
            Dim tPattern As TypePatternData

            If TypeOf tObj Is TypePatternData Then
                tPattern = CType(tObj, TypePatternData)
                ' And evaluates every comparison, without short-circuiting. The three codes are
                ' compared with StrComp in Text mode, so "HS" equals "hs", while dates and record
                ' numbers must match exactly.
                Return nStartRec = tPattern.nStartRec And _
                        dStartDate = tPattern.dStartDate And _
                        nEndRec = tPattern.nEndRec And _
                        dEndDate = tPattern.dEndDate And _
                        nTerm = tPattern.nTerm And _
                        nDirection = tPattern.nDirection And _
                        nType = tPattern.nType And _
                        StrComp(sPatternCode, tPattern.sPatternCode, CompareMethod.Text) = 0 And _
                        StrComp(sSlopeCode, tPattern.sSlopeCode, CompareMethod.Text) = 0 And _
                        StrComp(sTimeCode, tPattern.sTimeCode, CompareMethod.Text) = 0
            Else
                Return False
            End If
        End Function

    End Structure

    ''' <summary>
    ''' A result record holding the pattern name, key, description, strength, dates, trade
    ''' statistics and an opaque byte blob. It serializes through ToBinary and FromBinary and sorts
    ''' through CompareTo.
    ''' </summary>
    <Runtime.InteropServices.Guid("5845DA5B-8B33-4424-8B85-519F9CD0AFE8")> Public Structure TypePatternResult
        Implements IComparable

        Public sPatternName As String
        Public sPatternKey As String
        Public sDescription As String
        Public nStrength As enuPatternPower
        Public nDirection As enuSignalSign
        Public nType As enuPatternType
        Public dStartDate As Date
        Public dFormDate As Date
        Public dEndDate As Date
        Public bCPRM3 As Boolean
        Public bCustom As Boolean
        Public nTerm As enuTerm
        Public fProfit As Double
        Public nBarsInTrade As Integer
        Public fAPR As Double
        Public fWDD As Double

        Public anBlobData() As Byte
        Public afMeasurements() As Single

        Public Sub New(ByVal sPatternName As String, _
                       ByVal sPatternKey As String, _
                       ByVal nType As enuPatternType, _
                       ByVal nStrength As enuPatternPower, _
                       ByVal dStartDate As Date, _
                       ByVal dFormDate As Date, _
                       ByVal dEndDate As Date, _
                       ByVal nDirection As enuSignalSign, _
                       ByVal sDescription As String, _
                       ByVal anBlobData() As Byte, _
                       ByVal nBarsInTrade As Integer, _
                       ByVal bCPRM3 As Boolean, _
                       ByVal bCustom As Boolean, _
                       ByVal nTerm As enuTerm, _
                       ByVal fProfit As Double, _
                       ByVal fAPR As Double, _
                       ByVal fWDD As Double)

            Me.sPatternName = sPatternName
            Me.sPatternKey = sPatternKey
            Me.nType = nType
            Me.sDescription = sDescription
            Me.nStrength = nStrength
            Me.nDirection = nDirection
            Me.dStartDate = dStartDate
            Me.dFormDate = dFormDate
            Me.dEndDate = dEndDate
            Me.anBlobData = anBlobData
            Me.bCPRM3 = bCPRM3
            Me.bCustom = bCustom
            Me.nTerm = nTerm
            Me.fProfit = fProfit
            Me.nBarsInTrade = nBarsInTrade
            Me.fAPR = fAPR
            Me.fWDD = fWDD
        End Sub


#Region "Binary support"

        ''' <summary>
        ''' Call this before ToBinary or Size. Both dereference the three strings and the blob, and
        ''' a Nothing value there would throw. ReDim to -1 gives an empty array of zero length, not
        ''' Nothing.
        ''' </summary>
        Public Sub InitializeBinaryWrite()
            If sPatternName Is Nothing Then
                sPatternName = ""
            End If
            If sPatternKey Is Nothing Then
                sPatternKey = ""
            End If
            If sDescription Is Nothing Then
                sDescription = ""
            End If
            If anBlobData Is Nothing Then
                ReDim anBlobData(-1)
            End If
        End Sub

        Public Sub ToBinary(ByVal oBin As IO.BinaryWriter)

            ' Write order: three strings, type, strength, direction, three dates, two flags, term,
            ' profit, bars, APR, WDD, then the blob. FromBinary reads in exactly this order, so
            ' any change here must be matched there.
            StringToBinary(sPatternName, oBin)
            StringToBinary(sPatternKey, oBin)
            StringToBinary(sDescription, oBin)
            ' The enums are narrowed to two bytes each. CShort throws OverflowException for a
            ' value outside the Int16 range.
            oBin.Write(CShort(nType))
            oBin.Write(CShort(nStrength))
            oBin.Write(CShort(nDirection))
            oBin.Write(dStartDate.ToOADate)                     ' store as double
            oBin.Write(dFormDate.ToOADate)                      ' store as double
            oBin.Write(dEndDate.ToOADate)                       ' store as double

            ' BinaryWriter stores each Boolean as one byte.
            oBin.Write(bCPRM3)
            oBin.Write(bCustom)
            oBin.Write(CShort(nTerm))
            oBin.Write(fProfit)
            oBin.Write(nBarsInTrade)
            oBin.Write(fAPR)
            oBin.Write(fWDD)

            ByteArrayToBinary(anBlobData, oBin)
        End Sub

        Public Sub FromBinary(ByVal oBin As IO.BinaryReader)
            sPatternName = StringFromBinary(oBin)
            sPatternKey = StringFromBinary(oBin)
            sDescription = StringFromBinary(oBin)
            ' CType from Int16 to an enum does not validate, so an undefined number read from the
            ' stream is kept as is.
            nType = CType(oBin.ReadInt16, enuPatternType)
            nStrength = CType(oBin.ReadInt16, enuPatternPower)
            nDirection = CType(oBin.ReadInt16, enuSignalSign)
            ' FromOADate reverses the ToOADate conversion used when writing.
            dStartDate = Date.FromOADate(oBin.ReadDouble)
            dFormDate = Date.FromOADate(oBin.ReadDouble)
            dEndDate = Date.FromOADate(oBin.ReadDouble)

            bCPRM3 = oBin.ReadBoolean
            bCustom = oBin.ReadBoolean
            nTerm = CType(oBin.ReadInt16, enuTerm)
            fProfit = oBin.ReadDouble
            ' Read as Int32 to match the four bytes written for nBarsInTrade.
            nBarsInTrade = oBin.ReadInt32
            fAPR = oBin.ReadDouble
            fWDD = oBin.ReadDouble

            anBlobData = ByteArrayFromBinary(oBin)
        End Sub

        Public Function Size() As Integer
            ' Fixed part: 3 string length bytes, 3 Int16 (6), 3 Double (24), the blob length
            ' Integer (4), 2 Boolean bytes (2), Int16 (2), Double (8), Integer (4) and 2 Double
            ' (16), for 69 in total. Strings add their character counts. For example, names of 2,
            ' 1 and 0 characters with a 10-byte blob give 69 + 3 + 10 = 82.
            Size = 3 * Len(New Byte) _
                            + sPatternName.Length _
                            + sPatternKey.Length _
                            + sDescription.Length _
                            + Len(New Int16) + Len(New Int16) + Len(New Int16) + Len(New Double) + Len(New Double) + Len(New Double) _
                            + Len(New Integer) _
                            + Len(New Byte) + Len(New Byte) + Len(New Int16) + Len(New Double) + Len(New Integer) + Len(New Double) + Len(New Double) _
                            + anBlobData.Length
        End Function

        Private Sub ByteArrayToBinary(ByVal anBytes() As Byte, ByVal oBin As IO.BinaryWriter)
            ' A four-byte Int32 length comes first, so an empty blob costs exactly four bytes.
            oBin.Write(anBytes.Length)
            oBin.Write(anBytes)
        End Sub

        Private Function ByteArrayFromBinary(ByVal oBin As IO.BinaryReader) As Byte()
            Dim nLen As Integer

            nLen = oBin.ReadInt32
            ' BinaryReader.ReadBytes returns fewer than nLen bytes if the stream ends first.
            Return oBin.ReadBytes(nLen)
        End Function

        ''' <summary>
        ''' The length prefix is one byte, so only the first 255 characters of a longer string are
        ''' written. The prefix counts characters, while the writer's encoding decides how many
        ''' bytes they take.
        ''' </summary>
        Private Sub StringToBinary(ByVal sString As String, ByVal oBin As IO.BinaryWriter)
            Dim nLen As Integer = Math.Min(sString.Length, 255)

            oBin.Write(CType(nLen, Byte))
            oBin.Write(sString.ToCharArray(0, nLen))
        End Sub

        Private Function StringFromBinary(ByVal oBin As IO.BinaryReader) As String
            Dim nLen As Byte

            nLen = oBin.ReadByte
            ' The prefix is a character count, so the reader must decode with the same encoding
            ' the writer used, or later fields will be read from the wrong offset.
            Return New String(oBin.ReadChars(nLen))
        End Function

#End Region

        ''' <summary>
        ''' Orders by name, then key, description, type, strength, direction, start date, form date,
        ''' CPRM3, Custom, end date, term, profit, bars, APR and finally WDD. This differs from the
        ''' write order, because the end date comes after the two flags.
        ''' </summary>
        Public Function CompareTo(ByVal oCompareTo As Object) As Integer Implements IComparable.CompareTo
            If TypeOf oCompareTo Is TypePatternResult Then
                Dim oRight As TypePatternResult
                Dim nComp As Integer

                oRight = CType(oCompareTo, TypePatternResult)
                ' String.CompareTo is culture-sensitive and ignores the project's Option Compare
                ' setting.
                nComp = sPatternName.CompareTo(oRight.sPatternName)
                If nComp <> 0 Then
                    Return nComp
                End If
                nComp = sPatternKey.CompareTo(oRight.sPatternKey)
                If nComp <> 0 Then
                    Return nComp
                End If
                nComp = sDescription.CompareTo(oRight.sDescription)
                If nComp <> 0 Then
                    Return nComp
                End If
                nComp = nType.CompareTo(oRight.nType)
                If nComp <> 0 Then
                    Return nComp
                End If
                nComp = nStrength.CompareTo(oRight.nStrength)
                If nComp <> 0 Then
                    Return nComp
                End If
                nComp = nDirection.CompareTo(oRight.nDirection)
                If nComp <> 0 Then
                    Return nComp
                End If
                nComp = dStartDate.CompareTo(oRight.dStartDate)
                If nComp <> 0 Then
                    Return nComp
                End If
                nComp = dFormDate.CompareTo(oRight.dFormDate)
                If nComp <> 0 Then
                    Return nComp
                End If
                ' Boolean.CompareTo sorts False before True.
                nComp = bCPRM3.CompareTo(oRight.bCPRM3)
                If nComp <> 0 Then
                    Return nComp
                End If
                nComp = bCustom.CompareTo(oRight.bCustom)
                If nComp <> 0 Then
                    Return nComp
                End If
                nComp = dEndDate.CompareTo(oRight.dEndDate)
                If nComp <> 0 Then
                    Return nComp
                End If
                nComp = nTerm.CompareTo(oRight.nTerm)
                If nComp <> 0 Then
                    Return nComp
                End If
                nComp = fProfit.CompareTo(oRight.fProfit)
                If nComp <> 0 Then
                    Return nComp
                End If
                nComp = nBarsInTrade.CompareTo(oRight.nBarsInTrade)
                If nComp <> 0 Then
                    Return nComp
                End If
                nComp = fAPR.CompareTo(oRight.fAPR)
                If nComp <> 0 Then
                    Return nComp
                End If

                nComp = fWDD.CompareTo(oRight.fWDD)
                If nComp <> 0 Then
                    Return nComp
                End If

                ' nComp is 0 here, so two results equal in all sixteen fields sort as equal.
                Return nComp
            End If

        End Function

    End Structure

#End Region

#Region "CPlottable Interface"

    ''' <summary>
    ''' NotOverridable fixes the patterns plot type for every subclass.
    ''' </summary>
    Public NotOverridable Overrides ReadOnly Property PlotType() As enuPlotType
        Get
            Return enuPlotType.enuPlotTypePatterns
        End Get
    End Property

#End Region

End Class
