' Tracks, for each event number, which sources have raised that event to high priority; an event
' counts as high while at least one source holds it. SetEventPriority adds a source to an event's
' set and creates the entry if needed. ResetEventPriority removes the source and drops the entry
' once its set is empty. GetEventPriority reports high only while an entry exists. Reset and
' RemoveEvent discard entries no matter how many sources hold them. Every method locks the same
' dictionary, so calls from different threads are serialized.
Option Strict Off
Option Explicit On

Imports CallaRo

''' <summary>
''' Class used to centralize event that can be raised from different class from different thread
''' </summary>
''' <remarks></remarks>
<ComClass("0DD8D365-C47C-4B65-ABF3-F3B81C0A3D57", "C4FB3B2B-CD00-44F9-B168-EDDA436BB106")>
Public Class CEventProcessingManager

    ''' <summary>
    ''' Upper-cased names of the sources holding one event high; SetEventPriority rejects
    ''' duplicates, so each name appears once.
    ''' </summary>
    Private Class EventPriority
        Public PrioritySources As System.Collections.Specialized.StringCollection = New System.Collections.Specialized.StringCollection
    End Class

    ''' <summary>
    ''' Keyed by event number, with an initial capacity of 500; it is also the lock object shared by
    ''' all methods.
    ''' </summary>
    Private moEventsPriority As System.Collections.Generic.Dictionary(Of Integer, EventPriority) = New System.Collections.Generic.Dictionary(Of Integer, EventPriority)(500)

    Public Sub Reset()
        SyncLock (moEventsPriority)
            moEventsPriority.Clear()
        End SyncLock
    End Sub

    Public Sub RemoveEvent(ByVal nEvent As Integer)
        SyncLock (moEventsPriority)
            If (moEventsPriority.ContainsKey(nEvent)) Then
                moEventsPriority.Remove(nEvent)
            End If
        End SyncLock
    End Sub

    Public Function SetEventPriority(ByVal sSource As String, ByVal nEvent As Integer) As Boolean
        Dim oEventPriority As EventPriority

        ' Upper-casing makes holders case-insensitive, so "Sensor" and "SENSOR" count as one
        ' holder; a Nothing source throws here.
        sSource = sSource.ToUpper
        SyncLock (moEventsPriority)

            If Not moEventsPriority.TryGetValue(nEvent, oEventPriority) Then
                oEventPriority = New EventPriority
                moEventsPriority.Add(nEvent, oEventPriority)
            Else
                ' A repeat request from the same source returns False and leaves the count
                ' unchanged.
                If (oEventPriority.PrioritySources.Contains(sSource)) Then
                    Return False
                End If

            End If
            oEventPriority.PrioritySources.Add(sSource)
            TraceVerbose("SetEventPriority from " & sSource & ": Count = " & oEventPriority.PrioritySources.Count)

            Return True
        End SyncLock
    End Function


    Public Function ResetEventPriority(ByVal sSource As String, ByVal nEvent As Integer) As Boolean
        Dim oEventPriority As EventPriority
        sSource = sSource.ToUpper
        SyncLock (moEventsPriority)
            If moEventsPriority.TryGetValue(nEvent, oEventPriority) Then
                If (oEventPriority.PrioritySources.Contains(sSource)) Then
                    oEventPriority.PrioritySources.Remove(sSource)
                End If
                ' With holders A and B, resetting A returns False and leaves the count at 1;
                ' resetting B then removes the event and returns True.
                If oEventPriority.PrioritySources.Count = 0 Then
                    moEventsPriority.Remove(nEvent)
                    TraceVerbose("ResetEventPriority from " & sSource & ": Event removed, Total Events=" & moEventsPriority.Count)
                    Return True
                Else
                    TraceVerbose("ResetEventPriority from " & sSource & ": Event kept with priority, Sources Count = " & oEventPriority.PrioritySources.Count & ", Total Events=" & moEventsPriority.Count)
                    Return False
                End If
            Else
                ' An unknown event falls through to the function's default result, False.
                TraceVerbose("ResetEventPriority from " & sSource & ": Event not found !!!, Total Events=" & moEventsPriority.Count)

            End If
        End SyncLock
    End Function

    ''' <summary>
    ''' Only the existence of the entry matters, not how many sources hold it.
    ''' </summary>
    Public Function GetEventPriority(ByVal nEvent As Integer) As enuEventPriority
        SyncLock (moEventsPriority)
            If moEventsPriority.ContainsKey(nEvent) Then
                Return enuEventPriority.enuHigh
            Else
                Return enuEventPriority.enuNormal
            End If
        End SyncLock
    End Function


End Class
