' Keeps subscription records, each built from an entitlements string, in a case-insensitive sorted
' collection that is read from and written back to an INI store, and adds an ordered list of
' symbol lists and a small start-list record. CSubscription parses its entitlements string once,
' in its constructor; afterwards only the market date and last-updated date can change.
' CSubscriptionCollection keys each subscription by the name that parse yields, so Load, Save and
' ToArray all walk the entries in case-insensitive name order. Load clears the collection before
' reading, and Save deletes the list section before rewriting its numbered entries.
Option Strict On
Option Explicit On


Imports System.Data.OleDb
Imports System.Management
Imports ICSharpCode.SharpZipLib.Zip

Imports NSIndicators.SRLib
Imports CallaRo
Imports PrilaVik.CSecurity
Imports PelviLix
Imports CALMEVIA

Partial Public Class CSecurity

    ''' <summary>
    ''' Delegate type taking a library object, its integer ID and a file name string; nothing in
    ''' these lines creates or invokes one.
    ''' </summary>
    Private Delegate Sub DelegateSystemsAuthorization(ByVal oLibrary As CallaRo.CLibraryBase, ByVal nLibraryID As Integer, ByVal sSysFile As String)

End Class

''' <summary>
''' The three GUIDs are the COM class, interface and event IDs, so COM clients see this type under
''' fixed identities.
''' </summary>
<ComClass("E0FC025E-2C7A-4413-BA27-804BC88231C4", "9CDA0BD6-493B-43B9-AB1A-DD6DC1FA6F04", "351F991D-CCA7-41E6-9C8A-DB3DE70E17EA")>
Public Class CSubscription

    Private msEntitlements As String
    Private msName As String
    Private msType As String
    Private mbIntradayUpdates As Boolean
    Private mdMarketDate As Date
    Private mdLastUpdated As Date

    Private mnNumEntitlements As Integer
    ''' <summary>
    ''' Filled only by the parse in the constructor, together with the count in mnNumEntitlements;
    ''' nothing else in the class writes either field.
    ''' </summary>
    Private matEntitlements() As TypeEntitlementItem

    Public Sub New(ByVal sEntitlements As String, ByVal dMarketDate As Date, ByVal dLastUpdated As Date)
        msEntitlements = sEntitlements
        mdMarketDate = dMarketDate
        mdLastUpdated = dLastUpdated
        ' Name, type, intraday flag and the entitlement array are all derived from this one
        ' string, so the key the collection uses (Name) comes from the entitlements text and not
        ' from whatever section name it was loaded under.
        ParseEntitlements(sEntitlements, msName, msType, mbIntradayUpdates, Nothing, Nothing, matEntitlements, mnNumEntitlements)
    End Sub

    Public ReadOnly Property EntitlementsString() As String
        Get
            Return msEntitlements
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return msName
        End Get
    End Property

    Public ReadOnly Property Type() As String
        Get
            Return msType
        End Get
    End Property

    Public ReadOnly Property IntradayUpdates() As Boolean
        Get
            Return mbIntradayUpdates
        End Get
    End Property

    ''' <summary>
    ''' Unlike the parsed values, the two dates are settable, and Save writes their current values
    ''' back.
    ''' </summary>
    Public Property MarketDate() As Date
        Get
            Return mdMarketDate
        End Get
        Set(ByVal dMarketDate As Date)
            mdMarketDate = dMarketDate
        End Set
    End Property

    Public Property LastUpdated() As Date
        Get
            Return mdLastUpdated
        End Get
        Set(ByVal dLastUpdated As Date)
            mdLastUpdated = dLastUpdated
        End Set
    End Property

    Public ReadOnly Property NumEntitelements() As Integer
        Get
            NumEntitelements = mnNumEntitlements
        End Get
    End Property

    ''' <summary>
    ''' Indexes straight into the parsed array with no bounds check, so an index outside the array
    ''' raises IndexOutOfRangeException.
    ''' </summary>
    Public ReadOnly Property Entitlements(ByVal nIndex As Integer) As TypeEntitlementItem
        Get
            Return matEntitlements(nIndex)
        End Get
    End Property

End Class

