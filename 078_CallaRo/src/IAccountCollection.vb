' A COM-identified contract for a set of IAccount objects looked up by account name. One account
' can be made the default, and the interface also exposes the count, the list and the names of all
' accounts.
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Collections.Generic

<Guid("970E7FFF-BEC0-4995-87B7-6ACF5805ACCB")> _
Public Interface IAccountCollection

    ' Properties
    Default Property Account(ByVal sAccountName As String) As IAccount
    ReadOnly Property DefaultAccount() As IAccount
    ReadOnly Property Accounts() As List(Of IAccount)

    ReadOnly Property NumAccounts() As Integer

    '    Public Functions
    Sub ClearAccounts()
    Sub RemoveAccount(ByVal sAccountName As String)
    Function ContainsAccount(ByVal sAccountName As String) As Boolean
    Sub AddAccount(ByVal sAccountName As String, ByVal oAccount As IAccount)
    Function GetAccountNames(ByRef asAccountNames() As String) As Integer
    Function SetDefaultAccount(ByVal sAccountName As String) As Boolean
End Interface
