Imports CallaRo
Imports CallaRo.enuPeriodicity
Imports CallaRo.enuProfileMode
Imports CallaRo.enuSymbolType


''' <summary>
''' The two GUIDs are the COM class and interface identities. Changing them breaks COM clients
''' registered against them.
''' </summary>
<ComClass("A12F13B6-ECE7-4D19-8428-3F40AF54854D", "BE88243B-FE9E-47F7-ADB4-88A5958319D9")> _
Public Class CTesting

    ''' <summary>
    ''' The flag is set only for these six runs. A failure raised because bErrorOnFailure is set
    ''' skips the reset below and leaves it set.
    ''' </summary>
    Public Sub TestSaveData(ByVal bErrorOnFailure As Boolean, ByRef lNumTests As Integer, ByRef lNumFailed As Integer)
        gbTestCLSDalriza = True
        Call RunTest(1, 3000, 1000, New Date(2004, 1, 1), bErrorOnFailure, lNumTests, lNumFailed)
        ' Cases 2 to 6 generate 300 bars but ask for 400 to 600, more than exist. Case 1 asks for
        ' 1000 of 3000.
        Call RunTest(2, 300, 400, #12/1/2004#, bErrorOnFailure, lNumTests, lNumFailed)
        Call RunTest(3, 300, 500, #4/1/2005#, bErrorOnFailure, lNumTests, lNumFailed)
        Call RunTest(4, 300, 500, #4/23/2006#, bErrorOnFailure, lNumTests, lNumFailed)
        Call RunTest(5, 300, 600, #12/1/2006#, bErrorOnFailure, lNumTests, lNumFailed)
        Call RunTest(6, 300, 600, #5/16/2006#, bErrorOnFailure, lNumTests, lNumFailed)
        gbTestCLSDalriza = False

    End Sub

    ''' <summary>
    ''' Counts one test per call and at most one failure, whichever check fails first.
    ''' </summary>
    Public Sub RunTest(ByVal nCase As Integer, ByVal nNumRec As Integer, ByVal nBarsToSave As Integer, ByVal dStartDate As Date, ByVal bErrorOnFailure As Boolean, ByRef lNumTests As Integer, ByRef lNumFailed As Integer)
        'Purpose    :   Test saving data to the data file via CLSDalriza.ICyleZa_SaveData
        'Inputs     :   nCase
        '               nNumRecs:       Total number of records to be saved.
        '               nBarsToSave:    Total number of records to be returned by CLSDalriza.ICyleZa_SaveData
        '               dStartDate:     Date to start saving data (chronologically first date).
        '               bErrorOnFailure:Whether or not to error if a failure occurs.
        'Outputs    :   lNumTests:      Total number of tests performed
        '               lNumFailed:     Total number of tests failed

        Dim lIndex As Integer
        Dim lStartIndex As Integer
        Dim fStartOpen As Single
        Dim oNvnm As CLSDalriza

        Dim adTestDate() As Date
        Dim afTestOpen() As Single
        Dim afTestHigh() As Single
        Dim afTestLow() As Single
        Dim afTestClose() As Single
        Dim afTestVolume() As Single
        Dim afTestOpenInt() As Single
        Dim eProfileMode As enuProfileMode

        eProfileMode = PM_DEBUG_MODE

        'Counters
        lNumTests = lNumTests + 1 'one more test

        'Generate Data to test saving
        Call GenerateTestData(nNumRec, dStartDate, adTestDate, afTestOpen, afTestHigh, afTestLow,
                                  afTestClose, afTestVolume, afTestOpenInt)

        'Hold on to first open for later reference
        fStartOpen = afTestOpen(0)

        'Hit CLSDalriza
        oNvnm = New CLSDalriza
        If (oNvnm.Initialize(eProfileMode)) Then
            ' The checks below read the same date and open arrays passed here, after the call
            ' returns.
            oNvnm.ICyleZa_SaveData("DELL", "US", "NYSE", ST_EQUITY, "DELL Inc",
                                       "", eProfileMode, CallaRo.enuPeriodicity.PER_DAILY, 1, False, nNumRec, adTestDate, afTestOpen, afTestHigh, afTestLow, afTestClose, afTestVolume,
                                           afTestOpenInt, nBarsToSave, dStartDate)

            ' Cases 1 and 2 fail only when the first date lies before dStartDate. A later first
            ' date passes.
            If nCase = 1 Or nCase = 2 Then
                If adTestDate(0) <> dStartDate Then
                    If adTestDate(0) < dStartDate Then
                        lNumFailed = lNumFailed + 1
                        Log("Error:Case " & nCase & ":CLSDalriza.ICyleZa_SaveData is not saving data properly.")
                        If (bErrorOnFailure) Then Err.Raise(-1, "CLSDalriza.ICyleZa_SaveData", "Case1:ICyleZa_SaveData is not saving data properly.")
                    End If
                End If
            Else
                'Find start date
                lStartIndex = -1 'Start date not found yet

                ' Dates are compared exactly, time of day included. The generator puts dStartDate
                ' at index 0, so a miss means the dates no longer hold it.
                For lIndex = 0 To UBound(adTestDate)
                    If adTestDate(lIndex) = dStartDate Then
                        lStartIndex = lIndex
                        Exit For
                    Else
                        lStartIndex = -1 'Start date not found
                    End If

                Next lIndex

                'Error if start date not found
                If lStartIndex = -1 Then
                    lNumFailed = lNumFailed + 1
                    Log("Error: Case " & nCase & ": CLSDalriza.ICyleZa_SaveData is not saving data properly.")
                    If (bErrorOnFailure) Then Err.Raise(-1, "CLSDalriza.ICyleZa_SaveData", "Case5:ICyleZa_SaveData is not saving data properly.")

                    'Test if open is not == the start open
                ElseIf afTestOpen(lStartIndex) <> fStartOpen Then
                    lNumFailed = lNumFailed + 1
                    Log("Error: Case " & nCase & ": CLSDalriza.ICyleZa_SaveData is not saving data properly.")
                    If (bErrorOnFailure) Then Err.Raise(-1, "CLSDalriza.ICyleZa_SaveData", "Case5:ICyleZa_SaveData is not saving data properly.")

                End If

            End If
        Else
            lNumFailed = lNumFailed + 1
            Log("Error running LoadSaveTests : Can not initialize CLSDalriza.")
            If (bErrorOnFailure) Then Err.Raise(-1, "CLSDalriza.Initialize", "Can not initialize CLSDalriza.")
        End If

        oNvnm = Nothing
    End Sub

    ''' <summary>
    ''' Needs nRecs of at least 1: with 0 the arrays are empty and writing index 0 throws. For
    ''' example, 300 records give dStartDate through 299 days later, and every series runs 100 to
    ''' 399.
    ''' </summary>
    Private Sub GenerateTestData(ByVal nRecs As Integer, ByVal dStartDate As Date, ByRef adTestDate() As Date,
                                 ByRef afTestOpen() As Single, ByRef afTestHigh() As Single, ByRef afTestLow() As Single,
                                 ByRef afTestClose() As Single, ByRef afTestVolume() As Single, ByRef afTestOpenInt() As Single)
        'Purpose    : generate test data for testing saving of data.
        'Inputs     : nRecs:        Total number of records to save to file.
        '               dStartDate: Start date for saving.
        'Ouputs     : adTestDate:   [Array] Array of Dates from dStartDate + number of recs.
        '               afTestOpen: [Array] Array of Open values from 100 to 100 + number of recs.
        '               afTestHigh: [Array] Array of High values from 100 to 100 + number of recs.
        '               afTestLow:  [Array] Array of Low values from 100 to 100 + number of recs.
        '               afTestClose:[Array] Array of Close values from 100 to 100 + number of recs.
        '               afTestVolume[Array] Array of Volume values from 100 to 100 + number of recs.

        Dim nStep As Integer

        'Dimension Arrays
        ReDim adTestDate(nRecs - 1)
        ReDim afTestOpen(nRecs - 1)
        ReDim afTestHigh(nRecs - 1)
        ReDim afTestLow(nRecs - 1)
        ReDim afTestClose(nRecs - 1)
        ReDim afTestVolume(nRecs - 1)
        ReDim afTestOpenInt(nRecs - 1)

        'Populate Dates
        adTestDate(0) = dStartDate
        ' All six series are equal at each bar, so open, high, low and close coincide.
        afTestOpen(0) = 100
        afTestHigh(0) = 100
        afTestLow(0) = 100
        afTestClose(0) = 100
        afTestVolume(0) = 100
        afTestOpenInt(0) = 100
        For nStep = 1 To nRecs - 1
            ' Steps one calendar day at a time, weekends included, with no gaps.
            adTestDate(nStep) = adTestDate(nStep - 1).AddDays(1)
            afTestOpen(nStep) = afTestOpen(nStep - 1) + 1.0F
            afTestHigh(nStep) = afTestHigh(nStep - 1) + 1.0F
            afTestLow(nStep) = afTestLow(nStep - 1) + 1.0F
            afTestClose(nStep) = afTestClose(nStep - 1) + 1.0F
            afTestVolume(nStep) = afTestVolume(nStep - 1) + 1.0F
            afTestOpenInt(nStep) = afTestOpenInt(nStep - 1) + 1.0F
        Next nStep

    End Sub

End Class
