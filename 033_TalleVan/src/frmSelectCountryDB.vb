' Shows a modal dialog for picking a two-letter country code that has a symbols database under the
' application's SymbolsDB folder. SelectCountry fills the combo from matching subdirectories,
' preselects the caller's code, shows the dialog and then writes msCountry back. cmdOK_Click
' changes msCountry only for a valid choice, so Cancel or a rejected entry returns the original
' value.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.IO
Friend Class frmSelectCountryDB
	Inherits System.Windows.Forms.Form
	
	Private msCountry As String

    Const msSymbolsDBSubDir As String = "\SymbolsDB\"
    Const msSymbolsDBName As String = "Symbols32.mdb"

    ''' <summary>
    ''' sCountry is ByRef: it is read to preselect an entry and overwritten with the result once the
    ''' modal dialog closes.
    ''' </summary>
    Public Sub SelectCountry(ByRef sCountry As String)
        Dim sDir As String

        cmbCountries.Items.Clear()
        'Get list of available country directories
        sDir = VB.Dir(PelviLix.modAppUtils.AppPath & "\SymbolsDB\*", FileAttribute.Directory)

        Do While Len(sDir) > 0
            ' Only two-character names, such as "DE", count as country codes.
            If sDir <> "." And sDir <> ".." And Len(sDir) = 2 Then
                If (modTradePeriodUtils.SafeGetAttr(PelviLix.modAppUtils.AppPath & msSymbolsDBSubDir & sDir) And FileAttribute.Directory) = FileAttribute.Directory Then
                    cmbCountries.Items.Add(sDir)
                End If
            End If
            sDir = VB.Dir()
        Loop 


        ' US is always offered, in line with the OK check, which accepts US without a database
        ' file.
        cmbCountries.Items.Add("US")

        Dim lIndex As Integer
        For lIndex = 0 To cmbCountries.Items.Count - 1
            If StrComp(cmbCountries.Items.Item(lIndex), sCountry, CompareMethod.Text) = 0 Then
                cmbCountries.SelectedIndex = lIndex
                Exit For
            End If
        Next

        ' Seed the result with the caller's value so that closing without a valid choice leaves it
        ' unchanged.
        msCountry = sCountry
        Me.ShowDialog()

        sCountry = msCountry
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        If VB.Len(cmbCountries.Text) = 2 Then
            Dim sDBDir As String
            sDBDir = PelviLix.modAppUtils.AppPath & msSymbolsDBSubDir & cmbCountries.Text
            ' Codes other than US need both the folder and its Symbols32.mdb file.
            If StrComp(cmbCountries.Text, "US", CompareMethod.Text) = 0 OrElse (Directory.Exists(sDBDir) AndAlso File.Exists(sDBDir & "\Symbols32.mdb")) Then
                msCountry = VB.UCase(cmbCountries.Text)
            Else
                MsgBox("Country specific symbols database not found!" & Chr(13) & Chr(10) & vbTab & sDBDir, MsgBoxStyle.Exclamation, "Invalid database")
            End If
        End If
        ' The dialog closes even after the warning, leaving msCountry as it was.
        Me.Close()
    End Sub
End Class
