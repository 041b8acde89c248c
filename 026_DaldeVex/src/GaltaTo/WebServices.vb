' Defines the message bodies that carry arguments to a remote service's operations and carry
' results back. Each operation gets a request class, and the three trade-count queries also get a
' matching response class. A caller fills a request body, and the serializer writes its public
' fields in the ascending Order set on each member. The reply is then read into the matching
' response body. The count queries send credentials and a strategy number, and the replies hold a
' Boolean outcome, a count and an error text, while the session bodies carry customer and machine
' details instead.
Namespace GaltaTo
#Region " EliteTraderStrategyTradeCountOfFundingStyle "

	''' <summary>
	''' The request WCF message for the EliteTraderStrategyTradeCountOfFundingStyle operation.
	''' </summary>
	<System.Diagnostics.DebuggerStepThroughAttribute()>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>
	<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>
	<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1")>
	Friend Class EliteTraderStrategyTradeCountOfFundingStyleRequestBody

		''' <summary>
		''' EmitDefaultValue is False, so a Nothing ID writes no element at all rather than an empty
		''' one, and the service sees the member as absent.
		''' </summary>
		<System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>
		Public sDalrizaID As String
		''' <summary>
		''' Follows the same omission rule as the ID: a Nothing password is left out of the message.
		''' </summary>
		<System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>
		Public sDalrizaPW As String
		''' <summary>
		''' Value-type members keep the default EmitDefaultValue, so a strategy number of 0 is still
		''' written out.
		''' </summary>
		<System.Runtime.Serialization.DataMemberAttribute(Order:=2)>
		Public nStrategyID As Integer
		''' <summary>
		''' Declared as Short, so only values from -32768 to 32767 fit; assigning a larger Integer
		''' needs a narrowing conversion, which fails at run time when the value is out of range.
		''' </summary>
		<System.Runtime.Serialization.DataMemberAttribute(Order:=3)>
		Public nFundingStyle As Short
		''' <summary>
		''' This member appears in both the request and the response, so the count travels in both
		''' directions. The value put here is sent as is, and the service's count is read from the
		''' response field of the same name.
		''' </summary>
		<System.Runtime.Serialization.DataMemberAttribute(Order:=4)>
		Public nTradeCount As Integer
		''' <summary>
		''' Sent only when not Nothing; the response has its own sError field for any error text the
		''' service returns.
		''' </summary>
		<System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>
		Public sError As String

		''' <summary>
		''' Lets a caller build the body and set fields one by one. The serializer does not run
		''' constructors when it reads a message, so setup code placed here would not happen on
		''' deserialization.
		''' </summary>
		Public Sub New()
			MyBase.New()
		End Sub

		''' <summary>
		''' Copies each argument into the field of the same name; the parameters follow the Order
		''' values 0 to 5, which is the wire order.
		''' </summary>
		Public Sub New(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal nFundingStyle As Short, ByVal nTradeCount As Integer, ByVal sError As String)
			MyBase.New()
			Me.sDalrizaID = sDalrizaID
			Me.sDalrizaPW = sDalrizaPW
			Me.nStrategyID = nStrategyID
			Me.nFundingStyle = nFundingStyle
			Me.nTradeCount = nTradeCount
			Me.sError = sError
		End Sub
	End Class

	''' <summary>
	''' The response WCF message for the EliteTraderStrategyTradeCountOfFundingStyle operation.
	''' </summary>
	<System.Diagnostics.DebuggerStepThroughAttribute()>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>
	<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>
	<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1")>
	Friend Class EliteTraderStrategyTradeCountOfFundingStyleResponseBody

		''' <summary>
		''' Boolean outcome of the operation. As a value type it is always written, and if the
		''' element is missing on read the field stays False.
		''' </summary>
		<System.Runtime.Serialization.DataMemberAttribute(Order:=0)>
		Public EliteTraderStrategyTradeCountOfFundingStyleResult As Boolean
		''' <summary>
		''' The count returned by the service. Read it together with the Boolean result, since 0 is
		''' also what an absent element leaves behind.
		''' </summary>
		<System.Runtime.Serialization.DataMemberAttribute(Order:=1)>
		Public nTradeCount As Integer
		''' <summary>
		''' Stays Nothing when the service sends no error element, so check for Nothing before using
		''' the text.
		''' </summary>
		<System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>
		Public sError As String

		Public Sub New()
			MyBase.New
		End Sub

		''' <summary>
		''' Fills the three fields in the same order as their Order values 0 to 2.
		''' </summary>
		Public Sub New(ByVal EliteTraderStrategyTradeCountOfFundingStyleResult As Boolean, ByVal nTradeCount As Integer, ByVal sError As String)
			MyBase.New
			Me.EliteTraderStrategyTradeCountOfFundingStyleResult = EliteTraderStrategyTradeCountOfFundingStyleResult
			Me.nTradeCount = nTradeCount
			Me.sError = sError
		End Sub
	End Class
