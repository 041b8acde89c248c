' Provides a shared helper that turns a transaction type into a display label through TL from
' CallaRo.modLocalize, along with a public suffix constant for account names.
Imports CallaRo.modLocalize

Public Class CAccountUtils
	'****************************************************************************************************
	'Private member variables
	'****************************************************************************************************

	'****************************************************************************************************
	'Private constants
	'****************************************************************************************************

	Public Const LAB_MODE_ACCOUNT_EXTENSION As String = " (Lab Mode)"

	'****************************************************************************************************
	'Class initialization
	'****************************************************************************************************

	'****************************************************************************************************
	'Class destruction
	'****************************************************************************************************

	'****************************************************************************************************
	'Internal functions
	'****************************************************************************************************

	'****************************************************************************************************
	'Public Interface to this class
	'****************************************************************************************************
	Public Shared Function TransactionTypeToString(ByVal nTransType As enuTransactionType) As String
		' Only DEPOSIT and WITHDRAWAL have labels. Any other value falls out of the Select and the
		' function returns Nothing, so callers that display the result must handle Nothing.
		Select Case nTransType
			Case enuTransactionType.DEPOSIT
				Return TL("Deposit")

			Case enuTransactionType.WITHDRAWAL
				Return TL("Withdrawal")
		End Select

		Return Nothing
	End Function
End Class
