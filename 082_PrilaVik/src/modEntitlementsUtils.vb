' Decides whether a list of entitlement strings grants access to a given subscription, product,
' country, symbol type and real-time flag. IsEntitledForSubscription walks the list and hands each
' string to ParseEntitlements. That method splits the string into a subscription name and either a
' single legacy symbol type or bracketed Type, Update, Product, Delayed and RealTime fields, each
' read by GetFieldValue. The Delayed and RealTime lists go through ParseEntitlementItems and
' ParseEntitlementItem into TypeEntitlementItem values. EntitlementExists then searches those
' values using the ordering that TypeEntitlementItem.CompareTo defines.
Imports CallaRo

Public Module modEntitlementsUtils
	
	''' <summary>
	''' Two items compare equal only when country, symbol type and real-time flag all match, which
	''' is what the binary search in EntitlementExists relies on for an exact hit.
	''' </summary>
	Public Structure TypeEntitlementItem
		Implements IComparable

		Dim Country As String
		Dim SymbolType As enuSymbolType
		Dim RealTime As Boolean

		Sub New(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bRealTime As Boolean)
			Me.Country = sCountry
			Me.SymbolType = nSymbolType
			Me.RealTime = bRealTime
		End Sub


		''' <summary>
		''' Each nonzero nCompare converts to True in the If, so the first field that differs
		''' decides the order. Country uses culture-sensitive String.CompareTo, where case matters,
		''' and RealTime sorts False before True.
		''' </summary>
		Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo

			Dim tOther As TypeEntitlementItem
			Dim nCompare As Integer

			tOther = CType(obj, TypeEntitlementItem)


			nCompare = Country.CompareTo(tOther.Country)
			If nCompare Then
				Return nCompare
			End If
			nCompare = SymbolType.CompareTo(tOther.SymbolType)
			If nCompare Then
				Return nCompare
			End If
			nCompare = RealTime.CompareTo(tOther.RealTime)
			If nCompare Then
				Return nCompare
			End If
			Return 0
		End Function
	End Structure

	Public Function IsEntitledForSubscription(ByVal asEntitlements() As String, _
											  ByVal sSubscription As String, _
											  ByVal sProduct As String, _
											  ByVal sCountry As String, _
											  ByVal nSymbolType As enuSymbolType, _
											  ByVal bRealTime As Boolean) As Boolean

		Dim i As Integer
		Dim sSubscriptionName As String
		Dim sSubscriptionType As String
		Dim bIntradayUpdate As Boolean
		Dim bOneTimeUpdate As Boolean
		Dim atItems() As TypeEntitlementItem
		Dim nNumItems As Integer
		Dim sEntitlement As String
		Dim sSubscriptionProduct As String

		' A missing or empty list grants nothing.
		If asEntitlements Is Nothing OrElse asEntitlements.Length = 0 Then Return False

		For i = 0 To asEntitlements.Length - 1
			' "ALL" in any case grants everything and is tested before parsing, so that entry
			' needs no colon.
			If String.Compare(asEntitlements(i), "ALL", True) = 0 Then Return True

			sEntitlement = asEntitlements(i)
			' Every other entry must contain a colon, or indexing asEntitlement(1) inside
			' ParseEntitlements throws IndexOutOfRangeException.
			ParseEntitlements(sEntitlement, sSubscriptionName, sSubscriptionType, bIntradayUpdate, bOneTimeUpdate, sSubscriptionProduct, atItems, nNumItems)

			If String.Compare(sSubscription, sSubscriptionName, True) = 0 Then
				' An entitlement without a Product field matches any product. The case-insensitive
				' compare matters because GetFieldValue returns upper-cased text.
				If sSubscriptionProduct = String.Empty OrElse String.Compare(sSubscriptionProduct, sProduct, True) = 0 Then
					' With no country requested, a subscription and product match is enough.
					If sCountry = "" Then Return True

					' The second lookup uses type -1, which EntitlementStringToSymbolType returns
					' for unrecognized type text. An item such as "US(ANY)" therefore matches any
					' requested type for US with the same real-time flag.
					If EntitlementExists(atItems, nNumItems, New TypeEntitlementItem(sCountry, nSymbolType, bRealTime)) OrElse _
						EntitlementExists(atItems, nNumItems, New TypeEntitlementItem(sCountry, CType(-1, enuSymbolType), bRealTime)) Then
						Return True
					End If
				End If
			End If

		Next
		Return False

	End Function

	''' <summary>
	''' Inverse of EntitlementStringToSymbolType. "N/A" for an unmapped type would read back as -1.
	''' </summary>
	Public Function SymbolTypeToEntitlementString(ByVal nSymbolType As enuSymbolType) As String

		Select Case nSymbolType
			Case enuSymbolType.enuStock : Return "Stock"
			Case enuSymbolType.enuIndex : Return "Index"
			Case enuSymbolType.enuFund : Return "Fund"
			Case enuSymbolType.enuFuture : Return "Future"
			Case enuSymbolType.enuGroup : Return "Group"
			Case enuSymbolType.enuCustomGroup : Return "CustomGroup"
			Case enuSymbolType.enuOption : Return "Option"
			Case enuSymbolType.enuOptionable : Return "Optionable"
			Case enuSymbolType.enuOptionableV2 : Return "OptionableV2"
			Case Else
				Log("SymbolTypeToEntitlementString: Symbol type not recognized: {0}", nSymbolType)
				Return "N/A"
		End Select

	End Function

	Public Function EntitlementStringToSymbolType(ByVal sEntitlement As String) As enuSymbolType
		' Matching is case-insensitive, and unknown text becomes -1, which
		' IsEntitledForSubscription treats as a wildcard.
		Select Case sEntitlement.ToUpper()
			Case "STOCK" : Return enuSymbolType.enuStock
			Case "INDEX" : Return enuSymbolType.enuIndex
			Case "FUND" : Return enuSymbolType.enuFund
			Case "FUTURE" : Return enuSymbolType.enuFuture
			Case "GROUP" : Return enuSymbolType.enuGroup
			Case "CUSTOMGROUP" : Return enuSymbolType.enuCustomGroup
			Case "OPTION" : Return enuSymbolType.enuOption
			Case "OPTIONABLE" : Return enuSymbolType.enuOptionable
			Case "OPTIONABLEV2" : Return enuSymbolType.enuOptionableV2
			Case Else
				Return CType(- 1, enuSymbolType)
		End Select
	End Function
	Public Sub ParseEntitlements(ByVal sEntitlement As String, _
								 ByRef sSubscriptionName As String, _
								 ByRef sSubscriptionType As String, _
								 ByRef bIntradayUpdate As Boolean, _
								 ByRef bOneTimeUpdate As Boolean, _
								 ByRef sProduct As String, _
								 ByRef atItems() As TypeEntitlementItem, _
								 ByRef nNumItems As Integer)

		Dim asEntitlement() As String
		Dim asFields() As String


		asEntitlement = sEntitlement.Split(New Char() {":"c})

		sSubscriptionName = asEntitlement(0)

		' Legacy form "Name:Stock" yields one field, while "Name:Type=[Pro];Delayed=[US(Stock)]"
		' yields two.
		asFields = asEntitlement(1).Split(New Char() {";"c})

		If asFields.Length = 1 Then
			bIntradayUpdate = False
			sSubscriptionType = String.Empty
			sProduct = String.Empty
			nNumItems = 1
			ReDim atItems(0)
			' A legacy entry always means delayed US data for that one symbol type.
			atItems(0) = New TypeEntitlementItem("US", EntitlementStringToSymbolType(asFields(0)), False)
			Return
		End If

		' Fields are found by name, so their order in the string does not matter, and their values
		' come back upper-cased.
		sSubscriptionType = GetFieldValue(asEntitlement(1), "Type", "")
		' The Update field defaults to EOD, so both update flags are False when it is absent. Only
		' one of them can be True, since both read the same field.
		bIntradayUpdate = (String.Compare(GetFieldValue(asEntitlement(1), "Update", "EOD"), "Intraday", True) = 0)
		bOneTimeUpdate = (String.Compare(GetFieldValue(asEntitlement(1), "Update", "EOD"), "OneTime", True) = 0)
		sProduct = GetFieldValue(asEntitlement(1), "Product", "")

		' Example: "Quotes:Delayed=[US(Stock+Index)];RealTime=[CA(Stock)]" gives delayed (US,
		' Stock) and (US, Index), then real-time (CA, Stock), for three items.
		ParseEntitlementItems(GetFieldValue(asEntitlement(1), "Delayed", ""), False, atItems, nNumItems)

		Dim atItemsRealTime() As TypeEntitlementItem, nNumItemsRealTime As Integer
		ParseEntitlementItems(GetFieldValue(asEntitlement(1), "RealTime", ""), True, atItemsRealTime, nNumItemsRealTime)

		' Both arrays are non-Nothing (zero-length when empty), so with no items at all this ReDim
		' to index -1 leaves an empty array.
		Redim Preserve atItems(nNumItems + nNumItemsRealTime - 1)
		Array.Copy(atItemsRealTime, 0, atItems, nNumItems, nNumItemsRealTime)
		nNumItems += nNumItemsRealTime
								  
	End Sub

	''' <summary>
	''' Returns the text between the first "NAME=[" and the next "]", ignoring case. Example:
	''' "TYPE=[PRO];UPDATE=[INTRADAY]" with "Update" gives "INTRADAY". Empty brackets or a missing
	''' "]" give the default.
	''' </summary>
	Private Function GetFieldValue(ByVal sEntitlements As String, ByVal sFieldName As String, ByVal sDefaultValue As String) As String

		sEntitlements = sEntitlements.ToUpper()
		sFieldName = sFieldName.ToUpper() & "=["
		Dim nPos As Integer = sEntitlements.IndexOf(sFieldName)

		If (nPos < 0) Then Return sDefaultValue
		nPos += sFieldName.Length
		Dim nPosEnd As Integer = sEntitlements.IndexOf("]", nPos)

		If (nPosEnd <= nPos) Then Return sDefaultValue

		return sEntitlements.Substring(nPos, nPosEnd - nPos)
	End Function

	Private Function ParseEntitlementItems(ByVal sItems As String, _
										   ByVal bRealTime As Boolean, _
										   ByRef atItems() As TypeEntitlementItem, _
										   ByRef nNumItems As Integer) As Boolean

		Dim i As Integer
		Dim asItem() As String
		Dim atCurrentItems() As TypeEntitlementItem = New TypeEntitlementItem() {}
		Dim nNumCurrentItems As Integer

		nNumItems = 0
		' ReDim to -1 produces a zero-length array, so callers can copy and resize it even when
		' the field is empty.
		ReDim atItems(-1)
		If sItems.Length = 0 Then Return False

		' Each "|"-separated piece is one country group; a piece that fails to parse adds nothing.
		asItem = Split(sItems, "|")

		For i = 0 To asItem.Length - 1
			ParseEntitlementItem(asItem(i), bRealTime, atCurrentItems, nNumCurrentItems)
			ReDim Preserve atItems(nNumItems + nNumCurrentItems - 1)
			Array.Copy(atCurrentItems, 0, atItems, nNumItems, nNumCurrentItems)
			nNumItems += nNumCurrentItems
		Next
		
	End Function

	Private Function ParseEntitlementItem(ByVal sItem As String, _
										  ByVal bRealTime As Boolean, _
										  ByRef atItems() As TypeEntitlementItem, _
										  ByRef nNumItems As Integer) As Boolean
		Dim sCountry As String
		Dim nStart As Integer
		Dim nEnd As Integer
		Dim asSymbolType() As String
		Dim i As Integer

		nNumItems = 0

		nStart = sItem.IndexOf("(")

		' Rejects a piece with no "(" as well as one with an empty country before it.
		If nStart <= 0 Then Return False

		sCountry = sItem.Substring(0, nStart)
		nEnd = sItem.IndexOf(")", nStart + 1)

		If nEnd <= nStart Then Return False

		' "US(STOCK+INDEX)" gives country "US" and the types "STOCK" and "INDEX", all tagged with
		' the same real-time flag.
		asSymbolType = Split(sItem.Substring(nStart + 1, nEnd - nStart - 1), "+")
		nNumItems = asSymbolType.Length()

		ReDim atItems(nNumItems - 1)

		For i = 0 To nNumItems - 1
			atItems(i) = New TypeEntitlementItem(sCountry, EntitlementStringToSymbolType(asSymbolType(i)), bRealTime)
		Next
	End Function

	Public Function EntitlementExists(ByVal atEntitlements() As TypeEntitlementItem, _
									  ByVal nNumtEntitlements As Integer, _
									  ByVal tEntitlement As TypeEntitlementItem) As Boolean

		' Sorts a clone so the caller's array order is left untouched; BinarySearch is only valid
		' on sorted data.
		Dim atSorted() As TypeEntitlementItem = CType(atEntitlements.Clone(), TypeEntitlementItem())
		Array.Sort(atSorted)
		return Array.BinarySearch(atSorted, tEntitlement) >= 0
	End Function
End Module
