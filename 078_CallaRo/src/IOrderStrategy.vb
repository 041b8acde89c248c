Imports System.Runtime.InteropServices

''' <summary>
''' Contains most of the strategy information related to an active or historical order.
''' </summary>
<Guid("9840AE27-B345-49EC-9431-F2478133A04F")> _
Public Interface IOrderStrategy

    Property IsLong() As Boolean

    ''' <summary>
    ''' Signal dates and masks are kept apart from the actual entry and exit dates and masks, so
    ''' each pair may differ.
    ''' </summary>
    Property SigEntryDate() As Date
    Property SigEntryMask() As Integer

    Property EntryDate() As Date
    Property EntryMask() As Integer

    Property SigExitDate() As Date
    Property SigExitMask() As Integer

    Property ExitDate() As Date
    Property ExitMask() As Integer

End Interface
