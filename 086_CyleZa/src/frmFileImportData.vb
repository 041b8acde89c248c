' Collects the settings for importing bar data from one file or from a folder of files: symbol,
' country, exchange, symbol type, periodicity, compression, time zone and date range. The
' constructor fills the lists that need nothing external, and InitForm must come next because it
' supplies the trade period manager, data provider manager and ini store that the time zone and
' exchange lists, LoadSettings and SaveSettings rely on. OK runs ValidateData and only then marks
' the form for saving, so SaveSettings writes nothing after Cancel or a rejected OK. Resolve looks
' the typed symbol up, or registers it as new, and fills country, exchange, time zone and type
' from the result. The Advanced button edits moAdvancedSettings in a second dialog, which also
' decides whether those settings are saved.
Imports CallaRo
Imports DorteZo


Public Class frmFileImportData
    Inherits frmBase
    ''' <summary>
    ''' Source of the time zone manager, exchange list, default exchange and trade period
    ''' references; InitForm must set it before any exchange or time zone list is built.
    ''' </summary>
    Private moTradePeriodMgr As PelviLix.ITradePeriodMgr
    Private moDPMgr As IOTDPMgr
    ''' <summary>
    ''' Advanced options read by LoadSettings, edited through the Advanced dialog, written by
    ''' SaveAdvancedSettings and exposed through AdvancedSettings.
    ''' </summary>
    Private moAdvancedSettings As modGeneral.FileImportAdvancedSettings
    ''' <summary>
    ''' Last symbol found by Resolve, or the fields copied in after adding a new symbol;
    ''' FillResolvedSymbolInfo reads from it.
    ''' </summary>
    Private moSymbolResolved As tSymbol
    ''' <summary>
    ''' Cleared when Resolve fails or FillSymbolType cannot place the type; ValidateData rejects the
    ''' form while it is False without showing a further message.
    ''' </summary>
    Private mbValidData As Boolean
    ''' <summary>
    ''' True only after OK passes ValidateData; Cancel and each OK attempt clear it first, so
    ''' SaveSettings skips a form that was not accepted.
    ''' </summary>
    Private mbSaveSettings As Boolean
    ''' <summary>
    ''' Set from the Advanced dialog's result and reset by InitForm, so advanced settings are
    ''' written only when that dialog asked for it.
    ''' </summary>
    Private mbSaveAdvancedSettings As Boolean
    Private moIni As PelviLix.CIni

    ''' <summary>
    ''' LoadSettings and SaveSettings must use the same section and key names, or saved values come
    ''' back as defaults.
    ''' </summary>
    Private Const INI_SECTION_ADVANCED As String = "FileImportAdvanced"
    Private Const INI_SECTION As String = "FileImport"

    ''' <summary>
    ''' Only the periodicity and symbol type lists are filled here; the time zone and exchange lists
    ''' need the trade period manager and wait for InitForm.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        InitCmbPeriodicity()

        InitCmbSymbolType()
    End Sub

    ''' <summary>
    ''' Order matters: moTradePeriodMgr is assigned before InitCmbTimeZone and InitCmbExchange
    ''' because both read it.
    ''' </summary>
    Public Sub InitForm(ByVal oTradePeriodMgr As PelviLix.ITradePeriodMgr,
                        ByVal oDpMgr As IOTDPMgr, ByVal oIni As PelviLix.CIni)
        moTradePeriodMgr = oTradePeriodMgr
        InitCmbTimeZone()
        InitCmbExchange()
        moDPMgr = oDpMgr
        ' FindString returns -1 when no item starts with this text, which leaves no country
        ' selected.
        cmbCountry.SelectedIndex = cmbCountry.FindString("US - UNITED STATES")
        mbValidData = True
        mbSaveAdvancedSettings = False
        optSingleFile.Select()
        ' LoadSettings and SaveSettings read and write through this ini object, so neither may run
        ' before InitForm.
        moIni = oIni
    End Sub

    ''' <summary>
    ''' Replaces each caption with its translation from modLocalize.TL; the ampersand marks the
    ''' access key letter.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        Me.Text = modLocalize.TL("File Import Data")
        lblSymbol.Text = modLocalize.TL("Symbol :")
        lblSymbolType.Text = modLocalize.TL("Symbol Type :")
        lblPeriodicity.Text = modLocalize.TL("Data Periodicity :")
        optSingleFile.Text = modLocalize.TL("Import One File:")
        optMultipleFiles.Text = modLocalize.TL("Import Multiple Files:")
        lblExchange.Text = modLocalize.TL("Exchange :")
        lblCountry.Text = modLocalize.TL("Country :")
        lblCompression.Text = modLocalize.TL("Data Compression :")
        cmdAdvanced.Text = modLocalize.TL("&Advanced")
        cmdCancel.Text = modLocalize.TL("&Cancel")
        cmdOk.Text = modLocalize.TL("&OK")
        cmdResolveSymbol.Text = modLocalize.TL("Resolve")

        ToolTip1.SetToolTip(cmdAdvanced, "The advanced settings")
        ToolTip1.SetToolTip(cmdBrowseFile, "Browse to find the file to import")
        ToolTip1.SetToolTip(cmdBrowseDirectory, "Browse to find the directory to import")
        ToolTip1.SetToolTip(cmdOk, "OK")
        ToolTip1.SetToolTip(cmdCancel, "Cancel")
        ToolTip1.SetToolTip(cmdResolveSymbol, "Resolve the US Symbols")
    End Sub

    ''' <summary>
    ''' Item order matters because the periodicity is saved and restored by index, so index 0 is
    ''' Minutes, while GetPriodicity maps by the item text.
    ''' </summary>
    Private Sub InitCmbPeriodicity()
        cmbPeriodicity.Items.Add("Minutes")
        cmbPeriodicity.Items.Add("Daily")
        cmbPeriodicity.Items.Add("Weekly")
        cmbPeriodicity.Items.Add("Monthly")
        cmbPeriodicity.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' The items depend on the profile type: Stock, Index and Fund with no profile, Stock and Index
    ''' for US stocks, Future and Forex for futures, Fund for US funds, and none for any other type;
    ''' FillSymbolType relies on these exact positions.
    ''' </summary>
    Private Sub InitCmbSymbolType()
        If PelviLix.modUtilityMain.goProfile Is Nothing Then
            cmbSymbolType.Items.Add("Stock")
            cmbSymbolType.Items.Add("Index")
            cmbSymbolType.Items.Add("Fund")
        Else

            Select Case PelviLix.modUtilityMain.goProfile.ProfileType
                Case modPreference.enuProfileType.USStocks
                    cmbSymbolType.Items.Add("Stock")
                    cmbSymbolType.Items.Add("Index")
                Case modPreference.enuProfileType.Futures
                    cmbSymbolType.Items.Add("Future")
                    cmbSymbolType.Items.Add("Forex")
                Case modPreference.enuProfileType.USFunds
                    cmbSymbolType.Items.Add("Fund")
            End Select

        End If
        ' Guard needed because setting SelectedIndex to 0 on an empty list throws
        ' ArgumentOutOfRangeException.
        If cmbSymbolType.Items.Count > 0 Then
            cmbSymbolType.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Each LoadData call supplies the default used when the key is absent, for example a comma
    ''' separator and a dot as decimal delimiter; it needs InitForm first because it reads moIni and
    ''' moTradePeriodMgr.DefaultExchange.
    ''' </summary>
    Friend Sub LoadSettings()
        moAdvancedSettings.sFileHeader = moIni.LoadData(INI_SECTION_ADVANCED,
                                                        "FileHeader",
                                                        "")
        moAdvancedSettings.nTimeZoneID = moIni.LoadData(INI_SECTION_ADVANCED, "TimeZoneId", enuNSTimeZone.USECT)
        moAdvancedSettings.sDecimalDelimiter = moIni.LoadData(INI_SECTION_ADVANCED, "Delimiter", ".")
        moAdvancedSettings.sGroupingSym = moIni.LoadData(INI_SECTION_ADVANCED, "GroupingSymbol", "NO")
        moAdvancedSettings.bBarTimeAtOpen = moIni.LoadData(INI_SECTION_ADVANCED, "BarTimeAtOpen", True)
        moAdvancedSettings.sSeparator = moIni.LoadData(INI_SECTION_ADVANCED, "Separator", ",")
        moAdvancedSettings.bAutoDetectDate = moIni.LoadData(INI_SECTION_ADVANCED, "AutoDetectDate", True)
        moAdvancedSettings.sDateFormat = moIni.LoadData(INI_SECTION_ADVANCED, "DateFormat", "Windows Format")

        cmbCountry.SelectedItem = moIni.LoadData(INI_SECTION, "Country", "US - UNITED STATES")
        ' Exchange is restored by text through SelectExchange, so a name missing from the current
        ' list leaves no exchange selected.
        SelectExchange(moIni.LoadData(INI_SECTION, "Exchange", moTradePeriodMgr.DefaultExchange))
        ' Type and periodicity are restored by index, so the saved number picks whatever item now
        ' sits at that position, and an index past the end of the list throws
        ' ArgumentOutOfRangeException.
        cmbSymbolType.SelectedIndex = moIni.LoadData(INI_SECTION, "Type", 0)
        cmbPeriodicity.SelectedIndex = moIni.LoadData(INI_SECTION, "Periodicity", 0)
        ' The UNKNOWN_TIMEZONE default selects the "(Use Global Setting)" entry that
        ' InitCmbTimeZone puts first.
        SelectTimeZone(moIni.LoadData(INI_SECTION, "TimeZone", enuNSTimeZone.UNKNOWN_TIMEZONE))
        txtCompression.Text = moIni.LoadData(INI_SECTION, "Compression", 1)
        ' Both options of each pair are set explicitly so exactly one is checked; each change
        ' raises CheckedChanged, which reruns EnableControls.
        optSingleFile.Checked = moIni.LoadData(INI_SECTION, "SingleFile", True)
        optMultipleFiles.Checked = Not optSingleFile.Checked
        chkCombineFiles.Checked = moIni.LoadData(INI_SECTION, "CombineFiles", True)
        optPartialFile.Checked = moIni.LoadData(INI_SECTION, "PartialFile", False)
        optWholeFile.Checked = Not optPartialFile.Checked
        ' Without saved dates the range defaults to the last year up to now.
        dtFrom.Value = moIni.LoadData(INI_SECTION, "FromDate", Now.AddYears(-1))
        dtTo.Value = moIni.LoadData(INI_SECTION, "ToDate", Now)
    End Sub

    ''' <summary>
    ''' Shared so it can write any settings to any ini object; the keys mirror the advanced keys
    ''' LoadSettings reads.
    ''' </summary>
    Friend Shared Sub SaveAdvancedSettings(ByVal oIni As PelviLix.CIni,
                                           ByVal oSettings As modGeneral.FileImportAdvancedSettings)
        oIni.SaveData(INI_SECTION_ADVANCED, "FileHeader", oSettings.sFileHeader)
        oIni.SaveData(INI_SECTION_ADVANCED, "TimeZoneId", oSettings.nTimeZoneID)
        oIni.SaveData(INI_SECTION_ADVANCED, "Delimiter", oSettings.sDecimalDelimiter)
        oIni.SaveData(INI_SECTION_ADVANCED, "GroupingSymbol", oSettings.sGroupingSym)
        oIni.SaveData(INI_SECTION_ADVANCED, "BarTimeAtOpen", oSettings.bBarTimeAtOpen)
        oIni.SaveData(INI_SECTION_ADVANCED, "Separator", oSettings.sSeparator)
        oIni.SaveData(INI_SECTION_ADVANCED, "DateFormat", oSettings.sDateFormat)
        oIni.SaveData(INI_SECTION_ADVANCED, "AutoDetectDate", oSettings.bAutoDetectDate)
    End Sub

    ''' <summary>
    ''' Keeps the choices of an accepted form under the keys LoadSettings reads, and the advanced
    ''' settings where their form asked for it.
    ''' </summary>
    Friend Sub SaveSettings()
        ' Exits unless cmdOk_Click accepted the form, so a cancelled dialog leaves the stored
        ' settings untouched.
        If Not mbSaveSettings Then Exit Sub
        moIni.SaveData(INI_SECTION, "Country", cmbCountry.Text)
        moIni.SaveData(INI_SECTION, "Exchange", cmbExchange.Text)
        moIni.SaveData(INI_SECTION, "Type", cmbSymbolType.SelectedIndex)
        moIni.SaveData(INI_SECTION, "Periodicity", cmbPeriodicity.SelectedIndex)
        ' Stores the time zone enum value kept in the item's oData, which SelectTimeZone matches
        ' on when loading.
        moIni.SaveData(INI_SECTION, "TimeZone", CType(cmbTimeZone.SelectedItem, PelviLix.modAppUtils.ListItem).oData)
        ' CInt here relies on ValidateData having already required an integer of at least 1 before
        ' mbSaveSettings could become True.
        moIni.SaveData(INI_SECTION, "Compression", CInt(txtCompression.Text))
        moIni.SaveData(INI_SECTION, "SingleFile", optSingleFile.Checked)
        moIni.SaveData(INI_SECTION, "CombineFiles", chkCombineFiles.Checked)
        moIni.SaveData(INI_SECTION, "PartialFile", optPartialFile.Checked)
        moIni.SaveData(INI_SECTION, "FromDate", dtFrom.Value)
        moIni.SaveData(INI_SECTION, "ToDate", dtTo.Value)
        ' Advanced settings are written only when the Advanced dialog set mbSaveAdvancedSettings.
        If mbSaveAdvancedSettings Then SaveAdvancedSettings(moIni, moAdvancedSettings)
    End Sub

    ''' <summary>
    ''' The import the form describes: the symbol and where its bars come from.
    ''' </summary>
    Friend Sub GetValue(ByRef tSettings As modGeneral.FileImportSettings)
        tSettings.sSymbol = txtSymbol.Text
        tSettings.sCountry = cmbCountry.Text
        tSettings.sExchange = cmbExchange.Text
        tSettings.nSymType = GetSymbolType()
        ' GetPriodicity returns -100 when the selected text matches none of the known
        ' periodicities.
        tSettings.nPeriod = GetPriodicity()
        ' Val reads the leading numeric part of the text and CShort narrows it, so "15" gives 15.
        tSettings.nCompression = CShort(Val(txtCompression.Text))
        ' The time zone is the enum value carried in the selected item's oData, UNKNOWN_TIMEZONE
        ' for the global setting entry.
        tSettings.nTimeZoneID = CType(CType(cmbTimeZone.SelectedItem, PelviLix.modAppUtils.ListItem).oData, enuNSTimeZone)
        tSettings.bSingleFile = optSingleFile.Checked
        tSettings.sFileFullName = txtFileName.Text
        tSettings.sDirectoryName = txtDirectoryName.Text
        tSettings.bCombineFiles = chkCombineFiles.Checked
        tSettings.bPartialFile = optPartialFile.Checked
        tSettings.dFromDate = dtFrom.Value
        tSettings.dToDate = dtTo.Value
    End Sub

    ''' <summary>
    ''' Country is always set to the US entry whatever the resolved symbol's country is.
    ''' </summary>
    Private Sub FillResolvedSymbolInfo()
        cmbCountry.SelectedIndex = cmbCountry.FindString("US - UNITED STATES")
        SelectExchange(moSymbolResolved.sExchange)
        ' Asks for a daily, compression 1 trade period reference for the resolved symbol only to
        ' read the time zone it carries.
        Dim oTPC As INSTradePeriodPC = moTradePeriodMgr.GetReference(moSymbolResolved.sSymbol,
                                                                     moSymbolResolved.sCountry,
                                                                     moSymbolResolved.sExchange,
                                                                     enuPeriodicity.Daily, 1, enuNSTimeZone.USEST,
                                                                     Nothing)
        ' A time zone absent from the list leaves the current selection in place.
        SelectTimeZone(oTPC.TimeZone)
        FillSymbolType(moSymbolResolved.nSymbolType)
    End Sub

    ''' <summary>
    ''' Maps the symbol type to its index in the list InitCmbSymbolType built; starting with
    ''' mbValidData True lets a good resolve clear an earlier failure.
    ''' </summary>
    Private Sub FillSymbolType(ByVal nType As CallaRo.enuSymbolType)
        mbValidData = True
        If PelviLix.modUtilityMain.goProfile Is Nothing Then
            ' With no profile the list is Stock, Index, Fund at 0, 1, 2; any other type leaves the
            ' selection unchanged.
            Select Case nType
                Case enuSymbolType.Stock
                    cmbSymbolType.SelectedIndex = 0
                Case enuSymbolType.Index
                    cmbSymbolType.SelectedIndex = 1
                Case enuSymbolType.Fund
                    cmbSymbolType.SelectedIndex = 2
            End Select
            Exit Sub
        End If
        Select Case PelviLix.modUtilityMain.goProfile.ProfileType
            Case modPreference.enuProfileType.USStocks
                ' For US stocks the list holds only Stock and Index, so every type other than
                ' Stock selects Index at 1.
                If nType = enuSymbolType.Stock Then
                    cmbSymbolType.SelectedIndex = 0
                Else
                    cmbSymbolType.SelectedIndex = 1
                End If
            Case modPreference.enuProfileType.Futures
                ' For futures, Future is 0 and every other type selects Forex at 1.
                If nType = enuSymbolType.Future Then
                    cmbSymbolType.SelectedIndex = 0
                Else
                    cmbSymbolType.SelectedIndex = 1
                End If
            Case modPreference.enuProfileType.USFunds
                cmbSymbolType.SelectedIndex = 0
            ' An undefined profile has an empty type list, so the type is logged, the selection
            ' cleared and the form marked invalid until a later resolve succeeds.
            Case modPreference.enuProfileType.UNDEFINED
                modOTError.Log("The symbol Type : " & nType &
                               " is not in the list of symbolTypes")
                cmbSymbolType.SelectedIndex = -1
                MsgBox(modLocalize.TL("This Type is not in the listed types"), MsgBoxStyle.Information,
                       modLocalize.TL("Type out of range"))
                mbValidData = False
            ' Other profile types leave the selection and mbValidData as they are.
            Case Else
                Exit Select
        End Select
    End Sub

    ''' <summary>
    ''' Returns the resolve fields to defaults; index 0 of the time zone list is "(Use Global
    ''' Setting)", and clearing the type makes ValidateData ask for one.
    ''' </summary>
    Private Sub ResetResolvedSymbol()
        cmbCountry.SelectedIndex = cmbCountry.FindString("US - UNITED STATES")
        cmbSymbolType.SelectedIndex = -1
        cmbTimeZone.SelectedIndex = 0
        SelectExchange(moTradePeriodMgr.DefaultExchange)
        txtSymbol.Text = ""
    End Sub

    ''' <summary>
    ''' Checks run in a fixed order and stop at the first failure with its own message, so the user
    ''' fixes one field at a time.
    ''' </summary>
    Private Function ValidateData() As Boolean
        If Not mbValidData Then
            ValidateData = False
            Exit Function
        End If

        If txtSymbol.Text.Length = 0 Then
            MsgBox(modLocalize.TL("Please enter a valid symbol"), MsgBoxStyle.Exclamation,
                   modLocalize.TL("Enter a valid Symbol"))
            ValidateData = False
            Exit Function
        End If

        If cmbCountry.SelectedIndex = -1 Then
            MsgBox(modLocalize.TL("Please select a country"), MsgBoxStyle.Exclamation, modLocalize.TL("Select Country"))
            ValidateData = False
            Exit Function
        End If

        If cmbSymbolType.SelectedIndex = -1 Then
            MsgBox(modLocalize.TL("Please select a symbol type"), MsgBoxStyle.Exclamation,
                   modLocalize.TL("Select Symbol Type"))
            ValidateData = False
            Exit Function
        End If

        If cmbExchange.SelectedIndex = -1 Then
            MsgBox(modLocalize.TL("Please select a valid exchange"), MsgBoxStyle.Exclamation,
                   modLocalize.TL("Select Exchange"))
            ValidateData = False
            Exit Function
        End If

        If cmbPeriodicity.SelectedIndex = -1 Then
            MsgBox(modLocalize.TL("Please select periodicity"), MsgBoxStyle.Exclamation,
                   modLocalize.TL("Select Periodicity"))
            ValidateData = False
            Exit Function
        End If


        If txtCompression.Text.Length = 0 Then
            MsgBox(modLocalize.TL("Please enter compression"), MsgBoxStyle.Exclamation,
                   modLocalize.TL("Enter Compression"))
            ValidateData = False
            Exit Function
        Else
            Try
                ' IsNumeric also accepts text such as "2.5" or "1e3", which Integer.Parse then
                ' rejects with the FormatException caught below; "0" or "-3" fail the lower bound.
                If IsNumeric(txtCompression.Text) = False Then
                    MsgBox(modLocalize.TL("Please enter an integer for compression"),
                           MsgBoxStyle.Exclamation, modLocalize.TL("Enter Valid Compression"))
                    txtCompression.Text = ""
                    ValidateData = False
                    Exit Function
                ElseIf Integer.Parse(txtCompression.Text) < 1 Then
                    MsgBox(modLocalize.TL("Please enter an integer for compression"),
                           MsgBoxStyle.Exclamation, modLocalize.TL("Enter Valid Compression"))
                    txtCompression.Text = ""
                    ValidateData = False
                    Exit Function
                End If
            Catch ex As FormatException
                MsgBox(modLocalize.TL("Please enter an integer for compression"),
                       MsgBoxStyle.Exclamation, modLocalize.TL("Enter Valid Compression"))
                txtCompression.Text = ""
                ValidateData = False
                Exit Function
            Catch ex As OverflowException
                MsgBox(modLocalize.TL("It is over the range of integer"),
                       MsgBoxStyle.Exclamation, modLocalize.TL("Number Overflow"))
                txtCompression.Text = ""
                ValidateData = False
                Exit Function
            End Try
        End If

        ' Only the path for the chosen mode must be filled in; whether the file or directory
        ' exists is not checked here.
        If optSingleFile.Checked Then
            If txtFileName.Text.Length = 0 Then
                MsgBox(modLocalize.TL("Please Select a File"), MsgBoxStyle.Exclamation,
                       modLocalize.TL("Select a Data File to Import Data From"))
                ValidateData = False
                Exit Function
            End If
        ElseIf optMultipleFiles.Checked Then
            If txtDirectoryName.Text.Length = 0 Then
                MsgBox(modLocalize.TL("Please Select a Directory"), MsgBoxStyle.Exclamation,
                       modLocalize.TL("Please Select a Directory Where the Data Files Are Located"))
                ValidateData = False
                Exit Function
            End If
        End If
        ValidateData = True
    End Function

    ''' <summary>
    ''' Maps by lower-cased item text, so the order of the periodicity list does not matter here;
    ''' -100 remains when no text matches.
    ''' </summary>
    Private Function GetPriodicity() As CallaRo.enuPeriodicity
        GetPriodicity = CType(-100, enuPeriodicity)
        Select Case CStr(cmbPeriodicity.SelectedItem).ToLower
            Case "minutes"
                GetPriodicity = enuPeriodicity.Minutes
            Case "daily"
                GetPriodicity = enuPeriodicity.Daily
            Case "weekly"
                GetPriodicity = enuPeriodicity.Weekly
            Case "monthly"
                GetPriodicity = enuPeriodicity.Monthly
        End Select
    End Function

    ''' <summary>
    ''' Compared upper-cased so "Stock" and "STOCK" match alike; -1 remains for text that matches no
    ''' known type.
    ''' </summary>
    Private Function GetSymbolType() As CallaRo.enuSymbolType
        GetSymbolType = CType(-1, enuSymbolType)
        Select Case CStr(cmbSymbolType.SelectedItem).ToUpper
            Case "STOCK"
                GetSymbolType = enuSymbolType.Stock
            Case "INDEX"
                GetSymbolType = enuSymbolType.Index
            Case "FUTURE"
                GetSymbolType = enuSymbolType.Future
            Case "FUND"
                GetSymbolType = enuSymbolType.Fund
            Case "FOREX"
                GetSymbolType = enuSymbolType.Forex
        End Select
    End Function

    ''' <summary>
    ''' The edited values are copied back only when the dialog returns OK, together with whether to
    ''' save them.
    ''' </summary>
    Private Sub cmdAdvanced_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdvanced.Click
        Dim frmAdvanced As New frmFileImportDataAdvanced
        frmAdvanced.InitForm(moTradePeriodMgr.TimeZoneMgr, moAdvancedSettings)
        If frmAdvanced.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            'get values from dialog
            frmAdvanced.GetValue(moAdvancedSettings, mbSaveAdvancedSettings)
        End If
        ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here.
        frmAdvanced.Dispose()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Clearing the flag keeps SaveSettings from writing after a cancel.
        mbSaveSettings = False
        Me.Close()
    End Sub

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        mbSaveSettings = False
        If ValidateData() Then
            mbSaveSettings = True
            ' Setting DialogResult before Close lets the caller see the form was accepted.
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Uses the data provider's match when ResolveSymbol succeeds; otherwise, with a type and
    ''' country chosen, it registers the symbol as new and fills the form from what was entered.
    ''' </summary>
    Private Sub cmdResolveSymbol_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles cmdResolveSymbol.Click
        Dim oSym As tSymbol
        oSym = New tSymbol
        If Me.txtSymbol.Text.Length = 0 Then
            MsgBox(modLocalize.TL("Please enter a valid symbol"), MsgBoxStyle.Exclamation,
                   modLocalize.TL("Enter a valid Symbol"))
            mbValidData = False
            Exit Sub
        Else
            oSym.sSymbol = txtSymbol.Text
            ' The same object is passed as both the first and second argument; moSymbolResolved
            ' receives the found symbol on success.
            If moDPMgr.ResolveSymbol(oSym, oSym, moSymbolResolved) = False Then
                If cmbSymbolType.SelectedIndex < 0 Then
                    MsgBox(modLocalize.TL("Please select a valid symbol type."), MsgBoxStyle.Information,
                           modLocalize.TL("Invalid Symbol Type"))

                    mbValidData = False
                    Exit Sub
                End If

                ' A country shorter than two characters stops here without marking the form
                ' invalid.
                If cmbCountry.Text.Length < 2 Then
                    MsgBox(modLocalize.TL("Please select a country"), MsgBoxStyle.Exclamation, modLocalize.TL("Select Country"))
                    Exit Sub
                End If
                ' The country code is the first two characters of the item, so "US - UNITED
                ' STATES" gives "US".
                oSym.sCountry = cmbCountry.Text.Substring(0, 2)
                oSym.sExchange = cmbExchange.Text
                If PelviLix.modUtilityMain.goOTProcessCallback.AddNewSymbol(Me.GetSymbolType,
                                                                       oSym.sSymbol, oSym.sCountry, oSym.sExchange) Then
                    'newly added symbol is not available to resolve directly.
                    ' Following statement copies the info in global symbol in the resolved symbol
                    moSymbolResolved.sSymbol = oSym.sSymbol
                    moSymbolResolved.sCountry = oSym.sCountry
                    moSymbolResolved.sExchange = oSym.sExchange
                    moSymbolResolved.nSymbolType = GetSymbolType()
                    Me.FillResolvedSymbolInfo()
                End If
            Else
                Me.FillResolvedSymbolInfo()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens in the user application folder and lists CSV and TXT files first.
    ''' </summary>
    Private Sub cmdBrowseFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowseFile.Click
        OpenFileDialog1.InitialDirectory = PelviLix.modAppUtils.UserAppPath
        OpenFileDialog1.Filter = "CSV, TXT files (*.CSV;*.TXT)|*.CSV;*.TXT|All Files(*.*)|*.*"
        OpenFileDialog1.Multiselect = False
        OpenFileDialog1.Title = "Select a data file"

        If OpenFileDialog1.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            Dim sFileName As String = OpenFileDialog1.FileName
            ' Rechecked because the "All Files" filter lets any file be picked; the upper-cased
            ' compare accepts "data.csv" as well as "DATA.CSV".
            If sFileName.ToUpper.EndsWith(".CSV") = False And sFileName.ToUpper.EndsWith(".TXT") = False Then
                MsgBox(modLocalize.TL("Please select a .CSV Or .TXT file"), MsgBoxStyle.Exclamation,
                       modLocalize.TL("Select Data File"))
            Else
                txtFileName.Text = sFileName
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lets the user pick an existing folder only, as the new folder button is hidden; its contents
    ''' are not checked.
    ''' </summary>
    Private Sub cmdBrowseDirectory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles cmdBrowseDirectory.Click

        frmFolderBrowser.ShowNewFolderButton = False
        frmFolderBrowser.SelectedPath = PelviLix.modAppUtils.UserAppPath
        If (frmFolderBrowser.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
            Dim sPath As String = frmFolderBrowser.SelectedPath()
            txtDirectoryName.Text = sPath
        End If
    End Sub

    Private Sub optSingleFile_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optSingleFile.CheckedChanged
        EnableControls()
    End Sub

    ''' <summary>
    ''' Both handlers call EnableControls, as switching the pair raises CheckedChanged on each
    ''' button.
    ''' </summary>
    Private Sub optMultipleFiles_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optMultipleFiles.CheckedChanged
        EnableControls()
    End Sub

    ''' <summary>
    ''' The advanced settings as loaded or as last accepted in the Advanced dialog, for use by the
    ''' importer.
    ''' </summary>
    Friend ReadOnly Property AdvancedSettings As modGeneral.FileImportAdvancedSettings
        Get
            Return moAdvancedSettings
        End Get
    End Property

    ''' <summary>
    ''' Enables only the input for the chosen mode; GetValue still copies both text boxes whatever
    ''' the mode.
    ''' </summary>
    Private Sub EnableControls()
        txtFileName.Enabled = optSingleFile.Checked
        cmdBrowseFile.Enabled = optSingleFile.Checked
        txtDirectoryName.Enabled = optMultipleFiles.Checked
        cmdBrowseDirectory.Enabled = optMultipleFiles.Checked
    End Sub

    ''' <summary>
    ''' i starts at 0, so "(Use Global Setting)" with UNKNOWN_TIMEZONE is always the first item.
    ''' </summary>
    Private Sub InitCmbTimeZone()
        Dim nTimeZone As CallaRo.enuNSTimeZone
        Dim i As Int32
        Dim sName As String = String.Empty
        ' insert default item
        cmbTimeZone.Items.Insert(i, New PelviLix.modAppUtils.ListItem(enuNSTimeZone.UNKNOWN_TIMEZONE, "(Use Global Setting)"))
        i = i + 1

        For nTimeZone = enuNSTimeZone.enuTZFirst To enuNSTimeZone.enuTZLast
            sName = moTradePeriodMgr.TimeZoneMgr.GetTimeZoneDisplayName(nTimeZone)
            ' Zones without a display name are skipped, and i advances only for added items so
            ' each index stays contiguous; if USECT is not added, no time zone is selected here.
            If sName.Length > 0 Then
                cmbTimeZone.Items.Insert(i, New PelviLix.modAppUtils.ListItem(nTimeZone, sName))
                If nTimeZone = enuNSTimeZone.USECT Then
                    cmbTimeZone.SelectedIndex = i
                End If
                i += 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Linear search on the enum in each item's oData; with no match the current selection stays.
    ''' </summary>
    Private Sub SelectTimeZone(ByVal nTimeZone As CallaRo.enuNSTimeZone)
        Dim i As Int32
        For i = 0 To cmbTimeZone.Items.Count - 1
            If CType(CType(cmbTimeZone.Items(i), PelviLix.modAppUtils.ListItem).oData, CallaRo.enuNSTimeZone) = nTimeZone Then
                cmbTimeZone.SelectedIndex = i
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' The list shows the Values of ExchangesList, and the default exchange is selected afterwards.
    ''' </summary>
    Private Sub InitCmbExchange()
        cmbExchange.Items.Clear()
        Dim sExchange As String
        With moTradePeriodMgr.ExchangesList
            For Each sExchange In .Values
                cmbExchange.Items.Add(sExchange)
            Next
        End With
        SelectExchange(moTradePeriodMgr.DefaultExchange)
    End Sub
    ''' <summary>
    ''' FindString picks the first item starting with the text, ignoring case; with no match the
    ''' index becomes -1, which ValidateData rejects.
    ''' </summary>
    Private Sub SelectExchange(ByVal sExchange As String)
        cmbExchange.SelectedIndex = cmbExchange.FindString(sExchange)
    End Sub

    Private Sub frmFileImportData_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub
End Class
