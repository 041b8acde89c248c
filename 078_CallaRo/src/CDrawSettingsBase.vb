''' <summary>
''' Settings layout: an Int32 zero, the graph type as one byte, then the Int16 version, followed by
''' any derived fields. Overrides must call the base first and read fields in exactly the order they
''' were written.
''' </summary>
Public MustInherit Class CDrawSettingsBase

    ' Version info
    Protected mnVersion As Short

    ' Graph Type
    Protected mnGraphType As enuGraphType = enuGraphType.enuGraphTypeOther

    ' Write the binary settings info to a byte array
    Public Function WriteToBinary() As Byte()
        Dim oMemoryStream As New IO.MemoryStream
        Dim oBinaryWriter As New IO.BinaryWriter(oMemoryStream)
        Dim abyData() As Byte

        Try
            ' Write the data to the stream
            ToBinary(oBinaryWriter)

            ' Write the data of the stream to a byte array
            ReDim abyData(CInt(oMemoryStream.Length - 1))
            oMemoryStream.ToArray.CopyTo(abyData, 0)
        Finally
            ' Close the Stream
            oBinaryWriter.Close()
        End Try
        Return abyData

    End Function
    ' Read the binary settings info from a byte array
    Public Function LoadFromBinary(ByVal abyData() As Byte) As Boolean
        Dim oMemoryStream As IO.MemoryStream
        Dim oBinaryReader As IO.BinaryReader

        If abyData Is Nothing Then
            Return False
        End If
        oMemoryStream = New IO.MemoryStream(abyData)
        oBinaryReader = New IO.BinaryReader(oMemoryStream)
        Try
            FromBinary(oBinaryReader)
        Finally
            oBinaryReader.Close()
        End Try
        Return True
    End Function

    ' Helper function to convert a periodicity stored as byte to enuPeriodicity
    Protected Function ByteToPeriodicity(ByVal bPeriodicity As Byte) As enuPeriodicity
        ' Periodicities from 0 to 127 are stored as is, and negative ones are stored as 255 +
        ' value. For example, -1 is written as 254, and 254 - 255 reads back as -1.
        If bPeriodicity < &H80 Then
            Return CType(bPeriodicity, enuPeriodicity)
        Else
            Return CType(bPeriodicity - &HFF, enuPeriodicity)
        End If
    End Function
    ' Helper function to Convert enuPeriodicity to byte
    Protected Function PeriodicityToByte(ByVal nPeriodicity As enuPeriodicity) As Byte
        If nPeriodicity >= 0 Then
            Return CByte(nPeriodicity)
        Else
            Return CByte(&HFF + nPeriodicity)
        End If
    End Function
    ' Write generic objects to the byte arrays
    Protected Overridable Sub ToBinary(ByVal oWriter As IO.BinaryWriter)
        ' FromBinary reads this Int32 and discards it, so the two methods must stay in step.
        oWriter.Write(0)
        oWriter.Write(CByte(mnGraphType))
        oWriter.Write(mnVersion)
    End Sub
    ' Read generic objects from the byte arrays
    Protected Overridable Sub FromBinary(ByVal oReader As IO.BinaryReader)
        oReader.ReadInt32()
        mnGraphType = CType(oReader.ReadByte, enuGraphType)
        mnVersion = oReader.ReadInt16
    End Sub

    Protected MustOverride Function CheckGraphType() As Boolean

#Region "Interface Properties"

    Public Property GraphType() As enuGraphType
        Get
            Return mnGraphType
        End Get
        Set(ByVal Value As enuGraphType)
            mnGraphType = Value
        End Set
    End Property

#End Region

End Class