#End Region
#Region " EliteTraderStrategyTradeCountNotOfFundingStyle "

	''' <summary>
	''' The request WCF message for the EliteTraderStrategyTradeCountNotOfFundingStyle operation.
	''' </summary>
	<System.Diagnostics.DebuggerStepThroughAttribute()>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>
	<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>
	<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1")>
	Friend Class EliteTraderStrategyTradeCountNotOfFundingStyleRequestBody

		''' <summary>
		''' Has the same six members, types and order as the funding-style request above, so both
		''' can be filled from the same values; only the operation they go to differs.
		''' </summary>
		<System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>
		Public sDalrizaID As String
		<System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>
		Public sDalrizaPW As String
		<System.Runtime.Serialization.DataMemberAttribute(Order:=2)>
		Public nStrategyID As Integer
		<System.Runtime.Serialization.DataMemberAttribute(Order:=3)>
		Public nFundingStyle As Short
		<System.Runtime.Serialization.DataMemberAttribute(Order:=4)>
		Public nTradeCount As Integer
		<System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>
		Public sError As String

		Public Sub New()
			MyBase.New
		End Sub

		''' <summary>
		''' Arguments map one to one onto the fields, Order 0 to 5, with the funding style passed as
		''' Short.
		''' </summary>
		Public Sub New(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal nFundingStyle As Short, ByVal nTradeCount As Integer, ByVal sError As String)
			MyBase.New
			Me.sDalrizaID = sDalrizaID
			Me.sDalrizaPW = sDalrizaPW
			Me.nStrategyID = nStrategyID
			Me.nFundingStyle = nFundingStyle
			Me.nTradeCount = nTradeCount
			Me.sError = sError
		End Sub
	End Class

	''' <summary>
	''' The response WCF message for the EliteTraderStrategyTradeCountNotOfFundingStyle operation.
	''' </summary>
	<System.Diagnostics.DebuggerStepThroughAttribute()>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>
	<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>
	<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1")>
	Friend Class EliteTraderStrategyTradeCountNotOfFundingStyleResponseBody

		''' <summary>
		''' Uses the same layout as the other count responses: Boolean outcome at 0, count at 1,
		''' optional error at 2.
		''' </summary>
		<System.Runtime.Serialization.DataMemberAttribute(Order:=0)>
		Public EliteTraderStrategyTradeCountNotOfFundingStyleResult As Boolean
		<System.Runtime.Serialization.DataMemberAttribute(Order:=1)>
		Public nTradeCount As Integer
		<System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>
		Public sError As String

		Public Sub New()
			MyBase.New
		End Sub

		''' <summary>
		''' Copies the outcome, count and error into the fields in their wire order.
		''' </summary>
		Public Sub New(ByVal EliteTraderStrategyTradeCountNotOfFundingStyleResult As Boolean, ByVal nTradeCount As Integer, ByVal sError As String)
			MyBase.New
			Me.EliteTraderStrategyTradeCountNotOfFundingStyleResult = EliteTraderStrategyTradeCountNotOfFundingStyleResult
			Me.nTradeCount = nTradeCount
			Me.sError = sError
		End Sub
	End Class

#End Region
#Region " EliteTraderStrategyTotalTradeCount "

	''' <summary>
	''' The request WCF message for the EliteTraderStrategyTotalTradeCount operation.
	''' </summary>
	<System.Diagnostics.DebuggerStepThroughAttribute()>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>
	<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>
	<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1")>
	Friend Class EliteTraderStrategyTotalTradeCountRequestBody

		''' <summary>
		''' Unlike the two funding-style requests, this body has no funding-style member, so Order
		''' runs 0 to 4 with the count at 3.
		''' </summary>
		<System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>
		Public sDalrizaID As String
		<System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>
		Public sDalrizaPW As String
		<System.Runtime.Serialization.DataMemberAttribute(Order:=2)>
		Public nStrategyID As Integer
		''' <summary>
		''' Sent even when 0, and its counterpart in the response carries the service's total.
		''' </summary>
		<System.Runtime.Serialization.DataMemberAttribute(Order:=3)>
		Public nTradeCount As Integer
		<System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)>
		Public sError As String

		Public Sub New()
			MyBase.New
		End Sub

		''' <summary>
		''' Takes five arguments with no funding style; they map to Order 0 to 4.
		''' </summary>
		Public Sub New(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal nTradeCount As Integer, ByVal sError As String)
			MyBase.New
			Me.sDalrizaID = sDalrizaID
			Me.sDalrizaPW = sDalrizaPW
			Me.nStrategyID = nStrategyID
			Me.nTradeCount = nTradeCount
			Me.sError = sError
		End Sub
	End Class

	''' <summary>
	''' The response WCF message for the EliteTraderStrategyTotalTradeCount operation.
	''' </summary>
	<System.Diagnostics.DebuggerStepThroughAttribute()>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>
	<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>
	<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1")>
	Friend Class EliteTraderStrategyTotalTradeCountResponseBody

		''' <summary>
		''' Keeps the Boolean, count and error layout. A False result with a Nothing sError can
		''' arrive, because the error element is optional.
		''' </summary>
		<System.Runtime.Serialization.DataMemberAttribute(Order:=0)>
		Public EliteTraderStrategyTotalTradeCountResult As Boolean
		<System.Runtime.Serialization.DataMemberAttribute(Order:=1)>
		Public nTradeCount As Integer
		''' <summary>
		''' Omitted from the reply when the service leaves it empty of a value, so callers must
		''' handle Nothing here.
		''' </summary>
		<System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>
		Public sError As String

		Public Sub New()
			MyBase.New
		End Sub

		Public Sub New(ByVal EliteTraderStrategyTotalTradeCountResult As Boolean, ByVal nTradeCount As Integer, ByVal sError As String)
			MyBase.New
			Me.EliteTraderStrategyTotalTradeCountResult = EliteTraderStrategyTotalTradeCountResult
			Me.nTradeCount = nTradeCount
			Me.sError = sError
		End Sub
	End Class
#End Region
#Region " EliteTraderDeleteSimulationRecords "

	''' <summary>
	''' The request WCF message for the EliteTraderDeleteSimulationRecords operation.
	''' </summary>
	<System.Diagnostics.DebuggerStepThroughAttribute()>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>
	<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>
	<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1")>
	Friend Class EliteTraderDeleteSimulationRecordsRequestBody

		''' <summary>
		''' Carries only credentials, a strategy number and an error text, with no count member in
		''' this body.
		''' </summary>
		<System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>
		Public sDalrizaID As String
		<System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>
		Public sDalrizaPW As String
		<System.Runtime.Serialization.DataMemberAttribute(Order:=2)>
		Public nStrategyID As Integer
		''' <summary>
		''' Written only when not Nothing, like the other error members.
		''' </summary>
		<System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=3)>
		Public sError As String

		Public Sub New()
			MyBase.New
		End Sub

		''' <summary>
		''' Copies the four arguments in the order of their Order values 0 to 3.
		''' </summary>
		Public Sub New(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal sError As String)
			MyBase.New
			Me.sDalrizaID = sDalrizaID
			Me.sDalrizaPW = sDalrizaPW
			Me.nStrategyID = nStrategyID
			Me.sError = sError
		End Sub
	End Class

