''' <summary>
''' Accumulates call counts and elapsed seconds per named event, optionally nested under a parent
''' event, in state shared across the process. StartProfiler opens an event, StopProfiler closes it
''' and adds the elapsed time, and StopStartProfiler closes one event and opens another under the
''' same parent. Each stop must follow a start for the same event and parent, or an error is raised.
''' Entries live in a SortedList keyed by event and parent, and ResetResults clears them along with
''' the profiler's own overhead total. PrintResults walks the top-level entries and their children
''' through PrintSublist.
''' </summary>
Public Class CProfiler

  ''' <summary>
  ''' Values are structProfile copies: a Structure read from the list is changed locally and must be
  ''' written back through Item, as every method here does.
  ''' </summary>
  Private Shared slResults As New SortedList 'four components: Count, TotalTime, StartTime, and ParentEvent
  ''' <summary>
  ''' Holds the seconds spent inside the profiler's own start and stop calls, measured with Timer
  ''' (seconds since midnight).
  ''' </summary>
  Private Shared mdProfilerTime As Double = 0
  Public Structure structProfile
    Dim nCount As Integer
    Dim dTotalTime As Double
    Dim dStartTime As Double
    Dim sEventName As String
    Dim sParentName As String
  End Structure

  Public Enum enuShow
    Subtotaled
    Sequential
    Both
  End Enum


  Private Shared Function MakeKey(ByVal sEventName As String, ByVal sParentName As String) As String
    ' Top-level events are keyed by their bare name, while nested events append a null character
    ' and the parent, so one event under two parents keeps two entries.
    If sParentName Is Nothing Then Return sEventName
    Return sEventName & vbNullChar & sParentName
  End Function

  Public Shared Sub ResetResults()
    slResults = New SortedList
    mdProfilerTime = 0
  End Sub

  Public Shared Sub StartProfiler(ByVal sEventName As String, ByVal sParentName As String)
    '*****************************************************
    'Set the profiler
    '*****************************************************
    Dim dStartTime As Double = Timer
    Dim tProfile As structProfile

    If slResults.Contains(MakeKey(sEventName, sParentName)) Then
      tProfile = slResults.Item(MakeKey(sEventName, sParentName))
      tProfile.nCount += 1
      ' Starting an event that is already running replaces its start time, so the earlier open
      ' interval is never added.
      tProfile.dStartTime = Timer
      slResults.Item(MakeKey(sEventName, sParentName)) = tProfile
    Else
      tProfile.nCount = 1
      tProfile.dTotalTime = 0
      tProfile.dStartTime = Timer
      tProfile.sEventName = sEventName
      tProfile.sParentName = sParentName
      slResults.Add(MakeKey(sEventName, sParentName), tProfile)
    End If
    mdProfilerTime += Timer - dStartTime
  End Sub

  Public Shared Sub StopProfiler(ByVal sEventName As String, ByVal sParentName As String)
    '*****************************************************
    'Checks the profiler
    '*****************************************************
    Dim dStartTime As Double = Timer
    Dim tProfile As structProfile

    If slResults.Contains(MakeKey(sEventName, sParentName)) Then
      tProfile = slResults.Item(MakeKey(sEventName, sParentName))

      ' A start time of 0 marks an event that is not running, and a stop resets it to 0 after
      ' adding the interval.
      If tProfile.dStartTime = 0 Then
        Err.Raise(vbObjectError + 514, "ExitEvent", "The exiting " & sEventName & " event does not have a start time.")
      Else
        ' The stop time is the Timer value read on entry, so the list lookup is not charged to the
        ' event.
        tProfile.dTotalTime += dStartTime - tProfile.dStartTime
        tProfile.dStartTime = 0
        slResults.Item(MakeKey(sEventName, sParentName)) = tProfile
      End If
    Else
      Err.Raise(vbObjectError + 515, "ExitEvent", "The " & sEventName & " event was Exited but never Entered.")
    End If
    mdProfilerTime += Timer - dStartTime
  End Sub

  Public Shared Sub StopStartProfiler(ByVal sStopName As String, ByVal sEventName As String, ByVal sParentName As String)
    '*****************************************************
    'Checks the profiler
    '*****************************************************
    Dim dStartTime As Double = Timer
    Dim tProfile As structProfile

    If slResults.Contains(MakeKey(sStopName, sParentName)) Then
      tProfile = slResults.Item(MakeKey(sStopName, sParentName))

      If tProfile.dStartTime = 0 Then
        Err.Raise(vbObjectError + 514, "ExitEvent", "The exiting " & sEventName & " event does not have a start time.")
      Else
        tProfile.dTotalTime += dStartTime - tProfile.dStartTime
        tProfile.dStartTime = 0
        slResults.Item(MakeKey(sStopName, sParentName)) = tProfile
      End If
    Else
      Err.Raise(vbObjectError + 515, "ExitEvent", "The " & sEventName & " event was Exited but never Entered.")
    End If
    ' The second event is started under the same parent as the one just stopped.
    If slResults.Contains(MakeKey(sEventName, sParentName)) Then
      tProfile = slResults.Item(MakeKey(sEventName, sParentName))
      tProfile.nCount += 1
      tProfile.dStartTime = Timer
      slResults.Item(MakeKey(sEventName, sParentName)) = tProfile
    Else
      tProfile.nCount = 1
      tProfile.dTotalTime = 0
      tProfile.dStartTime = Timer
      tProfile.sEventName = sEventName
      tProfile.sParentName = sParentName
      slResults.Add(MakeKey(sEventName, sParentName), tProfile)
    End If
    mdProfilerTime += Timer - dStartTime
  End Sub

  Public Shared Sub PrintResults(ByVal nShow As enuShow)
    '*****************************************************
    'Display the results
    '*****************************************************
    Dim nIndex As Integer
    Dim tChild As structProfile
    Dim tParent As structProfile
    Dim sParentName As String

    If nShow = enuShow.Subtotaled OrElse nShow = enuShow.Both Then
      For nIndex = 0 To slResults.Count - 1
        ' Only entries without a parent start a subtree; their key equals their event name, which
        ' is what their children store as parent.
        tParent = slResults.GetByIndex(nIndex)
        If tParent.sParentName Is Nothing Then
          sParentName = slResults.GetKey(nIndex)
          PrintSublist(tParent, sParentName, 1)
        End If
      Next
    End If
    If nShow = enuShow.Sequential OrElse nShow = enuShow.Both Then
      For nIndex = 0 To slResults.Count - 1
        tChild = slResults.GetByIndex(nIndex)
        If Not tChild.sParentName Is Nothing Then
          tParent = slResults.Item(tChild.sParentName)
        Else

        End If
      Next
    End If
  End Sub

  Private Shared Sub PrintSublist(ByVal tParent As structProfile, ByVal sParentName As String, ByVal nLevel As Integer)
    Dim nIndex As Integer
    Dim nChildCount As Integer
    Dim tChild As structProfile
    ' The indent grows by one space per level and is capped at 20 by the length of the source
    ' string.
    Dim sSpaces As String = Left("                    ", nLevel)
    Dim dPercent As Double
    Dim sChildName As String

    For nIndex = 0 To slResults.Count - 1
      tChild = slResults.GetByIndex(nIndex)
      If tChild.sParentName = sParentName Then
        nChildCount += 1
        sChildName = tChild.sEventName
        ' Sums each child's share of the parent's time, so 0.5 s under a 2 s parent adds 0.25; a
        ' parent with a zero total gives a non-finite Double, not an error.
        dPercent += tChild.dTotalTime / tParent.dTotalTime
        ' The recursion finds grandchildren by matching the child's event name.
        PrintSublist(tChild, sChildName, nLevel + 1)
      End If
    Next

  End Sub

End Class
