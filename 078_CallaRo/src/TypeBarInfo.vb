' Pairs a bar date with its quote. The binary form is the date as an OLE Automation double
' followed by the quote's own 24-byte form, 32 bytes in all, which Size reports. IComparable
' orders by exact date only. The two-argument CompareTo truncates dates to whole seconds and can
' then fall through to the quote comparison.
Option Explicit On
Imports VB6 = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports System.IO
<StructLayout(LayoutKind.Sequential)>
<Guid("2DCA94B2-4B84-46D3-B2DD-162FB243E451")>
Public Structure TypeBarInfo
    Implements IComparable

    Public dDate As Date
    Public tQuote As TypeQuoteInfo

    Public Sub FromBinary(ByVal oBin As BinaryReader)

        dDate = Date.FromOADate(oBin.ReadDouble)

        tQuote.FromBinary(oBin)

    End Sub

    Public Sub ToBinary(ByVal oBin As BinaryWriter)

        oBin.Write(dDate.ToOADate)

        tQuote.ToBinary(oBin)

    End Sub

    Public Shared Function Size() As Integer
        Dim nSize As Double
        ' VB Len of a Double is 8, and TypeQuoteInfo.Size is 24, so the result is 32.
        Return VB6.Len(nSize) + TypeQuoteInfo.Size()

    End Function

    Public Overrides Function ToString() As String
        Return String.Format("{0},{1}", dDate, tQuote.ToString())

    End Function

    ''' <summary>
    ''' Dates are compared to the whole second. When bQuotes is set, quotes are then compared exactly, field by field.
    ''' </summary>
    Public Function CompareTo(ByVal tBar As TypeBarInfo, ByVal bQuotes As Boolean) As Integer
        Dim nresult As Integer
        nresult = CompareDates(Me.dDate, tBar.dDate)
        If nresult <> 0 Then
            CompareTo = nresult
            Exit Function
        End If

        If Not bQuotes Then Return 0

        ' Uses the quote's IComparable overload, which compares all six fields exactly with no
        ' rounding.
        Return Me.tQuote.CompareTo(tBar.tQuote)


    End Function
    Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
        If TypeOf (obj) Is TypeBarInfo Then
            Return Me.dDate.CompareTo(CType(obj, TypeBarInfo).dDate)
        Else
            ' Lets a bar be compared with a boxed Date; any other type throws
            ' InvalidCastException.
            Return Me.dDate.CompareTo(DirectCast(obj, Date))
        End If
    End Function

    Private Function CompareDates(ByVal dDate1 As Date, ByVal dDate2 As Date) As Integer
        ' Rebuilding the date from its parts drops milliseconds and ticks. So 10:00:00.900 and
        ' 10:00:00.100 compare equal, while 10:00:00.999 and 10:00:01.000 still differ.
        dDate1 = New Date(dDate1.Year, dDate1.Month, dDate1.Day, dDate1.Hour, dDate1.Minute, dDate1.Second)
        dDate2 = New Date(dDate2.Year, dDate2.Month, dDate2.Day, dDate2.Hour, dDate2.Minute, dDate2.Second)
        Return dDate1.CompareTo(dDate2)

    End Function

End Structure
