Option Strict Off
Option Explicit On

Imports System.Xml

''' <summary>
''' Reading and writing the XML settings files.
''' </summary>
Public Module modXmlUtils

    ''' <summary>
    ''' The value of the first node that sXPath selects under oNode (an attribute such as "@name"),
    ''' or sDefault when there is none.
    ''' </summary>
    Public Function GetXMLValue(ByVal oNode As XmlNode, ByVal sXPath As String, Optional ByVal sDefault As String = "") As String
        Dim oFound As XmlNode = oNode.SelectSingleNode(sXPath)
        If oFound Is Nothing Then Return sDefault
        Return oFound.Value
    End Function

    ''' <summary>
    ''' Starts a new line indented by nIndent tabs.
    ''' </summary>
    Public Sub XMLNewLine(ByVal oWriter As XmlWriter, ByVal nIndent As Integer)
        oWriter.WriteWhitespace(vbCrLf & New String(vbTab, nIndent))
    End Sub

End Module
