' Keeps account objects keyed by account name behind one reader-writer lock, so lookups can run
' side by side while any change runs alone. Every member takes the read or write lock inside its
' own body and releases it in a Finally block, so an exception such as a Nothing key cannot leave
' the lock held. Accounts and GetAccountNames build new lists and arrays that callers can walk
' without holding the lock. Each account object carries its own default flag: SetDefaultAccount
' clears the flag on every account before setting it on one, and DefaultAccount returns the first
' flagged account it finds.
Imports System.Threading

Public Class CAccountCollection
    Implements CallaRo.IAccountCollection

	'****************************************************************************************************
    'Private member variables
    '****************************************************************************************************
    Private mcolAccounts As Dictionary(Of String, CallaRo.IAccount) = New Dictionary(Of String, CallaRo.IAccount)
	''' <summary>
	''' Created with the default policy, which does not allow recursion. A thread that already holds
	''' this lock and enters it again, for example by calling another member of this class from
	''' inside a locked section, gets a LockRecursionException.
	''' </summary>
	Private moAccountsLock As ReaderWriterLockSlim = New ReaderWriterLockSlim

    '****************************************************************************************************
    'Private constants
    '****************************************************************************************************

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
    Private Sub AddAccount(ByVal sAccountName As String, ByVal oAccount As CallaRo.IAccount) Implements CallaRo.IAccountCollection.AddAccount
		moAccountsLock.EnterWriteLock()
		Try
			' A name that is already present is ignored without error, so the first account stored
			' under a name stays and the newer object is dropped. Names are matched with the
			' dictionary's default comparison, which is ordinal and case-sensitive.
			If mcolAccounts.ContainsKey(sAccountName) = False Then
				mcolAccounts.Add(sAccountName, oAccount)
			End If
		Finally
			moAccountsLock.ExitWriteLock()
		End Try
	End Sub

    Private Sub ClearAccounts() Implements CallaRo.IAccountCollection.ClearAccounts
		moAccountsLock.EnterWriteLock()
		Try
			mcolAccounts.Clear()
		Finally
			moAccountsLock.ExitWriteLock()
		End Try
	End Sub

    Private ReadOnly Property Accounts() As System.Collections.Generic.List(Of CallaRo.IAccount) Implements CallaRo.IAccountCollection.Accounts
        Get
            ' The list is filled under the read lock and returned after the lock is released. An
            ' empty collection gives an empty list, never Nothing.
            Dim list As New List(Of CallaRo.IAccount)
            moAccountsLock.EnterReadLock()
            Try
                If mcolAccounts.Count > 0 Then
                    list.AddRange(mcolAccounts.Values)
                End If
            Finally
                moAccountsLock.ExitReadLock()
            End Try

            Return list
        End Get
    End Property

    Private Function ContainsAccount(ByVal sAccountName As String) As Boolean Implements CallaRo.IAccountCollection.ContainsAccount
		moAccountsLock.EnterReadLock()
		Try
			Return mcolAccounts.ContainsKey(sAccountName)
		Finally
			moAccountsLock.ExitReadLock()
		End Try
	End Function

    Private ReadOnly Property DefaultAccount() As CallaRo.IAccount Implements CallaRo.IAccountCollection.DefaultAccount
        Get
            moAccountsLock.EnterReadLock()
            Try
                ' If no account is flagged, including when the collection is empty, the loop ends
                ' and Nothing is returned. If several accounts are flagged, the first in
                ' dictionary order wins.
                For Each oAccount As CallaRo.IAccount In mcolAccounts.Values
                    If oAccount.DefaultAccount = True Then Return oAccount
                Next

                Return Nothing
            Finally
                moAccountsLock.ExitReadLock()
            End Try
        End Get
    End Property

    Private Sub RemoveAccount(ByVal sAccountName As String) Implements CallaRo.IAccountCollection.RemoveAccount
		moAccountsLock.EnterWriteLock()
		Try
			' Removing a name that is not present does nothing.
			If mcolAccounts.ContainsKey(sAccountName) = True Then
				mcolAccounts.Remove(sAccountName)
			End If
		Finally
			moAccountsLock.ExitWriteLock()
		End Try
	End Sub

    Private Function GetAccountNames(ByRef asAccountNames() As String) As Integer Implements CallaRo.IAccountCollection.GetAccountNames
		moAccountsLock.EnterReadLock()
		Try
			' When the collection is empty, the caller's array is left as it was, so callers must
			' size their loops by the returned count and not by the array length. With three
			' accounts, the array is redimensioned to indices 0 to 2, the three keys are copied
			' in, and 3 is returned.
			If mcolAccounts.Count > 0 Then
				ReDim asAccountNames(mcolAccounts.Count - 1)
				mcolAccounts.Keys.CopyTo(asAccountNames, 0)
			End If

			Return mcolAccounts.Count
		Finally
			moAccountsLock.ExitReadLock()
		End Try
	End Function

    Private ReadOnly Property NumAccounts() As Integer Implements CallaRo.IAccountCollection.NumAccounts
		Get
			moAccountsLock.EnterReadLock()
			Try
				Return mcolAccounts.Count
			Finally
				moAccountsLock.ExitReadLock()
			End Try
		End Get
	End Property

    Private Function SetDefaultAccount(ByVal sAccountName As String) As Boolean Implements CallaRo.IAccountCollection.SetDefaultAccount
		moAccountsLock.EnterWriteLock()
		Try
			' For an unknown name, the Try block ends without a Return, so the function yields the
			' default Boolean, False, and no flag is touched. For a known name, every account, the
			' target included, is cleared first, so the target ends up as the only flagged account
			' held here.
			If mcolAccounts.ContainsKey(sAccountName) = True Then
				Dim oAccount As CallaRo.IAccount

				For Each oAccount In mcolAccounts.Values
					oAccount.DefaultAccount = False
				Next

				oAccount = mcolAccounts(sAccountName)
				oAccount.DefaultAccount = True
				Return True
			End If
		Finally
			moAccountsLock.ExitWriteLock()
		End Try
	End Function

    Private Property Item(ByVal sAccountName As String) As CallaRo.IAccount Implements CallaRo.IAccountCollection.Account
		Get
			moAccountsLock.EnterReadLock()
			Try
				If mcolAccounts.ContainsKey(sAccountName) = True Then
					Return mcolAccounts(sAccountName)
				Else
					Return Nothing
				End If
			Finally
				moAccountsLock.ExitReadLock()
			End Try
		End Get
		Set(ByVal Value As CallaRo.IAccount)
			moAccountsLock.EnterWriteLock()
			Try
				' The setter only replaces the object stored under an existing name; an unknown
				' name is ignored and nothing is added.
				If mcolAccounts.ContainsKey(sAccountName) = True Then mcolAccounts(sAccountName) = Value
			Finally
				moAccountsLock.ExitWriteLock()
			End Try
		End Set
	End Property
End Class
