' Runs self-checks of the OmniScan setup and of the start-list form, adds each test it runs to the
' caller's ByRef counters, and logs the start and end of each test through modOTError. The smoke
' and full entry points for OmniScan both chain TestOmniScanSetup and then
' TestOmniScanAddStartListForm; the only difference is how many lists per folder get a form
' opened. TestOmniScanAddStartListForm first calls IsOmniScanSetupCompleted, which runs the setup
' check and records success in mbIsOmniScanSetupCompleted, so later calls on the same instance
' skip it. A failing test throws only when bErrorOnFailure is True.
Imports CallaRo.modOTError
Imports System.Math
Imports System.Net.Mail


Public Class CTesting

    ''' <summary>
    ''' Set only after a setup check ran without throwing, and it belongs to the instance, so a new
    ''' CTesting checks the setup again.
    ''' </summary>
    Private mbIsOmniScanSetupCompleted As Boolean = False

    ''' <summary>
    ''' Runs the setup check with bErrorOnFailure True so that a failed check surfaces as an
    ''' exception. That exception becomes a False result and leaves the flag unset, so the next call
    ''' retries. Each time the check actually runs, it adds one to nNumTests.
    ''' </summary>
    Private Function IsOmniScanSetupCompleted(ByRef nNumTests As Integer, ByRef nNumFailed As Integer) As Boolean

        Try
            If (Not mbIsOmniScanSetupCompleted) Then TestOmniScanSetup(True, nNumTests, nNumFailed)
            mbIsOmniScanSetupCompleted = True
            Return True
        Catch
            Return False
        End Try

    End Function

    Public Sub RunAllPrilaVikFullTests(ByVal bErrorOnFailure As Boolean, ByRef nNumTests As Integer, ByRef nNumFailed As Integer)

    End Sub

    Public Sub RunOmniDataFullTests(ByVal bErrorOnFailure As Boolean, ByRef nNumTests As Integer, ByRef nNumFailed As Integer)
    End Sub

    ''' <summary>
    ''' On a fresh instance a passing run adds 3 to nNumTests: one for the direct setup check, one
    ''' for the repeat check made through IsOmniScanSetupCompleted, and one for the form test.
    ''' </summary>
    Public Sub RunOmniScanFullTests(ByVal bErrorOnFailure As Boolean, ByRef nNumTests As Integer, ByRef nNumFailed As Integer)

        TestOmniScanSetup(bErrorOnFailure, nNumTests, nNumFailed)
        TestOmniScanAddStartListForm(bErrorOnFailure, nNumTests, nNumFailed, True)


    End Sub


    Public Sub RunGroupTraderFullTests(ByVal bErrorOnFailure As Boolean, ByRef nNumTests As Integer, ByRef nNumFailed As Integer)

    End Sub

    Public Sub RunAllPrilaVikSmokeTests(ByVal bErrorOnFailure As Boolean, ByRef nNumTests As Integer, ByRef nNumFailed As Integer)
        RunOmniScanSmokeTests(bErrorOnFailure, nNumTests, nNumFailed)


    End Sub

    Public Sub RunOmniDataSmokeTests(ByVal bErrorOnFailure As Boolean, ByRef nNumTests As Integer, ByRef nNumFailed As Integer)
    End Sub

    ''' <summary>
    ''' Same steps as the full run but with bFullTest False, so at most one list per folder is
    ''' opened.
    ''' </summary>
    Public Sub RunOmniScanSmokeTests(ByVal bErrorOnFailure As Boolean, ByRef nNumTests As Integer, ByRef nNumFailed As Integer)

        modOTError.Log("Start OmniScan Smoke tests.")
        TestOmniScanSetup(bErrorOnFailure, nNumTests, nNumFailed)
        TestOmniScanAddStartListForm(bErrorOnFailure, nNumTests, nNumFailed, False)
        modOTError.Log("OmniScan Smoke tests completed.")

    End Sub


    Public Sub RunGroupTraderSmokeTests(ByVal bErrorOnFailure As Boolean, ByRef nNumTests As Integer, ByRef nNumFailed As Integer)

        modOTError.Log("Start Group Trader Smoke tests.")
        modOTError.Log("Group Trader Smoke tests completed.")

    End Sub

#Region "OmniScan Tests"

    ''' <summary>
    ''' The checks run in order and stop at the first failure: entitlement, installation, a symbol
    ''' list manager, a non-empty folder collection, and at least one list in the first folder only.
    ''' The test is counted before any check, so it counts even when it fails. With bErrorOnFailure
    ''' False a failure is swallowed and only the completion line is logged.
    ''' </summary>
    Public Sub TestOmniScanSetup(ByVal bErrorOnFailure As Boolean, ByRef nNumTests As Integer, ByRef nNumFailed As Integer)

        nNumTests += 1
        Try

            modOTError.Log("Start TestOmniScanSetup test.")

            If (Not gbOmniScanEntitled) Then
                Throw New Exception("OmniScan is not entitled for the current user.")
            End If

            If (Not gbOmniScanInstalled) Then
                Throw New Exception("OmniScan is not installed for the current user.")
            End If

            If goSymbolListManager Is Nothing Then
                Throw New Exception("SymbolListManager is Nothing")
            End If

            If goSymbolListManager.Folders Is Nothing Then
                Throw New Exception("Folders Collection is Nothing")
            End If

            If goSymbolListManager.Folders.Count = 0 Then
                Throw New Exception("Folders Collection count is zero.")
            End If

            If goSymbolListManager.Folders(0).Lists.Count = 0 Then
                Throw New Exception("Lists Collection count is zero.")
            End If

        Catch ex As Exception

            If bErrorOnFailure Then
                ' The test name is put in front of the inner message so the caller can tell which
                ' check failed.
                Throw New Exception("TestOmniScanSetup Failed: " + ex.Message)
            End If

        Finally

            modOTError.Log("Completed TestOmniScanSetup test.")

        End Try

    End Sub

    ''' <summary>
    ''' When IsOmniScanSetupCompleted returns False, nothing runs and nothing is counted beyond what
    ''' the setup check itself counted.
    ''' </summary>
    Public Sub TestOmniScanAddStartListForm(ByVal bErrorOnFailure As Boolean, ByRef nNumTests As Integer, ByRef nNumFailed As Integer, ByVal bFullTest As Boolean)

        If (IsOmniScanSetupCompleted(nNumTests, nNumFailed)) Then


            nNumTests += 1
            Try
                modOTError.Log("Start TestOmniScanAddStartListForm test.")

                Dim nFolders As Integer
                Dim nResultLists As Integer
                Dim nList As Integer
                Dim nFolder As Integer

                ' Each form is built against the full folder collection plus one list and disposed
                ' straight away, so only its initialization is exercised.
                For nFolder = 0 To goSymbolListManager.Folders.Count - 1

                    nResultLists = goSymbolListManager.Folders(nFolder).Lists.Count - 1
                    ' Smoke mode clamps to the first list. A folder with 5 lists gives Min(4, 0) =
                    ' 0, so only list 0 is opened. A folder with no lists gives Min(-1, 0) = -1,
                    ' so the inner loop is skipped. Full mode opens lists 0 through 4.
                    If Not bFullTest Then nResultLists = Min(nResultLists, 0)

                    For nList = 0 To nResultLists

                        Dim newList As New frmSelectSymbolList
                        newList.Initialize(goSymbolListManager.Folders, goSymbolListManager.Folders(nFolder).Lists(nList))
                        newList.Dispose()


                    Next nList

                Next nFolder


            Catch ex As Exception
                modOTError.Log("Start TestOmniScanAddStartListForm test.")
                If bErrorOnFailure Then
                    Throw New Exception("TestOmniScanAddStartListForm Failed: " + ex.Message)
                End If

            Finally

                modOTError.Log("Completed TestOmniScanAddStartListForm test.")

            End Try

        End If

    End Sub

#End Region


End Class
