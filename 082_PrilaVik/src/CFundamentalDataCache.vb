' Keeps fundamental-data arrays in memory, with Single arrays and Date arrays in two separate
' two-level stores that follow the same logic. The outer key joins symbol, country, exchange,
' symbol type and field. The inner key joins the ticks of the first and last requested dates with
' the record count. A caller first asks a Get method, which returns Nothing on a miss, and after
' loading the data itself passes the result to the matching Add method. Entries older than
' CacheTimeout are evicted when read, and Reset empties both stores.
Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports CallaRo

Public Class CFundamentalDataCache
	''' <summary>
	''' Age limit checked on every lookup; the constructor sets it to one day.
	''' </summary>
	Private mtCacheTimeout As TimeSpan
	Private mcolDataArraysSingle As New SortedList(Of String, SortedList(Of String, DataArraysSingle))
	Private mcolDataArraysDate As New SortedList(Of String, SortedList(Of String, DataArraysDate))

	Public Sub New()
		mtCacheTimeout = TimeSpan.FromDays(1)
	End Sub

	Public Sub Reset()
		mcolDataArraysSingle.Clear()
		mcolDataArraysDate.Clear()
	End Sub

	''' <summary>
	''' A new value also applies to entries already stored, because age is measured from each
	''' entry's Updated stamp at lookup time; TimeSpan.Zero makes lookups miss and evict.
	''' </summary>
	Public Property CacheTimeout() As TimeSpan
		Get
			Return mtCacheTimeout
		End Get
		Set(value As TimeSpan)
			mtCacheTimeout = value
		End Set
	End Property

#Region "Single Data Arrays"
	Public Function GetDataArraySingle(sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType, sField As String, adDates() As Date, nNumRec As Integer, ByRef dFundamentalsDate As Date) As Single()
		dFundamentalsDate = Nothing

		If adDates Is Nothing OrElse adDates.Length = 0 Then Return Nothing

		Dim sFullKey As String = sSymbol & "-" & sCountry & "-" & sExchange & "-" & nSymbolType & sField
		Dim colCache As SortedList(Of String, DataArraysSingle) = Nothing
		Dim oDataArrayItem As DataArraysSingle = Nothing

		' Only the endpoints and the count enter the key: first ticks 100, last ticks 900 and
		' nNumRec 5 give "100-900_5", so two date arrays that differ only in their middle dates
		' share one entry.
		Dim sDateRangeKey As String = adDates(0).Ticks & "-" & adDates(adDates.Length - 1).Ticks & "_" & nNumRec.ToString()
		If mcolDataArraysSingle.TryGetValue(sFullKey, colCache) Then
			If colCache.TryGetValue(sDateRangeKey, oDataArrayItem) Then
				' An expired entry is dropped here rather than by any sweep, so stale entries stay
				' in memory until they are looked up again or Reset runs.
				If Date.Now.Subtract(oDataArrayItem.Updated) < mtCacheTimeout Then
					Dim pafValues As Single() = oDataArrayItem.Data

					' A stored array whose length differs from nNumRec counts as a miss but is
					' left in place; the next Add with the same keys overwrites it.
					If pafValues Is Nothing OrElse pafValues.Length <> nNumRec Then
						GoTo Not_In_Cache
					Else
						dFundamentalsDate = oDataArrayItem.FundamentalsDate
						Return pafValues
					End If
				Else
					colCache.Remove(sDateRangeKey)
				End If
			End If
		End If

		Not_In_Cache:

		Return Nothing
	End Function

	''' <summary>
	''' Unlike the lookup, this needs adDates to hold at least one element, since it reads
	''' adDates(0) without checking.
	''' </summary>
	Public Sub AddDataArraySingle(sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType, sField As String, adDates() As Date, nNumRec As Integer, afValues() As Single, dFundamentalsDate As Date)
		Dim sFullKey As String = sSymbol & "-" & sCountry & "-" & sExchange & "-" & nSymbolType & sField
		Dim colCache As SortedList(Of String, DataArraysSingle) = Nothing

		Dim sDateRangeKey As String = adDates(0).Ticks & "-" & adDates(adDates.Length - 1).Ticks & "_" & nNumRec.ToString()
		If Not mcolDataArraysSingle.TryGetValue(sFullKey, colCache) Then
			colCache = New SortedList(Of String, DataArraysSingle)
			colCache.Add(sDateRangeKey, New DataArraysSingle(afValues, dFundamentalsDate))
			mcolDataArraysSingle.Add(sFullKey, colCache)
		Else
			Dim oDataArrayItem As DataArraysSingle = Nothing

			' Reusing an existing entry replaces its data and restarts its age, so a refreshed
			' array gets a full timeout again.
			If colCache.TryGetValue(sDateRangeKey, oDataArrayItem) Then
				oDataArrayItem.Data = afValues
				oDataArrayItem.FundamentalsDate = dFundamentalsDate
				oDataArrayItem.Updated = Now()
			Else
				colCache.Add(sDateRangeKey, New DataArraysSingle(afValues, dFundamentalsDate))
			End If
		End If
	End Sub

	''' <summary>
	''' Updated is stamped at construction and again by Add on overwrite; it drives expiry in
	''' GetDataArraySingle.
	''' </summary>
	Private Class DataArraysSingle
		Public Property Data() As Single()
		Public Property Updated() As Date
		Public Property FundamentalsDate() As Date

		Public Sub New(afData() As Single, dFundamentalsDate As Date)
			Data = afData
			FundamentalsDate = dFundamentalsDate
			Updated = Now()
		End Sub
	End Class
#End Region

#Region "Date Arrays"
	''' <summary>
	''' Same two keys, expiry and length check as GetDataArraySingle, but for Date arrays kept in
	''' their own store.
	''' </summary>
	Public Function GetDataArrayDate(sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType, sField As String, adDates() As Date, nNumRec As Integer, ByRef dFundamentalsDate As Date) As Date()
		dFundamentalsDate = Nothing

		If adDates Is Nothing OrElse adDates.Length = 0 Then Return Nothing

		Dim sFullKey As String = sSymbol & "-" & sCountry & "-" & sExchange & "-" & nSymbolType & sField
		Dim colCache As SortedList(Of String, DataArraysDate) = Nothing
		Dim oDataArrayItem As DataArraysDate = Nothing

		Dim sDateRangeKey As String = adDates(0).Ticks & "-" & adDates(adDates.Length - 1).Ticks & "_" & nNumRec.ToString()
		If mcolDataArraysDate.TryGetValue(sFullKey, colCache) Then
			If colCache.TryGetValue(sDateRangeKey, oDataArrayItem) Then
				If Date.Now.Subtract(oDataArrayItem.Updated) < mtCacheTimeout Then
					Dim padValues As Date() = oDataArrayItem.Data

					If padValues Is Nothing OrElse padValues.Length <> nNumRec Then
						GoTo Not_In_Cache
					Else
						dFundamentalsDate = oDataArrayItem.FundamentalsDate
						Return padValues
					End If
				Else
					colCache.Remove(sDateRangeKey)
				End If
			End If
		End If

		Not_In_Cache:

		Return Nothing
	End Function

	''' <summary>
	''' Mirrors AddDataArraySingle, including the need for at least one date in adDates.
	''' </summary>
	Public Sub AddDataArrayDate(sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType, sField As String, adDates() As Date, nNumRec As Integer, afValues() As Date, dFundamentalsDate As Date)
		Dim sFullKey As String = sSymbol & "-" & sCountry & "-" & sExchange & "-" & nSymbolType & sField
		Dim colCache As SortedList(Of String, DataArraysDate) = Nothing

		Dim sDateRangeKey As String = adDates(0).Ticks & "-" & adDates(adDates.Length - 1).Ticks & "_" & nNumRec.ToString()
		If Not mcolDataArraysDate.TryGetValue(sFullKey, colCache) Then
			colCache = New SortedList(Of String, DataArraysDate)
			colCache.Add(sDateRangeKey, New DataArraysDate(afValues, dFundamentalsDate))
			mcolDataArraysDate.Add(sFullKey, colCache)
		Else
			Dim oDataArrayItem As DataArraysDate = Nothing

			If colCache.TryGetValue(sDateRangeKey, oDataArrayItem) Then
				oDataArrayItem.Data = afValues
				oDataArrayItem.FundamentalsDate = dFundamentalsDate
				oDataArrayItem.Updated = Now()
			Else
				colCache.Add(sDateRangeKey, New DataArraysDate(afValues, dFundamentalsDate))
			End If
		End If
	End Sub

	Private Class DataArraysDate
		Public Property Data() As Date()
		Public Property Updated() As Date
		Public Property FundamentalsDate() As Date

		Public Sub New(adData() As Date, dFundamentalsDate As Date)
			Data = adData
			FundamentalsDate = dFundamentalsDate
			Updated = Now()
		End Sub
	End Class
#End Region

End Class
