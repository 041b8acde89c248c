' Holds the option finder's search settings: price, time and loss targets kept as expression text,
' min/max filter bounds, on/off flags, loss amounts and inputs for an IV calculation. The same
' fields travel through three channels, and each covers a different subset. ToBinary and
' FromBinary stream a fixed sequence. Load and Save map most fields to keys of one ini section
' through CIni. Clone copies every field into a new instance. Most setters raise a sticky dirty
' flag that only Load and Save clear, and CompareTo reports the first field that differs in a
' fixed order.
Imports System.IO
Imports CallaRo
Imports PelviLix

Public Class COptionFinderSettings
    Implements IOptionFinderSettings

    ''' <summary>
    ''' Stored as an Int32 both in the binary stream and in the ini file, and turned back into the
    ''' enum with CType on the way in.
    ''' </summary>
    Private mnTargetType As IOptionFinderSettings.enuOptionTargetType
    ''' <summary>
    ''' Price, time and loss targets are kept as text such as "ATR(14)" or "2 * ATR(14)"; this class
    ''' stores, compares and copies the text but never evaluates it.
    ''' </summary>
    Private msPointPrice As String
    Private msPointTime As String
    Private msPointLoss As String
    Private msRangePrice1 As String
    Private msRangeTime1 As String
    Private msRangePrice2 As String
    Private msRangeTime2 As String
    Private msRangeLoss1 As String
    Private msRangeLoss2 As String
    Private msDoubleRangePrice1 As String
    Private msDoubleRangeTime1 As String
    Private msDoubleRangePrice2 As String
    Private msDoubleRangeTime2 As String
    Private msDoubleRangePrice3 As String
    Private msDoubleRangePrice4 As String
    ''' <summary>
    ''' ApplyFilters and RunAllPlans are persisted by all three channels; the three curve-label
    ''' flags below are persisted only through the ini file and Clone.
    ''' </summary>
    Private mbApplyFilters As Boolean
    Private mbRunAllPlans As Boolean
    Private mbRiskFixedLoss As Boolean
    Private mbCurveLabelsPercent As Boolean
    Private mbCurveLabelsPoints As Boolean
    ''' <summary>
    ''' Not written by ToBinary, so a binary round trip leaves whatever value the receiving instance
    ''' already had.
    ''' </summary>
    Private mbCurveLabelsTotalGain As Boolean   '%%$09R04
    ''' <summary>
    ''' Margin bounds are Double while the other filter bounds are Single, and the binary stream
    ''' writes each one at its own width, so the types must not change without changing both
    ''' ToBinary and FromBinary.
    ''' </summary>
    Private mdMarginMin As Double
    Private mdMarginMax As Double
    Private mfPriceMin As Single
    Private mfPriceMax As Single
    Private mfVolumeMin As Single
    Private mfVolumeMax As Single
    Private mfBASpreadMin As Single
    Private mfBASpreadMax As Single
    Private mfBASpreadPercentMin As Single
    Private mfBASpreadPercentMax As Single
    Private mfIVMin As Single
    Private mfIVMax As Single
    ''' <summary>
    ''' The gain bounds are saved to the ini file and copied by Clone, but they are not part of the
    ''' binary stream.
    ''' </summary>
    Private mfGainTotalValueMin As Single
    Private mfGainTotalValueMax As Single
    Private mfGainUnitMin As Single
    Private mfGainUnitMax As Single
    ''' <summary>
    ''' The persisted loss amount; the two adjusted copies below are seeded from it by Load and
    ''' otherwise change only through their own setters, which leave the dirty flag alone.
    ''' </summary>
    Private mdLossAmount As Double          '%%$07R27 handle negative loss values
    Private mdAdjustedLossAmount1 As Double '%%$07R27 account for white space in calculations
    Private mdAdjustedLossAmount2 As Double '%%$07R27 account for white space in calculations

    '%%$04R15 input parameters for IV calculation
    Private mdCalcMarginMax As Double
    ''' <summary>
    ''' CalcMarginMax and CalcRiskMax are tracked by Dirty, saved to the ini file and streamed in
    ''' binary.
    ''' </summary>
    Private mdCalcRiskMax As Double
    ''' <summary>
    ''' Neither the constructor nor Load assigns this, so it stays 0 until FromBinary, Clone or its
    ''' setter sets it; Save never writes it, so only the binary stream persists it.
    ''' </summary>
    Private mfIVMultiplier As Single
    Private mfMaxPriceAtExpiration As Single
    Private mnOptionFinderDirection As IOptionFinderSettings.enuOptionFinderDirection
    ''' <summary>
    ''' Persisted only through the ini file and Clone; ToBinary does not write it.
    ''' </summary>
    Private mnOptionLabelJustify As IOptionFinderSettings.enuOptionLabelJustify
    ''' <summary>
    ''' Sticky change flag: setters only ever set it to True, and only Load and a completed Save
    ''' reset it to False.
    ''' </summary>
    Private mbDirty As Boolean
    ' The ini section Load and Save use (it was in no file)
    Private Const SECTION_SETTINGS As String = "OptionFinderSettings"

    ''' <summary>
    ''' Sets defaults by direct field writes, so a new instance starts with Dirty False. Some
    ''' defaults differ from the ones Load passes for missing keys. ApplyFilters is True here but
    ''' False in Load, and CalcMarginMax and CalcRiskMax are Double.MaxValue here but 5000 and 1000
    ''' in Load. A new instance and one loaded from an ini without those keys therefore compare as
    ''' different.
    ''' </summary>
    Public Sub New()
        msPointPrice = ""
        msPointTime = ""
        msPointLoss = ""
        msRangePrice1 = ""
        msRangeTime1 = ""
        msRangePrice2 = ""
        msRangeTime2 = ""
        msRangeLoss1 = ""
        msRangeLoss2 = ""
        msDoubleRangePrice1 = ""
        msDoubleRangeTime1 = ""
        msDoubleRangePrice2 = ""
        msDoubleRangeTime2 = ""
        msDoubleRangePrice3 = ""
        msDoubleRangePrice4 = ""
        ' ApplyFilters starts True and RiskFixedLoss starts True, while RunAllPlans starts False.
        mbApplyFilters = True
        mbRunAllPlans = False
        mbRiskFixedLoss = True
        mdMarginMin = 100R
        mdMarginMax = Double.MaxValue
        mfPriceMin = 0.25F
        mfPriceMax = Single.MaxValue
        mfVolumeMin = 100.0F
        mfVolumeMax = Single.MaxValue
        ' The unbounded bounds use Single.MinValue and Single.MaxValue, so each such min/max pair
        ' spans the whole Single range by default.
        mfBASpreadMin = Single.MinValue
        mfBASpreadMax = Single.MaxValue
        mfBASpreadPercentMin = Single.MinValue
        mfBASpreadPercentMax = Single.MaxValue
        mfIVMin = Single.MinValue
        mfIVMax = Single.MaxValue
        mfGainTotalValueMin = Single.MinValue
        mfGainTotalValueMax = Single.MaxValue
        mfGainUnitMin = Single.MinValue
        mfGainUnitMax = Single.MaxValue
        ' The string fields were blanked above and get their working defaults from here on, so
        ' every string field is non-Nothing once construction ends.
        mnTargetType = IOptionFinderSettings.enuOptionTargetType.enuPoint
        msPointPrice = "ATR(14)"
        msPointTime = "10"
        msPointLoss = "-ATR(14)"
        msRangePrice1 = "2 * ATR(14)"
        msRangeTime1 = "10"
        msRangePrice2 = "ATR(14)"
        msRangeTime2 = "20"
        msRangeLoss1 = "2.5 * ATR(14)"
        msRangeLoss2 = "0.5 * ATR(14)"
        msDoubleRangePrice1 = "2 * ATR(14)"
        msDoubleRangeTime1 = "10"
        msDoubleRangePrice2 = "ATR(14)"
        msDoubleRangeTime2 = "20"
        msDoubleRangePrice3 = "-ATR(14)"
        msDoubleRangePrice4 = "-2 * ATR(14)"
        ' Both calculation maxima start at Double.MaxValue, the same value MarginMax starts with.
        mdCalcMarginMax = Double.MaxValue
        mdCalcRiskMax = Double.MaxValue
        ' 2S is a Short literal, widened to the Single value 2.0.
        mfMaxPriceAtExpiration = 2S
        mnOptionFinderDirection = IOptionFinderSettings.enuOptionFinderDirection.LongOrShort
        mnOptionLabelJustify = IOptionFinderSettings.enuOptionLabelJustify.topleft
        ' LossAmount starts at 2, but the adjusted loss amounts are not set here and stay 0 until
        ' Load, FromBinary, Clone or their setters assign them.
        mdLossAmount = 2R

    End Sub

    ''' <summary>
    ''' Writes the settings as one fixed sequence of primitive values with no field names or count.
    ''' FromBinary must read exactly the same types in exactly the same order. If one write is
    ''' inserted, removed or reordered without the matching change there, every later read shifts
    ''' and yields wrong values or an end-of-stream exception.
    ''' </summary>
    Public Sub ToBinary(
        ByVal oWriter As BinaryWriter) Implements IOptionFinderSettings.ToBinary

        ' The enum goes out as a 4-byte Int32 so FromBinary can read it back with ReadInt32.
        oWriter.Write(CInt(mnTargetType))
        ' BinaryWriter writes each string with a length prefix, which is what lets ReadString
        ' recover the boundaries between consecutive strings.
        oWriter.Write(msPointPrice)
        oWriter.Write(msPointTime)
        oWriter.Write(msPointLoss)
        oWriter.Write(msRangePrice1)
        oWriter.Write(msRangeTime1)
        oWriter.Write(msRangePrice2)
        oWriter.Write(msRangeTime2)
        oWriter.Write(msRangeLoss1)
        oWriter.Write(msRangeLoss2)
        oWriter.Write(msDoubleRangePrice1)
        oWriter.Write(msDoubleRangeTime1)
        oWriter.Write(msDoubleRangePrice2)
        oWriter.Write(msDoubleRangeTime2)
        oWriter.Write(msDoubleRangePrice3)
        oWriter.Write(msDoubleRangePrice4)
        ' RiskFixedLoss comes before the numeric bounds, while RunAllPlans and ApplyFilters come
        ' after the IV bounds. The stream follows this method's order, not the field declaration
        ' order.
        oWriter.Write(mbRiskFixedLoss)
        oWriter.Write(mdMarginMin)
        oWriter.Write(mdMarginMax)
        oWriter.Write(mfPriceMin)
        oWriter.Write(mfPriceMax)
        oWriter.Write(mfVolumeMin)
        oWriter.Write(mfVolumeMax)
        oWriter.Write(mfBASpreadMin)
        oWriter.Write(mfBASpreadMax)
        oWriter.Write(mfBASpreadPercentMin)
        oWriter.Write(mfBASpreadPercentMax)
        oWriter.Write(mfIVMin)
        oWriter.Write(mfIVMax)
        ' The gain bounds and curve-label flags are not part of this sequence, so they are skipped
        ' between the IV bounds and these flags.
        oWriter.Write(mbRunAllPlans)
        oWriter.Write(mbApplyFilters)
        ' All three loss amounts are written, so unlike Load the adjusted amounts survive a binary
        ' round trip with their own values.
        oWriter.Write(mdLossAmount)
        oWriter.Write(mdAdjustedLossAmount1)                '%%$07R27
        oWriter.Write(mdAdjustedLossAmount2)                '%%$07R27

        ' The IV calculation inputs close the stream; IVMultiplier is persisted only here and not
        ' by Save.
        oWriter.Write(mdCalcMarginMax)                      '%%$04A15
        oWriter.Write(mdCalcRiskMax)                        '%%$04A15
        oWriter.Write(mfIVMultiplier)                       '%%$04A15
        oWriter.Write(mfMaxPriceAtExpiration)               '%%$04R15
        ' The stream ends with the direction enum as Int32; OptionLabelJustify is not written.
        oWriter.Write(CInt(mnOptionFinderDirection))        '%%$04R15
    End Sub 'to binary

    ''' <summary>
    ''' Mirror of ToBinary, reading each value with the reader method that matches the writer
    ''' overload used there. It assigns fields directly, so it never sets Dirty and also never
    ''' clears it. Fields outside the stream keep their current values: the curve-label flags, the
    ''' gain bounds and OptionLabelJustify.
    ''' </summary>
    Public Sub FromBinary(
        ByVal oReader As BinaryReader) Implements IOptionFinderSettings.FromBinary

        ' CType from Integer to an enum does not check that the number is a defined member, so any
        ' Int32 in the stream is accepted as is.
        mnTargetType = CType(oReader.ReadInt32(), IOptionFinderSettings.enuOptionTargetType)
        msPointPrice = oReader.ReadString()
        msPointTime = oReader.ReadString()
        msPointLoss = oReader.ReadString()
        msRangePrice1 = oReader.ReadString()
        msRangeTime1 = oReader.ReadString()
        msRangePrice2 = oReader.ReadString()
        msRangeTime2 = oReader.ReadString()
        msRangeLoss1 = oReader.ReadString()
        msRangeLoss2 = oReader.ReadString()
        msDoubleRangePrice1 = oReader.ReadString()
        msDoubleRangeTime1 = oReader.ReadString()
        msDoubleRangePrice2 = oReader.ReadString()
        msDoubleRangeTime2 = oReader.ReadString()
        msDoubleRangePrice3 = oReader.ReadString()
        msDoubleRangePrice4 = oReader.ReadString()
        ' The read order here must match the write order in ToBinary exactly.
        mbRiskFixedLoss = oReader.ReadBoolean()
        mdMarginMin = oReader.ReadDouble()
        mdMarginMax = oReader.ReadDouble()
        mfPriceMin = oReader.ReadSingle()
        mfPriceMax = oReader.ReadSingle()
        mfVolumeMin = oReader.ReadSingle()
        mfVolumeMax = oReader.ReadSingle()
        mfBASpreadMin = oReader.ReadSingle()
        mfBASpreadMax = oReader.ReadSingle()
        mfBASpreadPercentMin = oReader.ReadSingle()
        mfBASpreadPercentMax = oReader.ReadSingle()
        mfIVMin = oReader.ReadSingle()
        mfIVMax = oReader.ReadSingle()
        ' RunAllPlans is read before ApplyFilters, matching the order ToBinary writes them.
        mbRunAllPlans = oReader.ReadBoolean()
        mbApplyFilters = oReader.ReadBoolean()
        mdLossAmount = oReader.ReadDouble()
        ' The adjusted amounts are taken as stored rather than reseeded from LossAmount as Load
        ' does.
        mdAdjustedLossAmount1 = oReader.ReadDouble()        '%%$07R27
        mdAdjustedLossAmount2 = oReader.ReadDouble()        '%%$07R27

        mdCalcMarginMax = oReader.ReadDouble()              '%%$04A15
        mdCalcRiskMax = oReader.ReadDouble()                '%%$04A15
        ' IVMultiplier is read from the stream, which is the only way it is restored from storage.
        mfIVMultiplier = oReader.ReadSingle()               '%%$04A15
        mfMaxPriceAtExpiration = oReader.ReadSingle()       '%%$04R15
        ' The direction is the last value, so the reader is left just past it for whatever the
        ' caller reads next.
        mnOptionFinderDirection =
                    CType(oReader.ReadInt32, IOptionFinderSettings.enuOptionFinderDirection)

    End Sub 'from binary


    Public Sub Load(
        ByVal sPath As String,
        ByVal sTableName As String) Implements IOptionFinderSettings.Load

        ' Reads each value from the SECTION_SETTINGS section, passing a default next to every key.
        ' Fields are assigned directly rather than through the setters, so no change marks the
        ' instance dirty along the way. ApplyFilters falls back to False here, while the
        ' constructor starts it True.
        Dim oIni As New CIni(sPath, sTableName)

        'first get the keys from the ini file
        mbApplyFilters = oIni.LoadData(
                                    Of Boolean)(SECTION_SETTINGS, "ApplyFilters", False)
        ' The fallbacks for RunAllPlans and RiskFixedLoss match the constructor defaults.
        mbRunAllPlans = oIni.LoadData(
                                    Of Boolean)(SECTION_SETTINGS, "RunAllPlans", False)
        mbRiskFixedLoss = oIni.LoadData(
                                    Of Boolean)(SECTION_SETTINGS, "RiskFixedLoss", True)
        ' The curve-label flags are persisted only through this ini section and Clone, not through
        ' the binary stream.
        mbCurveLabelsPercent = oIni.LoadData(
                                    Of Boolean)(SECTION_SETTINGS, "CurveLabelsPercent", True) '%%$01n17
        mbCurveLabelsPoints = oIni.LoadData(
                                    Of Boolean)(SECTION_SETTINGS, "CurveLabelsPoints", False)
        mbCurveLabelsTotalGain = oIni.LoadData(
                                    Of Boolean)(SECTION_SETTINGS,
                                                "CurveLabelsTotalGain", False) '%%$09R04
        ' The margin and filter defaults match the constructor, so an empty section reproduces
        ' those bounds, for example MarginMin 100, PriceMin 0.25 and VolumeMin 100.
        mdMarginMin = oIni.LoadData(
                                Of Double)(SECTION_SETTINGS, "MarginMin", 100R)
        mdMarginMax = oIni.LoadData(
                                Of Double)(SECTION_SETTINGS, "MarginMax", Double.MaxValue)
        mfPriceMin = oIni.LoadData(
                                Of Single)(SECTION_SETTINGS, "PriceMin", 0.25F)
        mfPriceMax = oIni.LoadData(
                                Of Single)(SECTION_SETTINGS, "PriceMax", Single.MaxValue)
        mfVolumeMin = oIni.LoadData(
                                Of Single)(SECTION_SETTINGS, "VolumeMin", 100.0F)
        mfVolumeMax = oIni.LoadData(
                                Of Single)(SECTION_SETTINGS, "VolumeMax", Single.MaxValue)
        mfBASpreadMin = oIni.LoadData(
                                Of Single)(SECTION_SETTINGS, "BASpreadMin", Single.MinValue)
        mfBASpreadMax = oIni.LoadData(
                                Of Single)(SECTION_SETTINGS, "BASpreadMax", Single.MaxValue)
        mfBASpreadPercentMin = oIni.LoadData(
                                Of Single)(SECTION_SETTINGS,
                                           "BASpreadPercentMin", Single.MinValue)
        mfBASpreadPercentMax = oIni.LoadData(
                                Of Single)(SECTION_SETTINGS,
                                           "BASpreadPercentMax", Single.MaxValue)
        mfIVMin = oIni.LoadData(
                                Of Single)(SECTION_SETTINGS, "IVMin", Single.MinValue)
        mfIVMax = oIni.LoadData(
                                Of Single)(SECTION_SETTINGS, "IVMax", Single.MaxValue)
        ' Each maximum is read before its minimum, which has no effect because every key is looked
        ' up independently.
        mfGainTotalValueMax = oIni.LoadData(
                                Of Single)(SECTION_SETTINGS,
                                           "GainTotalValueMax", Single.MaxValue)
        mfGainTotalValueMin = oIni.LoadData(
                                Of Single)(SECTION_SETTINGS,
                                           "GainTotalValueMin", Single.MinValue)
        mfGainUnitMax = oIni.LoadData(
                                Of Single)(SECTION_SETTINGS, "GainUnitMax", Single.MaxValue)
        mfGainUnitMin = oIni.LoadData(
                                Of Single)(SECTION_SETTINGS, "GainUnitMin", Single.MinValue)
        ' 0S is a Short literal converted to Integer 0. A stored or default 0 maps to the enum
        ' member with value 0, enuPoint, the constructor's default too.
        mnTargetType = CType(oIni.LoadData(
                    Of Integer)(SECTION_SETTINGS, "OptionTargetType", 0S),
                    IOptionFinderSettings.enuOptionTargetType)
        ' The string defaults are the same expression texts the constructor uses, apart from
        ' DoubleRangePrice4, whose fallback text has a space after the minus sign.
        msPointPrice = oIni.LoadData(
                                Of String)(SECTION_SETTINGS, "PointPrice", "ATR(14)")
        msPointTime = oIni.LoadData(
                                Of String)(SECTION_SETTINGS, "PointTime", "10")
        msPointLoss = oIni.LoadData(
                                Of String)(SECTION_SETTINGS, "PointLoss", "-ATR(14)")
        msRangePrice1 = oIni.LoadData(
                                Of String)(SECTION_SETTINGS, "RangePrice1", "2 * ATR(14)")
        msRangeTime1 = oIni.LoadData(
                                Of String)(SECTION_SETTINGS, "RangeTime1", "10")
        msRangePrice2 = oIni.LoadData(
                                Of String)(SECTION_SETTINGS, "RangePrice2", "ATR(14)")
        msRangeTime2 = oIni.LoadData(
                                Of String)(SECTION_SETTINGS, "RangeTime2", "20")
        msRangeLoss1 = oIni.LoadData(
                                Of String)(SECTION_SETTINGS, "RangeLoss1", "2.5 * ATR(14)")
        msRangeLoss2 = oIni.LoadData(
                                Of String)(SECTION_SETTINGS, "RangeLoss2", "0.5 * ATR(14)")
        msDoubleRangePrice1 = oIni.LoadData(
                    Of String)(SECTION_SETTINGS, "DoubleRangePrice1", "2 * ATR(14)")
        msDoubleRangeTime1 = oIni.LoadData(
                    Of String)(SECTION_SETTINGS, "DoubleRangeTime1", "10")
        msDoubleRangePrice2 = oIni.LoadData(
                    Of String)(SECTION_SETTINGS, "DoubleRangePrice2", "ATR(14)")
        msDoubleRangeTime2 = oIni.LoadData(
                    Of String)(SECTION_SETTINGS, "DoubleRangeTime2", "20")
        msDoubleRangePrice3 = oIni.LoadData(
                    Of String)(SECTION_SETTINGS, "DoubleRangePrice3", "-ATR(14)")
        msDoubleRangePrice4 = oIni.LoadData(
                    Of String)(SECTION_SETTINGS, "DoubleRangePrice4", "- 2 * ATR(14)")

        '%%$04n15 (this section is all new)
        mdCalcMarginMax = oIni.LoadData(
                                Of Double)(SECTION_SETTINGS, "CalcMarginMax", 5000R)
        mdCalcRiskMax = oIni.LoadData(
                                Of Double)(SECTION_SETTINGS, "CalcRiskMax", 1000R)
        ' The key name is MaxPriceAtExp, shorter than the property name; Save must use the same
        ' key. 2S widens to Single 2.0.
        mfMaxPriceAtExpiration = oIni.LoadData(
                                Of Single)(SECTION_SETTINGS, "MaxPriceAtExp", 2S)
        ' The direction and justification enums are stored as integers, and a missing key falls
        ' back to 0, the enum member whose value is 0.
        mnOptionFinderDirection = CType(oIni.LoadData(
                    Of Integer)(SECTION_SETTINGS, "OptionFinderDirection", 0S),
                    IOptionFinderSettings.enuOptionFinderDirection)
        mnOptionLabelJustify = CType(oIni.LoadData(
                    Of Integer)(SECTION_SETTINGS, "OptionLabelJustify", 0S),
                    IOptionFinderSettings.enuOptionLabelJustify)

        ' IVMultiplier and the adjusted loss amounts have no keys, so Load leaves IVMultiplier
        ' untouched and derives the adjusted amounts from this value below.
        mdLossAmount = oIni.LoadData(Of Double)(SECTION_SETTINGS, "LossAmount", 2R)

        ' The ini object is released once every key is read, before the adjusted amounts are
        ' derived, because they need no ini access.
        oIni.Dispose()
        ' Both adjusted amounts are reset to LossAmount, so earlier adjustments are discarded:
        ' with LossAmount 2, both become 2.
        mdAdjustedLossAmount1 = mdLossAmount                '%%$07R27
        mdAdjustedLossAmount2 = mdLossAmount                '%%$07R27

        '$$04R18 avoid unnecessary saves of settings
        mbDirty = False

    End Sub

    Public Sub Save(
        ByVal sPath As String,
        ByVal sTableName As String) Implements IOptionFinderSettings.Save

        ' Writes the same keys Load reads, so a Save followed by a Load reproduces every
        ' ini-backed field. IVMultiplier and the adjusted loss amounts are not written.
        Dim oIni As New CIni(sPath, sTableName)

        ' The Try is there so that the ini object is disposed even when a SaveData call throws.
        Try
        ' The first three keys hold the run and risk flags, followed by the three curve-label
        ' flags.
        oIni.SaveData(SECTION_SETTINGS, "ApplyFilters", mbApplyFilters)
        oIni.SaveData(SECTION_SETTINGS, "RunAllPlans", mbRunAllPlans)
        oIni.SaveData(SECTION_SETTINGS, "RiskFixedLoss", mbRiskFixedLoss)
        oIni.SaveData(SECTION_SETTINGS, "CurveLabelsPercent", mbCurveLabelsPercent)
        oIni.SaveData(SECTION_SETTINGS, "CurveLabelsPoints", mbCurveLabelsPoints)
        oIni.SaveData(SECTION_SETTINGS, "CurveLabelsTotalGain", mbCurveLabelsTotalGain)
        oIni.SaveData(SECTION_SETTINGS, "MarginMin", mdMarginMin)
        oIni.SaveData(SECTION_SETTINGS, "MarginMax", mdMarginMax)
        oIni.SaveData(SECTION_SETTINGS, "PriceMin", mfPriceMin)
        oIni.SaveData(SECTION_SETTINGS, "PriceMax", mfPriceMax)
        oIni.SaveData(SECTION_SETTINGS, "VolumeMin", mfVolumeMin)
        oIni.SaveData(SECTION_SETTINGS, "VolumeMax", mfVolumeMax)
        oIni.SaveData(SECTION_SETTINGS, "BASpreadMin", mfBASpreadMin)
        oIni.SaveData(SECTION_SETTINGS, "BASpreadMax", mfBASpreadMax)
        oIni.SaveData(SECTION_SETTINGS, "BASpreadPercentMin", mfBASpreadPercentMin)
        oIni.SaveData(SECTION_SETTINGS, "BASpreadPercentMax", mfBASpreadPercentMax)
        oIni.SaveData(SECTION_SETTINGS, "IVMin", mfIVMin)
        oIni.SaveData(SECTION_SETTINGS, "IVMax", mfIVMax)
        ' Gain bounds are written max before min, matching the order Load reads them; key order
        ' has no effect on lookup.
        oIni.SaveData(SECTION_SETTINGS, "GainTotalValueMax", mfGainTotalValueMax)
        oIni.SaveData(SECTION_SETTINGS, "GainTotalValueMin", mfGainTotalValueMin)
        oIni.SaveData(SECTION_SETTINGS, "GainUnitMax", mfGainUnitMax)
        oIni.SaveData(SECTION_SETTINGS, "GainUnitMin", mfGainUnitMin)
        ' Enums are written as Integer with CInt because Load reads them back as Integer and
        ' converts them with CType.
        oIni.SaveData(SECTION_SETTINGS, "OptionTargetType", CInt(mnTargetType))
        oIni.SaveData(SECTION_SETTINGS, "PointPrice", msPointPrice)
        oIni.SaveData(SECTION_SETTINGS, "PointTime", msPointTime)
        oIni.SaveData(SECTION_SETTINGS, "PointLoss", msPointLoss)
        oIni.SaveData(SECTION_SETTINGS, "RangePrice1", msRangePrice1)
        oIni.SaveData(SECTION_SETTINGS, "RangeTime1", msRangeTime1)
        oIni.SaveData(SECTION_SETTINGS, "RangePrice2", msRangePrice2)
        oIni.SaveData(SECTION_SETTINGS, "RangeTime2", msRangeTime2)
        oIni.SaveData(SECTION_SETTINGS, "RangeLoss1", msRangeLoss1)
        oIni.SaveData(SECTION_SETTINGS, "RangeLoss2", msRangeLoss2)
        oIni.SaveData(SECTION_SETTINGS, "DoubleRangePrice1", msDoubleRangePrice1)
        oIni.SaveData(SECTION_SETTINGS, "DoubleRangeTime1", msDoubleRangeTime1)
        oIni.SaveData(SECTION_SETTINGS, "DoubleRangePrice2", msDoubleRangePrice2)
        oIni.SaveData(SECTION_SETTINGS, "DoubleRangeTime2", msDoubleRangeTime2)
        oIni.SaveData(SECTION_SETTINGS, "DoubleRangePrice3", msDoubleRangePrice3)
        oIni.SaveData(SECTION_SETTINGS, "DoubleRangePrice4", msDoubleRangePrice4)

        '%%$04n15 (this section is all new)
        oIni.SaveData(SECTION_SETTINGS, "CalcMarginMax", mdCalcMarginMax)
        oIni.SaveData(SECTION_SETTINGS, "CalcRiskMax", mdCalcRiskMax)
        oIni.SaveData(SECTION_SETTINGS, "MaxPriceAtExp", mfMaxPriceAtExpiration)
        oIni.SaveData(SECTION_SETTINGS, "OptionFinderDirection", CInt(mnOptionFinderDirection))
        oIni.SaveData(SECTION_SETTINGS, "OptionLabelJustify", CInt(mnOptionLabelJustify))
        oIni.SaveData(SECTION_SETTINGS, "LossAmount", mdLossAmount)

        Finally
            ' Runs whether the writes finished or threw.
            oIni.Dispose()
        End Try
        ' If any SaveData call throws, Dirty stays set.
        '$$04R18 avoid unnecessary saves of settings
        mbDirty = False

    End Sub 'save

    ''' <summary>
    ''' Walks the fields in a fixed priority order and returns the first nonzero comparison, or 0
    ''' when every field compares equal. Each comparison is made as the argument's value against
    ''' this instance's. The sign therefore points the other way from the usual a.CompareTo(b). For
    ''' example, with PriceMin 0.25 here and 0.5 in oSettings, the call is 0.5.CompareTo(0.25) = 1,
    ''' so the result is 1 when everything before PriceMin matches.
    ''' </summary>
    Public Function CompareTo _
        (ByVal oSettings As IOptionFinderSettings) As Integer _
                 Implements IOptionFinderSettings.CompareTo

        Dim nComp As Integer
        ' Enum CompareTo compares the underlying integer values of the two target types.
        nComp = oSettings.TargetType.CompareTo(mnTargetType)
        ' In VB an Integer used as a condition is True when nonzero, so each If returns at the
        ' first field that differs.
        If nComp Then Return nComp
        ' String.CompareTo uses a current-culture comparison, so text is ordered by culture rules
        ' rather than by raw character codes.
        nComp = oSettings.PointPrice.CompareTo(msPointPrice)
        If nComp Then Return nComp
        nComp = oSettings.PointTime.CompareTo(msPointTime)
        If nComp Then Return nComp
        nComp = oSettings.PointLoss.CompareTo(msPointLoss)
        If nComp Then Return nComp
        nComp = oSettings.RangePrice1.CompareTo(msRangePrice1)
        If nComp Then Return nComp
        nComp = oSettings.RangeTime1.CompareTo(msRangeTime1)
        If nComp Then Return nComp
        nComp = oSettings.RangePrice2.CompareTo(msRangePrice2)
        If nComp Then Return nComp
        nComp = oSettings.RangeTime2.CompareTo(msRangeTime2)
        If nComp Then Return nComp
        nComp = oSettings.RangeLoss1.CompareTo(msRangeLoss1)
        If nComp Then Return nComp
        nComp = oSettings.RangeLoss2.CompareTo(msRangeLoss2)
        If nComp Then Return nComp
        nComp = oSettings.DoubleRangePrice1.CompareTo(msDoubleRangePrice1)
        If nComp Then Return nComp
        nComp = oSettings.DoubleRangeTime1.CompareTo(msDoubleRangeTime1)
        If nComp Then Return nComp
        nComp = oSettings.DoubleRangePrice2.CompareTo(msDoubleRangePrice2)
        If nComp Then Return nComp
        nComp = oSettings.DoubleRangeTime2.CompareTo(msDoubleRangeTime2)
        If nComp Then Return nComp
        nComp = oSettings.DoubleRangePrice3.CompareTo(msDoubleRangePrice3)
        If nComp Then Return nComp
        nComp = oSettings.DoubleRangePrice4.CompareTo(msDoubleRangePrice4)
        If nComp Then Return nComp
        ' For Boolean, False orders before True, so the result is 1 when oSettings has True and
        ' this instance has False.
        nComp = oSettings.RiskFixedLoss.CompareTo(mbRiskFixedLoss)
        If nComp Then Return nComp
        ' The curve-label flags are compared here although ToBinary does not stream them, so two
        ' instances can match after a binary round trip and still differ here.
        nComp = oSettings.CurveLabelsPercent.CompareTo(mbCurveLabelsPercent)
        If nComp Then Return nComp
        nComp = oSettings.CurveLabelsPoints.CompareTo(mbCurveLabelsPoints)
        If nComp Then Return nComp
        nComp = oSettings.CurveLabelsTotalGain.CompareTo(mbCurveLabelsTotalGain)    '%%$09R04
        If nComp Then Return nComp
        ' Double and Single CompareTo order NaN before every number and treat NaN as equal to NaN,
        ' so NaN bounds still give a definite result.
        nComp = oSettings.MarginMin.CompareTo(mdMarginMin)
        If nComp Then Return nComp
        nComp = oSettings.MarginMax.CompareTo(mdMarginMax)
        If nComp Then Return nComp
        nComp = oSettings.PriceMin.CompareTo(mfPriceMin)
        If nComp Then Return nComp
        nComp = oSettings.PriceMax.CompareTo(mfPriceMax)
        If nComp Then Return nComp
        nComp = oSettings.VolumeMin.CompareTo(mfVolumeMin)
        If nComp Then Return nComp
        nComp = oSettings.VolumeMax.CompareTo(mfVolumeMax)
        If nComp Then Return nComp
        nComp = oSettings.BidAskSpreadMin.CompareTo(mfBASpreadMin)
        If nComp Then Return nComp
        nComp = oSettings.BidAskSpreadMax.CompareTo(mfBASpreadMax)
        If nComp Then Return nComp
        nComp = oSettings.BidAskSpreadPercentMin.CompareTo(mfBASpreadPercentMin)
        If nComp Then Return nComp
        nComp = oSettings.BidAskSpreadPercentMax.CompareTo(mfBASpreadPercentMax)
        If nComp Then Return nComp
        nComp = oSettings.IVMin.CompareTo(mfIVMin)
        If nComp Then Return nComp
        nComp = oSettings.IVMax.CompareTo(mfIVMax)
        If nComp Then Return nComp
        '%%$09R04 break out Gain% into Gain% per Unit (GainUnitMin/GainUnitMax)
        '           and Gain% for Total Plan (GainTotalValueMin/GainTotalValueMax)
        nComp = oSettings.GainTotalValueMax.CompareTo(mfGainTotalValueMax)
        If nComp Then Return nComp
        nComp = oSettings.GainTotalValueMin.CompareTo(mfGainTotalValueMin)
        If nComp Then Return nComp
        nComp = oSettings.GainUnitMax.CompareTo(mfGainUnitMax)
        If nComp Then Return nComp
        nComp = oSettings.GainUnitMin.CompareTo(mfGainUnitMin)
        If nComp Then Return nComp
        nComp = oSettings.RunAllPlans.CompareTo(mbRunAllPlans)
        If nComp Then Return nComp
        nComp = oSettings.ApplyFilters.CompareTo(mbApplyFilters)
        If nComp Then Return nComp

        '%%$07R27 Account for loss amount change by adjusted or adjusted2
        '           did not detect the change if original is same.
        nComp = oSettings.LossAmount.CompareTo(mdLossAmount)
        If nComp Then Return nComp
        nComp = oSettings.AdjustedLossAmount1.CompareTo(mdAdjustedLossAmount1)
        If nComp Then Return nComp
        nComp = oSettings.AdjustedLossAmount2.CompareTo(mdAdjustedLossAmount2)
        If nComp Then Return nComp
        nComp = oSettings.CalcMarginMax.CompareTo(mdCalcMarginMax)
        If nComp Then Return nComp
        nComp = oSettings.CalcRiskMax.CompareTo(mdCalcRiskMax)
        If nComp Then Return nComp
        nComp = oSettings.MaxPriceAtExpiration.CompareTo(mfMaxPriceAtExpiration)
        If nComp Then Return nComp
        ' IVMultiplier is compared although its setter does not set Dirty, so CompareTo can report
        ' a difference that Dirty does not.
        nComp = oSettings.IVMultiplier.CompareTo(mfIVMultiplier)
        If nComp Then Return nComp
        nComp = oSettings.OptionFinderDirection.CompareTo(mnOptionFinderDirection)
        If nComp Then Return nComp
        ' The last comparison's result is returned directly, so if OptionLabelJustify matches too,
        ' the whole method returns 0.
        nComp = oSettings.OptionLabelJustify.CompareTo(mnOptionLabelJustify)

        Return nComp

    End Function


    '%%$03R05 copy all settings into a new instance
    Public Function Clone() As IOptionFinderSettings Implements IOptionFinderSettings.Clone

        ' The copy starts from constructor defaults, and most values are copied through the public
        ' setters. Those setters compare against the defaults, so the clone's Dirty ends up True
        ' whenever any copied value differs from a constructor default. The source's Dirty is not
        ' copied.
        Dim oClone As New COptionFinderSettings

        oClone.ApplyFilters = mbApplyFilters
        oClone.BidAskSpreadMax = mfBASpreadMax
        oClone.BidAskSpreadMin = mfBASpreadMin
        oClone.BidAskSpreadPercentMax = mfBASpreadPercentMax
        oClone.BidAskSpreadPercentMin = mfBASpreadPercentMin
        oClone.DoubleRangePrice1 = msDoubleRangePrice1
        oClone.DoubleRangePrice2 = msDoubleRangePrice2
        oClone.DoubleRangePrice3 = msDoubleRangePrice3
        oClone.DoubleRangePrice4 = msDoubleRangePrice4
        oClone.DoubleRangeTime1 = msDoubleRangeTime1
        oClone.DoubleRangeTime2 = msDoubleRangeTime2
        oClone.PointLoss = msPointLoss
        oClone.PointPrice = msPointPrice
        oClone.PointTime = msPointTime
        oClone.RangeLoss1 = msRangeLoss1
        oClone.RangeLoss2 = msRangeLoss2
        oClone.RangePrice1 = msRangePrice1
        oClone.RangePrice2 = msRangePrice2
        oClone.RangeTime1 = msRangeTime1
        oClone.RangeTime2 = msRangeTime2
        oClone.TargetType = mnTargetType
        oClone.IVMax = mfIVMax
        oClone.IVMin = mfIVMin
        oClone.GainTotalValueMax = mfGainTotalValueMax
        oClone.GainTotalValueMin = mfGainTotalValueMin
        oClone.GainUnitMax = mfGainUnitMax
        oClone.GainUnitMin = mfGainUnitMin
        oClone.IVMultiplier = mfIVMultiplier
        oClone.MarginMax = mdMarginMax
        oClone.MarginMin = mdMarginMin
        oClone.PriceMax = mfPriceMax
        oClone.PriceMin = mfPriceMin
        oClone.RiskFixedLoss = mbRiskFixedLoss
        oClone.RunAllPlans = mbRunAllPlans
        oClone.CurveLabelsPercent = mbCurveLabelsPercent
        oClone.CurveLabelsPoints = mbCurveLabelsPoints
        ' The private field is written directly, which the class's own code may do on another
        ' instance. No dirty check runs for this value.
        oClone.mbCurveLabelsTotalGain = mbCurveLabelsTotalGain
        oClone.VolumeMax = mfVolumeMax
        oClone.VolumeMin = mfVolumeMin

        ' The calculation inputs go through their setters like the fields above; the copy of
        ' IVMultiplier above did not set Dirty.
        oClone.CalcMarginMax = mdCalcMarginMax
        oClone.CalcRiskMax = mdCalcRiskMax
        oClone.MaxPriceAtExpiration = mfMaxPriceAtExpiration
        oClone.OptionFinderDirection = mnOptionFinderDirection
        ' Another direct field write, so the label justification is copied without marking the
        ' clone dirty.
        oClone.mnOptionLabelJustify = mnOptionLabelJustify

        oClone.LossAmount = mdLossAmount
        ' The adjusted amounts are copied as they stand instead of being reseeded from LossAmount.
        oClone.AdjustedLossAmount1 = mdAdjustedLossAmount1      '%%$07R27
        oClone.AdjustedLossAmount2 = mdAdjustedLossAmount2      '%%$07R27

        Return oClone

    End Function

    Property TargetType() As IOptionFinderSettings.enuOptionTargetType _
        Implements IOptionFinderSettings.TargetType
        Get
            Return mnTargetType
        End Get

        Set(ByVal nTargetType As IOptionFinderSettings.enuOptionTargetType)
            ' Every tracked setter follows this pattern: OrElse skips the comparison once the flag
            ' is already True, and the new value is stored either way. For example, with PriceMin
            ' 0.25, setting 0.25 leaves Dirty False. Setting 0.5 makes it True, and setting 0.25
            ' again leaves it True, because the flag never goes back on its own.
            mbDirty = mbDirty OrElse (mnTargetType.CompareTo(nTargetType) <> 0)
            mnTargetType = nTargetType
        End Set

    End Property ' As OptionTargetTypes


    Property PointPrice() As String Implements IOptionFinderSettings.PointPrice
        Get
            Return msPointPrice
        End Get

        Set(ByVal sPointPrice As String)
            ' The comparison is made on the current field, which the constructor, Load and
            ' FromBinary always leave as a string.
            mbDirty = mbDirty OrElse (msPointPrice.CompareTo(sPointPrice) <> 0)
            msPointPrice = sPointPrice

        End Set
    End Property

    Property PointTime() As String Implements IOptionFinderSettings.PointTime
        Get
            Return msPointTime
        End Get

        Set(ByVal sPointTime As String)
            ' The time fields are text as well, so "10" and "10.0" count as different values and
            ' mark the instance dirty.
            mbDirty = mbDirty OrElse (msPointTime.CompareTo(sPointTime) <> 0)
            msPointTime = sPointTime
        End Set

    End Property 'PointTime as String

    Property PointLoss() As String Implements IOptionFinderSettings.PointLoss
        Get
            Return msPointLoss
        End Get

        Set(ByVal sPointLoss As String)
            mbDirty = mbDirty OrElse (msPointLoss.CompareTo(sPointLoss) <> 0)
            msPointLoss = sPointLoss
        End Set

    End Property 'PointLoss

    Property RangePrice1() As String Implements IOptionFinderSettings.RangePrice1
        Get
            Return msRangePrice1
        End Get

        Set(ByVal sRangePrice1 As String)
            ' The range and double-range setters use the same sticky check as PointPrice.
            mbDirty = mbDirty OrElse (msRangePrice1.CompareTo(sRangePrice1) <> 0)
            msRangePrice1 = sRangePrice1
        End Set

    End Property 'RangePrice1 As String

    Property RangeTime1() As String Implements IOptionFinderSettings.RangeTime1
        Get
            Return msRangeTime1
        End Get

        Set(ByVal sRangeTime1 As String)
            mbDirty = mbDirty OrElse (msRangeTime1.CompareTo(sRangeTime1) <> 0)
            msRangeTime1 = sRangeTime1
        End Set

    End Property 'RangeTime1 As String

    Property RangePrice2() As String Implements IOptionFinderSettings.RangePrice2
        Get
            Return msRangePrice2
        End Get

        Set(ByVal sRangePrice2 As String)
            mbDirty = mbDirty OrElse (msRangePrice2.CompareTo(sRangePrice2) <> 0)
            msRangePrice2 = sRangePrice2
        End Set

    End Property 'RangePrice2 As String

    Property RangeTime2() As String Implements IOptionFinderSettings.RangeTime2
        Get
            Return msRangeTime2
        End Get

        Set(ByVal sRangeTime2 As String)
            mbDirty = mbDirty OrElse (msRangeTime2.CompareTo(sRangeTime2) <> 0)
            msRangeTime2 = sRangeTime2
        End Set

    End Property 'RangeTime2 As String

    Property RangeLoss1() As String Implements IOptionFinderSettings.RangeLoss1
        Get
            Return msRangeLoss1
        End Get

        Set(ByVal sRangeLoss1 As String)
            mbDirty = mbDirty OrElse (msRangeLoss1.CompareTo(sRangeLoss1) <> 0)
            msRangeLoss1 = sRangeLoss1
        End Set

    End Property

    Property RangeLoss2() As String Implements IOptionFinderSettings.RangeLoss2
        Get
            Return msRangeLoss2
        End Get

        Set(ByVal sRangeLoss2 As String)
            mbDirty = mbDirty OrElse (msRangeLoss2.CompareTo(sRangeLoss2) <> 0)
            msRangeLoss2 = sRangeLoss2
        End Set

    End Property


    Property DoubleRangePrice1() As String _
        Implements IOptionFinderSettings.DoubleRangePrice1
        Get
            Return msDoubleRangePrice1
        End Get

        Set(ByVal sDoubleRangePrice1 As String)
            mbDirty = mbDirty OrElse (msDoubleRangePrice1.CompareTo(sDoubleRangePrice1) <> 0)
            msDoubleRangePrice1 = sDoubleRangePrice1
        End Set

    End Property 'DoubleRangePrice1 As String

    Property DoubleRangeTime1() As String _
        Implements IOptionFinderSettings.DoubleRangeTime1
        Get
            Return msDoubleRangeTime1
        End Get

        Set(ByVal sDoubleRangeTime1 As String)
            mbDirty = mbDirty OrElse (msDoubleRangeTime1.CompareTo(sDoubleRangeTime1) <> 0)
            msDoubleRangeTime1 = sDoubleRangeTime1
        End Set
    End Property 'RangeTime1 As String

    Property DoubleRangePrice2() As String _
        Implements IOptionFinderSettings.DoubleRangePrice2
        Get
            Return msDoubleRangePrice2
        End Get

        Set(ByVal sDoubleRangePrice2 As String)
            mbDirty = mbDirty OrElse (msDoubleRangePrice2.CompareTo(sDoubleRangePrice2) <> 0)
            msDoubleRangePrice2 = sDoubleRangePrice2
        End Set

    End Property 'DoubleRangePrice2 As String

    Property DoubleRangeTime2() As String _
        Implements IOptionFinderSettings.DoubleRangeTime2
        Get
            Return msDoubleRangeTime2
        End Get

        Set(ByVal sDoubleRangeTime2 As String)
            mbDirty = mbDirty OrElse (msDoubleRangeTime2.CompareTo(sDoubleRangeTime2) <> 0)
            msDoubleRangeTime2 = sDoubleRangeTime2
        End Set

    End Property 'RangeTime2 As String

    Property DoubleRangePrice3() As String _
        Implements IOptionFinderSettings.DoubleRangePrice3
        Get
            Return msDoubleRangePrice3
        End Get

        Set(ByVal sDoubleRangePrice3 As String)
            mbDirty = mbDirty OrElse (msDoubleRangePrice3.CompareTo(sDoubleRangePrice3) <> 0)
            msDoubleRangePrice3 = sDoubleRangePrice3
        End Set

    End Property 'DoubleRangePrice3 As String

    Property DoubleRangePrice4() As String _
        Implements IOptionFinderSettings.DoubleRangePrice4
        Get
            Return msDoubleRangePrice4
        End Get

        Set(ByVal sDoubleRangePrice4 As String)
            mbDirty = mbDirty OrElse (msDoubleRangePrice4.CompareTo(sDoubleRangePrice4) <> 0)
            msDoubleRangePrice4 = sDoubleRangePrice4
        End Set

    End Property 'DoubleRangePrice4 As String

    Property ApplyFilters() As Boolean Implements IOptionFinderSettings.ApplyFilters
        Get
            Return mbApplyFilters
        End Get

        Set(ByVal bApplyFilters As Boolean)
            ' A Boolean change in either direction gives a nonzero CompareTo and sets the flag.
            mbDirty = mbDirty OrElse (mbApplyFilters.CompareTo(bApplyFilters) <> 0)
            mbApplyFilters = bApplyFilters
        End Set

    End Property 'ApplyFilters as Boolean

    Property RunAllPlans() As Boolean Implements IOptionFinderSettings.RunAllPlans
        Get
            Return mbRunAllPlans
        End Get

        Set(ByVal bRunAllPlans As Boolean)
            mbDirty = mbDirty OrElse (mbRunAllPlans.CompareTo(bRunAllPlans) <> 0)
            mbRunAllPlans = bRunAllPlans
        End Set

    End Property 'RunAllPlans as Boolean

    Property RiskFixedLoss() As Boolean Implements IOptionFinderSettings.RiskFixedLoss
        Get
            Return mbRiskFixedLoss
        End Get

        Set(ByVal bRiskFixedLoss As Boolean)
            mbDirty = mbDirty OrElse (mbRiskFixedLoss.CompareTo(bRiskFixedLoss) <> 0)
            mbRiskFixedLoss = bRiskFixedLoss
        End Set
    End Property

    '$$01n17 curve labels
    Private Property CurveLabelsPercent() As Boolean _
        Implements IOptionFinderSettings.CurveLabelsPercent
        Get
            ' The curve-label properties are Private, so code outside the class reaches them only
            ' through an IOptionFinderSettings reference, while Clone and CompareTo in this class
            ' use them directly.
            Return mbCurveLabelsPercent
        End Get
        Set(ByVal bCurveLabelsPercent As Boolean)
            mbDirty = mbDirty OrElse (mbCurveLabelsPercent.CompareTo(bCurveLabelsPercent) <> 0)
            mbCurveLabelsPercent = bCurveLabelsPercent
        End Set
    End Property

    Private Property CurveLabelsPoints() As Boolean _
        Implements IOptionFinderSettings.CurveLabelsPoints
        Get
            Return mbCurveLabelsPoints
        End Get
        Set(ByVal bCurveLabelsPoints As Boolean)
            mbDirty = mbDirty OrElse (mbCurveLabelsPoints.CompareTo(bCurveLabelsPoints) <> 0)
            mbCurveLabelsPoints = bCurveLabelsPoints
        End Set
    End Property

    '%%$09R04
    Private Property CurveLabelsTotalGain() As Boolean _
        Implements IOptionFinderSettings.CurveLabelsTotalGain
        Get
            Return mbCurveLabelsTotalGain
        End Get
        Set(ByVal bCurveLabelsTotalGain As Boolean)
            ' The total-gain flag is tracked by Dirty, even though Clone copies its field without
            ' going through this setter.
            mbDirty = mbDirty OrElse (mbCurveLabelsTotalGain.CompareTo(bCurveLabelsTotalGain) <> 0)
            mbCurveLabelsTotalGain = bCurveLabelsTotalGain
        End Set
    End Property


    Property MarginMin() As Double Implements IOptionFinderSettings.MarginMin
        Get
            Return mdMarginMin
        End Get

        Set(ByVal dMarginMin As Double)
            ' Double.CompareTo returns 0 for identical values, so assigning the same margin again
            ' does not mark the instance dirty.
            mbDirty = mbDirty OrElse (mdMarginMin.CompareTo(dMarginMin) <> 0)
            mdMarginMin = dMarginMin
        End Set

    End Property
    Property MarginMax() As Double Implements IOptionFinderSettings.MarginMax
        Get
            Return mdMarginMax
        End Get

        Set(ByVal dMarginMax As Double)
            mbDirty = mbDirty OrElse (mdMarginMax.CompareTo(dMarginMax) <> 0)
            mdMarginMax = dMarginMax
        End Set

    End Property

    Property PriceMin() As Single Implements IOptionFinderSettings.PriceMin
        Get
            Return mfPriceMin
        End Get

        Set(ByVal fPriceMin As Single)
            ' Single comparison is exact, so any change in the stored value, however small, counts
            ' as a change.
            mbDirty = mbDirty OrElse (mfPriceMin.CompareTo(fPriceMin) <> 0)
            mfPriceMin = fPriceMin
        End Set

    End Property
    Property PriceMax() As Single Implements IOptionFinderSettings.PriceMax
        Get
            Return mfPriceMax
        End Get

        Set(ByVal fPriceMax As Single)
            mbDirty = mbDirty OrElse (mfPriceMax.CompareTo(fPriceMax) <> 0)
            mfPriceMax = fPriceMax
        End Set

    End Property

    Property VolumeMin() As Single Implements IOptionFinderSettings.VolumeMin
        Get
            Return mfVolumeMin
        End Get

        Set(ByVal fVolumeMin As Single)
            mbDirty = mbDirty OrElse (mfVolumeMin.CompareTo(fVolumeMin) <> 0)
            mfVolumeMin = fVolumeMin
        End Set

    End Property
    Property VolumeMax() As Single Implements IOptionFinderSettings.VolumeMax
        Get
            Return mfVolumeMax
        End Get

        Set(ByVal fVolumeMax As Single)
            mbDirty = mbDirty OrElse (mfVolumeMax.CompareTo(fVolumeMax) <> 0)
            mfVolumeMax = fVolumeMax
        End Set

    End Property

    Property BidAskSpreadMin() As Single Implements IOptionFinderSettings.BidAskSpreadMin
        Get
            Return mfBASpreadMin
        End Get

        Set(ByVal fBASpreadMin As Single)
            ' The bid-ask spread properties map to the fields whose names use the short BA prefix.
            mbDirty = mbDirty OrElse (mfBASpreadMin.CompareTo(fBASpreadMin) <> 0)
            mfBASpreadMin = fBASpreadMin
        End Set

    End Property
    Property BidAskSpreadMax() As Single Implements IOptionFinderSettings.BidAskSpreadMax
        Get
            Return mfBASpreadMax
        End Get

        Set(ByVal fBASpreadMax As Single)
            mbDirty = mbDirty OrElse (mfBASpreadMax.CompareTo(fBASpreadMax) <> 0)
            mfBASpreadMax = fBASpreadMax
        End Set

    End Property

    Property BidAskSpreadPercentMin() As Single Implements IOptionFinderSettings.BidAskSpreadPercentMin
        Get
            Return mfBASpreadPercentMin
        End Get

        Set(ByVal fBASpreadPercentMin As Single)
            mbDirty = mbDirty OrElse (mfBASpreadPercentMin.CompareTo(fBASpreadPercentMin) <> 0)
            mfBASpreadPercentMin = fBASpreadPercentMin
        End Set

    End Property
    Property BidAskSpreadPercentMax() As Single Implements IOptionFinderSettings.BidAskSpreadPercentMax
        Get
            Return mfBASpreadPercentMax
        End Get

        Set(ByVal fBASpreadPercentMax As Single)
            mbDirty = mbDirty OrElse (mfBASpreadPercentMax.CompareTo(fBASpreadPercentMax) <> 0)
            mfBASpreadPercentMax = fBASpreadPercentMax
        End Set

    End Property

    '%%$09R04 split GainUnitMin/Max and GainTotalValueMin/Max
    '           to account for different values for one unit
    '           and the entire plan
    Private Property GainUnitMin() As Single _
        Implements IOptionFinderSettings.GainUnitMin
        Get
            ' The gain properties are Private, like the curve-label ones, and are reachable from
            ' outside only through the interface.
            Return mfGainUnitMin
        End Get

        Set(ByVal fGainUnitMin As Single)
            mbDirty = mbDirty OrElse (mfGainUnitMin.CompareTo(fGainUnitMin) <> 0)
            mfGainUnitMin = fGainUnitMin
        End Set

    End Property

    Private Property GainUnitMax() As Single _
        Implements IOptionFinderSettings.GainUnitMax
        Get
            Return mfGainUnitMax
        End Get

        Set(ByVal fGainUnitMax As Single)
            mbDirty = mbDirty OrElse (mfGainUnitMax.CompareTo(fGainUnitMax) <> 0)
            mfGainUnitMax = fGainUnitMax
        End Set

    End Property

    Private Property GainTotalValueMin() As Single _
        Implements IOptionFinderSettings.GainTotalValueMin
        Get
            Return mfGainTotalValueMin
        End Get

        Set(ByVal fGainTotalValueMin As Single)
            mbDirty = mbDirty OrElse (mfGainTotalValueMin.CompareTo(fGainTotalValueMin) <> 0)
            mfGainTotalValueMin = fGainTotalValueMin
        End Set

    End Property

    Private Property GainTotalValueMax() As Single _
        Implements IOptionFinderSettings.GainTotalValueMax
        Get
            Return mfGainTotalValueMax
        End Get

        Set(ByVal fGainTotalValueMax As Single)
            mbDirty = mbDirty OrElse (mfGainTotalValueMax.CompareTo(fGainTotalValueMax) <> 0)
            mfGainTotalValueMax = fGainTotalValueMax
        End Set

    End Property
    '%%$09R04 split GainUnit and GainTotalValue section end

    Property IVMin() As Single Implements IOptionFinderSettings.IVMin
        Get
            Return mfIVMin
        End Get

        Set(ByVal fIVMin As Single)
            ' The IV bounds are tracked like the other filter bounds and are written by all three
            ' channels.
            mbDirty = mbDirty OrElse (mfIVMin.CompareTo(fIVMin) <> 0)
            mfIVMin = fIVMin
        End Set

    End Property
    Property IVMax() As Single Implements IOptionFinderSettings.IVMax
        Get
            Return mfIVMax
        End Get

        Set(ByVal fIVMax As Single)
            mbDirty = mbDirty OrElse (mfIVMax.CompareTo(fIVMax) <> 0)
            mfIVMax = fIVMax
        End Set

    End Property

    ''' <summary>
    ''' Friend, so code in the same assembly can use it directly, and other code only through the
    ''' interface. This is the only loss amount whose changes set Dirty.
    ''' </summary>
    Friend Property LossAmount() As Double Implements IOptionFinderSettings.LossAmount
        Get
            Return mdLossAmount
        End Get

        Set(ByVal dLossAmount As Double)
            mbDirty = mbDirty OrElse (mdLossAmount.CompareTo(dLossAmount) <> 0)
            mdLossAmount = dLossAmount
        End Set

    End Property
    ''' <summary>
    ''' Changes here leave Dirty untouched, but CompareTo still compares this value, so a caller
    ''' that checks CompareTo sees the change while Dirty does not. Load overwrites it with
    ''' LossAmount.
    ''' </summary>
    Property AdjustedLossAmount1() As Double Implements IOptionFinderSettings.AdjustedLossAmount1
        '%%$07R27 these are adjusted LossAmounts
        Get
            Return mdAdjustedLossAmount1
        End Get

        Set(ByVal dAdjustedLossAmount1 As Double)
            'do not report dirty
            mdAdjustedLossAmount1 = dAdjustedLossAmount1
        End Set

    End Property
    ''' <summary>
    ''' Same behaviour as AdjustedLossAmount1: it is seeded from LossAmount by Load, streamed by
    ''' ToBinary, and left out of the ini file.
    ''' </summary>
    Property AdjustedLossAmount2() As Double Implements IOptionFinderSettings.AdjustedLossAmount2
        '%%$07R27 these are adjusted LossAmounts
        Get
            Return mdAdjustedLossAmount2
        End Get

        Set(ByVal dAdjustedLossAmount2 As Double)
            'do not report dirty
            mdAdjustedLossAmount2 = dAdjustedLossAmount2
        End Set

    End Property

    '%%$04R15 input parameters for IV calculation
    Property IVMultiplier() As Single Implements IOptionFinderSettings.IVMultiplier
        Get
            Return mfIVMultiplier
        End Get

        Set(ByVal fIVMultiplier As Single)
            'do not report dirty
            mfIVMultiplier = fIVMultiplier
        End Set

    End Property
    Property CalcMarginMax() As Double Implements IOptionFinderSettings.CalcMarginMax
        Get
            Return mdCalcMarginMax
        End Get
        Set(ByVal dCalcMarginMax As Double)
            ' Tracked by Dirty and saved under the CalcMarginMax key.
            mbDirty = mbDirty OrElse (mdCalcMarginMax.CompareTo(dCalcMarginMax) <> 0)
            mdCalcMarginMax = dCalcMarginMax
        End Set
    End Property
    Property CalcRiskMax() As Double Implements IOptionFinderSettings.CalcRiskMax
        Get
            Return mdCalcRiskMax
        End Get
        Set(ByVal dCalcRiskMax As Double)
            ' Tracked by Dirty and saved under the CalcRiskMax key.
            mbDirty = mbDirty OrElse (mdCalcRiskMax.CompareTo(dCalcRiskMax) <> 0)
            mdCalcRiskMax = dCalcRiskMax
        End Set
    End Property
    Property MaxPriceAtExpiration() As Single Implements IOptionFinderSettings.MaxPriceAtExpiration
        Get
            Return mfMaxPriceAtExpiration
        End Get
        Set(fMaxPriceAtExpiration As Single)
            ' Tracked by Dirty and saved under the shorter MaxPriceAtExp key.
            mbDirty = mbDirty OrElse (mfMaxPriceAtExpiration.CompareTo(fMaxPriceAtExpiration) <> 0)
            mfMaxPriceAtExpiration = fMaxPriceAtExpiration
        End Set
    End Property
    ''' <summary>Whether the finder's filter box starts checked (the filters the settings apply).</summary>
    Friend ReadOnly Property DefaultApplyFilters() As Boolean
        Get
            ' Reads the same field as ApplyFilters but has no setter and is not part of the
            ' interface.
            Return mbApplyFilters
        End Get
    End Property

    Property OptionFinderDirection() As IOptionFinderSettings.enuOptionFinderDirection _
        Implements IOptionFinderSettings.OptionFinderDirection
        Get
            Return mnOptionFinderDirection
        End Get
        Set(nOptionFinderDirection As IOptionFinderSettings.enuOptionFinderDirection)
            ' Enum CompareTo compares underlying values, so only switching to a different member
            ' marks the instance dirty.
            mbDirty = mbDirty OrElse (mnOptionFinderDirection.CompareTo(nOptionFinderDirection) <> 0)
            mnOptionFinderDirection = nOptionFinderDirection
        End Set
    End Property

    Property OptionLabelJustify() As IOptionFinderSettings.enuOptionLabelJustify _
        Implements IOptionFinderSettings.OptionLabelJustify
        Get
            Return mnOptionLabelJustify
        End Get
        Set(nOptionLabelJustify As IOptionFinderSettings.enuOptionLabelJustify)
            ' Tracked by Dirty and saved to the ini file, but not written to the binary stream.
            mbDirty = mbDirty OrElse (mnOptionLabelJustify.CompareTo(nOptionLabelJustify) <> 0)
            mnOptionLabelJustify = nOptionLabelJustify
        End Set
    End Property

    '$$04R18 avoid unnecessary saves of settings
    ReadOnly Property Dirty() As Boolean _
        Implements IOptionFinderSettings.Dirty
        Get
            ' True when any tracked setter changed a value since construction or the last Load or
            ' completed Save. FromBinary and the setters that do not report dirty never change it.
            Return mbDirty
        End Get
    End Property


End Class 'Settings class
