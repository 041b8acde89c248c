''' <summary>
''' Sets up a named trace switch and one text-file listener, archiving any earlier log, then writes
''' timestamped, formatted lines at four severity levels. InitializeTracing must run first, because
''' every other method reads the switch and the first listener that it creates. Before that call the
''' switch is Nothing and any trace call throws. Each write is gated by the switch level and flushed
''' at once. All state lives in per-instance fields.
''' </summary>
Public Class CTracing
	
	Private gtsTracingSwitch As TraceSwitch
	Private gtsTracingSource As TraceSource

	Public Const LOCK_TIMEOUT As Integer = 10000

	Public Sub InitializeTracing(ByVal sName As String, ByVal sDescription As String, ByVal sFile As String)
		' Later calls return here without touching the switch, file or listener, so the first
		' call's name and file stay in force.
		If Not gtsTracingSource Is Nothing Then
			Exit Sub
		End If

		'Initialize a TraceSwitch.
		gtsTracingSwitch = New TraceSwitch(sName, sDescription)

		' Shift the existing log file to another location.
		If System.IO.File.Exists(sFile) Then
			' The old log moves into the Logs folder under UserAppPath and is renamed with its
			' last-write time in _yyMMdd_HHmmss form and a .txt extension, freeing sFile for the
			' new listener.
			System.IO.File.Move(sFile, modAppUtils.UserAppPath & "\Logs\" _
				& System.IO.Path.GetFileNameWithoutExtension(sFile) & System.IO.File.GetLastWriteTime(sFile).ToString("_yyMMdd_HHmmss") & ".txt")
		End If

        ' Create the TraceSource.
        gtsTracingSource = New TraceSource(sName)

		' Remove the default listener to avoid duplicate traces on
		' those listeners that list for all sources.
		gtsTracingSource.Listeners.Clear()

		' Add a text listeners to the Listeners collection. 
		gtsTracingSource.Listeners.Add(New TextWriterTraceListener(sFile, sName))

	End Sub

	Public Function TraceEnabled() As Boolean

		' This is true at any switch level except Off, since Error is the lowest level that
		' enables output.
		If gtsTracingSwitch.TraceError OrElse gtsTracingSwitch.TraceWarning OrElse gtsTracingSwitch.TraceInfo OrElse gtsTracingSwitch.TraceVerbose Then
			Return True
		End If

		Return False
	End Function

	Public Function TraceVerboseEnabled() As Boolean

		If gtsTracingSwitch.TraceVerbose Then
			Return True
		End If

		Return False
	End Function

	Public Sub TraceError(ByVal sFormat As String, ByVal ParamArray aoArg() As Object)

		If gtsTracingSwitch.TraceError OrElse gtsTracingSwitch.TraceWarning OrElse gtsTracingSwitch.TraceInfo OrElse gtsTracingSwitch.TraceVerbose Then
			' Writing straight to listener 0, the text listener added in InitializeTracing, skips
			' the source's own filtering, so only the switch check above decides what is written.
			' Flushing keeps the file current after every line.
			gtsTracingSource.Listeners(0).WriteLine(DateTime.Now.ToString() & ": " & String.Format(sFormat, aoArg))
			gtsTracingSource.Listeners(0).Flush()
		End If
	End Sub

	Public Sub TraceWarning(ByVal sFormat As String, ByVal ParamArray aoArg() As Object)

		' Levels nest, so a warning is written when the switch is at Warning, Info or Verbose, but
		' not at Error.
		If gtsTracingSwitch.TraceWarning OrElse gtsTracingSwitch.TraceInfo OrElse gtsTracingSwitch.TraceVerbose Then
			gtsTracingSource.Listeners(0).WriteLine(DateTime.Now.ToString() & ": " & String.Format(sFormat, aoArg))
			gtsTracingSource.Listeners(0).Flush()
		End If
	End Sub

	Public Sub TraceInfo(ByVal sFormat As String, ByVal ParamArray aoArg() As Object)

		If gtsTracingSwitch.TraceInfo OrElse gtsTracingSwitch.TraceVerbose Then
			gtsTracingSource.Listeners(0).WriteLine(DateTime.Now.ToString() & ": " & String.Format(sFormat, aoArg))
			gtsTracingSource.Listeners(0).Flush()
		End If
	End Sub

	Public Sub TraceVerbose(ByVal sFormat As String, ByVal ParamArray aoArg() As Object)

		If gtsTracingSwitch.TraceVerbose Then
			gtsTracingSource.Listeners(0).WriteLine(DateTime.Now.ToString() & ": " & String.Format(sFormat, aoArg))
			gtsTracingSource.Listeners(0).Flush()
		End If
	End Sub
End Class
