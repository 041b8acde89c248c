' Routes .NET trace output into the debug window of the frmIDE instance passed to the constructor,
' forwarding each write and each flush. Lines are indented the way TraceListener does it: every
' WriteLine sets NeedIndent, so the next write starts with indentation spaces.
Option Explicit On
Class CListener
    Inherits TraceListener

    Private moFrm As frmIDE
    Private msName As String = "VBA.CListener"

    Sub New(ByVal oFrm As frmIDE)
        moFrm = oFrm
    End Sub
    Public Overrides Property Name As String
        Get
            Return msName
        End Get
        Set(ByVal Value As String)
            msName = Value
        End Set
    End Property
    ''' <summary>
    ''' Writes add no line break and leave NeedIndent as it is, so several writes on one line are
    ''' indented only once.
    ''' </summary>
    Public Overrides Sub Write(sMessage As String)
        If NeedIndent Then WriteIndent()
        moFrm.ShowDebugMessage(sMessage, True)
    End Sub
    Public Overrides Sub Write(oObj As Object)
        If NeedIndent Then WriteIndent()
        moFrm.ShowDebugMessage(oObj.ToString, True)
    End Sub
    Public Overrides Sub WriteLine(sMessage As String)
        If NeedIndent Then WriteIndent()
        moFrm.ShowDebugMessage(sMessage & vbCrLf, True)
        NeedIndent = True
    End Sub
    Public Overrides Sub WriteLine(oObj As Object)
        If NeedIndent Then WriteIndent()
        moFrm.ShowDebugMessage(oObj.ToString & vbCrLf, True)
        NeedIndent = True
    End Sub
    ''' <summary>
    ''' The indent is IndentLevel times IndentSize spaces, so level 2 with size 4 writes 8 spaces.
    ''' Clearing NeedIndent means only the first write after a line break gets indented.
    ''' </summary>
    Protected Overrides Sub WriteIndent()
        moFrm.ShowDebugMessage(Space(IndentLevel * IndentSize), True)
        NeedIndent = False
    End Sub
    Public Overrides Sub Flush()
        moFrm.FlushDebugWindow()
    End Sub
End Class
