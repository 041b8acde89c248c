Public Module modCommonMinMax

  ''' <summary>
  ''' Overwrites every point that is not a local maximum with FLT_FLOOR, in place. Of equal highs
  ''' the first is kept, and a flat followed by a higher value is cleared. Example: 1,3,3,2,5,4
  ''' becomes floor,3,floor,floor,5,floor. A rising last point stays, as the data end closes it.
  ''' </summary>
  Public Sub FindMaximaFirstEq(ByRef afDataHi() As Single)
    '===============================
    ' UPDATE:  CHANGED TO < from <= so first of multiple maximas is included
    ' UPDATE:  CHANGED TO FIRST == MAX FROM LAST EQ MAX
    '===============================
    'This updated version will break the flats.
    '
    '(Updated to deal with situation where the first and last values
    'are equal and are the flat top next to the trend.)
    '===============================
    'The different Find... routines deal with some of the special
    'cases that can arise in using the max/min routines to 
    'find the highs and lows of indicators/price
    'In particular the flat top and flat bottomed maxs/mins
    'was producing some interesting results. And used to break
    'some of the algorithms in unique and complicated ways.
    'This updated version should be a bit more consistant in how
    'it deals with those cases.
    '===============================
    'This is a variant that deals with the conditions at the 
    'end of the data. i.e old version assumed that the end of 
    'the data would be used as an end to a flat top maximum.
    '
    '   The afDataHi() values are valid only for the points
    '   that are marked as local maxima
    '

    Dim nUBound As Integer
    Dim nCounter As Integer
    Dim fLast As Double
    Dim nXFirstEq As Integer
    Dim nXLast As Integer
    Dim nXLastEq As Integer = -1
    Dim nLastYHiChg As Integer
    Dim bFirstTime As Boolean
    Dim bFirstBreak As Boolean

    nUBound = UBound(afDataHi)
    nCounter = 0

    '1) skip over the garbage values
    Do While ((nCounter < nUBound) AndAlso (IsZero(afDataHi(nCounter) - FLT_FLOOR)))
      nCounter = nCounter + 1
    Loop
    ' At least one element is needed: this index is read even when UBound is -1.
    fLast = afDataHi(nCounter)
    ' Holds the first valid index until the first strict fall, so a flat at the start that leads
    ' into a rise can still be cleared.
    nLastYHiChg = nCounter 'Initialize the old val.
    nXLast = nCounter 'Current Max, assume that you'll need1 pt.
    nXFirstEq = nCounter
    bFirstTime = True

    'This test formed as < rather than <= changes last of flats to first of flats
    For nCounter = nCounter + 1 To nUBound  '2) Scan the rest of the data
      ' Points already at FLT_FLOOR are gaps: they are skipped and do not move fLast.
      If Not IsZero(afDataHi(nCounter) - FLT_FLOOR) Then 'Still some actual values
        ' An equal value right after a fall or at the start counts as falling, so it is cleared
        ' rather than opening a flat.
        If (afDataHi(nCounter) < fLast) OrElse ((afDataHi(nCounter) = fLast) And bFirstTime) Then 'smaller than the previous max
          If (afDataHi(nCounter) < fLast) Then nLastYHiChg = -1
          fLast = afDataHi(nCounter)
          afDataHi(nCounter) = FLT_FLOOR  ' Don't care about this one
          nXLastEq = -1
          nXFirstEq = nCounter
          bFirstTime = True
        ElseIf afDataHi(nCounter) = fLast Then
          If nXLastEq = -1 Then 'Another candidate so remember the first one
            nXLastEq = nCounter - 1 ' End of first flat
          End If
          afDataHi(nCounter) = FLT_FLOOR 'Anything equal to the max is of no interest yet
          nXFirstEq = nCounter
          bFirstTime = False
        Else '1 or more 'equal' max situations mixed with a larger value. Need to break all the flats & this value
          ' On a rise, the kept first point of a flat is cleared. With no flat, the start point is
          ' cleared if no strict fall has come yet.
          If nXLastEq <> -1 Then
            afDataHi(nXLastEq) = FLT_FLOOR
            nXLastEq = -1
          ElseIf nLastYHiChg <> -1 Then
            afDataHi(nLastYHiChg) = FLT_FLOOR
            nLastYHiChg = -1
          End If

          fLast = afDataHi(nCounter) 'New Max, so break the flat
          If (bFirstBreak = True) Then
            bFirstBreak = False
          Else
            ' nXFirstEq is always the previous valid point here, so this clears the point the rise
            ' started from.
            afDataHi(nXFirstEq) = FLT_FLOOR
          End If   ' End of previous flat
          nXFirstEq = nCounter
          bFirstTime = False
        End If
        nXLast = nCounter
      End If
    Next nCounter
  End Sub

  Public Sub FindMinimaFirstEq(ByRef afDataLo() As Single)
    FindMinimaFirstEq(afDataLo, UBound(afDataLo))
  End Sub

  ''' <summary>
  ''' Mirror of FindMaximaFirstEq for lows: non-minima become FLT_FLOOR and the first of equal lows
  ''' is kept. Only indices up to nUBound are read, so nUBound must not exceed the array bound. The
  ''' marker is the most negative Single, so callers must test for it rather than take the lowest
  ''' value.
  ''' </summary>
  Public Sub FindMinimaFirstEq(ByRef afDataLo() As Single, ByVal nUBound As Integer)
    '===============================
    ' UPDATE:  CHANGED TO > from >= so first of multiple minimas is included
    ' UPDATE:  CHANGED TO FIRST == MIN FROM LAST EQ MIN
    '===============================
    '(Updated to deal with situation where the first and last values
    'are equal and are the flat bottom next to the trend.)
    'This is a modified version that deals with the conditions at the 
    'end of the data. i.e old version assumed that the end of 
    'the data would be used as an end to a flat bottom minimum.
    '
    'This modified version will break the flats.
    '
    '   The afDataLo() values are valid only for the points
    '   that are marked as local minima
    '
    Dim nCounter As Integer
    Dim fLast As Double
    Dim nXFirstEq As Integer
    Dim nXLast As Integer
    Dim nXLastEq As Integer = -1
    Dim nLastLoChg As Integer
    Dim bFirstTime As Boolean

    nCounter = 0

    '1) skip over the garbage values
    Do While ((nCounter < nUBound) AndAlso (IsZero(afDataLo(nCounter) - FLT_FLOOR)))
      nCounter = nCounter + 1
    Loop
    fLast = afDataLo(nCounter)
    nLastLoChg = nCounter
    nXLast = nCounter ' Current Min
    nXFirstEq = nCounter
    bFirstTime = True

    'This test formed as > rather than >= changes last of flats to first of flats
    For nCounter = nCounter + 1 To nUBound '2) Scan the rest of the data
      If Not IsZero(afDataLo(nCounter) - FLT_FLOOR) Then 'Still some actual values
        If (afDataLo(nCounter) > fLast) OrElse ((afDataLo(nCounter) = fLast) And bFirstTime) Then 'Larger than the previous min
          If (afDataLo(nCounter) > fLast) Then nLastLoChg = -1
          fLast = afDataLo(nCounter)
          afDataLo(nCounter) = FLT_FLOOR  ' Don't care about this one
          nXLastEq = -1
          nXFirstEq = nCounter
          bFirstTime = True
        ElseIf afDataLo(nCounter) = fLast Then
          If nXLastEq = -1 Then nXLastEq = nCounter - 1 ', Remember the first one
          afDataLo(nCounter) = FLT_FLOOR 'Anything equal to the Min is of no interest yet
          nXFirstEq = nCounter
          bFirstTime = False
        Else '1 or more 'equal' min situations mixed with a smaller value. Need to break all the flats & this value
          If nXLastEq <> -1 Then
            afDataLo(nXLastEq) = FLT_FLOOR
            nXLastEq = -1
          ElseIf nLastLoChg <> -1 Then
            afDataLo(nLastLoChg) = FLT_FLOOR
            nLastLoChg = -1
          End If

          fLast = afDataLo(nCounter) 'New Min, so break the flat
          afDataLo(nXFirstEq) = FLT_FLOOR
          nXFirstEq = nCounter
          bFirstTime = False
        End If
        nXLast = nCounter
      End If
    Next nCounter
  End Sub

  '==================================================
  'THE FOLLOWING FUNCTIONS ARE DUPLICATED FOR SPEED ONLY
  '==================================================
  Private Const FLT_FLOOR As Single = -3.4028235E+38 'Least POSSIBLE single
  Private Const ALMOST_ZERO As Double = 0.000001
  Private Function IsZero(ByVal fArg As Double) As Boolean
    IsZero = (Math.Abs(fArg) < ALMOST_ZERO)
  End Function

End Module
