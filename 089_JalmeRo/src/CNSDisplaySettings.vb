Imports CallaRo
Imports PelviLix

''' <summary>
''' The line styles of the patterns' plots (INSDisplaySettings) read from the settings file that
''' CPatternManager hands in; it keeps that CIni and disposes it. Written for this project from
''' CPatternManager's and CPlottableUtil.LoadLineStyles's calls.
''' </summary>
Friend Class CNSDisplaySettings
    Implements INSDisplaySettings

    Private moIni As CIni

    Friend Sub New(ByVal oIni As CIni)
        moIni = oIni
    End Sub

    Friend Sub Dispose()
        If moIni IsNot Nothing Then moIni.Dispose()
        moIni = Nothing
    End Sub

    Public Function LineWidth(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineWidth As Short) As Short Implements INSDisplaySettings.LineWidth
        Return moIni.LoadData(sSection, sItem, nDefaultLineWidth)
    End Function

    Public Function LineColor(ByVal sSection As String, ByVal sItem As String, ByVal lDefaultColor As Integer) As Integer Implements INSDisplaySettings.LineColor
        Return moIni.LoadData(sSection, sItem, lDefaultColor)
    End Function

    Public Function LineStyle(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineStyle As enuLineStyle) As enuLineStyle Implements INSDisplaySettings.LineStyle
        Return CType(moIni.LoadData(sSection, sItem, CInt(nDefaultLineStyle)), enuLineStyle)
    End Function
End Class
