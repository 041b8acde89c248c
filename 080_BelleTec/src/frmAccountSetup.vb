' Dialog for adding or editing one simulation account. The caller first calls Initialize with the
' existing account names and either an account to edit or Nothing to add one, then shows the form.
' OK or Enter closes the dialog only after ValidateInput passes, and the caller then calls
' GetValues to copy the entries into an account object. The mbEditing flag, set in Initialize,
' decides the title, whether names are checked for duplicates, and whether GetValues seeds cash,
' equity and buying power. Commissions are edited in an embedded ctlCommissions control that is
' placed where lblctlCommissions sits.
Option Compare Text

Imports CallaRo
Imports CallaRo.frmBase
Imports CallaRo.modLocalize

Public Class frmAccountSetup
   Inherits CallaRo.frmBase

   ''' <summary>
   ''' The names array is read only by the duplicate-name check, which runs when adding an account.
   ''' </summary>
   Private masAccountNames() As String, masAccountNums() As String
   ''' <summary>
   ''' True only when Initialize received an account. It stays False for a new account.
   ''' </summary>
   Private mbEditing As Boolean
   ''' <summary>
   ''' Created in code rather than by the designer, so InitializeNSComponents has to give it a
   ''' parent and a position.
   ''' </summary>
   Private WithEvents ctlCommissions As New PelviLix.ctlCommissions

   Public Sub New()
      MyBase.New()

      'This call is required by the Windows Form Designer.
      InitializeComponent()

   End Sub

   ''' <summary>
   ''' Every caption goes through TL, and the embedded commissions control is asked to translate its
   ''' own captions.
   ''' </summary>
   Protected Overrides Sub TranslateForm()
      fraAccountDetails.Text = TL("Account Details")
      fraType.Text = TL("Type")
      fraAccountInfo.Text = TL("Account Information")

      lblAccountName.Text = TL("Account Name:")
      lblAccountNumber.Text = TL("Account Number:")
      optAccountTypeTaxable.Text = TL("Taxable")
      optAccountTypeTaxDef.Text = TL("Tax-Deferred")
      optAccountTypePaper.Text = TL("Paper")
      lblOpenBalance.Text = TL("Opening Balance:")
      lblMaxMargin.Text = TL("Max Margin:")
      lblMargin.Text = TL("%")
      chkManualCheck.Text = TL("Require Order Confirmation")
      ctlCommissions.TranslateForm()
      cmdCancel.Text = TL("&Cancel")
      cmdOk.Text = TL("&OK")

   End Sub

   ''' <summary>
   ''' Copies parent, size, position, docking and tab order from lblctlCommissions, so that label
   ''' only marks where the commissions control goes.
   ''' </summary>
   Protected Overrides Sub InitializeNSComponents()
      With ctlCommissions
         .Parent = lblctlCommissions.Parent
         .Name = "ctlCommissions"
         .Anchor = lblctlCommissions.Anchor
         .Size = lblctlCommissions.Size
         .Location = lblctlCommissions.Location
         .Dock = lblctlCommissions.Dock
         .TabIndex = lblctlCommissions.TabIndex
      End With
   End Sub

   ''' <summary>
   ''' DialogResult is set only after validation succeeds, which closes the modal dialog. On failure
   ''' the form stays open behind the message box.
   ''' </summary>
   Private Sub cmdOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOk.Click
      If ValidateInput Then
         Me.DialogResult = DialogResult.OK
      End If
   End Sub

   Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
      Me.DialogResult = DialogResult.Cancel
      Me.Close()
   End Sub

   ''' <summary>
   ''' Enter acts like the OK button and uses the same validation.
   ''' </summary>
   Private Sub frmAccountSetup_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
      If e.KeyCode = Keys.Enter Then
         If ValidateInput Then
            Me.DialogResult = DialogResult.OK
         End If
      End If
   End Sub


   ''' <summary>
   ''' Blocks letters but allows digits, control keys such as Backspace, and punctuation such as
   ''' '.', ',' and '-'. Pasted text is not filtered, so ValidateInput still checks IsNumeric.
   ''' </summary>
   Private Sub Numeric_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtOpeningBalance.KeyPress, txtMaxMargin.KeyPress
      If Not (Char.IsDigit(e.KeyChar) Or Char.IsControl(e.KeyChar) Or Char.IsPunctuation(e.KeyChar)) Then
         e.Handled = True
      End If
   End Sub

   Public Sub Initialize(ByVal asAccountNames() As String, ByVal asAccountNums() As String, ByVal oAccount As IAccount, ByVal bVirtualBroker As Boolean)

      masAccountNames = asAccountNames
      masAccountNums = asAccountNums

      'These controls are disabled in virtual broker mode
      txtAccountNumber.Enabled = Not bVirtualBroker
      chkManualCheck.Enabled = Not bVirtualBroker
      optAccountTypeTaxable.Enabled = Not bVirtualBroker
      optAccountTypeTaxDef.Enabled = Not bVirtualBroker
      lblctlCommissions.Enabled = Not bVirtualBroker
      fraCommissions.Enabled = Not bVirtualBroker

      If Not oAccount Is Nothing Then
         mbEditing = True

         With oAccount
            txtAccountName.Text = .AccountName
            txtAccountNumber.Text = .AccountNumber
            txtOpeningBalance.Text = CStr(.OpeningBalance)
            ' Margin is stored as a fraction and shown as a percent, so 0.5 is displayed as "50".
            txtMaxMargin.Text = CStr(.Margin * 100)

            ' A TaxType matching none of these cases leaves every option unchecked.
            Select Case .TaxType
               Case enuTaxType.TaxType_Taxable
                  optAccountTypeTaxable.Checked = True
               Case enuTaxType.TaxType_TaxDeferred
                  optAccountTypeTaxDef.Checked = True
               Case enuTaxType.TaxType_Paper
                  optAccountTypePaper.Checked = True
            End Select

            chkManualCheck.Checked = .RequireNotificationConfirmation

            'Load commissions for this account
            ctlCommissions.Initialize(.Commissions)

            ' The account name and opening balance can be set only when the account is created.
            txtAccountName.Enabled = False
            txtOpeningBalance.Enabled = False
         End With
      End If

      ' The prefix is chosen before translation, giving "Edit Account" or "Add Account".
      Me.Text = TL(CStr(IIf(mbEditing, "Edit", "Add")) & " Account")

   End Sub

   ''' <summary>
   ''' Writes every field from the form into oAccount. It should be called only after the dialog
   ''' returned OK, because the CDbl conversions rely on ValidateInput having passed.
   ''' </summary>
   Public Sub GetValues(ByVal oAccount As IAccount)
      'oAccount is assumed to never be NULL

      With oAccount
         .AccountName = txtAccountName.Text
         .AccountNumber = txtAccountNumber.Text
         .OpeningBalance = CDbl(txtOpeningBalance.Text)

         'Get the last entered values for taxtype
         If optAccountTypeTaxable.Checked Then
            .TaxType = enuTaxType.TaxType_Taxable
         End If

         If optAccountTypeTaxDef.Checked Then
            .TaxType = enuTaxType.TaxType_TaxDeferred
         End If

         If optAccountTypePaper.Checked Then
            .TaxType = enuTaxType.TaxType_Paper
         End If

         .RequireNotificationConfirmation = chkManualCheck.Checked

         Dim oCommissions As ICommissions
         ctlCommissions.GetValues(oCommissions)
         .Commissions.SetCommissions(oCommissions)

         ' Every account saved here is a simulation account, whatever its type was before.
         .AccountType = enuAccountType.AccountType_Simulation
         ' A percent of 50 is stored as 0.5.
         .Margin = CDbl(txtMaxMargin.Text) / 100

         ' Only a new account is seeded. With an opening balance of 10000 and a margin of 50%,
         ' cash and equity are 10000 and buying power is 10000 / 0.5 = 20000. Validation keeps the
         ' divisor at 0.01 or more.
         If Not mbEditing Then
            .CurrentCash = .OpeningBalance
            .CurrentEquity = .CurrentCash
            .CurrentBP = .CurrentEquity / .Margin
         End If
      End With
   End Sub

   ''' <summary>
   ''' Runs the checks in order. The first failure shows a message and returns False.
   ''' </summary>
   Private Function ValidateInput() As Boolean

      Dim sTrimString As Char = Chr(32)
      Dim sAccountName As String = txtAccountName.Text
      Dim iIndex As Integer

      If sAccountName.Length = 0 Then
         MsgBox(TL("You must enter an account name to save a new account.  Please re-enter."), MsgBoxStyle.Information, TL("Invalid Account Name"))
         Return False
      End If

      ' Only the space character is trimmed, so a name made only of tabs passes this check.
      If sAccountName.Trim(sTrimString).Length = 0 Then
         MsgBox(TL("Your account name must not only contain empty spaces.  Please re-enter."), MsgBoxStyle.Information, TL("Invalid Account Name"))
         Return False
      End If

      ' Name uniqueness and the reserved string are checked only when adding an account.
      If Not mbEditing Then
         If masAccountNames IsNot Nothing Then
            For iIndex = 0 To masAccountNames.Length - 1
               ' Option Compare Text makes this comparison case-insensitive, so "Main" clashes
               ' with "MAIN".
               If StrComp(masAccountNames(iIndex), sAccountName) = 0 Then
                  MsgBox(TL("Your account name is already in use, the name you enter must be unique.  Please re-enter."), MsgBoxStyle.Information, TL("Invalid Account Name"))
                  Return False
               End If
            Next iIndex
         End If

         'This is added due to a conflict with the LabManager
         'To get around the conflict with the LabManager, all accounts are generated, then followed by the string " (Lab Mode)",
         '   Then the user database is created. To prevent a user from creating a new account like time+" (Lab Mode)" 
         '   which would conflict with the database, we don't allow this to be created
         If " (Lab Mode)".Length > 0 Then
            If InStr(sAccountName, " (Lab Mode)") > 0 Then
               MsgBox(TL("'%1' is a reserved string, you cannot use it as part of the account name.  Please re-enter.", " (Lab Mode)"), MsgBoxStyle.Information, TL("Invalid Account Name"))
               Return False
            End If
         End If
      End If

      ' Rejects text that is not numeric or a value below zero.
      If Not IsNumeric(txtOpeningBalance.Text) OrElse CSng(txtOpeningBalance.Text) < 0 Then
         MsgBox(TL("The opening balance must be a positive numeric value."), MsgBoxStyle.Information, TL("Invalid Opening Balance"))
         Return False
      End If

      ' The accepted range, 1 to 100 inclusive, is what keeps the buying-power division in
      ' GetValues away from zero.
      If Not IsNumeric(txtMaxMargin.Text) OrElse CSng(txtMaxMargin.Text) < 1 OrElse CSng(txtMaxMargin.Text) > 100 Then
         MsgBox(TL("The maximum margin value must be numeric value between 1 and 100."), MsgBoxStyle.Information, TL("Invalid Max Margin"))
         Return False
      End If

      ' The commissions control validates its own entries, and its result alone decides this step.
      If Not ctlCommissions.Validate Then
         Return False
      End If

      Return True

   End Function

End Class
