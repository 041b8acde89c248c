' Builds a per-factor key of bucket letters from one day's price, volume and pivot history, then
' looks that key up in a binary knowledge base of gain and loss statistics. The constructor reads
' the factor list (KEYn) and the bucket bounds (RANGEn) from an INI file into maoFactor.
' LoadKBToMemory then sizes matKBUnit from the KBSTATUS sections and fills it record by record
' from the KB file. A caller first fills an ARM2_PivotPoint with GetPivotPionts, passes it to
' CalcKey to get an ARM2_CalcKeyOutput, and hands that to FetchRecord. FetchRecord maps system,
' signal and term to one of 284 kinds, and returns the first record in that kind whose active
' factors match the key and whose statistics pass the TypeKBLookup thresholds. maoFactor and
' matKBUnit are written only while constructing and are only read afterwards.
Option Explicit On

Imports CallaRo


''' <summary>
''' Key building and lookup both depend on the factor order fixed by the constructor: position i in
''' maoFactor, position i in CalcKey's output and factor number i + 1 in a record's nAct all refer
''' to the same factor.
''' </summary>
Friend Class CARM2KB

    ''' <summary>
    ''' Acceptance thresholds for FetchRecord. A matched record is used only if its advisor
    ''' percentage reaches nMinAdvisor, its gain hits reach nMinHits, gain mean minus gain deviation
    ''' reaches fMinDeviation, and gain mean plus loss mean reaches fMinRewardRisk.
    ''' </summary>
    Public Structure TypeKBLookup
        Public ReadOnly nMinAdvisor As Integer
        Public ReadOnly nMinHits As Integer
        Public ReadOnly fMinDeviation As Single
        Public ReadOnly fMinRewardRisk As Single

        ''' <summary>
        ''' The last two parameters are Singles and fill fMinDeviation and fMinRewardRisk; because
        ''' the fields are ReadOnly, changing a threshold means building a new structure.
        ''' </summary>
        Public Sub New(ByVal nMinAdvisor As Integer, _
                       ByVal nMinHits As Integer, _
                       ByVal nMinDeviation As Single, _
                       ByVal nMinRewardRisk As Single)

            Me.nMinAdvisor = nMinAdvisor
            Me.nMinHits = nMinHits
            Me.fMinDeviation = nMinDeviation
            Me.fMinRewardRisk = nMinRewardRisk
        End Sub
    End Structure

    ''' <summary>
    ''' CalcKey dispatches on these values. A factor whose type is never set keeps 0, which matches
    ''' no member, so CalcKey's Case Else gives it 'Z' on every call.
    ''' </summary>
    Private Enum enuFactorType As Short
        enuFactorTypeRetracement = 1
        enuFactorTypeTrendAngle = 2
        enuFactorTypeChannel = 3
        enuFactorTypeCycle = 4
        enuFactorTypePrice = 5
        enuFactorTypePeriod = 6
        enuFactorTypeBolWidth = 9
        enuFactorTypeTriangle = 10
        enuFactorTypeMovAvg = 11
        enuFactorTypeDreTracemenOfClose = 12
        enuFactorTypeDailyDataDiff = 13
        enuFactorTypeDailyBarProb = 14
        enuFactorTypeDailyBarPattern = 15
        enuFactorTypeDreTracemenOfHigh = 16
        enuFactorTypeDreTracemenOfLow = 17
        enuFactorTypeDreTracemenOfOpen = 18
        enuFactorTypeDayOfWeek = 19
        enuFactorTypeVolumeRetracement = 21
        enuFactorTypeVolumeDirection = 22
    End Enum

    ''' <summary>
    ''' One entry per KEYn line. nPoint is a pivot slot for term-based factors and a day offset or
    ''' day count for the daily and volume factors. enuTerm picks the pivot row, sName is echoed in
    ''' FetchRecord's summary, and Range holds the ascending bucket bounds read from RANGEn.
    ''' </summary>
    Private Structure KeyFactor
        Dim nPoint As Short
        Dim enuType As enuFactorType
        Dim enuTerm As CallaRo.enuTerm
        Dim sName As String
        Dim Range() As Double
    End Structure

    ''' <summary>
    ''' Search direction for SeekPivot; GetPivotPionts passes the backward direction in both of its
    ''' calls.
    ''' </summary>
    Private Enum enuDirection As Integer
        enuDirectionForward = 0
        enuDirectionBackward = 1
        enuDirectionUndefined = 999
    End Enum

    ''' <summary>
    ''' Stored in ARM2_PivotPoint.anType. Slot 0 holds 999 instead of either value, and
    ''' GetKeyOfRetracement tests the literal 1 for a valley.
    ''' </summary>
    Public Enum enuPivotType As Short
        enuPivotTypePeak = 0
        enuPivotTypeValley = 1
    End Enum

    ''' <summary>
    ''' Upper bound on anFound in GetPivotPionts, so slots 0 to 10 can be filled; this fits inside
    ''' the 13 columns allocated in ARM2_PivotPoint.
    ''' </summary>
    Private Const MAXNUM_PIVOTPOINT As Integer = 10
    ''' <summary>
    ''' Every KB record on disk reserves exactly this many key characters and Int16 factor numbers,
    ''' whether or not all of them are used.
    ''' </summary>
    Private Const MAXNUM_ACT_FACTORS As Short = 8
    ''' <summary>
    ''' Equals the 71 system names in IndexOfKB times four signal/term combinations; the highest
    ''' index produced is 280 + 3 = 283.
    ''' </summary>
    Private Const MAXNUM_KINDS_KB As Integer = 284
    ''' <summary>
    ''' Section used when a KB file is given; ARM2REL3 is used when sKBFile is empty.
    ''' </summary>
    Private Const INI_SECT_ARM2 As String = "ARM2"
    Private Const INI_SECT_ARM2R3 As String = "ARM2REL3"

    Public Const ARM2SYSTERM As CallaRo.enuTerm = CallaRo.enuTerm.enuMedium
    Public Const KBLookupDisabled As Integer = -999

    ''' <summary>
    ''' Indexed as (commodity, kind)(record). A kind that KBSTATUS does not list stays Nothing and
    ''' takes no bytes of the KB file; FetchRecord returns Nothing for it.
    ''' </summary>
    Private matKBUnit(,)() As TypeKBUnit
    ''' <summary>
    ''' Factor definitions in KEYn order; a record's nAct value k refers to maoFactor(k - 1).
    ''' </summary>
    Private maoFactor() As KeyFactor

    ''' <summary>
    ''' One knowledge-base record. Key holds the bucket letters of its active factors and nAct the
    ''' matching 1-based factor numbers, followed by the count, mean and deviation of past gains and
    ''' of past losses.
    ''' </summary>
    Public Structure TypeKBUnit
        Dim Key() As Char
        Dim nAct() As Short
        Dim fGainMean As Single
        Dim nGainHits As Short
        Dim fGainDevs As Single
        Dim fLossMean As Single
        Dim nLossHits As Short
        Dim fLossDevs As Single

        ''' <summary>
        ''' Reads one record in a fixed layout: 8 chars and 8 Int16 factor numbers, then gain mean,
        ''' gain hits, gain deviation, loss mean, loss hits and loss deviation as Single, Int16,
        ''' Single, Single, Int16, Single. With the reader's default UTF-8 encoding and one-byte
        ''' characters, that is 44 bytes per record.
        ''' </summary>
        Public Sub LoadFromFile(ByVal oBinaryReader As System.IO.BinaryReader)
            Dim indx As Integer

            ReDim Key(MAXNUM_ACT_FACTORS - 1)
            ' nAct starts at full size and is cut down together with Key when a null character
            ' ends the used slots, so both arrays are trimmed to the same length.
            ReDim nAct(MAXNUM_ACT_FACTORS - 1)

            ' A null character marks the end of the used slots. For example, "AB" followed by six
            ' nulls leaves Key = {A, B} and nAct holding the first two Int16 values.
            Key = oBinaryReader.ReadChars(MAXNUM_ACT_FACTORS)
            For indx = 0 To MAXNUM_ACT_FACTORS - 1
                ' Only slots within the current key are examined. Once a null
                ' char shortens Key, the later slots fail this test and just consume their Int16.
                If indx < Key.GetLength(0) Then
                    If Key(indx) = ControlChars.NullChar Then
                        ReDim Preserve Key(indx - 1)
                        ReDim Preserve nAct(indx - 1)
                        ' The Int16 paired with the null slot is still consumed so the reader
                        ' stays on the 8-slot layout. A null in slot 0 leaves both arrays empty,
                        ' and FetchRecord never matches such a record.
                        Call oBinaryReader.ReadInt16()
                    Else
                        nAct(indx) = oBinaryReader.ReadInt16()
                    End If
                Else
                    Call oBinaryReader.ReadInt16()
                End If
            Next indx
            ' The six statistics follow the eight slots no matter how many factors the record
            ' uses.
            fGainMean = oBinaryReader.ReadSingle()
            nGainHits = oBinaryReader.ReadInt16()
            fGainDevs = oBinaryReader.ReadSingle()
            fLossMean = oBinaryReader.ReadSingle()
            nLossHits = oBinaryReader.ReadInt16()
            fLossDevs = oBinaryReader.ReadSingle()

        End Sub

    End Structure

    ''' <summary>
    ''' Reads the factor list, then, only when sKBFile is non-empty, the bucket ranges and the
    ''' knowledge base itself. An empty INI path, an unknown leading letter in a key name, unordered
    ''' ranges or a failed load all throw.
    ''' </summary>
    Public Sub New(ByVal sIniFile As String, _
                   ByVal sKBFile As String)

        Dim indx As Integer
        Dim sKey As String
        Dim sVal As String
        Dim sIniSect As String
        Dim astrRange() As String
        Dim strErr As String
        Dim indxFactor As Integer

        ' An empty KB path selects the ARM2REL3 section, and the constructor then reads only the
        ' factor definitions.
        sIniSect = IIf(sKBFile = "", INI_SECT_ARM2R3, INI_SECT_ARM2)

        indx = 0
        indxFactor = 0
        If sIniFile = "" Then
            Throw New Exception("A ini file was not specified.")
        End If

        'Setup the Knowledgebase and move
        'the factors defined to the array maoFactor

        ReDim maoFactor(-1)

        ' Keys are read as KEY1, KEY2, ... until the first missing or empty one, so a gap ends the
        ' list: with KEY1, KEY2 and KEY4 present, only two factors are defined.
        sKey = "KEY1"
        sVal = PelviLix.CIni.LoadStringFromIni(sIniFile, sIniSect, sKey, "")
        indx = indx + 1
        While sVal <> ""
            ' Grows maoFactor by one per key, so indx - 1 addresses the entry just added.
            ReDim Preserve maoFactor(maoFactor.GetLength(0))
            maoFactor(indx - 1).sName = sVal
            ' Names are classified in this order: exactly PRC, exactly PERIOD, any name containing
            ' DATE, then by first letter. Checking DATE first keeps such names out of the 'D'
            ' branch below.
            If sVal = "PRC" Then
                maoFactor(indx - 1).enuType = enuFactorType.enuFactorTypePrice
            ElseIf sVal = "PERIOD" Then
                maoFactor(indx - 1).enuType = enuFactorType.enuFactorTypePeriod
            ElseIf InStr(sVal, "DATE") <> 0 Then
                maoFactor(indx - 1).enuType = enuFactorType.enuFactorTypeDayOfWeek
            Else
                ' S, M and L set the pivot term and let SetupTermType read the second and third
                ' characters; for example "MR2" becomes a medium-term retracement with nPoint 3.
                Select Case (sVal.Chars(0))
                    Case "S"c
                        maoFactor(indx - 1).enuTerm = CallaRo.enuTerm.enuShort
                        ' SetupTermType either returns True or throws, so a bad second letter
                        ' surfaces as its exception.
                        If Not SetupTermType(maoFactor(indx - 1), sIniFile, sVal) Then Exit Sub
                    Case "M"c
                        maoFactor(indx - 1).enuTerm = CallaRo.enuTerm.enuMedium
                        If Not SetupTermType(maoFactor(indx - 1), sIniFile, sVal) Then Exit Sub
                    Case "L"c
                        maoFactor(indx - 1).enuTerm = CallaRo.enuTerm.enuLong
                        If Not SetupTermType(maoFactor(indx - 1), sIniFile, sVal) Then Exit Sub
                    Case "D"c
                        ' The second letter picks the daily factor type. An unlisted letter leaves
                        ' enuType at 0, which CalcKey keys as 'Z'. Names here need at least three
                        ' characters.
                        Select Case (sVal(1))
                            Case "C"c
                                maoFactor(indx - 1).enuType = enuFactorType.enuFactorTypeDreTracemenOfClose
                            Case "D"c
                                maoFactor(indx - 1).enuType = enuFactorType.enuFactorTypeDailyDataDiff
                            Case "P"c
                                maoFactor(indx - 1).enuType = enuFactorType.enuFactorTypeDailyBarProb
                            Case "T"c
                                maoFactor(indx - 1).enuType = enuFactorType.enuFactorTypeDailyBarPattern
                            Case "H"c
                                maoFactor(indx - 1).enuType = enuFactorType.enuFactorTypeDreTracemenOfHigh
                            Case "L"c
                                maoFactor(indx - 1).enuType = enuFactorType.enuFactorTypeDreTracemenOfLow
                            Case "O"c
                                maoFactor(indx - 1).enuType = enuFactorType.enuFactorTypeDreTracemenOfOpen
                        End Select
                        ' The third character is read as a digit: "DC3" gives Asc("3") - 48 = 3,
                        ' the day offset or day count the daily factor uses.
                        maoFactor(indx - 1).nPoint = CShort(Asc(sVal(2)) - 48)
                    Case Else
                        strErr = "Bad term value in key value '" & sVal & "' for key " & indx & " in " & sIniFile
                        Throw New Exception(strErr)
                End Select
            End If

            indx = indx + 1
            sKey = "KEY" & indx
            sVal = PelviLix.CIni.LoadStringFromIni(sIniFile, sIniSect, sKey, "")
        End While

        ' Without the ranges read below, Range stays Nothing for every factor, so CalcBucket later
        ' returns a space for each computed value.
        If sKBFile = "" Then Exit Sub   'can be creating the KBs for the first time. In this case don't try to load them

        'Setup the ranges
        For indxFactor = 0 To maoFactor.GetLength(0) - 1
            ' RANGEn pairs with KEYn. Pieces must be separated by exactly " , ", and the last
            ' piece has its final character removed before conversion. An empty value leaves one
            ' empty piece, and Mid is then called with length -1, which throws.
            sKey = "RANGE" & indxFactor + 1
            sVal = PelviLix.CIni.LoadStringFromIni(sIniFile, sIniSect, sKey, "")
            astrRange = Split(sVal, " , ")
            astrRange(astrRange.GetLength(0) - 1) = Mid(astrRange(astrRange.GetLength(0) - 1), 1, Len(astrRange(astrRange.GetLength(0) - 1)) - 1)

            ' Range gets one element per piece, so k bounds give k - 1 lettered buckets for
            ' CalcBucket, plus the '-' and '+' cases outside them.
            ReDim maoFactor(indxFactor).Range(astrRange.GetLength(0) - 1)
            For indx = 0 To astrRange.GetLength(0) - 1
                maoFactor(indxFactor).Range(indx) = PelviLix.modAppUtils.ConvertStringToDouble(astrRange(indx))
                If indx > 0 Then
                    ' Bounds must be strictly ascending; bounds 0, 10, 10 throw because the third
                    ' bound is not greater than the second.
                    If maoFactor(indxFactor).Range(indx) <= maoFactor(indxFactor).Range(indx - 1) Then
                        strErr = "Ranges not in ascending order: " & sVal
                        Throw New Exception(strErr)
                    End If
                End If
            Next indx
        Next indxFactor

        ' LoadKBToMemory returns True or throws, so this exception covers only a False result.
        If Not LoadKBToMemory(sIniFile, sKBFile) Then
            Throw New Exception("Unable to load knowledgebase.")
        End If

    End Sub

    ''' <summary>
    ''' The second character picks the pivot-based type, and the third is a digit turned into the
    ''' pivot slot: R adds 1, A and W add 2, C keeps the digit. "SR1" gives nPoint 2, so the
    ''' retracement reads slots 0, 1 and 2; "LW3" gives 5, so the channel reads slots 3 to 5.
    ''' </summary>
    Private Function SetupTermType(ByRef oFactor As KeyFactor, ByVal sIniFile As String, ByVal sParm As String) As Boolean

        Dim strErr As String

        Select Case (sParm(1))
            Case "R"c
                oFactor.enuType = enuFactorType.enuFactorTypeRetracement
                oFactor.nPoint = CShort(Asc(sParm(2)) - 48 + 1)
            Case "A"c
                oFactor.enuType = enuFactorType.enuFactorTypeTrendAngle
                oFactor.nPoint = CShort(Asc(sParm(2)) - 48 + 2)
            Case "C"c
                oFactor.enuType = enuFactorType.enuFactorTypeCycle
                oFactor.nPoint = CShort(Asc(sParm(2)) - 48)
            Case "W"c
                oFactor.enuType = enuFactorType.enuFactorTypeChannel
                oFactor.nPoint = CShort(Asc(sParm(2)) - 48 + 2)
            Case Else
                strErr = "Bad key type in key value '" & sParm & "' for key " & oFactor.sName & " in " & sIniFile
                Throw New Exception(strErr)
        End Select
        SetupTermType = True

    End Function

    ''' <summary>
    ''' Sizes matKBUnit from the INI file, then reads every allocated record from the KB file in
    ''' commodity, kind, record order. The KBSTATUS counts must describe the file exactly, because
    ''' the reader has no markers to resynchronise on.
    ''' </summary>
    Private Function LoadKBToMemory(ByVal sIniFile As String, _
                                    ByVal sKBName As String) As Boolean
        Dim oFile As System.IO.FileStream
        Dim BinaryReader As System.IO.BinaryReader
        Dim ndxA As Short
        Dim ndxCommodity As Integer
        Dim nCmdtyIndx As Short
        Dim indxKey As Integer
        Dim strSect As String
        Dim strKey As String
        Dim strVal As String
        Dim ndxKeyVal As Integer
        Dim sFilebase As String
        Dim sCmdty As String
        Dim oSortList As SortedList

        sFilebase = System.IO.Path.GetFileName(sKBName)

        ' A KB file whose name contains "stock" or "funds", in any case, holds a single commodity.
        ' Otherwise the commodity count is the number of consecutive COMMODITY_0, COMMODITY_1, ...
        ' entries in CANNED SETTINGS.
        If InStr(sFilebase.ToLower, "stock") <> 0 Or InStr(sFilebase.ToLower, "funds") <> 0 Then
            nCmdtyIndx = 1
        Else

            nCmdtyIndx = 0
            strSect = "CANNED SETTINGS"
            strKey = "COMMODITY_" & nCmdtyIndx
            strVal = PelviLix.CIni.LoadStringFromIni(sIniFile, strSect, strKey, "")

            ' Counting stops at the first empty entry: with COMMODITY_0 to COMMODITY_4 set,
            ' nCmdtyIndx ends at 5. With none set it stays 0, and no commodity rows are allocated.
            Do While strVal <> ""
                nCmdtyIndx = CShort(nCmdtyIndx + 1)
                strKey = "COMMODITY_" & nCmdtyIndx
                strVal = PelviLix.CIni.LoadStringFromIni(sIniFile, strSect, strKey, "")
            Loop
        End If

        'first go through and allocate memory for the KBs:
        ReDim matKBUnit(nCmdtyIndx - 1, MAXNUM_KINDS_KB - 1)

        For ndxCommodity = 0 To matKBUnit.GetLength(0) - 1
            strSect = "KBSTATUS COMMODITY " & ndxCommodity
            ' Each entry of this commodity's KBSTATUS section names a kind and gives its record
            ' count.
            oSortList = PelviLix.CIni.LoadSectionFromIni(sIniFile, strSect, "0")
            For indxKey = 0 To oSortList.Count - 1
                sCmdty = CStr(oSortList.GetKey(indxKey))
                ' The kind number is the text from the fifth character of the key on, made
                ' 0-based: a key whose text from the fifth character is "12", with value 30,
                ' allocates 30 records for kind 11. A count of 0 gives an empty array that is not
                ' Nothing.
                sCmdty = CStr(CDbl(Mid(sCmdty, 5)) - 1)
                ReDim matKBUnit(ndxCommodity, CInt(sCmdty))((CShort(oSortList.GetByIndex(indxKey)) - 1))
            Next indxKey
        Next ndxCommodity

        ' The file is read strictly in sequence. Kinds left Nothing are skipped without consuming
        ' bytes, and the Finally block closes the stream even when a read throws.
        oFile = New System.IO.FileStream(sKBName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
        BinaryReader = New System.IO.BinaryReader(oFile)
        Try

        For ndxCommodity = 0 To matKBUnit.GetLength(0) - 1

            For ndxA = 0 To matKBUnit.GetLength(1) - 1
                If Not matKBUnit(ndxCommodity, ndxA) Is Nothing Then
                    For ndxKeyVal = 0 To matKBUnit(ndxCommodity, ndxA).GetLength(0) - 1
                        Call matKBUnit(ndxCommodity, ndxA)(ndxKeyVal).LoadFromFile(BinaryReader)
                    Next ndxKeyVal
                End If
            Next ndxA
        Next ndxCommodity
        Finally
            Call oFile.Close()
        End Try

        LoadKBToMemory = True
    End Function

    ''' <summary>
    ''' Returns Nothing when no key was built or the kind has no records for this commodity. Returns
    ''' an all-zero output with no skbInfo when the system, signal and term map to no kind, or when
    ''' no record both matches and passes the thresholds. Otherwise it returns the first such
    ''' record's statistics and a text summary. nCmdtyIndx is a 0-based row of matKBUnit.
    ''' </summary>
    Public Function FetchRecord(ByVal sSystem As String, _
                                ByVal afResParm() As Single, _
                                ByVal Signal As Char, _
                                ByVal nModelTerm As CallaRo.enuTerm, _
                                ByVal nCmdtyIndx As Integer, _
                                ByVal tKBSettings As TypeKBLookup, _
                                ByVal oKeyInfo As ARM2_CalcKeyOutput) _
                                As ARM2_KBOutput
        Dim ndxAct As Integer
        Dim ndxKeyString As Integer
        Dim ndxKeyVal As Integer
        Dim fKeysMatch As Boolean
        Dim sTerm As Char
        Dim nNumACTFac As Integer
        Dim sText As String
        Dim fAdvisor As Single
        Dim fInclude As Boolean
        Dim oKBOutput As New ARM2_KBOutput

        Dim nState As Integer

        ' nState records how far the lookup got and is logged if anything throws: 1 at start, 5
        ' once the name is resolved, 6 once the index is computed, 7 once it is in range, 8 once
        ' the kind is present, 9 and 10 while reading a record's key, and 2 to 4 while filtering
        ' and reporting a match.
        Try
            nState = 1

            'if the key builder failed then return
            If oKeyInfo Is Nothing Then Return Nothing

            ' Zeroed up front so that the early return for an unmapped kind and the no-match case
            ' both yield zero statistics.
            oKBOutput.fGMean = 0
            oKBOutput.nGHits = 0
            oKBOutput.fGDevs = 0
            oKBOutput.fLMean = 0
            oKBOutput.nLHits = 0
            oKBOutput.fLDevs = 0

            ' sSystem is passed ByRef and may be replaced by a parameter-specific name. For
            ' example, "STO-P" with afResParm(0) = 13 becomes "STO-P13", which selects a different
            ' kind and is the name shown in skbInfo.
            Call FindSystemNameByParm(sSystem, afResParm)
            nState = 5

            'based on this signal and indicator finds the knowledgebase index.
            'for example Long and ADX-B in medium has an index of 1 in the custom
            'knowledge base
            ndxKeyVal = IndexOfKB(sSystem, Signal, nModelTerm)

            nState = 6
            ' IndexOfKB returns -1 for unknown systems or unsupported signal/term pairs; that case
            ' returns the zeroed output rather than Nothing.
            If ndxKeyVal < 0 Or ndxKeyVal >= MAXNUM_KINDS_KB Then Return oKBOutput

            nState = 7

            ' A kind missing from KBSTATUS has no array and is reported as Nothing, unlike the
            ' zeroed output of the other failures.
            If matKBUnit(nCmdtyIndx, ndxKeyVal) Is Nothing Then Return Nothing

            nState = 8
            'for each memeber of the array KBunit of this index (ndxKeyVal) compare
            'the key associated with it to the key passed to the program, key string,
            'and if it is a match then fetch the information associated with it
            For ndxKeyString = 0 To matKBUnit(nCmdtyIndx, ndxKeyVal).GetLength(0) - 1
                'we have to do this for every KBUnit member
                nState = 9
                ' The number of active factors is the length of the trimmed Key; a record with
                ' none never matches.
                nNumACTFac = matKBUnit(nCmdtyIndx, ndxKeyVal)(ndxKeyString).Key.GetLength(0)
                ' The state logged from here on is 10, the value of MAXNUM_PIVOTPOINT.
                nState = MAXNUM_PIVOTPOINT
                If nNumACTFac = 0 Then

                    fKeysMatch = False

                Else
                    'here we iterate by the nuber of the factors in the
                    'matKBUnit(ndxKeyValue)(ndxKeyString).Key to assure
                    'that we are comparing the same key value in a member
                    'of the knowledgebase defined by ndxkeyValue
                    'with the knowledgebase member defined by ndxKeyvalue, ndxkeystring
                    fKeysMatch = True
                End If
                ' Slot ndxAct matches when its stored letter equals the computed letter of factor
                ' nAct(ndxAct). For example, Key "Bc" with nAct {3, 1} matches only if CalcKey
                ' gave 'B' for factor 3 and 'c' for factor 1. The comparison is case-sensitive,
                ' and CalcBucket uses case to mark negative values.
                For ndxAct = 0 To nNumACTFac - 1
                    'this If statement compare the key (sKey variable in executable) to the
                    'kb unit item of this index key (ndxKeyVal) of the kbunit item of this index (ndxkeystring)
                    'where the ACT key of the kb unit points to
                    If matKBUnit(nCmdtyIndx, ndxKeyVal)(ndxKeyString).nAct(ndxAct) = 0 Then
                        fKeysMatch = False
                        Exit For
                    End If
                    If matKBUnit(nCmdtyIndx, ndxKeyVal)(ndxKeyString).Key(ndxAct) <> oKeyInfo.KeyString(matKBUnit(nCmdtyIndx, ndxKeyVal)(ndxKeyString).nAct(ndxAct) - 1) Then
                        fKeysMatch = False
                        Exit For
                    End If
                Next ndxAct

                If fKeysMatch Then

                    'decide whether or not to use this information
                    nState = 2
                    ' A matched record is then filtered. Any failed test clears fInclude, and the
                    ' search moves on to the next record instead of stopping.
                    fInclude = True
                    'first check that information exists
                    If matKBUnit(nCmdtyIndx, ndxKeyVal)(ndxKeyString).nGainHits = 0 And matKBUnit(nCmdtyIndx, ndxKeyVal)(ndxKeyString).nLossHits = 0 Then fInclude = False

                    'Then check the KB Settings
                    If matKBUnit(nCmdtyIndx, ndxKeyVal)(ndxKeyString).fGainMean - matKBUnit(nCmdtyIndx, ndxKeyVal)(ndxKeyString).fGainDevs < tKBSettings.fMinDeviation Then fInclude = False
                    ' Example: with fMinDeviation 0.5, a gain mean of 2.0 and a gain deviation of
                    ' 1.2 pass (0.8). With fMinRewardRisk 0, a loss mean of -1.5 then gives 2.0 +
                    ' (-1.5) = 0.5, which also passes.
                    If matKBUnit(nCmdtyIndx, ndxKeyVal)(ndxKeyString).fGainMean + matKBUnit(nCmdtyIndx, ndxKeyVal)(ndxKeyString).fLossMean < tKBSettings.fMinRewardRisk Then fInclude = False
                    ' Only gain hits are tested against nMinHits; loss hits do not count here.
                    If matKBUnit(nCmdtyIndx, ndxKeyVal)(ndxKeyString).nGainHits < tKBSettings.nMinHits Then fInclude = False

                    If fInclude Then
                        'Second, calculate an advisor score and check if that is in the range.
                        nState = 3
                        ' The advisor score is the percentage of hits that were gains: 30 gain
                        ' hits and 10 loss hits give 100 × 30 / 40 = 75, which passes an
                        ' nMinAdvisor of 60.
                        fAdvisor = 100.0F * matKBUnit(nCmdtyIndx, ndxKeyVal)(ndxKeyString).nGainHits / _
                                        (matKBUnit(nCmdtyIndx, ndxKeyVal)(ndxKeyString).nGainHits + _
                                         matKBUnit(nCmdtyIndx, ndxKeyVal)(ndxKeyString).nLossHits)

                        If fAdvisor < tKBSettings.nMinAdvisor Then fInclude = False
                    End If

                    If fInclude Then
                        'the goal of the entire module was to get this information
                        nState = 4
                        ' The term letter is used only in the summary text; terms other than
                        ' short, medium and long are shown as M.
                        Select Case nModelTerm
                            Case CallaRo.enuTerm.enuShort
                                sTerm = CChar("S")
                            Case CallaRo.enuTerm.enuMedium
                                sTerm = CChar("M")
                            Case CallaRo.enuTerm.enuLong
                                sTerm = CChar("L")
                            Case Else
                                sTerm = CChar("M")
                        End Select

                        ' The summary has three parts: system, signal and term; the record's key
                        ' letters; then each active factor as name=value(letter), such as
                        ' "SR1=38.20(B)", separated by commas.
                        oKBOutput.skbInfo = "System:" & sSystem & ", Signal:" & Signal & _
                                      ", Term:" & sTerm & vbNewLine & "Key:" & _
                                      New String(matKBUnit(nCmdtyIndx, ndxKeyVal)(ndxKeyString).Key) & vbNewLine & _
                                      "FactorValues: "
                        For ndxAct = 0 To nNumACTFac - 1
                            ' Factor names and values are looked up through the 1-based numbers in
                            ' nAct, so the values shown are the ones CalcKey computed for this
                            ' call, not stored figures.
                            sText = maoFactor(matKBUnit(nCmdtyIndx, ndxKeyVal)(ndxKeyString).nAct(ndxAct) - 1).sName & _
                            "=" & Format(oKeyInfo.KeyValue(matKBUnit(nCmdtyIndx, ndxKeyVal)(ndxKeyString).nAct(ndxAct) - 1), "0.00") & "(" & matKBUnit(nCmdtyIndx, ndxKeyVal)(ndxKeyString).Key(ndxAct) & ")"
                            oKBOutput.skbInfo = oKBOutput.skbInfo & sText
                            If ndxAct <> nNumACTFac - 1 Then oKBOutput.skbInfo = oKBOutput.skbInfo & ", "
                        Next ndxAct

                        oKBOutput.skbInfo &= vbNewLine & "Knowledge Base Statistics:" & vbNewLine

                        ' Statistics are copied from the record into the output only after all
                        ' filters pass.
                        oKBOutput.fGMean = matKBUnit(nCmdtyIndx, ndxKeyVal)(ndxKeyString).fGainMean
                        oKBOutput.nGHits = matKBUnit(nCmdtyIndx, ndxKeyVal)(ndxKeyString).nGainHits
                        oKBOutput.fGDevs = matKBUnit(nCmdtyIndx, ndxKeyVal)(ndxKeyString).fGainDevs

                        'Lose distribution
                        oKBOutput.fLMean = matKBUnit(nCmdtyIndx, ndxKeyVal)(ndxKeyString).fLossMean
                        oKBOutput.nLHits = matKBUnit(nCmdtyIndx, ndxKeyVal)(ndxKeyString).nLossHits
                        oKBOutput.fLDevs = matKBUnit(nCmdtyIndx, ndxKeyVal)(ndxKeyString).fLossDevs

                        ' Appends the statistics as two lines, gains first, then losses.
                        sText = "Gmean=" & Format(oKBOutput.fGMean, "0.00") & _
                        ", GHits=" & Format(oKBOutput.nGHits, "0.00") & _
                        ", Gdevs=" & Format(oKBOutput.fGDevs, "0.00") & vbNewLine & _
                        "Lmean=" & Format(oKBOutput.fLMean, "0.00") & _
                        ", Lhits=" & Format(oKBOutput.nLHits, "0") & _
                        ", Ldevs=" & Format(oKBOutput.fLDevs, "0.00")

                        oKBOutput.skbInfo &= sText

                        'Once we find a match, there is no need to reiterate.
                        Exit For

                    End If
                End If
            Next ndxKeyString

            ' Reached with the zeroed output when no record passed, or with the filled one after
            ' the Exit For.
            Return oKBOutput
        Catch oExcept As Exception
            ' Logs the last state reached before rethrowing, so the caller still receives the
            ' exception.
            Call CallaRo.modOTError.Log("Fetch Record: " & nState)
            Throw oExcept
        End Try

    End Function

    ''' <summary>
    ''' Only five base names are refined, and only for the exact parameter values listed. Any other
    ''' name or value leaves sSystem unchanged, so the base name's kind is used. Comparisons use
    ''' exact Single equality, so 0.3F matches only a parameter holding that same Single value.
    ''' GAP-B reads afResParm(1), MV2-C reads the first two elements, and the rest read
    ''' afResParm(0).
    ''' </summary>
    Private Sub FindSystemNameByParm(ByRef sSystem As String, ByVal afResParm() As Single)

        '--- Deal with ARM 2 systems with paramaters

        If sSystem = "STO-P" Then
            If afResParm(0) = 13 Then
                sSystem = "STO-P13"
                Exit Sub
            ElseIf afResParm(0) = 9 Then
                sSystem = "STO-P9"
                Exit Sub
            ElseIf afResParm(0) = 17 Then
                sSystem = "STO-P17"
                Exit Sub
            End If
        ElseIf sSystem = "GAP-B" Then
            If afResParm(1) = 0.3F Then
                sSystem = "GAP-B03"
                Exit Sub
            ElseIf afResParm(1) = 0.1F Then
                sSystem = "GAP-B01"
                Exit Sub
            End If
        ElseIf sSystem = "KBA-C" Then
            If afResParm(0) = 17 Then
                sSystem = "KBA-C17"
                Exit Sub
            ElseIf afResParm(0) = 13 Then
                sSystem = "KBA-C13"
                Exit Sub
            End If
        ElseIf sSystem = "ROC-X" Then
            If afResParm(0) = 13 Then
                sSystem = "ROC-X13"
                Exit Sub
            ElseIf afResParm(0) = 9 Then
                sSystem = "ROC-X9"
                Exit Sub
            End If
        ElseIf sSystem = "MV2-C" Then
            ' Both parameters must match: (10, 40) gives MV2-C10 and (21, 55) gives MV2-C21, while
            ' (10, 55) keeps MV2-C.
            If afResParm(0) = 10 And afResParm(1) = 40 Then
                sSystem = "MV2-C10"
                Exit Sub
            ElseIf afResParm(0) = 21 And afResParm(1) = 55 Then
                sSystem = "MV2-C21"
                Exit Sub
            End If
        Else
        End If
    End Sub

    ''' <summary>
    ''' Position of a signal/term pair within a system's block of four: 'L' with long term gives 0,
    ''' 'L' with medium 1, 'S' with long 2, and 'S' with medium 3. Any other signal letter or term,
    ''' including the short term, returns -1.
    ''' </summary>
    Private Function nRetVal(ByVal Signal As Char, _
                             ByVal enuTerm As CallaRo.enuTerm) As Integer
        If Signal = "L"c And enuTerm = CallaRo.enuTerm.enuLong Then
            nRetVal = 0
        ElseIf Signal = "L"c And enuTerm = CallaRo.enuTerm.enuMedium Then
            nRetVal = 1
        ElseIf Signal = "S"c And enuTerm = CallaRo.enuTerm.enuLong Then
            nRetVal = 2
        ElseIf Signal = "S"c And enuTerm = CallaRo.enuTerm.enuMedium Then
            nRetVal = 3
        Else
            nRetVal = -1
        End If
    End Function

    ''' <summary>
    ''' Each system owns four consecutive kinds starting at a multiple of 4, and nRetVal picks one
    ''' of them: "BOL-C" with signal 'S' and medium term gives 8 + 3 = 11. Parameter-specific names
    ''' such as "STO-P13" have their own blocks, separate from the base name's. Unknown names and
    ''' unsupported pairs give -1.
    ''' </summary>
    Private Function IndexOfKB(ByVal sSystem As String, _
                          ByVal Signal As Char, _
                          ByVal enuTerm As CallaRo.enuTerm) As Integer

        ' Checked first so a -1 position is never added to a block offset, where it would land in
        ' the previous system's block.
        If nRetVal(Signal, enuTerm) < 0 Then Return -1

        If sSystem = "ADX-B" Then
            IndexOfKB = nRetVal(Signal, enuTerm)
        ElseIf sSystem = "BND-C" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 4
        ElseIf sSystem = "BOL-C" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 8
        ElseIf sSystem = "BOL-T" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 12
        ElseIf sSystem = "CCI-C" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 16
        ElseIf sSystem = "CCI-D" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 20
        ElseIf sSystem = "CCI-FP" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 24
        ElseIf sSystem = "CCI-P" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 28
        ElseIf sSystem = "CHA-D" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 32
        ElseIf sSystem = "CHA-P" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 36
        ElseIf sSystem = "CN-BH" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 40
        ElseIf sSystem = "CN-CA" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 44
        ElseIf sSystem = "CN-DS" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 48
        ElseIf sSystem = "CN-EL" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 52
        ElseIf sSystem = "CN-HAM" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 56
        ElseIf sSystem = "CN-HMR" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 60
        ElseIf sSystem = "CN-IHM" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 64
        ElseIf sSystem = "CN-MES" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 68
        ElseIf sSystem = "CN-PL" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 72
        ElseIf sSystem = "DMI-C" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 76
        ElseIf sSystem = "GAP-B" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 80
        ElseIf sSystem = "GAP-B01" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 84
        ElseIf sSystem = "GAP-B03" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 88
        ElseIf sSystem = "KBA-C" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 92
        ElseIf sSystem = "KBA-C13" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 96
        ElseIf sSystem = "KBA-C17" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 100
        ElseIf sSystem = "MAC-D" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 104
        ElseIf sSystem = "MAC-M" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 108
        ElseIf sSystem = "MFR-B" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 112
        ElseIf sSystem = "MFR-C" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 116
        ElseIf sSystem = "MFR-D" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 120
        ElseIf sSystem = "MOM-P" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 124
        ElseIf sSystem = "MV2-C" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 128
        ElseIf sSystem = "MV2-C10" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 132
        ElseIf sSystem = "MV2-C21" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 136
        ElseIf sSystem = "ROC-C" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 140
        ElseIf sSystem = "ROC-D" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 144
        ElseIf sSystem = "ROC-X" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 148
        ElseIf sSystem = "ROC-X9" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 152
        ElseIf sSystem = "ROC-X13" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 156
        ElseIf sSystem = "RSI-C" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 160
        ElseIf sSystem = "RSI-D" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 164
        ElseIf sSystem = "RSI-P" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 168
        ElseIf sSystem = "RWI-B" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 172
        ElseIf sSystem = "SAR-C" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 176
        ElseIf sSystem = "STO-C" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 180
        ElseIf sSystem = "STO-D" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 184
        ElseIf sSystem = "STO-M" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 188
        ElseIf sSystem = "STO-P" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 192
        ElseIf sSystem = "STO-P9" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 196
        ElseIf sSystem = "STO-P13" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 200
        ElseIf sSystem = "STO-P17" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 204
        ElseIf sSystem = "TLN-BL" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 208
        ElseIf sSystem = "TLN-BM" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 212
        ElseIf sSystem = "TLN-BS" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 216
        ElseIf sSystem = "TLN-RL" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 220
        ElseIf sSystem = "TLN-RM" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 224
        ElseIf sSystem = "TLN-RS" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 228
        ElseIf sSystem = "TRU" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 232
        ElseIf sSystem = "TRX-D" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 236
        ElseIf sSystem = "TXM-FP" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 240
        ElseIf sSystem = "TXM-P" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 244
        ElseIf sSystem = "VAP-B" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 248
        ElseIf sSystem = "VAP-C" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 252
        ElseIf sSystem = "VAP-D" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 256
        ElseIf sSystem = "VOL-C" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 260
        ElseIf sSystem = "VOL-T" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 264
        ElseIf sSystem = "VTY-B" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 268
        ElseIf sSystem = "WLR-C" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 272
        ElseIf sSystem = "WLR-D" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 276
        ElseIf sSystem = "WLR-P" Then
            IndexOfKB = nRetVal(Signal, enuTerm) + 280
        Else
            Return -1
        End If

    End Function

    ''' <summary>
    ''' Holds one pivot list per term. Row r of anPoint and anType is filled by GetPivotPionts when
    ''' it is called with a term of numeric value r, and anFound(r) is the last filled slot. Slot 0
    ''' is the current day; the slots after it alternate between peak and valley going back in time.
    ''' The key builders read slot 0 as today, so the rows must come from a run with the same nToday
    ''' that CalcKey is given.
    ''' </summary>
    Public Class ARM2_PivotPoint
        Public anFound() As Integer
        Public anPoint(,) As Integer
        Public anType(,) As Integer

        Public Sub New()

            ' Six term rows with 13 slots each. Values persist from call to call, since nothing
            ' here clears them.
            ReDim anFound(5)
            ReDim anPoint(5, 12)
            ReDim anType(5, 12)

        End Sub

        ''' <summary>
        ''' Finds the most recent peak and valley behind nToday with SeekPivot and stores them as
        ''' slots 1 and 2 in order of recency. It then walks the per-day pivot arrays back from
        ''' nToday, appending alternately an older valley or an older peak. anPPivots(d) and
        ''' anVPivots(d) are read as the day indexes of a peak and a valley tied to day d, and a
        ''' negative entry stops the walk.
        ''' </summary>
        Public Sub GetPivotPionts(ByVal nToday As Integer, _
                                  ByVal nEnd As Integer, _
                                  ByVal afClose() As Single, _
                                  ByVal afHigh() As Single, _
                                  ByVal afLow() As Single, _
                                  ByRef anPPivots() As Integer, _
                                  ByRef anVPivots() As Integer, _
                                  ByVal enuTerm As CallaRo.enuTerm)

            Dim ndxLastPeak As Integer
            Dim ndxLastValley As Integer
            Dim nIndcxPivot As Integer
            Dim fNewPoint As Boolean

            ndxLastValley = 0
            ndxLastPeak = 0
            nIndcxPivot = 0
            fNewPoint = False

            ' Slot 0 is today, marked with type 999, so pivot slots start at 1.
            anType(enuTerm, 0) = 999
            anPoint(enuTerm, 0) = nToday

            ndxLastPeak = SeekPivot(enuPivotType.enuPivotTypePeak, enuDirection.enuDirectionBackward, afClose, afHigh, afLow, nToday, nEnd, anPPivots, anVPivots, enuTerm)

            ndxLastValley = SeekPivot(enuPivotType.enuPivotTypeValley, enuDirection.enuDirectionBackward, afClose, afHigh, afLow, nToday, nEnd, anPPivots, anVPivots, enuTerm)

            ' Without both pivots, or with both on the same day, only slot 0 is written, and
            ' anFound for this term keeps whatever it held before (0 on a new object).
            If ndxLastPeak = 0 Or ndxLastValley = 0 Or ndxLastPeak = ndxLastValley Then
                Exit Sub
            End If

            ' The later day goes to slot 1. Example: a peak on day 95 and a valley on day 90 give
            ' slot 1 = peak 95, slot 2 = valley 90, and anFound 2.
            If ndxLastPeak > ndxLastValley Then
                anType(enuTerm, 1) = enuPivotType.enuPivotTypePeak
                anPoint(enuTerm, 1) = ndxLastPeak
                anType(enuTerm, 2) = enuPivotType.enuPivotTypeValley
                anPoint(enuTerm, 2) = ndxLastValley
            Else
                anType(enuTerm, 1) = enuPivotType.enuPivotTypeValley
                anPoint(enuTerm, 1) = ndxLastValley
                anType(enuTerm, 2) = enuPivotType.enuPivotTypePeak
                anPoint(enuTerm, 2) = ndxLastPeak
            End If

            anFound(enuTerm) = 2

            Dim ndxLastPeakTemp As Integer
            Dim ndxLastValleyTemp As Integer

            ' Each day adds at most one slot, which must be earlier than the last slot and of the
            ' opposite type, so the slots strictly decrease in day and alternate in type.
            For nIndcxPivot = nToday To 0 Step -1
                ndxLastPeakTemp = anPPivots(nIndcxPivot)
                ndxLastValleyTemp = anVPivots(nIndcxPivot)
                fNewPoint = False
                ' Once anFound reaches MAXNUM_PIVOTPOINT the walk ends, so slot 10 is the last
                ' slot that can be filled.
                If anFound(enuTerm) >= MAXNUM_PIVOTPOINT Then
                    Exit Sub ' Can only store N pivot points
                End If
                If ndxLastPeakTemp < 0 Or ndxLastValleyTemp < 0 Then
                    Exit Sub
                End If
                If anType(enuTerm, anFound(enuTerm)) = enuPivotType.enuPivotTypePeak Then
                    If ndxLastValleyTemp < anPoint(enuTerm, anFound(enuTerm)) Then
                        anFound(enuTerm) = anFound(enuTerm) + 1
                        anType(enuTerm, anFound(enuTerm)) = enuPivotType.enuPivotTypeValley
                        anPoint(enuTerm, anFound(enuTerm)) = ndxLastValleyTemp
                        fNewPoint = True
                    End If
                End If
                ' Continuing the example, the last slot is valley 90, so the first day whose peak
                ' entry is below 90, say 86, adds slot 3 = peak 86. After that, a valley earlier
                ' than 86 is needed.
                If Not fNewPoint Then
                    If anType(enuTerm, anFound(enuTerm)) = enuPivotType.enuPivotTypeValley Then
                        If ndxLastPeakTemp < anPoint(enuTerm, anFound(enuTerm)) Then
                            anFound(enuTerm) = anFound(enuTerm) + 1
                            anType(enuTerm, anFound(enuTerm)) = enuPivotType.enuPivotTypePeak
                            anPoint(enuTerm, anFound(enuTerm)) = ndxLastPeakTemp
                        End If
                    End If
                End If
            Next nIndcxPivot

        End Sub

        ''' <summary>
        ''' Forward search: returns the first pivot index recorded on days nStart + 1 to nEnd that
        ''' itself lies in that range, else 0. Backward search: starts from the peak and valley
        ''' recorded for nStart and returns the requested type, refining the older of the two with a
        ''' percentage-move scan. Returns 0 for a term value outside 0 to 2, a non-positive recorded
        ''' pivot, or an unknown direction.
        ''' </summary>
        Private Function SeekPivot(ByVal PivoType As enuPivotType, _
                           ByVal enuDir As enuDirection, _
                           ByVal afClose() As Single, _
                           ByVal afhigh() As Single, _
                           ByVal afLow() As Single, _
                           ByVal nStart As Integer, _
                           ByVal nEnd As Integer, _
                           ByVal anPPivots() As Integer, _
                           ByVal anVPivots() As Integer, _
                           ByVal EnuTerm As CallaRo.enuTerm) As Integer

            Dim ndxBody As Integer
            Dim ndxLastPeak As Integer
            Dim ndxTempLastPeak As Integer
            Dim ndxTempLastValley As Integer
            Dim nPerNotMoved As Integer
            Dim nThreshold As Integer

            ' Terms outside 0 to 2 have no threshold below, so they return 0, which makes
            ' GetPivotPionts stop early.
            If EnuTerm < 0 Or EnuTerm > 2 Then
                SeekPivot = 0
                Exit Function
            End If

            If enuDir = enuDirection.enuDirectionForward Then
                If PivoType = enuPivotType.enuPivotTypePeak Then
                    ndxTempLastPeak = nStart + 1
                ElseIf PivoType = enuPivotType.enuPivotTypeValley Then
                    ndxTempLastValley = nStart + 1
                End If
                For ndxBody = nStart + 1 To nEnd
                    If PivoType = enuPivotType.enuPivotTypePeak Then
                        ndxLastPeak = anPPivots(ndxBody)
                    Else
                        ndxLastPeak = anVPivots(ndxBody)
                    End If
                    If ndxLastPeak > nStart And ndxLastPeak <= nEnd Then
                        SeekPivot = ndxLastPeak
                        Exit Function
                    End If
                Next ndxBody
                SeekPivot = 0
                Exit Function
            ElseIf enuDir = enuDirection.enuDirectionBackward Then
                ndxTempLastPeak = anPPivots(nStart)
                ndxTempLastValley = anVPivots(nStart)
                ' Day 0 or a negative index counts as no pivot.
                If ndxTempLastPeak <= 0 Or ndxTempLastValley <= 0 Then
                    SeekPivot = 0
                    Exit Function
                End If
                ' Minimum move, in whole percent of nStart's close: 3 for short, 5 for medium and
                ' 8 for long term.
                Select Case EnuTerm
                    Case CallaRo.enuTerm.enuShort
                        nThreshold = 3
                    Case CallaRo.enuTerm.enuMedium
                        nThreshold = 5
                    Case CallaRo.enuTerm.enuLong
                        nThreshold = 8
                End Select

                ' If the recorded peak is more recent, a peak request returns it as is. A valley
                ' is sought between that peak and nStart as the deepest low at least the threshold
                ' below nStart's close. Each hit raises the threshold to its own depth, so on a
                ' tie the earlier day wins. If no low qualifies, the recorded valley is kept.
                If ndxTempLastPeak > ndxTempLastValley Then
                    If PivoType = enuPivotType.enuPivotTypePeak Then
                        SeekPivot = ndxTempLastPeak
                    Else
                        For ndxBody = nStart - 1 To ndxTempLastPeak + 1 Step -1
                            If afClose(nStart) <> 0 Then
                                ' Example, medium term: a close of 100 at nStart and lows of 97,
                                ' 94 and 96 on the three days before it give 3, 6 and 4 percent.
                                ' Only 94 reaches 5, so its day is returned. CInt rounds to the
                                ' nearest integer with halves going to even, so 4.5 percent counts
                                ' as 4.
                                nPerNotMoved = CInt(100 * (afClose(nStart) - afLow(ndxBody)) / afClose(nStart))
                                If nPerNotMoved >= nThreshold Then
                                    ndxTempLastValley = ndxBody
                                    nThreshold = nPerNotMoved
                                End If
                            End If
                        Next ndxBody
                        SeekPivot = ndxTempLastValley
                    End If
                Else
                    ' Mirror case: the recorded valley is more recent, or on the same day as the
                    ' peak. A valley request returns it, and a peak is sought between that valley
                    ' and nStart as the highest high at least the threshold above nStart's close.
                    If PivoType = enuPivotType.enuPivotTypeValley Then
                        SeekPivot = ndxTempLastValley
                    Else
                        For ndxBody = nStart - 1 To ndxTempLastValley + 1 Step -1
                            If afClose(nStart) <> 0 Then
                                nPerNotMoved = CInt(100.0 * (afhigh(ndxBody) - afClose(nStart)) / afClose(nStart))
                                If nPerNotMoved >= nThreshold Then
                                    ndxTempLastPeak = ndxBody
                                    nThreshold = nPerNotMoved
                                End If
                            End If
                        Next ndxBody
                        SeekPivot = ndxTempLastPeak
                    End If
                End If
            Else
                SeekPivot = 0
            End If
        End Function

    End Class

    ''' <summary>
    ''' Maps each listed commodity code to a fixed number from 1 to 19; any other code returns 0.
    ''' </summary>
    Public Shared Function GetCommodityIndex(ByVal sCommodity As String) As Short
        Dim nIndex As Short

        Select Case sCommodity
            Case "CC"
                nIndex = 1
            Case "KC"
                nIndex = 2
            Case "CT"
                nIndex = 3
            Case "JY"
                nIndex = 4
            Case "PB"
                nIndex = 5
            Case "BO"
                nIndex = 6
            Case "W"
                nIndex = 7
            Case "SP"
                nIndex = 8
            Case "SM"
                nIndex = 9
            Case "DX"
                nIndex = 10
            Case "MB"
                nIndex = 11
            Case "CD"
                nIndex = 12
            Case "GC"
                nIndex = 13
            Case "LC"
                nIndex = 14
            Case "LB"
                nIndex = 15
            Case "JO"
                nIndex = 16
            Case "PA"
                nIndex = 17
            Case "PL"
                nIndex = 18
            Case "SI"
                nIndex = 19
        End Select

        GetCommodityIndex = nIndex
    End Function

    ''' <summary>
    ''' Computes one letter and one raw value per factor, in maoFactor order, for day nToday of the
    ''' price arrays. 'Z' with value 0 marks a factor that cannot be computed: too little history, a
    ''' zero divisor, too few pivots, or a type with no computation. Term-based factors read
    ''' oPivotPoint, so it must already hold pivots for every term they use.
    ''' </summary>
    Public Function CalcKey(ByVal nToday As Integer, _
                            ByVal dToday As Date, _
                            ByVal fPeriodVal As Single, _
                            ByVal afOpen() As Single, _
                            ByVal afClose() As Single, _
                            ByVal afHigh() As Single, _
                            ByVal afLow() As Single, _
                            ByVal afVolume() As Single, _
                            ByVal oPivotPoint As ARM2_PivotPoint) As ARM2_CalcKeyOutput

        Dim nOld As Integer
        Dim nYesterDay As Integer
        Dim nOldestDay As Integer
        Dim indxKeyStr As Integer
        Dim i As Integer
        Dim nScore As Integer
        Dim fDividor As Single

        Dim oKeyValue As New ARM2_CalcKeyOutput

        ' Both arrays are created anew on every call, so nothing carries over between days.
        ReDim oKeyValue.KeyValue(maoFactor.GetLength(0) - 1)
        ReDim oKeyValue.KeyString(maoFactor.GetLength(0) - 1)

        For indxKeyStr = 0 To maoFactor.GetLength(0) - 1

            ' The value starts at 0 because the bar-pattern and volume-direction cases add into
            ' it.
            oKeyValue.KeyValue(indxKeyStr) = 0

            Select Case maoFactor(indxKeyStr).enuType
                Case enuFactorType.enuFactorTypePrice
                    oKeyValue.KeyString(indxKeyStr) = CalcBucket(indxKeyStr, afClose(nToday))
                    oKeyValue.KeyValue(indxKeyStr) = afClose(nToday)
                Case enuFactorType.enuFactorTypePeriod
                    ' A period of 0 is treated as unavailable rather than bucketed.
                    If fPeriodVal = 0 Then
                        oKeyValue.KeyString(indxKeyStr) = CChar("Z")
                        oKeyValue.KeyValue(indxKeyStr) = 0
                    Else
                        oKeyValue.KeyString(indxKeyStr) = CalcBucket(indxKeyStr, fPeriodVal)
                        oKeyValue.KeyValue(indxKeyStr) = fPeriodVal
                    End If
                Case enuFactorType.enuFactorTypeRetracement
                    ' Pivot-based factors write their letter and value into the output arrays
                    ' through ByRef parameters at position indxKeyStr.
                    Call GetKeyOfRetracement(indxKeyStr, oKeyValue.KeyString, oKeyValue.KeyValue, afHigh, afLow, afClose, maoFactor(indxKeyStr).enuTerm, oPivotPoint, maoFactor(indxKeyStr).nPoint)
                Case enuFactorType.enuFactorTypeCycle
                    ' For cycles, nPoint is the number of cycles averaged, and nPoint * 2 + 2 is
                    ' the number of pivot slots required: nPoint 2 needs an anFound of at least 6.
                    Call GetKeyOfCycle(indxKeyStr, oKeyValue.KeyString, oKeyValue.KeyValue, maoFactor(indxKeyStr).enuTerm, _
                                      oPivotPoint, maoFactor(indxKeyStr).nPoint * 2 + 2, maoFactor(indxKeyStr).nPoint)
                Case enuFactorType.enuFactorTypeChannel
                    Call GetKeyofChannel(indxKeyStr, oKeyValue.KeyString, oKeyValue.KeyValue, _
                                         afHigh, _
                                         afLow, _
                                         afClose, maoFactor(indxKeyStr).enuTerm, _
                                         oPivotPoint, _
                                         maoFactor(indxKeyStr).nPoint, _
                                         enuFactorType.enuFactorTypeChannel)
                Case enuFactorType.enuFactorTypeTrendAngle
                    Call GetKeyofChannel(indxKeyStr, oKeyValue.KeyString, oKeyValue.KeyValue, afHigh, afLow, afClose, maoFactor(indxKeyStr).enuTerm, oPivotPoint, maoFactor(indxKeyStr).nPoint, enuFactorType.enuFactorTypeTrendAngle)
                Case enuFactorType.enuFactorTypeDreTracemenOfClose, enuFactorType.enuFactorTypeDreTracemenOfHigh, enuFactorType.enuFactorTypeDreTracemenOfLow, enuFactorType.enuFactorTypeDreTracemenOfOpen
                    ' With offset n = nPoint, the value is 100 × (X(nToday - n + 1) - X(nToday -
                    ' n)) / |X(nToday - n - 1) - X(nToday - n)|. Example with n = 3 and nToday =
                    ' 50: closes of 100, 110 and 105 on days 46, 47 and 48 give 100 × (105 - 110)
                    ' / 10 = -50.
                    nOld = nToday - maoFactor(indxKeyStr).nPoint + 1
                    nOldestDay = nToday - maoFactor(indxKeyStr).nPoint
                    nYesterDay = nOldestDay - 1
                    ' nYesterDay is the earliest of the three days, so it is the check that fails
                    ' first near the start of the data.
                    If (nOld < 0) Or (nOldestDay < 0) Or (nYesterDay < 0) Then ' bounds checking
                        oKeyValue.KeyString(indxKeyStr) = CChar("Z")
                        oKeyValue.KeyValue(indxKeyStr) = 0
                    ElseIf maoFactor(indxKeyStr).enuType = enuFactorType.enuFactorTypeDreTracemenOfClose And afClose(nYesterDay) <> afClose(nOldestDay) Then
                        fDividor = afClose(nYesterDay) - afClose(nOldestDay)
                        fDividor = Math.Abs(fDividor) 'abs added to cover days when the route has gone beyond the original starting point and has come back lower than the original starting point.
                        oKeyValue.KeyValue(indxKeyStr) = 100.0 * _
                              (afClose(nOld) - afClose(nOldestDay)) / fDividor
                        oKeyValue.KeyString(indxKeyStr) = CalcBucket(indxKeyStr, _
                        oKeyValue.KeyValue(indxKeyStr))
                    ElseIf maoFactor(indxKeyStr).enuType = enuFactorType.enuFactorTypeDreTracemenOfHigh And afHigh(nYesterDay) <> afHigh(nOldestDay) Then
                        fDividor = afHigh(nYesterDay) - afHigh(nOldestDay)
                        fDividor = Math.Abs(fDividor) 'abs added to cover days when the route has gone beyond the original starting point and has come back lower than the original starting point.
                        oKeyValue.KeyValue(indxKeyStr) = 100.0 * _
                        (afHigh(nOld) - afHigh(nOldestDay)) / fDividor
                        oKeyValue.KeyString(indxKeyStr) = CalcBucket(indxKeyStr, _
                        oKeyValue.KeyValue(indxKeyStr))
                    ElseIf maoFactor(indxKeyStr).enuType = enuFactorType.enuFactorTypeDreTracemenOfLow And afLow(nYesterDay) <> afLow(nOldestDay) Then
                        fDividor = afLow(nYesterDay) - afLow(nOldestDay)
                        fDividor = Math.Abs(fDividor) 'abs added to cover days when the route has gone beyond the original starting point and has come back lower than the original starting point.
                        oKeyValue.KeyValue(indxKeyStr) = 100.0 * _
                          (afLow(nOld) - afLow(nOldestDay)) / fDividor
                        oKeyValue.KeyString(indxKeyStr) = CalcBucket(indxKeyStr, _
                        oKeyValue.KeyValue(indxKeyStr))
                    ElseIf maoFactor(indxKeyStr).enuType = enuFactorType.enuFactorTypeDreTracemenOfOpen And afOpen(nYesterDay) <> afOpen(nOldestDay) Then
                        fDividor = afOpen(nYesterDay) - afOpen(nOldestDay)
                        fDividor = Math.Abs(fDividor) 'abs added to cover days when the route has gone beyond the original starting point and has come back lower than the original starting point.
                        oKeyValue.KeyValue(indxKeyStr) = 100.0 * _
                          (afOpen(nOld) - afOpen(nOldestDay)) / fDividor
                        oKeyValue.KeyString(indxKeyStr) = CalcBucket(indxKeyStr, _
                        oKeyValue.KeyValue(indxKeyStr))
                    Else
                        oKeyValue.KeyValue(indxKeyStr) = 0
                        oKeyValue.KeyString(indxKeyStr) = CChar("Z")
                    End If
                Case enuFactorType.enuFactorTypeDailyBarProb
                    ' Two-bit score: 2 if day nToday - n + 1 closed at or above its open, plus 1
                    ' if day nToday - n did, so values run from 0 to 3. For example, the later day
                    ' up and the earlier day down gives 2.
                    nOld = nToday - maoFactor(indxKeyStr).nPoint + 1
                    nOldestDay = nToday - maoFactor(indxKeyStr).nPoint
                    If (nOld < 0) Or (nOldestDay < 0) Then
                        oKeyValue.KeyValue(indxKeyStr) = 0
                        oKeyValue.KeyString(indxKeyStr) = CChar("Z")
                    Else
                        nScore = BitValue(afClose(nOld), afOpen(nOld))
                        oKeyValue.KeyValue(indxKeyStr) = nScore * 2.0
                        nScore = BitValue(afClose(nOldestDay), afOpen(nOldestDay))
                        oKeyValue.KeyValue(indxKeyStr) += nScore
                        oKeyValue.KeyString(indxKeyStr) = CalcBucket(indxKeyStr, _
                              oKeyValue.KeyValue(indxKeyStr))
                    End If
                Case enuFactorType.enuFactorTypeDailyDataDiff
                    ' Four-bit comparison of day nToday - n + 1 against day nToday - n: 8 for
                    ' high, 4 for low, 2 for open and 1 for close, each set when the later value
                    ' is at or above the earlier. A higher high, lower low, higher open and equal
                    ' close give 8 + 0 + 2 + 1 = 11.
                    nOld = nToday - maoFactor(indxKeyStr).nPoint + 1
                    nOldestDay = nToday - maoFactor(indxKeyStr).nPoint
                    If (nOld < 0) Or (nOldestDay < 0) Then
                        oKeyValue.KeyValue(indxKeyStr) = 0
                        oKeyValue.KeyString(indxKeyStr) = CChar("Z")
                    Else
                        nScore = BitValue(afHigh(nOld), afHigh(nOldestDay))
                        oKeyValue.KeyValue(indxKeyStr) = nScore * 8.0
                        nScore = BitValue(afLow(nOld), afLow(nOldestDay))
                        oKeyValue.KeyValue(indxKeyStr) += nScore * 4.0
                        nScore = BitValue(afOpen(nOld), afOpen(nOldestDay))
                        oKeyValue.KeyValue(indxKeyStr) += nScore * 2.0
                        nScore = BitValue(afClose(nOld), afClose(nOldestDay))
                        oKeyValue.KeyValue(indxKeyStr) += nScore * 1.0
                        oKeyValue.KeyString(indxKeyStr) = CalcBucket(indxKeyStr, _
                              oKeyValue.KeyValue(indxKeyStr))
                    End If
                Case enuFactorType.enuFactorTypeDailyBarPattern
                    Dim fError As Boolean
                    fError = False
                    ' One bit per day for the n days ending at nToday, with the earliest day most
                    ' significant: for n = 3, up, down, up (close at or above open) gives 4 + 0 +
                    ' 1 = 5.
                    For i = 1 To maoFactor(indxKeyStr).nPoint
                        nOld = nToday - maoFactor(indxKeyStr).nPoint + i
                        If nOld < 0 Then 'added this. will not do bucket calc if now is negative
                            oKeyValue.KeyValue(indxKeyStr) = 0
                            oKeyValue.KeyString(indxKeyStr) = CChar("Z")
                            fError = True
                            Exit For 'added this. exit loop if negative
                        Else
                            nScore = BitValue(afClose(nOld), afOpen(nOld))
                            oKeyValue.KeyValue(indxKeyStr) += CSng(nScore * (2 ^ (maoFactor(indxKeyStr).nPoint - i)))
                        End If
                    Next i
                    If Not fError Then
                        oKeyValue.KeyString(indxKeyStr) = CalcBucket(indxKeyStr, _
                        oKeyValue.KeyValue(indxKeyStr))
                    End If
                Case enuFactorType.enuFactorTypeDayOfWeek
                    ' .NET numbers DayOfWeek from Sunday = 0 to Saturday = 6, and that number is
                    ' what gets bucketed.
                    oKeyValue.KeyValue(indxKeyStr) = CInt(dToday.DayOfWeek)
                    oKeyValue.KeyString(indxKeyStr) = CalcBucket(indxKeyStr, oKeyValue.KeyValue(indxKeyStr))
                Case enuFactorType.enuFactorTypeVolumeRetracement
                    ' Uses the same retracement formula as the price factors, applied to volume; a
                    ' zero volume divisor gives 'Z'.
                    nOld = nToday - maoFactor(indxKeyStr).nPoint + 1
                    nOldestDay = nToday - maoFactor(indxKeyStr).nPoint
                    nYesterDay = nOldestDay - 1
                    If nOld < 0 Or nOldestDay < 0 Or nYesterDay < 0 Then
                        oKeyValue.KeyValue(indxKeyStr) = 0
                        oKeyValue.KeyString(indxKeyStr) = CChar("Z")
                    Else
                        fDividor = afVolume(nYesterDay) - afVolume(nOldestDay)
                        fDividor = Math.Abs(fDividor)
                        If fDividor <> 0 Then
                            oKeyValue.KeyValue(indxKeyStr) = 100.0 * (afVolume(nOld) - afVolume(nOldestDay)) / fDividor
                            oKeyValue.KeyString(indxKeyStr) = CalcBucket(indxKeyStr, oKeyValue.KeyValue(indxKeyStr))
                        Else
                            oKeyValue.KeyValue(indxKeyStr) = 0
                            oKeyValue.KeyString(indxKeyStr) = CChar("Z")
                        End If
                    End If
                Case enuFactorType.enuFactorTypeVolumeDirection
                    ' One bit per day for the n days ending at nToday, set when volume is at or
                    ' above the previous day's, with the earliest day most significant. Each day
                    ' is compared with the day before it, so the first day needed must be at least
                    ' index 1.
                    For i = 1 To maoFactor(indxKeyStr).nPoint
                        nOld = nToday - maoFactor(indxKeyStr).nPoint + i
                        If nOld < 1 Then
                            oKeyValue.KeyValue(indxKeyStr) = 0
                            oKeyValue.KeyString(indxKeyStr) = CChar("Z")
                            Exit For
                        Else
                            nScore = BitValue(afVolume(nOld), afVolume(nOld - 1))
                            oKeyValue.KeyValue(indxKeyStr) += CSng(nScore * 2 ^ (maoFactor(indxKeyStr).nPoint - i))
                        End If
                    Next i
                    ' A fresh KeyString slot holds the null character, not 'Z', so this test skips
                    ' bucketing only when the loop ran out of history.
                    If CStr(oKeyValue.KeyString(indxKeyStr)) <> "Z" Then
                        oKeyValue.KeyString(indxKeyStr) = CalcBucket(indxKeyStr, _
                        oKeyValue.KeyValue(indxKeyStr))
                    End If
                Case Else
                    ' Types with no computation here, including an unset type 0, always key as
                    ' 'Z'.
                    oKeyValue.KeyString(indxKeyStr) = CChar("Z")
                    oKeyValue.KeyValue(indxKeyStr) = 0
            End Select
        Next indxKeyStr

        Return oKeyValue
    End Function

    ''' <summary>
    ''' Uses pivot slots B = nPPoint - 2 (most recent), C = nPPoint - 1 and D = nPPoint (oldest). If
    ''' B is a valley, the line runs through the lows at D and B, and the height is C's high above
    ''' that line. Otherwise the line runs through the highs, and the height is that line above C's
    ''' low. Trend angle reports the slope and channel reports the height, both as a percent of B's
    ''' close.
    ''' </summary>
    Private Sub GetKeyofChannel(ByVal ndxKey As Integer, _
                                ByRef sKeyString() As Char, _
                                ByRef afKeyValue() As Double, _
                                ByVal afHigh() As Single, _
                                ByVal afLow() As Single, _
                                ByVal afClose() As Single, _
                                ByVal enuTerm As CallaRo.enuTerm, _
                                ByVal oPivotPoint As ARM2_PivotPoint, _
                                ByVal nPPoint As Integer, _
                                ByVal enuFacType As enuFactorType)

        Dim nB As Integer
        Dim nC As Integer
        Dim nD As Integer
        Dim nTopValley As Integer
        Dim sglSlope As Double
        Dim sglHeight As Double
        sglSlope = 0
        sglHeight = 0

        ' anFound is the last filled slot, so an nPPoint no greater than anFound has all three
        ' slots filled in this run.
        If oPivotPoint.anFound(enuTerm) < nPPoint Then
            sKeyString(ndxKey) = CChar("Z")
            afKeyValue(ndxKey) = 0
        Else

            nB = oPivotPoint.anPoint(enuTerm, nPPoint - 2)
            nC = oPivotPoint.anPoint(enuTerm, nPPoint - 1)
            nD = oPivotPoint.anPoint(enuTerm, nPPoint)

            nTopValley = oPivotPoint.anType(enuTerm, nPPoint - 2)

            ' B and D on the same day would divide by zero, and a zero close at B cannot scale the
            ' result, so both cases give 'Z'.
            If nB = nD Or afClose(nB) = 0 Then

                sKeyString(ndxKey) = CChar("Z")
                afKeyValue(ndxKey) = 0

            Else

                ' Example with a valley at B: lows of 95 on day 40 and 90 on day 30, and a high of
                ' 100 at C on day 35, give a slope of 0.5 a day, a line value of 92.5 at C and a
                ' height of 7.5. With a close of 100 at B, the angle is 0.5 and the channel 7.5.
                ' When nPPoint is 2, B is slot 0 with type 999, so the peak formula is used.
                If nTopValley = enuPivotType.enuPivotTypeValley Then
                    sglSlope = (afLow(nB) - afLow(nD)) / (nB - nD)
                    sglHeight = afHigh(nC) - (afLow(nD) + sglSlope * (nC - nD))
                Else
                    sglSlope = (afHigh(nB) - afHigh(nD)) / (nB - nD)
                    sglHeight = afHigh(nD) + sglSlope * (nC - nD) - afLow(nC)
                End If
                If enuFacType = enuFactorType.enuFactorTypeTrendAngle Then
                    afKeyValue(ndxKey) = 100 * sglSlope / afClose(nB)
                    sKeyString(ndxKey) = CalcBucket(ndxKey, afKeyValue(ndxKey))
                Else
                    If enuFacType = enuFactorType.enuFactorTypeChannel Then
                        afKeyValue(ndxKey) = sglHeight * 100 / afClose(nB)
                        sKeyString(ndxKey) = CalcBucket(ndxKey, afKeyValue(ndxKey))
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Averages the day spans between every second slot, anPoint(2k) - anPoint(2k + 2) for k = 1 to
    ''' nCycle, which links pivots of the same type. It reports the span from today (slot 0) back to
    ''' slot 2 as a percent of that mean. Requiring an anFound of at least npPoint = 2 * nCycle + 2
    ''' guarantees every slot read was filled in this run.
    ''' </summary>
    Private Sub GetKeyOfCycle(ByVal ndxKey As Integer, _
                              ByRef sKeyString() As Char, _
                              ByRef adblKeyValue() As Double, _
                              ByVal enuTerm As CallaRo.enuTerm, _
                              ByVal oPivotPoint As ARM2_PivotPoint, _
                              ByVal npPoint As Integer, _
                              ByVal nCycle As Integer)

        Dim nB As Integer
        Dim nD As Integer
        Dim nCycleSum As Double
        nCycleSum = 0
        Dim ndx As Integer

        If oPivotPoint.anFound(enuTerm) < npPoint Then

            sKeyString(ndxKey) = CChar("Z")
            adblKeyValue(ndxKey) = 0

        Else

            nB = oPivotPoint.anPoint(enuTerm, 0)
            nD = oPivotPoint.anPoint(enuTerm, 2)

            For ndx = 1 To nCycle
                nCycleSum += oPivotPoint.anPoint(enuTerm, ndx * 2) - _
                                      oPivotPoint.anPoint(enuTerm, ndx * 2 + 2)
            Next ndx
            ' After the loop, ndx is nCycle + 1, so ndx - 1 is the cycle count. Example with
            ' nCycle 2: slots 0, 2, 4 and 6 on days 100, 90, 70 and 52 give spans of 20 and 18, a
            ' mean of 19, and a value of 100 × 10 / 19 ≈ 52.6.
            nCycleSum = nCycleSum / (ndx - 1)

            If nCycleSum <> 0 Then
                adblKeyValue(ndxKey) = (nB - nD) * 100.0 / nCycleSum
                sKeyString(ndxKey) = CalcBucket(ndxKey, adblKeyValue(ndxKey))
            Else
                sKeyString(ndxKey) = CChar("Z")
                adblKeyValue(ndxKey) = 0
            End If

        End If

    End Sub

    ''' <summary>
    ''' Uses slots B = nPPoint - 2 (most recent), C = nPPoint - 1 and D = nPPoint, and C's type
    ''' picks the formula. After a valley at C, the value places B's close on a scale from C's low
    ''' (0) to D's high (100). After a peak, it measures B's close from C's high as a percent of the
    ''' C-to-D range, negative when the close is below that high.
    ''' </summary>
    Private Sub GetKeyOfRetracement(ByVal ndxKey As Integer, _
                                    ByRef sKeyString() As Char, _
                                    ByRef adblKeyValue() As Double, _
                                    ByVal afHigh() As Single, _
                                    ByVal afLow() As Single, _
                                    ByVal afClose() As Single, _
                                    ByVal enuTerm As CallaRo.enuTerm, _
                                    ByVal oPivotPoint As ARM2_PivotPoint, _
                                    ByVal nPPoint As Integer)

        Dim nTopValley As Integer
        Dim nB As Integer
        Dim nC As Integer
        Dim nD As Integer
        Dim fRetVal As Double
        fRetVal = 0

        If oPivotPoint.anFound(enuTerm) < nPPoint Then
            sKeyString(ndxKey) = CChar("Z")
            adblKeyValue(ndxKey) = 0
            Exit Sub
        End If

        nB = oPivotPoint.anPoint(enuTerm, nPPoint - 2)
        nC = oPivotPoint.anPoint(enuTerm, nPPoint - 1)
        nD = oPivotPoint.anPoint(enuTerm, nPPoint)
        nTopValley = oPivotPoint.anType(enuTerm, nPPoint - 1)

        ' Example: a valley at C with low 90, a high of 110 at D and a close of 100 at B gives 50;
        ' a peak at C with high 110, a low of 90 at D and the same close gives -50.
        If nTopValley = 1 Then

            If afHigh(nD) <> afLow(nC) Then
                fRetVal = 100.0 * (afClose(nB) - afLow(nC)) / (afHigh(nD) - afLow(nC))
            Else
                sKeyString(ndxKey) = CChar("Z")
                adblKeyValue(ndxKey) = 0
                Exit Sub
            End If

        Else

            If afHigh(nC) <> afLow(nD) Then
                fRetVal = (afClose(nB) - afHigh(nC)) / (afHigh(nC) - afLow(nD)) * 100
            Else
                sKeyString(ndxKey) = CChar("Z")
                adblKeyValue(ndxKey) = 0
                Exit Sub
            End If

        End If
        adblKeyValue(ndxKey) = fRetVal
        sKeyString(ndxKey) = CalcBucket(ndxKey, adblKeyValue(ndxKey))

    End Sub

    ''' <summary>
    ''' A value above the last bound gives '+', and one below the first gives '-'. Otherwise the
    ''' first interval Range(i) to Range(i + 1) holding the value gives letter i, lowercase for
    ''' negative values. With bounds -20, 0, 20, 40: -5 gives 'a', 0 gives 'A' (a bound belongs to
    ''' the lower interval), 25 gives 'C', 50 gives '+' and -30 gives '-'. A space is returned when
    ''' no ranges were loaded.
    ''' </summary>
    Private Function CalcBucket(ByVal ndxFac As Integer, _
                                ByVal fValue As Double) As Char
        Dim indx As Integer

        If maoFactor(ndxFac).Range Is Nothing Then Return " "c

        If fValue > maoFactor(ndxFac).Range(maoFactor(ndxFac).Range.GetLength(0) - 1) Then
            Return "+"c
        Else
            'assumes range.length > 0
            If fValue < maoFactor(ndxFac).Range(0) Then
                Return "-"c
            Else
                'find the first pair it is less than
                For indx = 0 To maoFactor(ndxFac).Range.GetLength(0) - 2
                    If fValue >= maoFactor(ndxFac).Range(indx) And fValue <= maoFactor(ndxFac).Range(indx + 1) Then
                        Exit For
                    End If
                Next indx
                If fValue < 0 Then
                    CalcBucket = Chr(Asc("a") + indx)
                Else
                    CalcBucket = Chr(Asc("A") + indx)
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns 1 when x is at or above y, so ties count as up; the bar and volume factors build
    ''' their bit scores from this.
    ''' </summary>
    Private Function BitValue(ByVal x As Single, _
                              ByVal y As Single) As Integer

        If x >= y Then
            BitValue = 1
        Else
            BitValue = 0
        End If

    End Function

    ''' <summary>
    ''' Parallel arrays in maoFactor order: KeyString holds the bucket letters matched against KB
    ''' records, and KeyValue the raw numbers shown in FetchRecord's summary.
    ''' </summary>
    Public Class ARM2_CalcKeyOutput
        Public KeyString() As Char
        Public KeyValue() As Double

    End Class

    ''' <summary>
    ''' Filled from the first accepted record. All numbers stay 0 and skbInfo stays Nothing when
    ''' FetchRecord finds no acceptable record.
    ''' </summary>
    Public Class ARM2_KBOutput

        Public fGMean As Single
        Public nGHits As Short
        Public fGDevs As Single
        Public fLMean As Single
        Public nLHits As Short
        Public fLDevs As Single
        Public skbInfo As String

    End Class

End Class
