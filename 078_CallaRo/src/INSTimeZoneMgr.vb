' Looks up INSTimeZone objects by enuNSTimeZone and converts dates between two zones or to and
' from UTC. Each conversion takes a daylight-saving flag.
Option Strict On
<System.Runtime.InteropServices.Guid("2E14B1AB-21C2-414F-A79E-85E2F2D4651B")> _
Public Interface INSTimeZoneMgr
  Property SystemTimeZone() As enuNSTimeZone
  ''' <summary>
  ''' Because this is the Default property, mgr(id) returns the same as mgr.TimeZone(id).
  ''' </summary>
  Default ReadOnly Property TimeZone(ByVal nTZId As enuNSTimeZone) As INSTimeZone
  Function ConvertDate(ByVal dDate As Date, ByVal nTZFrom As enuNSTimeZone, ByVal nTZTo As enuNSTimeZone, ByVal bUseDST As Boolean) As Date
  Function ConvertDateToUTC(ByVal dTZDate As Date, ByVal nTZFrom As enuNSTimeZone, ByVal bUseDST As Boolean) As Date
  Function ConvertDateFromUTC(ByVal dUTCDate As Date, ByVal nTZTo As enuNSTimeZone, ByVal bUseDST As Boolean) As Date
  Function GetTimeZoneDisplayName(ByVal nTimeZoneId As enuNSTimeZone) As String
End Interface
