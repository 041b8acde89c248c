' Shared pass-through helpers call a stock object that is passed in on each call and late-bound,
' which Option Strict Off permits, and return its results as they come back. The array-filling
' methods first set every ByRef output to an empty array of the matching type, then hand the
' outputs to the object to fill. The methods share no state and need no call order.
Option Strict Off
Option Explicit On
Friend Class CLSTC2000Wrapper
	
	
	Friend Shared Sub GetPrices(ByVal lWordenNumber As Integer, ByRef afOpen As System.Array, ByRef afHigh As System.Array, ByRef afLow As System.Array, ByRef afClose As System.Array, ByRef alVolume As System.Array, ByRef alDate As System.Array, ByVal lNumRec As Integer, ByVal oStock As Object)
		' The outputs start as empty Single and Integer arrays rather than Nothing, so the caller
		' still holds a typed, zero-length array if the object leaves them unchanged.
		Dim afEmpty() As Single = New Single() {}
		Dim alEmpty() As Integer = New Integer() {}
		afOpen = afEmpty
		afHigh = afEmpty
		afLow = afEmpty
		afClose = afEmpty
		alVolume = alEmpty
		alDate = alEmpty
		Call oStock.GetPrices(lWordenNumber, afOpen, afHigh, afLow, afClose, _
            alVolume, alDate, lNumRec)
	End Sub
	
	Friend Shared ReadOnly Property TCEnabled(ByVal oStock As Object) As Boolean
		Get
            ' The late-bound value is converted to Boolean at run time; a value that cannot
            ' convert raises an error here.
            TCEnabled = oStock.TCEnabled
		End Get
	End Property
	
	Friend Shared Sub GetAllChartLists(ByRef aChartListNames As System.Array, ByRef aListType As System.Array, ByVal oStock As Object)
		' Names get an empty String array and list types an empty Integer array, as in GetPrices.
		Dim asEmpty() As String = New String() {}
		Dim alEmpty() As Integer = New Integer() {}
		aChartListNames = asEmpty
		aListType = alEmpty
		Call oStock.GetAllChartLists(aChartListNames, aListType)
	End Sub
	
	Friend Shared Function WordenNumFromSymbol(ByVal sSymbol As String, ByVal oStock As Object) As Integer
		WordenNumFromSymbol = oStock.WordenNumFromSymbol(sSymbol)
	End Function
	
	Friend Shared Function StockIsActive(ByVal lWordenNum As Integer, ByVal oStock As Object) As Boolean
        StockIsActive = oStock.StockIsActive(lWordenNum)
	End Function
	
	Friend Shared Function CompanyName(ByVal lWordenNum As Integer, ByVal oStock As Object) As String
        CompanyName = oStock.CompanyName(lWordenNum)
	End Function
	
	Friend Shared Function Exchange(ByVal lWordenNum As Integer, ByVal oStock As Object) As Integer
        Exchange = oStock.Exchange(lWordenNum)
	End Function
	
	Friend Shared Function Category(ByVal lWordenNum As Integer, ByVal oStock As Object) As Integer
        Category = oStock.Category(lWordenNum)
	End Function
	
	Friend Shared Sub GetSymbolsForChartListEX(ByRef lListIndex As Integer, ByRef aSymbols As System.Array, ByRef aWordenNumbers As System.Array, ByRef aNames As System.Array, ByRef aStartDates As System.Array, ByRef sEndDate As String, ByVal oStock As Object)
		Dim asEmpty() As String = New String() {}
		Dim alEmpty() As Integer = New Integer() {}
		aSymbols = asEmpty
		aNames = asEmpty
		aWordenNumbers = alEmpty
		aStartDates = alEmpty
		' sEndDate is ByRef and is cleared too, so a value the caller passes in never reaches the
		' object.
		sEndDate = ""
		Call oStock.GetSymbolsForChartListEX(lListIndex, aSymbols, aWordenNumbers, aNames, aStartDates, sEndDate)
	End Sub
End Class
