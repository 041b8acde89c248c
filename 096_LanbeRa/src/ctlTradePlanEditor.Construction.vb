' Declares the editor control's colour fields and sorted collections, builds its designer layout
' on construction, and releases designer components on disposal.
Option Explicit On
Partial Public Class ctlTradePlanEditor
    Inherits CallaRo.ctlBase

    Private STEPCOLOR As Color = Color.Aquamarine
    Private LOCKED_COLOR As Color = Color.LightGray
    Private INVALIDCOLOR As Color = Color.Tomato
    Private mcolStopParams As New SortedList
    Private mcolStopOptions As New SortedList
    ''' <summary>
    ''' Integer keys keep the entries in ascending numeric order.
    ''' </summary>
    Private mcolOrderLegs As New SortedList(Of Integer, String)
    Private mlistOrderContols As New List(Of ctlOrder)

    Public Sub New()
        InitializeComponent()
    End Sub

    ' <summary>
    ' Release the windows form resources
    ' </summary>
    ' <param name="disposing"></param>
    ' <remarks></remarks>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Designer components are released only on an explicit Dispose, not during finalization;
        ' the base Dispose runs either way.
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
