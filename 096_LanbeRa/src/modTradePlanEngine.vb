''' <summary>
''' The trade-plan engine's module: its error log (the calls 079's CBrokerEngineLib hands on to it,
''' passed to CallaRo's modOTError as 081's modBrokerageUtility does), its licence check
''' (goSecurity) and the language the script editors of the plans read (msLanguageDll). The module
''' was in no folder; it is written for this project from its callers.
''' </summary>
Public Module modTradePlanEngine

    ''' <summary>The licence check of the trading screens; made on first use.</summary>
    Private moSecurity As CSecurity

    ''' <summary>The language DLL (relative to the app folder) that the plan editor's script box reads.</summary>
    Friend msLanguageDll() As String = New String() {"\Dlls\OTLanguage.dll"}

    Friend ReadOnly Property goSecurity() As CSecurity
        Get
            If moSecurity Is Nothing Then
                moSecurity = New CSecurity
                moSecurity.Initialize()
            End If
            Return moSecurity
        End Get
    End Property

    Public Sub InitError(ByVal sPath As String, ByVal sLogFileName As String)
        modOTError.InitError(sPath, sLogFileName)
    End Sub

    Public Sub AddFilterException(ByVal sExceptionTypeName As String, ByVal nErrorNr As Integer)
        modOTError.AddFilterException(sExceptionTypeName, nErrorNr)
    End Sub

    ''' <summary>Asks the licence service again (the broker engine's ReInitialize).</summary>
    Public Sub ReInitSecurity()
        goSecurity.Initialize()
    End Sub

    Public Function ErrorOccurred() As Boolean
        Return modOTError.ErrorOccurred
    End Function

    Public Sub ResetError()
        modOTError.ResetError()
    End Sub

End Module
