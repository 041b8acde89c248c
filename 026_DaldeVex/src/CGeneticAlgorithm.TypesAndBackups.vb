' Defines the settings and enumeration types that the genetic algorithm class shares with its
' callers, and keeps backup copies of its Jet database tables. RestoreTables rebuilds the live
' genes, grid and rules tables from their "_Copy" tables and re-reads the gene counts.
' DeleteBackupTables removes those copies. Both work through CopyTable and DeleteTable, and each
' of those opens its own connection to the database at msPath. Numbered rules tables are walked
' upward from the unnumbered first one until a name is missing, and a small companion class
' forwards error-log setup and filtering to modOTError.
Option Strict On
Option Explicit On

Imports CallaRo
Imports System
Imports System.IO
Imports PelviLix
Imports System.Runtime.Serialization

Partial Public Class CGeneticAlgorithm
    Implements ISerializable

#Region " Public Types "
    ''' <summary>
    ''' Callback signature for passing a single status string to whoever handles progress messages.
    ''' </summary>
    Public Delegate Sub UpdateStatusEventHandler(ByVal sStatus As String)

    ''' <summary>
    ''' Each limit is a pair of an enable flag and a threshold, so a threshold only matters when its
    ''' flag is set. The value is normally fixed at construction. Only MinHitRate, DesiredSignals
    ''' and AutomaticAdjustment can be changed later, and because this is a Structure, setting them
    ''' on a copy leaves the original unchanged.
    ''' </summary>
    Public Structure TypeGALookup
        Private bMinAPR As Boolean			' Minimum APR to trade
        Private fMinAPR As Single
        Private bMinPPT As Boolean			' Minimum PPT to trade
        Private fMinPPT As Single
        Private bMinHitRate As Boolean		' Minimum win rate to trade
        Private fMinHitRate As Single
        Private bMinHits As Boolean
        Private nMinHits As Integer
        Private bMaxDeviation As Boolean
        Private fMaxDeviation As Single
        Private bMinSNR As Boolean
        Private fMinSNR As Single			' Minimum Signal to Noise ratio
        Private bMinWildersRisk As Boolean
        Private fMinWildersRisk As Single
        Private bMinExcursion As Boolean
        Private fMinExcursion As Single
        Private bMinBarsInTrade As Boolean
        Private fMinBarsInTrade As Single
        Private bMaxBarsInTrade As Boolean
        Private fMaxBarsInTrade As Single
        Private bMinNumActiveGenes As Boolean
        Private nMinNumActiveGenes As Integer
        Private bMaxNumActiveGenes As Boolean
        Private nMaxNumActiveGenes As Integer
        Private bMinUniqueness As Boolean	' Minimum Uniqueness to trade
        Private fMinUniqueness As Single	' Minimum Uniqueness to trade
        Private bAutomaticAdjustment As Boolean
        Private nAutomaticMetric As enuGALookupType
        Private fDesiredSignals As Single
        ''' <summary>
        ''' Arguments come in flag-then-value pairs in the same order as the fields, ending with the
        ''' automatic-adjustment flag, its metric and the desired signal count. fUniqueness is
        ''' stored into fMinUniqueness.
        ''' </summary>
        Public Sub New(ByVal bMinAPR As Boolean, ByVal fMinAPR As Single, ByVal bMinPPT As Boolean, ByVal fMinPPT As Single, ByVal bMinHitRate As Boolean, ByVal fMinHitRate As Single, ByVal bMinHits As Boolean, ByVal nMinHits As Integer, ByVal bMaxDeviation As Boolean, ByVal fMaxDeviation As Single, ByVal bMinSNR As Boolean, ByVal fMinSNR As Single, ByVal bMinWildersRisk As Boolean, ByVal fMinWildersRisk As Single, ByVal bMinExcursion As Boolean, ByVal fMinExcursion As Single, ByVal bMinBarsInTrade As Boolean, ByVal fMinBarsInTrade As Single, ByVal bMaxBarsInTrade As Boolean, ByVal fMaxBarsInTrade As Single, ByVal bMinNumActiveGenes As Boolean, ByVal nMinNumActiveGenes As Integer, ByVal bMaxNumActiveGenes As Boolean, ByVal nMaxNumActiveGenes As Integer, ByVal bMinUniqueness As Boolean, ByVal fUniqueness As Single, ByVal bAutomaticAdjustment As Boolean, ByVal nAutomaticMetric As enuGALookupType, ByVal fDesiredSignals As Single)
            Me.bMinAPR = bMinAPR
            Me.fMinAPR = fMinAPR
            Me.bMinPPT = bMinPPT
            Me.fMinPPT = fMinPPT
            Me.bMinHitRate = bMinHitRate
            Me.fMinHitRate = fMinHitRate
            Me.bMinHits = bMinHits
            Me.nMinHits = nMinHits
            Me.bMaxDeviation = bMaxDeviation
            Me.fMaxDeviation = fMaxDeviation
            Me.bMinSNR = bMinSNR
            Me.fMinSNR = fMinSNR
            Me.bMinWildersRisk = bMinWildersRisk
            Me.fMinWildersRisk = fMinWildersRisk
            Me.bMinExcursion = bMinExcursion
            Me.fMinExcursion = fMinExcursion
            Me.bMinBarsInTrade = bMinBarsInTrade
            Me.fMinBarsInTrade = fMinBarsInTrade
            Me.bMaxBarsInTrade = bMaxBarsInTrade
            Me.fMaxBarsInTrade = fMaxBarsInTrade
            Me.bMinNumActiveGenes = bMinNumActiveGenes
            Me.nMinNumActiveGenes = nMinNumActiveGenes
            Me.bMaxNumActiveGenes = bMaxNumActiveGenes
            Me.nMaxNumActiveGenes = nMaxNumActiveGenes
            Me.bMinUniqueness = bMinUniqueness
            Me.fMinUniqueness = fUniqueness
            Me.bAutomaticAdjustment = bAutomaticAdjustment
            Me.nAutomaticMetric = nAutomaticMetric
            Me.fDesiredSignals = fDesiredSignals
        End Sub
        Public ReadOnly Property MinPPT() As Single
            Get
                MinPPT = fMinPPT
            End Get
        End Property
        Public ReadOnly Property MinAPR() As Single
            Get
                MinAPR = fMinAPR
            End Get
        End Property
        Public ReadOnly Property MinHits() As Integer
            Get
                MinHits = nMinHits
            End Get
        End Property
        Public ReadOnly Property MinUniqueness() As Single
            Get
                MinUniqueness = fMinUniqueness
            End Get
        End Property
        ''' <summary>
        ''' Writable, unlike most thresholds, so the hit-rate limit can be changed after the
        ''' structure is built.
        ''' </summary>
        Public Property MinHitRate() As Single
            Get
                MinHitRate = fMinHitRate
            End Get
            Set(ByVal Value As Single)
                fMinHitRate = Value
            End Set
        End Property
        Public ReadOnly Property MaxDeviation() As Single
            Get
                MaxDeviation = fMaxDeviation
            End Get
        End Property
        Public ReadOnly Property MinNumActiveGenes() As Integer
            Get
                MinNumActiveGenes = nMinNumActiveGenes
            End Get
        End Property
        Public ReadOnly Property MaxNumActiveGenes() As Integer
            Get
                MaxNumActiveGenes = nMaxNumActiveGenes
            End Get
        End Property
        Public ReadOnly Property MinBarsInTrade() As Single
            Get
                MinBarsInTrade = fMinBarsInTrade
            End Get
        End Property
        Public ReadOnly Property MaxBarsInTrade() As Single
            Get
                MaxBarsInTrade = fMaxBarsInTrade
            End Get
        End Property
        Public ReadOnly Property MinSNR() As Single
            Get
                MinSNR = fMinSNR
            End Get
        End Property
        Public ReadOnly Property MinExcursion() As Single
            Get
                MinExcursion = fMinExcursion
            End Get
        End Property
        Public ReadOnly Property MinWildersRisk() As Single
            Get
                MinWildersRisk = fMinWildersRisk
            End Get
        End Property
        ''' <summary>
        ''' Writable target count kept beside AutomaticMetric; the structure itself never reads it.
        ''' </summary>
        Public Property DesiredSignals() As Single
            Get
                DesiredSignals = fDesiredSignals
            End Get
            Set(ByVal Value As Single)
                fDesiredSignals = Value
            End Set
        End Property

        Public ReadOnly Property EnableMinPPT() As Boolean
            Get
                EnableMinPPT = bMinPPT
            End Get
        End Property
        Public ReadOnly Property EnableMinAPR() As Boolean
            Get
                EnableMinAPR = bMinAPR
            End Get
        End Property
        Public ReadOnly Property EnableMinHits() As Boolean
            Get
                EnableMinHits = bMinHits
            End Get
        End Property
        Public ReadOnly Property EnableMinUniqueness() As Boolean
            Get
                EnableMinUniqueness = bMinUniqueness
            End Get
        End Property
        Public ReadOnly Property EnableMinHitRate() As Boolean
            Get
                EnableMinHitRate = bMinHitRate
            End Get
        End Property
        Public ReadOnly Property EnableMaxDeviation() As Boolean
            Get
                EnableMaxDeviation = bMaxDeviation
            End Get
        End Property
        Public ReadOnly Property EnableMinNumActiveGenes() As Boolean
            Get
                EnableMinNumActiveGenes = bMinNumActiveGenes
            End Get
        End Property
        Public ReadOnly Property EnableMaxNumActiveGenes() As Boolean
            Get
                EnableMaxNumActiveGenes = bMaxNumActiveGenes
            End Get
        End Property
        Public ReadOnly Property EnableMinBarsInTrade() As Boolean
            Get
                EnableMinBarsInTrade = bMinBarsInTrade
            End Get
        End Property
        Public ReadOnly Property EnableMaxBarsInTrade() As Boolean
            Get
                EnableMaxBarsInTrade = bMaxBarsInTrade
            End Get
        End Property
        Public ReadOnly Property EnableMinSNR() As Boolean
            Get
                EnableMinSNR = bMinSNR
            End Get
        End Property
        Public ReadOnly Property EnableMinWildersRisk() As Boolean
            Get
                EnableMinWildersRisk = bMinWildersRisk
            End Get
        End Property
        Public ReadOnly Property EnableMinExcursion() As Boolean
            Get
                EnableMinExcursion = bMinExcursion
            End Get
        End Property
        ''' <summary>
        ''' Writable, so the automatic-adjustment switch can be turned on or off without rebuilding
        ''' the structure.
        ''' </summary>
        Public Property AutomaticAdjustment() As Boolean
            Get
                AutomaticAdjustment = bAutomaticAdjustment
            End Get
            Set(ByVal Value As Boolean)
                bAutomaticAdjustment = Value
            End Set
        End Property
        Public ReadOnly Property AutomaticMetric() As enuGALookupType
            Get
                AutomaticMetric = nAutomaticMetric
            End Get
        End Property
    End Structure

    ''' <summary>
    ''' The first thirteen members number 0 to 12 in order, and every alias reuses one of those
    ''' values. For example, BarsInTrade equals enuMinBIT, which is 11, so a Select Case on either
    ''' name matches both.
    ''' </summary>
    Public Enum enuGALookupType
        enuPPT
        enuHR
        enuAPR
        enuHits
        enuStDev
        enuUniqueness
        enuSNR
        enuExcursion
        enuWildersRisk
        enuMinActiveGenes
        enuMaxActiveGenes
        enuMinBIT
        enuMaxBIT
        ' Other names 100's GA Signals block gives the metrics above (the bars in trade are the
        ' minimum's; its hit rate, the one it keeps from a custom hit rate, is enuAbsHit)
        PPT = enuPPT
        HitRate = enuHR
        enuAbsHit = enuHR
        APR = enuAPR
        Hits = enuHits
        Deviation = enuStDev
        SNR = enuSNR
        Excursion = enuExcursion
        WildersRisk = enuWildersRisk
        BarsInTrade = enuMinBIT
        ' Metrics of their own that the block names, which no constraint of the GA measures
        Accuracy = 13
        ProfitFactor = 14
        SumPL = 15
        NoSignals = 16
        ' No metric (rules loaded with no adjustment)
        glNone = -1
    End Enum


    ''' <summary>
    ''' Members run from 0 (enuProfit) to 7 (enuEquityCurve), and each alias shares a value. For
    ''' example, Formula and VBATarget are both 6, the same as enuOmniLanguageFormula.
    ''' </summary>
    Public Enum enuFitnessType
        enuProfit
        enuAPR
        enuHitRate
        enuSignalToNoise
        enuExcursion
        enuWildersRisk
        enuOmniLanguageFormula
        enuEquityCurve
        ' Other names 100's GA Signals block gives them (the formula is its VBA target)
        ProfitPerTrade = enuProfit
        APR = enuAPR
        HitRate = enuHitRate
        Neural_SignalToNoise = enuSignalToNoise
        Excursion = enuExcursion
        WilderRisk = enuWildersRisk
        Formula = enuOmniLanguageFormula
        VBATarget = enuOmniLanguageFormula
        EquityCurve = enuEquityCurve
    End Enum

    ''' <summary>
    ''' Only three distinct values exist: 0 for both sides, 1 for longs and 2 for shorts. Each alias
    ''' maps onto one of them.
    ''' </summary>
    Public Enum enuRunFor
        enuBoth
        enuLongs
        enuShorts
        ' Other names 100's GA Signals block gives them
        Both = enuBoth
        Longs = enuLongs
        [Long] = enuLongs
        RunLong = enuLongs
        Shorts = enuShorts
        [Short] = enuShorts
        RunShort = enuShorts
        ' Other names 076's profiles give them
        All = enuBoth
        LongTerm = enuLongs
        ShortTerm = enuShorts
    End Enum

    ''' <summary>
    ''' Numbering starts at 1, so a variable left at its default of 0 matches no gene type.
    ''' </summary>
    Public Enum enuGeneType
        enuBinary = 1
        enuTrinary
        enuContinuous
        enuSymbol
        enuGroup
        ' The continuous (floating-point) type under the name LoadGrid gives it
        GT_FLOAT = enuContinuous
        ' The names 100's GA Signals block gives the nominal, ordinal and quantitative types, and
        ' two types of its own (its date and dollar-index genes)
        Categorical = enuBinary
        Ordinal = enuTrinary
        Quantitative = enuContinuous
        ''' <summary>
        ''' 6 and 7 continue after enuGroup (5), so these two types stay distinct from the five base
        ''' types.
        ''' </summary>
        [Date] = 6
        DollarIndex = 7
    End Enum

    ''' <summary>
    ''' Steps run from 0 (daily) to 5 (yearly), and eLandMarks takes the next free value, 6.
    ''' </summary>
    Public Enum enuDynamicStepType
        enuDaily
        enuWeekly
        enuMonthly
        enuQuarterly
        enuBiyearly
        enuYearly
        ' Other names 100's GA Signals block gives the steps, and its step at landmarks
        enuEDST_Daily = enuDaily
        enuEDST_Weekly = enuWeekly
        enuEDST_Monthly = enuMonthly
        enuEDST_Quarterly = enuQuarterly
        enuEDST_HalfYear = enuBiyearly
        enuEDST_Yearly = enuYearly
        eLandMarks = 6
    End Enum

