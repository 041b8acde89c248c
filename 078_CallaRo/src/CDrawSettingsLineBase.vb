''' <summary>
''' Extends the base settings with a line's two date end points, two Y values, style, width and
''' color. Each override calls the base first, so the line fields follow the header bytes, and
''' FromBinary must read them in exactly the order and types that ToBinary writes them.
''' </summary>
Public MustInherit Class CDrawSettingsLineBase
    Inherits CDrawSettingsBase

    ' Line params
    Public dX1 As Date
    Public dX2 As Date
    Public fY1 As Single
    Public fY2 As Single
    Public lLineStyle As Integer = 0
    Public lLineWidth As Integer = 1
    Public lColor As Integer = &HFF00FF00       ' Green

    ' Binary Variables
    Public nLenRead As Integer

    ' Write generic objects to the byte arrays
    Protected Overrides Sub ToBinary(ByVal oWriter As IO.BinaryWriter)
        MyBase.ToBinary(oWriter)
        ' Dates are stored as 8-byte OLE Automation doubles and rebuilt with FromOADate at the
        ' matching read position.
        oWriter.Write(dX1.ToOADate)
        oWriter.Write(dX2.ToOADate)
        oWriter.Write(fY1)
        oWriter.Write(fY2)
        oWriter.Write(lLineStyle)
        oWriter.Write(lLineWidth)
        oWriter.Write(lColor)
    End Sub
    ' Read generic objects from the byte arrays
    Protected Overrides Sub FromBinary(ByVal oReader As IO.BinaryReader)
        MyBase.FromBinary(oReader)
        dX1 = Date.FromOADate(oReader.ReadDouble)
        dX2 = Date.FromOADate(oReader.ReadDouble)
        fY1 = oReader.ReadSingle
        fY2 = oReader.ReadSingle
        lLineStyle = oReader.ReadInt32
        lLineWidth = oReader.ReadInt32
        lColor = oReader.ReadInt32
    End Sub

End Class