<ComClass("6133FF61-1949-4CC6-B98C-3592CDFB4B62", "4B112084-32A3-4885-A9FC-C6E67335CB3D", "E468C4CD-7879-4803-9B11-F8233E73732B")>
Public Class CSubscriptionCollection
    Inherits SortedList

    Public Sub New()
        ' The case-insensitive comparer makes "ABC" and "abc" the same key and fixes the sort
        ' order that integer indexing, Save and ToArray follow.
        MyBase.New(New CaseInsensitiveComparer)
    End Sub

    Public Overloads ReadOnly Property Count() As Integer
        Get
            Return MyBase.Count
        End Get
    End Property

    Default Public Overloads Property Item(ByVal sSubscription As String) As CSubscription
        Get
            Return CType(MyBase.Item(sSubscription), CSubscription)
        End Get
        Set(ByVal Value As CSubscription)
            MyBase.Item(sSubscription) = Value
        End Set
    End Property

    ''' <summary>
    ''' Integer indexes follow the sorted key order, not the order of insertion, so an index can
    ''' shift after any Add or Remove.
    ''' </summary>
    Default Public Overloads Property Item(ByVal nIndex As Integer) As CSubscription
        Get
            Return CType(MyBase.GetByIndex(nIndex), CSubscription)
        End Get
        Set(ByVal Value As CSubscription)
            MyBase.SetByIndex(nIndex, Value)
        End Set
    End Property

    ''' <summary>
    ''' A second subscription whose name matches an existing key in any letter case is logged and
    ''' dropped; the first one stays unchanged.
    ''' </summary>
    Public Overloads Sub Add(ByVal oSubscription As CSubscription)
        Dim oPrevSub As CSubscription

        If Contains(oSubscription.Name) Then
            oPrevSub = Item(oSubscription.Name)
            Log("Subscription {0} already in the collection. Subscription {1} not added.", New Object() {oPrevSub.Name, oSubscription.Name})
            Exit Sub
        End If

        MyBase.Add(oSubscription.Name, oSubscription)
    End Sub

    Public Overloads Function IndexOf(ByVal oSubscription As CSubscription) As Integer
        Return MyBase.IndexOfValue(oSubscription)
    End Function

    Public Overloads Function IndexOf(ByVal sSubscription As String) As Integer
        Return MyBase.IndexOfKey(sSubscription)
    End Function

    Public Overloads Sub Remove(ByVal sSubscription As String)
        MyBase.Remove(sSubscription)
    End Sub

    Public Overloads Sub Remove(ByVal oSubscription As CSubscription)
        Remove(oSubscription.Name)
    End Sub

    Public Overloads Function Contains(ByVal oSubscription As CSubscription) As Boolean
        Return Contains(oSubscription.Name)
    End Function

    Public Overloads Function Contains(ByVal sSubscription As String) As Boolean
        ' Nothing and "" report False rather than being passed to the sorted list.
        If sSubscription Is Nothing OrElse sSubscription = "" Then Return False Else Return MyBase.Contains(sSubscription)
    End Function

    ''' <summary>
    ''' bData picks which pair of section names is used, e.g. True reads DataSubscriptions with keys
    ''' DataSubscription_1, DataSubscription_2 and so on; each subscription's details then come from
    ''' a section named after it.
    ''' </summary>
    Public Sub Load(ByVal oIni As CIni, ByVal bData As Boolean)
        Dim nNumSubscriptions As Integer
        Dim nSubscriptionIndex As Integer
        Dim sSubscriptionName As String
        Dim sSubscriptionsSection As String
        Dim sSubscriptionSection As String
        Dim sSubscriptionEntitlements As String

        ' Clearing first means the collection holds only what this store lists, even when no
        ' subscriptions are found.
        Clear()

        sSubscriptionsSection = CStr(IIf(bData, "DataSubscriptions", "Subscriptions"))
        sSubscriptionSection = CStr(IIf(bData, "DataSubscription_", "Subscription_"))

        ' A missing count gives 0, so the loop below does not run and the collection stays empty.
        nNumSubscriptions = oIni.LoadData(sSubscriptionsSection, "NumSubscriptions", 0)

        For nSubscriptionIndex = 0 To nNumSubscriptions - 1
            sSubscriptionName = oIni.LoadData(sSubscriptionsSection, sSubscriptionSection & (nSubscriptionIndex + 1).ToString, "")

            ' Blank names and names whose section has no Entitlements value are skipped silently;
            ' missing dates default to 1 January 1900.
            If sSubscriptionName.Length <> 0 Then
                sSubscriptionEntitlements = oIni.LoadData(sSubscriptionName, "Entitlements", "")
                If sSubscriptionEntitlements.Length <> 0 Then
                    Add(New CSubscription(sSubscriptionEntitlements, _
                                          oIni.LoadData(sSubscriptionName, "MarketDate", #1/1/1900#), _
                                          oIni.LoadData(sSubscriptionName, "LastUpdated", #1/1/1900#)))
                End If
            End If
        Next nSubscriptionIndex
    End Sub

    Public Sub Save(ByVal oIni As CIni, ByVal bData As Boolean)
        Dim nSubscriptionIndex As Integer
        Dim sSubscriptionsSection As String
        Dim sSubscriptionSection As String

        sSubscriptionsSection = IIf(bData, "DataSubscriptions", "Subscriptions").ToString
        sSubscriptionSection = IIf(bData, "DataSubscription_", "Subscription_").ToString

        ' Deleting the list section removes stale numbered keys, e.g. a store that listed five
        ' subscriptions and now saves three loses entries 4 and 5; the per-subscription sections
        ' are overwritten, not deleted.
        oIni.DeleteSection(sSubscriptionsSection)
        oIni.SaveData(sSubscriptionsSection, "NumSubscriptions", Count)

        For nSubscriptionIndex = 0 To Count - 1
            ' Numbering starts at 1 to match Load, and follows sorted name order, so saved indexes
            ' can differ from the indexes first read.
            oIni.SaveData(sSubscriptionsSection, sSubscriptionSection & CStr(nSubscriptionIndex + 1), Item(nSubscriptionIndex).Name)
            ' The per-subscription section is named by the subscription alone, whichever list
            ' bData selects.
            oIni.SaveData(Item(nSubscriptionIndex).Name, "Entitlements", Item(nSubscriptionIndex).EntitlementsString)
            oIni.SaveData(Item(nSubscriptionIndex).Name, "MarketDate", Item(nSubscriptionIndex).MarketDate)
            oIni.SaveData(Item(nSubscriptionIndex).Name, "LastUpdated", Item(nSubscriptionIndex).LastUpdated)
        Next nSubscriptionIndex
    End Sub

    Public Overloads Sub ToArray(ByRef asSubscriptions() As String, ByRef adSubscriptionUpdated() As Date, ByRef adSubscriptionDate() As Date)
        Dim nSubscriptionIndex As Integer

        ' With Count 0 these ReDim calls to -1 produce zero-length arrays rather than failing.
        ReDim asSubscriptions(Count - 1)
        ReDim adSubscriptionUpdated(Count - 1)
        ReDim adSubscriptionDate(Count - 1)

        For nSubscriptionIndex = 0 To Count - 1
            ' The three arrays are parallel in sorted order; the first holds the raw entitlements
            ' strings, not the names.
            asSubscriptions(nSubscriptionIndex) = Item(nSubscriptionIndex).EntitlementsString
            adSubscriptionUpdated(nSubscriptionIndex) = Item(nSubscriptionIndex).LastUpdated
            adSubscriptionDate(nSubscriptionIndex) = Item(nSubscriptionIndex).MarketDate
        Next nSubscriptionIndex
    End Sub

End Class

<ComClass("002DB937-D35B-48AA-9CC6-C9EE15EC5C81", "97918B17-D3B5-477A-8F42-D63A5B6498EF", "A429F83E-C209-4657-AC8D-A37E11140516")>
Public Class CSymbolListCollection
    Inherits CollectionBase

    Default Public Property Item(ByVal index As Integer) As CSymbolList
        Get
            ' Reading out of range returns Nothing instead of throwing, while the setter below has
            ' no such guard and lets the underlying list raise its own error.
            If (index >= 0 AndAlso index < List.Count) Then
                Return CType(List.Item(index), CSymbolList)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal Value As CSymbolList)
            List.Item(index) = Value
        End Set
    End Property

    Public Function AddList(ByVal oSymbolList As CSymbolList) As CSymbolList
        List.Add(oSymbolList)
        Return oSymbolList
    End Function

    Public Function IndexOf(ByVal oSymbolList As CSymbolList) As Integer
        Return List.IndexOf(oSymbolList)
    End Function

    ''' <summary>
    ''' Linear scan returning the first list whose ListID matches, or -1 when none does.
    ''' </summary>
    Public Function IndexOf(ByVal sListID As String) As Integer
        Dim nIndex As Integer

        For nIndex = 0 To List.Count - 1
            If CType(List(nIndex), CSymbolList).ListID = sListID Then
                Return nIndex
            End If
        Next nIndex
        Return -1
    End Function

    Public Function Insert(ByVal index As Integer, ByVal oSymbolList As CSymbolList) As Boolean
        List.Insert(index, oSymbolList)
    End Function

    Public Overloads Function Remove(ByVal sListID As String) As Boolean
        Dim nIndex As Integer

        nIndex = IndexOf(sListID)
        ' IndexOf returns -1 or a valid index, so this reports True only when a matching list was
        ' actually removed.
        If (nIndex >= 0 AndAlso nIndex < List.Count) Then
            List.RemoveAt(nIndex)
            Return True
        Else
            Return False
        End If
    End Function

    Public Overloads Function Remove(ByVal oSymbolList As CSymbolList) As Boolean
        ' Checking first lets the caller tell whether anything was removed, since only the first
        ' equal entry is removed.
        If (List.Contains(oSymbolList)) Then
            List.Remove(oSymbolList)
            Return True
        Else
            Return False
        End If
    End Function

    Public Function Contains(ByVal oSymbolList As CSymbolList) As Boolean
        Return List.Contains(oSymbolList)
    End Function

    Public ReadOnly Property Count() As Integer
        Get
            Return List.Count
        End Get
    End Property

End Class

''' <summary>
''' Plain holder for an ID, name and profile string, set together through the constructor and
''' exposed as public fields.
''' </summary>
Class CStartListInfo
    Public Id As String
    Public Name As String
    Public Profile As String

    Public Sub New(ByVal sId As String, ByVal sName As String, ByVal sProfile As String)
        Id = sId
        Name = sName
        Profile = sProfile
    End Sub
End Class