#End Region '" Public Types "

#Region " Private Enums "
    ''' <summary>
    ''' Values 0 to 3 in declaration order.
    ''' </summary>
    Private Enum enuTuningMode
        enuRegular
        enuHitsHR
        enuHitsHRRatchet
        ' The default that LoadInternalSettings names for ARM6.ini's TuningMethod; DoTuning has no
        ' case for it, so it tunes nothing
        enuWeighted
    End Enum
#End Region

#Region " Public Constants "
    ''' <summary>
    ''' The table suffixes (GENES_TABLE, LONG/SHORT_RULES_TABLE, LONG/SHORT_GRID_TABLE) are appended
    ''' to msName. Backup copies add "_Copy" after the suffix, and rules tables after the first
    ''' also insert their number before "_Copy".
    ''' </summary>
#End Region

#Region " Backup Tables "
    ''' <summary>
    ''' Each flag restores one family of tables from its "_Copy" backups. Gene counts are re-read
    ''' and written to the ini even when bGenes is False, and rules tables are rebuilt with those
    ''' counts, so the genes step must come first.
    ''' </summary>
    Public Sub RestoreTables(ByVal bGenes As Boolean, ByVal bGrid As Boolean, ByVal bRules As Boolean)
        ' When no backup exists, the method exits before touching any live table or the ini file.
        If Not BackupTableExists() Then Exit Sub
        Dim sSQL As String
        Dim bLongKB As Boolean, bShortKB As Boolean, bBothKB As Boolean, bCopied As Boolean
        Dim nTable As Integer, nNumLongGenes As Integer, nNumShortGenes As Integer
        Using oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
            oConn.Open()
            If bGenes Then
                ' The live genes table is dropped and recreated empty before the backup rows are
                ' copied in, so no stale genes survive the restore.
                sSQL = "DROP TABLE [" & modDBUtils.SQLFixup(msName & GENES_TABLE) & "]"
                oConn.ExecuteNonQuery(sSQL)
                CreateGAGenesTable(oConn, msName, GENES_TABLE, True)
                CopyTable(oConn, msName & "_GAGenes_Copy", msName & GENES_TABLE, False)
            End If
            ' The total count is cached in mnNumGenes and saved under GASettings/NoOfGenes, so
            ' later readers see the restored number.
            mnNumGenes = CShort(GetNumGenes(oConn, True, True))
            Using oIni As New CIni(msPath, msName)
                oIni.SaveData("GASettings", "NoOfGenes", CInt(mnNumGenes))
            End Using
            ' The per-side counts are read on this connection before it closes, then used below to
            ' size the long and short rules tables.
            nNumLongGenes = GetNumGenes(oConn, True, False)
            nNumShortGenes = GetNumGenes(oConn, False, True)
            oConn.Close()
        End Using
        If bGrid Then
            ' Each side's grid is rebuilt only when CheckGridTable reports true for it. The grid
            ' copy is then appended into the freshly created, empty table.
            If CheckGridTable(True) Then
                DeleteGridTable(True)
                CreateGridTable(True)
                CopyTable(msName & "_Grid-L_Copy", msName & LONG_GRID_TABLE, False)
            End If
            If CheckGridTable(False) Then
                DeleteGridTable(False)
                CreateGridTable(False)
                CopyTable(msName & "_Grid-S_Copy", msName & SHORT_GRID_TABLE, False)
            End If
        End If
        If bRules Then
            ' The long and short flags set here decide which sides' rules are restored.
            CheckKBs(bLongKB, bShortKB, bBothKB)
            If bLongKB Then
                ' Only the first, unnumbered rules table is created with the gene-count layout.
                ' Numbered tables that don't yet exist are created by the SELECT INTO in
                ' CopyTable.
                CreateRulesTable(True, nNumLongGenes, True)
                nTable = 1
                ' Do...Loop While always tries the unnumbered table first and stops at the first
                ' number whose backup is missing.
                Do
                    ' Table 1 gets no number, while later tables do. For example, with nTable = 2,
                    ' msName & LONG_RULES_TABLE & "2_Copy" is copied into msName &
                    ' LONG_RULES_TABLE & "2". Because overwrite is off, rows are appended when the
                    ' target already exists.
                    bCopied = CopyTable(msName & LONG_RULES_TABLE & If(nTable > 1, nTable.ToString(), "") & "_Copy", msName & LONG_RULES_TABLE & If(nTable > 1, nTable.ToString(), ""), False)
                    nTable += 1
                Loop While bCopied
            End If
            If bShortKB Then
                CreateRulesTable(False, nNumShortGenes, True)
                nTable = 1
                Do
                    bCopied = CopyTable(msName & SHORT_RULES_TABLE & If(nTable > 1, nTable.ToString(), "") & "_Copy", msName & SHORT_RULES_TABLE & If(nTable > 1, nTable.ToString(), ""), False)
                    nTable += 1
                Loop While bCopied
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only the "_Copy" backups are removed, and each call opens its own connection. Backups that
    ''' don't exist are skipped silently.
    ''' </summary>
    Public Sub DeleteBackupTables(ByVal bGenes As Boolean, ByVal bGrid As Boolean, ByVal bRules As Boolean)
        If bGenes Then DeleteTable(msName & "_GAGenes_Copy")
        If bGrid Then
            DeleteTable(msName & "_Grid-L_Copy")
            DeleteTable(msName & "_Grid-S_Copy")
        End If
        If bRules Then
            Dim nTable As Integer = 1
            ' Deletes numbered backups upward from the unnumbered one and stops at the first
            ' missing name. If table 2's copy is absent, copies 3 and later are left in place.
            Do While DeleteTable(msName & LONG_RULES_TABLE & If(nTable > 1, nTable.ToString(), "") & "_Copy")
                nTable += 1
            Loop
            nTable = 1
            Do While DeleteTable(msName & SHORT_RULES_TABLE & If(nTable > 1, nTable.ToString(), "") & "_Copy")
                nTable += 1
            Loop
        End If
    End Sub

    ''' <summary>
    ''' Convenience overload that opens a connection to msPath just for this one copy and returns
    ''' the core overload's result.
    ''' </summary>
    Private Function CopyTable(ByVal sOldTable As String, ByVal sNewTable As String, ByVal bForceOverwrite As Boolean) As Boolean
        Dim bResult As Boolean
        Using oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
            oConn.Open()
            bResult = CopyTable(oConn, sOldTable, sNewTable, bForceOverwrite)
            oConn.Close()
        End Using
        Return bResult
    End Function

    ''' <summary>
    ''' Returns False and changes nothing when the source table doesn't exist. Otherwise it copies
    ''' every row and returns True.
    ''' </summary>
    Private Function CopyTable(ByVal oConn As CADOConnection, ByVal sOldTable As String, ByVal sNewTable As String, ByVal bForceOverwrite As Boolean) As Boolean
        If oConn.TableExists(sOldTable) Then
            Dim sSQL As String
            ' Forcing overwrite drops the destination, so the SELECT INTO below recreates it with
            ' the source's exact columns.
            If bForceOverwrite AndAlso oConn.TableExists(sNewTable) Then
                sSQL = "DROP TABLE [" & modDBUtils.SQLFixup(sNewTable) & "]"
                oConn.ExecuteNonQuery(sSQL)
            End If
            ' An existing destination receives the rows by INSERT ... SELECT *, which requires its
            ' columns to line up with the source's.
            If oConn.TableExists(sNewTable) Then
                sSQL = "INSERT INTO [" & modDBUtils.SQLFixup(sNewTable) & "] SELECT * FROM [" & modDBUtils.SQLFixup(sOldTable) & "]"
            Else
                ' SELECT INTO creates the destination table from the source. The bracketed names
                ' allow hyphenated names such as "_Grid-L_Copy".
                sSQL = "SELECT * INTO [" & modDBUtils.SQLFixup(sNewTable) & "] FROM [" & modDBUtils.SQLFixup(sOldTable) & "]"
            End If
            oConn.ExecuteNonQuery(sSQL)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns True only when the table existed and was dropped, so callers can loop until the
    ''' first missing name.
    ''' </summary>
    Private Function DeleteTable(ByVal sTable As String) As Boolean
        Dim sSQL As String
        Using oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
            oConn.Open()
            If oConn.TableExists(sTable) Then
                sSQL = "DROP TABLE [" & modDBUtils.SQLFixup(sTable) & "]"
                oConn.ExecuteNonQuery(sSQL)
                ' Returning inside the Using block still disposes the connection.
                Return True
            End If
            oConn.Close()
        End Using
        Return False
    End Function
#End Region

End Class
''' <summary>
''' Thin wrapper that exposes modOTError's logging setup, error flag and exception filters to
''' callers of the library.
''' </summary>
Public Class CGeneticAlgorithmLib
    Public Sub InitError(ByVal sPath As String, ByVal sLogFileName As String)
        modOTError.InitError(sPath, sLogFileName)
    End Sub
    Public Function ErrorOccurred() As Boolean
        ErrorOccurred = modOTError.ErrorOccurred
    End Function
    Public Sub ResetError()
        modOTError.ResetError()
    End Sub

    ''' <summary>
    ''' Always raises, so it never returns normally. The error number tells a handler which case was
    ''' requested.
    ''' </summary>
    Public Sub TestErrorHandling(ByVal bErrorHasBeenSolved As Boolean)
        Const sPROCEDURE_NAME As String = "CVotingEngineLib.TestErrorHandling"
        ' Raising throwable error
        If bErrorHasBeenSolved Then
            ' -1 is raised when bErrorHasBeenSolved is True and -2 otherwise, with sPROCEDURE_NAME
            ' as the error source.
            Err.Raise(-1, sPROCEDURE_NAME, "Testing error handling")
        Else
            Err.Raise(-2, sPROCEDURE_NAME, "Testing error handling")
        End If
    End Sub
    Public Sub AddFilterException(ByVal sExceptionTypeName As String)
        modOTError.AddFilterException(sExceptionTypeName)
    End Sub
    ''' <summary>
    ''' Overload that passes an error number along with the exception type name, so the filter can
    ''' be narrowed to that number.
    ''' </summary>
    Public Sub AddFilterException(ByVal sExceptionTypeName As String, ByVal nErrorNr As Integer)
        modOTError.AddFilterException(sExceptionTypeName, nErrorNr)
    End Sub
End Class