#End Region
#Region " LogStartAutoTradeSession "

	''' <summary>
	''' The request WCF message for the LogStartAutoTradeSession operation.
	''' </summary>
	<System.Diagnostics.DebuggerStepThroughAttribute()>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>
	<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>
	<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1")>
	Friend Class LogStartAutoTradeSessionRequestBody

		''' <summary>
		''' The customer number is a value type, so it is always sent, 0 included, while each string
		''' member below is omitted when Nothing.
		''' </summary>
		<System.Runtime.Serialization.DataMemberAttribute(Order:=0)>
		Public nCustNum As Integer
		''' <summary>
		''' This member and the ones that follow are all optional on the wire; a Nothing value sends
		''' no element.
		''' </summary>
		<System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>
		Public sProduct As String
		<System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>
		Public sProductVersion As String
		<System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=3)>
		Public sComputerId As String
		<System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)>
		Public sUserEmail As String
		<System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>
		Public sBroker As String
		<System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=6)>
		Public sProfile As String
		''' <summary>
		''' Sits at Order 7, the last slot. A new member would need Order 8 or higher to leave the
		''' existing order untouched, and the service would have to expect it.
		''' </summary>
		<System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=7)>
		Public sMethod As String

		Public Sub New()
			MyBase.New
		End Sub

		''' <summary>
		''' Copies the eight arguments one to one into the fields, in the same order as Order 0 to
		''' 7.
		''' </summary>
		Public Sub New(ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sProductVersion As String, ByVal sComputerId As String, ByVal sUserEmail As String, ByVal sBroker As String, ByVal sProfile As String, ByVal sMethod As String)
			MyBase.New
			Me.nCustNum = nCustNum
			Me.sProduct = sProduct
			Me.sProductVersion = sProductVersion
			Me.sComputerId = sComputerId
			Me.sUserEmail = sUserEmail
			Me.sBroker = sBroker
			Me.sProfile = sProfile
			Me.sMethod = sMethod
		End Sub
	End Class

#End Region
#Region " ResetAllAutoTradeSessions "

	''' <summary>
	''' The request WCF message for the ResetAllAutoTradeSessions operation.
	''' </summary>
	<System.Diagnostics.DebuggerStepThroughAttribute()>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>
	<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>
	<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1")>
	Friend Class ResetAllAutoTradeSessionsRequestBody

		''' <summary>
		''' The customer number is always sent; the product and computer ID that follow are omitted
		''' when Nothing.
		''' </summary>
		<System.Runtime.Serialization.DataMemberAttribute(Order:=0)>
		Public nCustNum As Integer
		<System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>
		Public sProduct As String
		<System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>
		Public sComputerId As String

		Public Sub New()
			MyBase.New
		End Sub

		''' <summary>
		''' Copies the customer number, product and computer ID in their wire order, 0 to 2.
		''' </summary>
		Public Sub New(ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sComputerId As String)
			MyBase.New
			Me.nCustNum = nCustNum
			Me.sProduct = sProduct
			Me.sComputerId = sComputerId
		End Sub
	End Class

#End Region
End Namespace
