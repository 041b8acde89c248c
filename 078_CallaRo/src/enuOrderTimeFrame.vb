' Order durations numbered 1 to 5 by implicit increment, so GoodTillCancelled is 2 and
' ImmediateOrCancel 5; 0 is undefined.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("FE4C0BBC-0BE8-4EC1-A85C-EF7833438CD3")> _
Public Enum enuOrderTimeFrame
    enuOrderTimeFrameGoodForDay = 1
    enuOrderTimeFrameGoodTillCancelled
    enuOrderTimeFrameGoodForDayAfterHours
    enuOrderTimeFrameGoodTillCancelledAfterHours
    enuOrderTimeFrameImmediateOrCancel
End Enum
