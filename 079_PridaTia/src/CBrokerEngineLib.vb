' A COM-visible entry point that forwards error-handling setup and checks to the error modules of
' several libraries, and that re-initializes security state. InitError reaches four modules, while
' AddFilterException, ErrorOccurred and ResetError reach three, leaving out
' BelleTec.modBrokerageUI. ReInitialize re-initializes goSecurity and the broker manager only when
' they exist, then always calls the trade plan engine.
Option Explicit On

Imports CallaRo.modOTError
Imports CallaRo.modMain
Imports BelleTec.modBrokerageUI
Imports PelviLix.modUtilityMain
Imports QuariRex.modBrokerageUtility
Imports LanbeRa.modTradePlanEngine
Imports PridaTia.modMain

<Microsoft.VisualBasic.ComClass("340AF748-B836-4A5E-A97A-9DC5497CD02D", "BF5051A5-764B-47E7-95D8-5AB4A2ED3F13")> Public Class CBrokerEngineLib

   Public Sub InitError(ByVal sPath As String, ByVal sLogFileName As String)
      CallaRo.modOTError.InitError(sPath, sLogFileName)
      BelleTec.modBrokerageUI.InitError(sPath, sLogFileName)
      QuariRex.modBrokerageUtility.InitError(sPath, sLogFileName)
      LanbeRa.modTradePlanEngine.InitError(sPath, sLogFileName)
   End Sub

   Public Sub AddFilterException(ByVal sExceptionTypeName As String, ByVal nErrorNr As Integer)
      CallaRo.modOTError.AddFilterException(sExceptionTypeName, nErrorNr)
      QuariRex.modBrokerageUtility.AddFilterException(sExceptionTypeName, nErrorNr)
      LanbeRa.modTradePlanEngine.AddFilterException(sExceptionTypeName, nErrorNr)
   End Sub

   Public Sub AddFilterException(ByVal sExceptionTypeName As String)
      ' The one-argument overload passes error number 0.
      AddFilterException(sExceptionTypeName, 0)
   End Sub

   Public Sub ReInitialize()
      If modMain.goSecurity IsNot Nothing Then
         modMain.goSecurity.Initialize()
      End If

      'Make sure that we reinit the security in the broker manager.
      If PelviLix.modUtilityMain.goBrokerManager IsNot Nothing Then
         PelviLix.modUtilityMain.goBrokerManager.ReInitSecurity()
      End If

      LanbeRa.modTradePlanEngine.ReInitSecurity()
   End Sub

    Public Function ErrorOccurred() As Boolean
        ' Or does not short-circuit, so all three flags are read, and any one of them set makes
        ' the result True.
        Return CallaRo.modOTError.ErrorOccurred Or _
                QuariRex.modBrokerageUtility.ErrorOccurred Or _
                LanbeRa.modTradePlanEngine.ErrorOccurred
    End Function

    Public Sub ResetError()
        CallaRo.modOTError.ResetError()
        QuariRex.modBrokerageUtility.ResetError()
        LanbeRa.modTradePlanEngine.ResetError()
    End Sub

    Public Sub TestErrorHandling(ByVal bErrorHasBeenSolved As Boolean)
        ' Raises error number -1 when the flag is True and -2 when it is False, so a handler can
        ' be tested on both paths.
        Err.Raise(IIf(bErrorHasBeenSolved, -1, -2), "CFOLIOfnLib.TestErrorHandling", "Testing error handling")
    End Sub
End Class
