Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' The pattern or system behind one signal: its name, the record where the pattern starts and its
''' strength. The signal arrays keep one per signal, and a zeroed element (sSystem Nothing) means no
''' pattern.
''' </summary>
<Guid(TypePatternSystemInfo_GUID)>
Public Structure TypePatternSystemInfo
    Public sSystem As String
    Public nStartRec As Integer
    Public nStrength As enuPatternPower

    Public Sub New(ByVal sSystem As String, ByVal nStartRec As Integer, ByVal nStrength As enuPatternPower)
        Me.sSystem = sSystem
        Me.nStartRec = nStartRec
        Me.nStrength = nStrength
    End Sub
End Structure
