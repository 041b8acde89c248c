Option Strict Off
Option Explicit On

''' <summary>
''' An option contract's terms (IOption). Contracts order by expiration, then strike, then puts
''' before calls. ToBinary and FromBinary keep the fields in one fixed order.
''' </summary>
<Serializable()>
Public Class COption
    Implements IOption

    Public Property Symbol As String = "" Implements IOption.Symbol
    Public Property OldSymbol As String = "" Implements IOption.OldSymbol
    Public Property UnderlyingSymbol As String = "" Implements IOption.UnderlyingSymbol
    Public Property [Call] As Boolean Implements IOption.Call
    Public Property StrikePrice As Single Implements IOption.StrikePrice
    Public Property ExpirationDate As Date Implements IOption.ExpirationDate
    Public Property Unit As Integer = 100 Implements IOption.Unit
    Public Property IsFromRealChain As Boolean Implements IOption.IsFromRealChain
    Public Property [Type] As enuOptionType = enuOptionType.enuRegular Implements IOption.Type

    Public ReadOnly Property IsRegular As Boolean Implements IOption.IsRegular
        Get
            Return [Type] = enuOptionType.enuRegular
        End Get
    End Property
    Public ReadOnly Property IsWeekly As Boolean Implements IOption.IsWeekly
        Get
            Return [Type] = enuOptionType.enuWeekly
        End Get
    End Property
    Public ReadOnly Property IsIntraWeek As Boolean Implements IOption.IsIntraWeek
        Get
            Return [Type] = enuOptionType.enuIntraWeek
        End Get
    End Property
    Public ReadOnly Property IsQuarterly As Boolean Implements IOption.IsQuarterly
        Get
            Return [Type] = enuOptionType.enuQuarterly
        End Get
    End Property

    Public Function Clone() As IOption Implements IOption.Clone
        Return DirectCast(MemberwiseClone(), COption)
    End Function

    Public Sub CopyProperties(ByVal oSource As IOption) Implements IOption.CopyProperties
        Symbol = oSource.Symbol : OldSymbol = oSource.OldSymbol : UnderlyingSymbol = oSource.UnderlyingSymbol
        [Call] = oSource.Call : StrikePrice = oSource.StrikePrice : ExpirationDate = oSource.ExpirationDate
        Unit = oSource.Unit : IsFromRealChain = oSource.IsFromRealChain : [Type] = oSource.Type
    End Sub

    Public Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter) Implements IOption.ToBinary
        oWriter.Write(Symbol) : oWriter.Write(OldSymbol) : oWriter.Write(UnderlyingSymbol)
        oWriter.Write([Call]) : oWriter.Write(StrikePrice) : oWriter.Write(ExpirationDate.ToBinary())
        oWriter.Write(Unit) : oWriter.Write(IsFromRealChain) : oWriter.Write(CInt([Type]))
    End Sub

    Public Sub FromBinary(ByVal oReader As System.IO.BinaryReader) Implements IOption.FromBinary
        Symbol = oReader.ReadString() : OldSymbol = oReader.ReadString() : UnderlyingSymbol = oReader.ReadString()
        [Call] = oReader.ReadBoolean() : StrikePrice = oReader.ReadSingle() : ExpirationDate = Date.FromBinary(oReader.ReadInt64())
        Unit = oReader.ReadInt32() : IsFromRealChain = oReader.ReadBoolean() : [Type] = oReader.ReadInt32()
    End Sub

    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Dim oOther As IOption = obj
        If ExpirationDate <> oOther.ExpirationDate Then Return ExpirationDate.CompareTo(oOther.ExpirationDate)
        If StrikePrice <> oOther.StrikePrice Then Return StrikePrice.CompareTo(oOther.StrikePrice)
        Return [Call].CompareTo(oOther.Call)
    End Function

End Class
