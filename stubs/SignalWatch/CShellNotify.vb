Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies
Imports CallaRo

''' <summary>
''' Stand-in for the platform shell's notify sinks that the brokerage engine is given (alerts fired,
''' fulcrums fired, broker connections: IAlertNotify, IFulcrumNotify, IBrokerEventsNotify ...),
''' written for this project: each notice is written as a line to the start's output (the console's
''' where no writer is given, as it stands when the notice comes), the method's
''' name and its arguments (an alert by its symbol, field, limit and the value that hit it; a
''' fulcrum by its symbol). Name answers "Shell".
''' </summary>
Public Class CShellNotify
    Inherits RealProxy

    Private ReadOnly moOut As TextWriter

    Public Sub New(ByVal oInterface As Type, ByVal oOut As TextWriter)
        MyBase.New(oInterface)
        moOut = oOut
    End Sub

    ''' <summary>A sink of the interface T writing to oOut</summary>
    Public Shared Function Sink(Of T)(ByVal oOut As TextWriter) As T
        Return CType(New CShellNotify(GetType(T), oOut).GetTransparentProxy(), T)
    End Function

    Public Overrides Function Invoke(ByVal oMessage As IMessage) As IMessage
        Dim oCall As IMethodCallMessage = CType(oMessage, IMethodCallMessage)
        If oCall.MethodName = "get_Name" Then Return New ReturnMessage("Shell", Nothing, 0, oCall.LogicalCallContext, oCall)
        Dim oOut As TextWriter = If(moOut, Console.Out)
        oOut.WriteLine(oCall.MethodName & " " & String.Join(" ", oCall.Args.Select(AddressOf Describe)))
        Return New ReturnMessage(Nothing, Nothing, 0, oCall.LogicalCallContext, oCall)
    End Function

    Private Shared Function Describe(ByVal oArg As Object) As String
        Dim oAlert As IAlert = TryCast(oArg, IAlert)
        If oAlert IsNot Nothing Then Return String.Format("{0} {1} {2} {3} {4}", oAlert.Symbol, oAlert.RTField, If(oAlert.DirectionBelow, "<=", ">="), oAlert.Limit, oAlert.RTValueHit)
        Dim oFulcrum As IFulcrum = TryCast(oArg, IFulcrum)
        If oFulcrum IsNot Nothing Then Return oFulcrum.Symbol
        Return Convert.ToString(oArg, Globalization.CultureInfo.InvariantCulture)
    End Function

End Class
