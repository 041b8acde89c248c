' Groups result fields in one COM-identified structure. The shared-type Dim lines make nl and pl,
' and also ns and ps, all Integer.
#Region "New Lines --------------------------------------------"
<System.Runtime.InteropServices.Guid("B302D10B-589B-4557-849C-7EDA58C0288E")>
Public Structure TypeSysStats
    Dim resParm() As Single
    Dim nl, pl As Integer
    Dim lpp As Single
    Dim ns, ps As Integer
    Dim spp As Single
    Dim fNet As Single
    Dim fAPR As Single
    Dim nDaysInMarket As Integer
    Dim fAvgPerTrade As Single
    Dim nHitRate As Int16
    Dim nSigRate As Single
    Dim dBTEndDate As Date

End Structure

#End Region
