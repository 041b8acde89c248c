Imports CallaRo

''' <summary>
''' Describes one plot item: its type, the program ID of its class, the plottable, the chart zone,
''' the tab and a sub-ID.
''' </summary>
Public Class CPlotTemplate
    Implements System.ICloneable

    Private mnType As enuPlotType
    Private msProgID As String
    Private moPlottable As INSPlottable
    Private mnPlotArea As enuPCDChartZone
    Private mnTabIndex As Integer
    Private msProgName As String
    Private mnSubProgId As Integer


    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="nType">A PlotType object</param>
    ''' <remarks>Used when the template is to be used as property for a search output</remarks>
    Public Sub New(ByVal nType As enuPlotType)
        ' A plot area of -1 with an empty ProgID and no plottable is the same state Reset
        ' produces.
        Initialize(-1, nType, Nothing, "")
    End Sub
    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="nPlotArea">The plotitem location</param>
    ''' <param name="nType">A PlotType object</param>
    ''' <param name="oPlottable">A Plottable object</param>
    ''' <param name="sProgID">An program ID object</param>
    ''' <remarks>Used when the template is to be used as collection </remarks>
    Public Sub New(ByVal nPlotArea As enuPCDChartZone, ByVal nType As enuPlotType, ByVal oPlottable As INSPlottable, ByVal sProgID As String)
        Initialize(nPlotArea, nType, oPlottable, sProgID)
    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="nPlotArea">The plotitem location</param>
    ''' <param name="nType">A PlotType object</param>
    ''' <param name="oPlottable">A Plottable object</param>
    ''' <param name="sProgID">An program ID object</param>
    ''' <remarks>Used when the template is to be used as collection </remarks>
    Public Sub New(ByVal nPlotArea As enuPCDChartZone, ByVal nType As enuPlotType, ByVal oPlottable As INSPlottable, ByVal sProgID As String, ByVal nSubProgId As Integer, ByVal nTabIndex As Integer)
        Initialize(nPlotArea, nType, oPlottable, sProgID, nSubProgId, nTabIndex)
    End Sub

    ''' <summary>
    ''' Initializes class
    ''' </summary>
    ''' <param name="nPlotArea">The plotitem location</param>
    ''' <param name="nType">A PlotType object</param>
    ''' <param name="oPlottable">A Plottable object</param>
    ''' <param name="sProgID">An program ID object</param>
    Public Sub Initialize(ByVal nPlotArea As enuPCDChartZone, ByVal nType As enuPlotType, ByVal oPlottable As INSPlottable, ByVal sProgID As String)
        ' SubProgId and TabIndex default to 0.
        Initialize(nPlotArea, nType, oPlottable, sProgID, 0, 0)
    End Sub
    ''' <summary>
    ''' Initializes class
    ''' </summary>
    ''' <param name="nPlotArea">The plotitem location</param>
    ''' <param name="nType">A PlotType object</param>
    ''' <param name="oPlottable">A Plottable object</param>
    ''' <param name="sProgID">An program ID object</param>
    Public Sub Initialize(ByVal nPlotArea As enuPCDChartZone, ByVal nType As enuPlotType, ByVal oPlottable As INSPlottable, ByVal sProgID As String, ByVal nSubProgId As Integer, ByVal nTabIndex As Integer)
        mnType = nType
        msProgID = sProgID
        msProgName = Nothing
        moPlottable = oPlottable
        mnPlotArea = nPlotArea
        mnTabIndex = nTabIndex
        mnSubProgId = nSubProgId
    End Sub

    ''' <summary>
    ''' Plottypeobject
    ''' </summary>
    ''' <value>Plotobject type (enuPlotType)</value>
    ''' <remarks></remarks>
    Public Property Type As enuPlotType
        Get
            Return mnType
        End Get
        Set(ByVal nType As enuPlotType)
            mnType = nType
        End Set
    End Property

    ''' <summary>
    ''' Programname identifier
    ''' </summary>
    ''' <value>Program Id, is coupled to a specific dll class (String)</value>
    ''' <remarks></remarks>
    Public Property ProgID As String
        Get
            Return msProgID
        End Get
        Set(ByVal sProgID As String)
            msProgID = sProgID
            msProgName = Nothing
        End Set
    End Property

    Public Property ProgName As String
        Get
            ' The name is derived once and then cached until ProgID is set again.
            If msProgName Is Nothing Then
                If msProgID Is Nothing = False Then
                    ' The text after the first dot is used, so "A.B.C" gives "B.C". Without a dot
                    ' the name stays Nothing and is tried again on the next read.
                    If msProgID.IndexOf(".") = -1 = False Then
                        msProgName = msProgID.Substring(msProgID.IndexOf(".") + 1)
                    End If
                End If
            End If
            Return msProgName
        End Get
        Set(ByVal value As String)
            msProgName = value
        End Set
    End Property

    ''' <summary>
    ''' The plottable object
    ''' </summary>
    ''' <value>Plottable object (NSPlottable)</value>
    ''' <remarks></remarks>
    Public Property Plottable As INSPlottable
        Get
            Return moPlottable
        End Get
        Set(ByVal oPlottable As INSPlottable)
            moPlottable = oPlottable
        End Set
    End Property

    ''' <summary>
    ''' Where to place the search symbol
    ''' </summary>
    ''' <value>Plotobject location (enuPCDChartZone)</value>
    ''' <remarks></remarks>
    Public Property PlotArea As enuPCDChartZone
        Get
            Return mnPlotArea
        End Get
        Set(ByVal nPlotArea As enuPCDChartZone)
            mnPlotArea = nPlotArea
        End Set

    End Property

    Public Property SubProgId As Integer
        Get
            Return mnSubProgId
        End Get
        Set(ByVal value As Integer)
            mnSubProgId = value
        End Set
    End Property

    Public Property TabIndex As Integer
        Get
            Return mnTabIndex
        End Get
        Set(ByVal value As Integer)
            mnTabIndex = value
        End Set
    End Property

    ''' <summary>
    ''' Resets all properties except the PlotType
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Reset(ByVal nType As enuPlotType)
        ' ProgName is cleared so it is derived again from the new ProgID.
        mnType = nType
        msProgID = ""
        msProgName = Nothing
        moPlottable = Nothing
        mnPlotArea = -1
        mnSubProgId = 0
        mnTabIndex = 0
    End Sub

    Public Function Clone() As Object Implements ICloneable.Clone
        ' The copy shares the same plottable instance and gets SubProgId plus 1 to tell it apart.
        ' ProgName is not copied but derived again from ProgID.
        Return New CPlotTemplate(mnPlotArea, mnType, moPlottable, msProgID, mnSubProgId + 1, mnTabIndex)
    End Function
End Class

''' <summary>
''' Collection of PlotTemplates objects, holds plotting details PlotTemplate
''' </summary>
''' <remarks></remarks>
Public Class CPlotTemplateCollection
    Implements INSCollection

    ''' <summary>
    ''' SortedList keeps entries in key order, so index positions follow key order, not insertion
    ''' order. All keys must be comparable with each other.
    ''' </summary>
    Private moCollection As SortedList

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        Initialize()
    End Sub

    ''' <summary>
    ''' Initializes class
    ''' Called by constructor
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Initialize()
        moCollection = New SortedList
    End Sub

    ''' <summary>
    ''' Adds a PlotTemplate object 
    ''' </summary>
    ''' <param name="oKey">Index value, is not used but necessary for compability</param>
    ''' <param name="oValue">The PlotTemplate object </param>
    ''' <remarks></remarks>
    Public Sub Add(ByVal oKey As Object, ByVal oValue As Object) Implements INSCollection.Add
        ' The key sets the sort position and must be unique; a duplicate or Nothing key throws.
        moCollection.Add(oKey, oValue)
    End Sub

    ''' <summary>
    ''' Clears all stored objects
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Clear() Implements INSCollection.Clear
        moCollection.Clear()
    End Sub

    ''' <summary>
    ''' Checks if the class contains a PlotTemplate with a specific symbol
    ''' </summary>
    ''' <param name="oValue">Contains the symbol</param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public Function Contains(ByVal oValue As Object) As Boolean Implements INSCollection.Contains
        ' This tests keys, not the stored templates.
        Return moCollection.Contains(oValue)
    End Function

    ''' <summary>
    ''' Returns total number of objects in the class
    ''' </summary>
    ''' <value>Number of objects</value>
    ''' <remarks></remarks>
    Public ReadOnly Property Count() As Integer Implements INSCollection.Count
        Get
            Return moCollection.Count
        End Get
    End Property

    ''' <summary>
    ''' Returns object index for a specific symbol
    ''' </summary>
    ''' <param name="oKey">Contains the symbol</param>
    ''' <returns>An index</returns>
    ''' <remarks></remarks>
    Public Function IndexOfKey(ByVal oKey As Object) As Integer Implements INSCollection.IndexOfKey
        Return moCollection.IndexOfKey(oKey)
    End Function

    ''' <summary>
    ''' An Integer argument binds to this positional overload; an integer key must be passed as
    ''' Object to reach the key overload.
    ''' </summary>
    Default Public Property Item(ByVal nIndex As Integer) As Object Implements INSCollection.Item
        Get
            Return moCollection.GetByIndex(nIndex)
        End Get
        Set(ByVal value As Object)
            moCollection.SetByIndex(nIndex, value)
        End Set
    End Property

    ''' <summary>
    ''' Reading a missing key returns Nothing; assigning to a missing key adds a new entry.
    ''' </summary>
    Default Public Property Item(ByVal oKey As Object) As Object Implements INSCollection.Item
        Get
            Return moCollection.Item(oKey)
        End Get
        Set(ByVal value As Object)
            moCollection.Item(oKey) = value
        End Set
    End Property

    Public ReadOnly Property Key(ByVal nIndex As Integer) As Object Implements INSCollection.Key
        Get
            Return moCollection.GetKey(nIndex)
        End Get
    End Property

    Public ReadOnly Property Keys() As System.Collections.ICollection Implements INSCollection.Keys
        Get
            Return moCollection.Keys
        End Get
    End Property

    ''' <summary>
    ''' Removes a certain object
    ''' </summary>
    ''' <param name="nIndex">Index number</param>
    ''' <remarks></remarks>
    Public Sub Remove(ByVal nIndex As Integer) Implements INSCollection.Remove
        ' The index is a sorted position; out of range throws.
        moCollection.RemoveAt(nIndex)
    End Sub

    ''' <summary>
    ''' Removes all object with a certain symbol
    ''' </summary>
    ''' <param name="oKey">Contains the symbol</param>
    ''' <remarks></remarks>
    Public Sub Remove(ByVal oKey As Object) Implements INSCollection.Remove
        ' Removing a key that is not present does nothing.
        moCollection.Remove(oKey)
    End Sub

    Public ReadOnly Property Values() As System.Collections.ICollection Implements INSCollection.Values
        Get
            Return moCollection.Values
        End Get
    End Property
End Class
