' Carries two sorted lists, parameters and report data, in one serializable COM-visible object;
' each setter keeps the caller's list reference and each getter returns it, or Nothing until set.
Imports System.Runtime.InteropServices

<ComClass("2F0D626E-2DE3-476F-BB55-682E6B75E849", "7A80DC1B-6B4B-4BDE-B707-32A40663BFEF")>
<Serializable()> _
Public Class CSFData
    Private mcolParam As SortedList
    Private mcolReportData As SortedList

    Public Function GetParameterData() As SortedList
        Return mcolParam
    End Function

    Public Sub SetParameterData(ByVal colParam As SortedList)
        mcolParam = colParam
    End Sub

    Public Function GetReportData() As SortedList
        Return mcolReportData
    End Function

    Public Sub SetReportData(ByVal colParam As SortedList)
        mcolReportData = colParam
    End Sub
End Class
