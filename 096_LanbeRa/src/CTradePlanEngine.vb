' Holds the settings for an option search and the two kinds of rule items they contain, and stores
' all of them in a fixed binary layout. COptionSearchSettings owns a list of equivalency items and
' a list of distance items. Its ToBinary writes the scalar fields, then each list as a count
' followed by each item's own ToBinary output. FromBinary reads the same order back, creating a
' COptionSearchEquivalency or COptionSearchDistance for each item. Every type has a CompareTo that
' checks its fields one after another and returns the first nonzero result, and the settings use
' these to detect changes. A Dirty flag turns True when a setter or list update changes a value,
' and nothing in the settings class turns it back to False.
Imports System.IO
Imports CallaRo

''' <summary>
''' Holds six integers with no range checks; nothing here checks that a minimum is below its
''' maximum.
''' </summary>
Public Class COptionSearchDistance
    Implements IOptionSearchDistance
    Private mnLeg1 As Integer
    Private mnLeg2 As Integer
    Private mnMinStrikeDistance As Integer
    Private mnMaxStrikeDistance As Integer
    Private mnMinExpirationDistance As Integer
    Private mnMaxExpirationDistance As Integer

    ''' <summary>
    ''' Writes the six values as 4-byte integers in field order, 24 bytes in all. FromBinary must
    ''' read them in exactly this order, or every later value in the stream shifts.
    ''' </summary>
    Private Sub ToBinary(oWriter As BinaryWriter) Implements IOptionSearchDistance.ToBinary
        oWriter.Write(mnLeg1)
        oWriter.Write(mnLeg2)
        oWriter.Write(mnMinStrikeDistance)
        oWriter.Write(mnMaxStrikeDistance)
        oWriter.Write(mnMinExpirationDistance)
        oWriter.Write(mnMaxExpirationDistance)
    End Sub

    Private Sub FromBinary(oReader As BinaryReader) Implements IOptionSearchDistance.FromBinary
        ' Reads the values back in the order ToBinary wrote them; a stream that ends early makes
        ' BinaryReader throw EndOfStreamException.
        mnLeg1 = oReader.ReadInt32
        mnLeg2 = oReader.ReadInt32
        mnMinStrikeDistance = oReader.ReadInt32
        mnMaxStrikeDistance = oReader.ReadInt32
        mnMinExpirationDistance = oReader.ReadInt32
        mnMaxExpirationDistance = oReader.ReadInt32
    End Sub

    ''' <summary>
    ''' Compares the argument's value against this instance's, so the result is positive when the
    ''' argument is larger: argument Leg1 5 against own 3 gives 5.CompareTo(3) = 1. A tie moves on
    ''' to the next field. Both minimums are checked before both maximums, unlike the serialization
    ''' order. The result is 0 only when all six fields match.
    ''' </summary>
    Public Function CompareTo(oDistance As IOptionSearchDistance) As Integer Implements IOptionSearchDistance.CompareTo
        Dim nCompare As Integer = oDistance.Leg1.CompareTo(mnLeg1)
        If (Not nCompare = 0) Then Return nCompare
        nCompare = oDistance.Leg2.CompareTo(mnLeg2)
        If (Not nCompare = 0) Then Return nCompare
        nCompare = oDistance.MinStrikeDistance.CompareTo(mnMinStrikeDistance)
        If (Not nCompare = 0) Then Return nCompare
        nCompare = oDistance.MinExpirationDistance.CompareTo(mnMinExpirationDistance)
        If (Not nCompare = 0) Then Return nCompare
        nCompare = oDistance.MaxStrikeDistance.CompareTo(mnMaxStrikeDistance)
        If (Not nCompare = 0) Then Return nCompare
        nCompare = oDistance.MaxExpirationDistance.CompareTo(mnMaxExpirationDistance)
        Return nCompare
    End Function
    Public Property Leg1 As Integer Implements IOptionSearchDistance.Leg1
        Get
            Return mnLeg1
        End Get
        Set(nLeg1 As Integer)
            mnLeg1 = nLeg1
        End Set
    End Property
    Public Property Leg2 As Integer Implements IOptionSearchDistance.Leg2
        Get
            Return mnLeg2
        End Get
        Set(nLeg2 As Integer)
            mnLeg2 = nLeg2
        End Set
    End Property
    Public Property MinStrikeDistance As Integer Implements IOptionSearchDistance.MinStrikeDistance
        Get
            Return mnMinStrikeDistance
        End Get
        Set(nMinStrikeDistance As Integer)
            mnMinStrikeDistance = nMinStrikeDistance
        End Set
    End Property
    Public Property MinExpirationDistance As Integer Implements IOptionSearchDistance.MinExpirationDistance
        Get
            Return mnMinExpirationDistance
        End Get
        Set(nMinExpirationDistance As Integer)
            mnMinExpirationDistance = nMinExpirationDistance
        End Set
    End Property
    Public Property MaxStrikeDistance As Integer Implements IOptionSearchDistance.MaxStrikeDistance
        Get
            Return mnMaxStrikeDistance
        End Get
        Set(nMaxStrikeDistance As Integer)
            mnMaxStrikeDistance = nMaxStrikeDistance
        End Set
    End Property
    Public Property MaxExpirationDistance As Integer Implements IOptionSearchDistance.MaxExpirationDistance
        Get
            Return mnMaxExpirationDistance
        End Get
        Set(nMaxExpirationDistance As Integer)
            mnMaxExpirationDistance = nMaxExpirationDistance
        End Set
    End Property
End Class

Partial Public Class COptionSearchEquivalency
    Implements IOptionSearchEquivalency
    Private mnLegA1 As Integer
    Private mnLegA2 As Integer
    Private mnLegB1 As Integer
    Private mnLegB2 As Integer
    Private mnLegOperator As IOptionSearchEquivalency.enuLegOperator

    ''' <summary>
    ''' Reads four Int32 values and then an Int16 for the operator, 18 bytes in all, so whatever
    ''' writes this record must use the same sizes. The Int16 is converted to the enum type on
    ''' assignment.
    ''' </summary>
    Private Sub FromBinary(oReader As BinaryReader) Implements IOptionSearchEquivalency.FromBinary
        mnLegA1 = oReader.ReadInt32
        mnLegA2 = oReader.ReadInt32
        mnLegB1 = oReader.ReadInt32
        mnLegB2 = oReader.ReadInt32
        mnLegOperator = oReader.ReadInt16
    End Sub

    ''' <summary>
    ''' Compares in the same direction as the distance CompareTo, argument against own value, with
    ''' the operator checked last by its underlying number.
    ''' </summary>
    Public Function CompareTo(oEquivalency As IOptionSearchEquivalency) As Integer Implements IOptionSearchEquivalency.CompareTo
        Dim nCompare As Integer = oEquivalency.LegA1.CompareTo(mnLegA1)
        If (Not nCompare = 0) Then Return nCompare
        nCompare = oEquivalency.LegA2.CompareTo(mnLegA2)
        If (Not nCompare = 0) Then Return nCompare
        nCompare = oEquivalency.LegB1.CompareTo(mnLegB1)
        If (Not nCompare = 0) Then Return nCompare
        nCompare = oEquivalency.LegB2.CompareTo(mnLegB2)
        If (Not nCompare = 0) Then Return nCompare
        nCompare = oEquivalency.LegOperator.CompareTo(mnLegOperator)
        Return nCompare
    End Function
    Public Property LegA1 As Integer Implements IOptionSearchEquivalency.LegA1
        Get
            Return mnLegA1
        End Get
        Set(nLegA1 As Integer)
            mnLegA1 = nLegA1
        End Set
    End Property
    Public Property LegA2 As Integer Implements IOptionSearchEquivalency.LegA2
        Get
            Return mnLegA2
        End Get
        Set(nLegA2 As Integer)
            mnLegA2 = nLegA2
        End Set
    End Property
    Public Property LegB1 As Integer Implements IOptionSearchEquivalency.LegB1
        Get
            Return mnLegB1
        End Get
        Set(nLegB1 As Integer)
            mnLegB1 = nLegB1
        End Set
    End Property
    Public Property LegB2 As Integer Implements IOptionSearchEquivalency.LegB2
        Get
            Return mnLegB2
        End Get
        Set(nLegB2 As Integer)
            mnLegB2 = nLegB2
        End Set
    End Property
    Public Property LegOperator As IOptionSearchEquivalency.enuLegOperator Implements IOptionSearchEquivalency.LegOperator
        Get
            Return mnLegOperator
        End Get
        Set(nLegOperator As IOptionSearchEquivalency.enuLegOperator)
            mnLegOperator = nLegOperator
        End Set
    End Property
End Class

Public Class COptionSearchSettings
    Implements IOptionSearchSettings
    ''' <summary>
    ''' A new instance starts with these defaults and with Dirty False.
    ''' </summary>
    Private mbSearchOptionSpace As Boolean = False
    Private mnSearchObjective As IOptionSearchSettings.enuOptionSearchObjective = IOptionSearchSettings.enuOptionSearchObjective.ExpectedProfit
    Private mbHighest As Boolean = True
    Private mnStrikeMinOffset As Integer = 2
    Private mnStrikeMaxOffset As Integer = 2
    Private mnExpMinOffset As Integer = 2
    Private mnExpMaxOffset As Integer = 2
    Private mbAllowCrossATM As Boolean = False
    Private mbAllowExpiration As Boolean = False
    Private mbAllowWeeklyOptions As Boolean = True
    ''' <summary>
    ''' Both lists are created once and never reassigned. The Update methods change their contents
    ''' in place, so references handed out by Equivalencies and Distances stay valid.
    ''' </summary>
    Private mlistEquivalencies As New List(Of IOptionSearchEquivalency)
    Private mlistDistances As New List(Of IOptionSearchDistance)
    ''' <summary>
    ''' Set only by the property setters and the Update methods; FromBinary and direct edits to the
    ''' lists leave it unchanged.
    ''' </summary>
    Private mbDirty As Boolean

    ''' <summary>
    ''' Layout: a Boolean of one byte, the objective as Int32, a Boolean, four Int32 offsets, three
    ''' Booleans, then a count plus items for each list. With both lists empty that is
    ''' 1+4+1+16+3+4+4 = 33 bytes. FromBinary depends on this exact order.
    ''' </summary>
    Public Sub ToBinary(oWriter As BinaryWriter) Implements IOptionSearchSettings.ToBinary
        oWriter.Write(mbSearchOptionSpace)
        ' CInt sends the enum as a 4-byte integer, which matches the ReadInt32 in FromBinary.
        oWriter.Write(CInt(mnSearchObjective))
        oWriter.Write(mbHighest)
        oWriter.Write(mnStrikeMinOffset)
        oWriter.Write(mnStrikeMaxOffset)
        oWriter.Write(mnExpMinOffset)
        oWriter.Write(mnExpMaxOffset)
        oWriter.Write(mbAllowCrossATM)
        oWriter.Write(mbAllowExpiration)
        oWriter.Write(mbAllowWeeklyOptions)
        oWriter.Write(mlistEquivalencies.Count)
        For nIndex As Integer = 0 To mlistEquivalencies.Count - 1
            mlistEquivalencies(nIndex).ToBinary(oWriter)
        Next
        oWriter.Write(mlistDistances.Count)
        For nIndex As Integer = 0 To mlistDistances.Count - 1
            mlistDistances(nIndex).ToBinary(oWriter)
        Next
    End Sub

    ''' <summary>
    ''' Assigns the fields directly rather than through the setters, so loading does not change
    ''' Dirty.
    ''' </summary>
    Public Sub FromBinary(oReader As BinaryReader) Implements IOptionSearchSettings.FromBinary
        mbSearchOptionSpace = oReader.ReadBoolean
        mnSearchObjective = oReader.ReadInt32
        mbHighest = oReader.ReadBoolean
        mnStrikeMinOffset = oReader.ReadInt32
        mnStrikeMaxOffset = oReader.ReadInt32
        mnExpMinOffset = oReader.ReadInt32
        mnExpMaxOffset = oReader.ReadInt32
        mbAllowCrossATM = oReader.ReadBoolean
        mbAllowExpiration = oReader.ReadBoolean
        mbAllowWeeklyOptions = oReader.ReadBoolean
        ' Each item gets a new object and is appended to the current list, which is empty on a new
        ' instance. A count of zero or less skips the loop.
        Dim nEquivalencyCount As Integer = oReader.ReadInt32
        For nIndex As Integer = 0 To nEquivalencyCount - 1
            Dim oEquivalency As IOptionSearchEquivalency = New COptionSearchEquivalency
            oEquivalency.FromBinary(oReader)
            mlistEquivalencies.Add(oEquivalency)
        Next
        Dim nDistanceCount As Integer = oReader.ReadInt32
        For nIndex As Integer = 0 To nDistanceCount - 1
            Dim oDistance As IOptionSearchDistance = New COptionSearchDistance
            oDistance.FromBinary(oReader)
            mlistDistances.Add(oDistance)
        Next
    End Sub

    ''' <summary>
    ''' The values go through the setters, so the clone's Dirty becomes True whenever a copied value
    ''' differs from the field defaults. For example, a source with StrikeMinOffset 5 gives a dirty
    ''' clone even when the source is clean.
    ''' </summary>
    Public Function Clone() As IOptionSearchSettings Implements IOptionSearchSettings.Clone
        Dim oClone As New COptionSearchSettings
        oClone.SearchOptionSpace = mbSearchOptionSpace
        oClone.SearchObjective = mnSearchObjective
        oClone.Highest = mbHighest
        oClone.AllowCrossATM = mbAllowCrossATM
        oClone.AllowExpiration = mbAllowExpiration
        oClone.ExpMaxOffset = mnExpMaxOffset
        oClone.ExpMinOffset = mnExpMinOffset
        oClone.StrikeMaxOffset = mnStrikeMaxOffset
        oClone.StrikeMinOffset = mnStrikeMinOffset
        oClone.AllowWeeklyOptions = mbAllowWeeklyOptions
        ' The clone's lists receive the same item objects, not copies, so changing an item through
        ' one settings object shows in the other.
        For nIndex As Integer = 0 To mlistEquivalencies.Count - 1
            oClone.Equivalencies.Add(mlistEquivalencies(nIndex))
        Next
        For nIndex As Integer = 0 To mlistDistances.Count - 1
            oClone.Distances.Add(mlistDistances(nIndex))
        Next
        Return oClone
    End Function

    ''' <summary>
    ''' Boolean.CompareTo orders False before True, and the scalars are compared in a different
    ''' order from the serialization. Lists are compared by count, then item by item at the same
    ''' index. With both lists empty the loops do not run and the 0 from the count comparison is
    ''' returned.
    ''' </summary>
    Public Function CompareTo(oSettings As IOptionSearchSettings) As Integer Implements IOptionSearchSettings.CompareTo
        Dim nCompare As Integer = oSettings.SearchOptionSpace.CompareTo(mbSearchOptionSpace)
        If (Not nCompare = 0) Then Return nCompare
        nCompare = oSettings.AllowCrossATM.CompareTo(mbAllowCrossATM)
        If (Not nCompare = 0) Then Return nCompare
        nCompare = oSettings.AllowExpiration.CompareTo(mbAllowExpiration)
        If (Not nCompare = 0) Then Return nCompare
        nCompare = oSettings.AllowWeeklyOptions.CompareTo(mbAllowWeeklyOptions)
        If (Not nCompare = 0) Then Return nCompare
        nCompare = oSettings.SearchObjective.CompareTo(mnSearchObjective)
        If (Not nCompare = 0) Then Return nCompare
        nCompare = oSettings.Highest.CompareTo(mbHighest)
        If (Not nCompare = 0) Then Return nCompare
        nCompare = oSettings.StrikeMinOffset.CompareTo(mnStrikeMinOffset)
        If (Not nCompare = 0) Then Return nCompare
        nCompare = oSettings.StrikeMaxOffset.CompareTo(mnStrikeMaxOffset)
        If (Not nCompare = 0) Then Return nCompare
        nCompare = oSettings.ExpMinOffset.CompareTo(mnExpMinOffset)
        If (Not nCompare = 0) Then Return nCompare
        nCompare = oSettings.ExpMaxOffset.CompareTo(mnExpMaxOffset)
        If (Not nCompare = 0) Then Return nCompare
        ' Counts are checked before items, so the index loop never reads past the end of the
        ' argument's list.
        nCompare = oSettings.Equivalencies.Count.CompareTo(mlistEquivalencies.Count)
        If (Not nCompare = 0) Then Return nCompare
        For nIndex As Integer = 0 To mlistEquivalencies.Count - 1
            nCompare = oSettings.Equivalencies(nIndex).CompareTo(mlistEquivalencies(nIndex))
            If (Not nCompare = 0) Then Return nCompare
        Next
        nCompare = oSettings.Distances.Count.CompareTo(mlistDistances.Count)
        If (Not nCompare = 0) Then Return nCompare
        For nIndex As Integer = 0 To mlistDistances.Count - 1
            nCompare = oSettings.Distances(nIndex).CompareTo(mlistDistances(nIndex))
            If (Not nCompare = 0) Then Return nCompare
        Next
        Return nCompare
    End Function

    ''' <summary>
    ''' The list is replaced only when its count or any item differs. Dirty is combined with Or, so
    ''' an unchanged list keeps a change that a setter made earlier.
    ''' </summary>
    Private Sub UpdateEquivalencies(listEquivalencies As List(Of IOptionSearchEquivalency)) Implements IOptionSearchSettings.UpdateEquivalencies
        ' Example: 3 incoming items against 2 stored gives 3.CompareTo(2) = 1, so the items are
        ' not checked, the list is replaced, and Dirty is set. With equal counts the loop stops at
        ' the first differing item. Passing the Equivalencies list itself compares equal, so Clear
        ' never runs on it; otherwise Clear would empty the source before AddRange.
        Dim nCompare As Integer = listEquivalencies.Count.CompareTo(mlistEquivalencies.Count)
        If (nCompare = 0) Then
            For nIndex As Integer = 0 To mlistEquivalencies.Count - 1
                nCompare = listEquivalencies(nIndex).CompareTo(mlistEquivalencies(nIndex))
                If (Not nCompare = 0) Then Exit For
            Next
        End If
        If (Not nCompare = 0) Then
            ' Clear followed by AddRange keeps the same list object and copies the argument's item
            ' references into it.
            mlistEquivalencies.Clear()
            mlistEquivalencies.AddRange(listEquivalencies)
        End If
        mbDirty = mbDirty Or (Not nCompare = 0)
    End Sub

    ''' <summary>
    ''' Same rules as UpdateEquivalencies: replacement happens only on a difference, and Dirty
    ''' keeps any earlier change.
    ''' </summary>
    Private Sub UpdateDistances(listDistances As List(Of IOptionSearchDistance)) Implements IOptionSearchSettings.UpdateDistances
        Dim nCompare As Integer = listDistances.Count.CompareTo(mlistDistances.Count)
        If (nCompare = 0) Then
            For nIndex As Integer = 0 To mlistDistances.Count - 1
                nCompare = listDistances(nIndex).CompareTo(mlistDistances(nIndex))
                If (Not nCompare = 0) Then Exit For
            Next
        End If
        ' The contents are copied into the existing list, so later changes to the argument list do
        ' not reach these settings. The item objects themselves are shared.
        If (Not nCompare = 0) Then
            mlistDistances.Clear()
            mlistDistances.AddRange(listDistances)
        End If
        mbDirty = mbDirty Or (Not nCompare = 0)
    End Sub

    ''' <summary>
    ''' Reports whether any tracked change happened since construction. Once True, it stays True for
    ''' this instance.
    ''' </summary>
    Public ReadOnly Property Dirty As Boolean Implements IOptionSearchSettings.Dirty
        Get
            Return mbDirty
        End Get
    End Property

    Public Property SearchOptionSpace As Boolean Implements IOptionSearchSettings.SearchOptionSpace
        Get
            Return mbSearchOptionSpace
        End Get
        Set(bSearchOptionSpace As Boolean)
            ' The Or keeps an earlier True, and assigning the current value does not set the flag.
            ' For example, with Highest True, setting True leaves Dirty unchanged; setting False
            ' makes it True, and setting True again keeps it True.
            mbDirty = mbDirty Or (Not mbSearchOptionSpace = bSearchOptionSpace)
            mbSearchOptionSpace = bSearchOptionSpace
        End Set
    End Property

    Public Property SearchObjective As IOptionSearchSettings.enuOptionSearchObjective Implements IOptionSearchSettings.SearchObjective
        Get
            Return mnSearchObjective
        End Get
        Set(nSearchObjective As IOptionSearchSettings.enuOptionSearchObjective)
            ' Enum values are compared by their underlying number, so only a real change of
            ' objective marks the settings dirty.
            mbDirty = mbDirty Or (Not mnSearchObjective = nSearchObjective)
            mnSearchObjective = nSearchObjective
        End Set
    End Property

    Public Property Highest As Boolean Implements IOptionSearchSettings.Highest
        Get
            Return mbHighest
        End Get
        Set(bHighest As Boolean)
            mbDirty = mbDirty Or (Not mbHighest = bHighest)
            mbHighest = bHighest
        End Set
    End Property

    Public Property AllowCrossATM As Boolean Implements IOptionSearchSettings.AllowCrossATM
        Get
            Return mbAllowCrossATM
        End Get
        Set(bAllowCrossATM As Boolean)
            mbDirty = mbDirty Or (Not mbAllowCrossATM = bAllowCrossATM)
            mbAllowCrossATM = bAllowCrossATM
        End Set
    End Property

    Public Property AllowExpiration As Boolean Implements IOptionSearchSettings.AllowExpiration
        Get
            Return mbAllowExpiration
        End Get
        Set(bAllowExpiration As Boolean)
            mbDirty = mbDirty Or (Not mbAllowExpiration = bAllowExpiration)
            mbAllowExpiration = bAllowExpiration
        End Set
    End Property

    Public Property AllowWeeklyOptions As Boolean Implements IOptionSearchSettings.AllowWeeklyOptions
        Get
            Return mbAllowWeeklyOptions
        End Get
        Set(bAllowWeeklyOptions As Boolean)
            mbDirty = mbDirty Or (Not mbAllowWeeklyOptions = bAllowWeeklyOptions)
            mbAllowWeeklyOptions = bAllowWeeklyOptions
        End Set
    End Property

    Public Property StrikeMinOffset As Integer Implements IOptionSearchSettings.StrikeMinOffset
        Get
            Return mnStrikeMinOffset
        End Get
        Set(nStrikeMinOffset As Integer)
            ' Offsets accept any integer, including negative values, and only a changed value sets
            ' Dirty.
            mbDirty = mbDirty Or (Not mnStrikeMinOffset = nStrikeMinOffset)
            mnStrikeMinOffset = nStrikeMinOffset
        End Set
    End Property

    Public Property StrikeMaxOffset As Integer Implements IOptionSearchSettings.StrikeMaxOffset
        Get
            Return mnStrikeMaxOffset
        End Get
        Set(nStrikeMaxOffset As Integer)
            mbDirty = mbDirty Or (Not mnStrikeMaxOffset = nStrikeMaxOffset)
            mnStrikeMaxOffset = nStrikeMaxOffset
        End Set
    End Property

    Public Property ExpMinOffset As Integer Implements IOptionSearchSettings.ExpMinOffset
        Get
            Return mnExpMinOffset
        End Get
        Set(nExpMinOffset As Integer)
            mbDirty = mbDirty Or (Not mnExpMinOffset = nExpMinOffset)
            mnExpMinOffset = nExpMinOffset
        End Set
    End Property

    Public Property ExpMaxOffset As Integer Implements IOptionSearchSettings.ExpMaxOffset
        Get
            Return mnExpMaxOffset
        End Get
        Set(nExpMaxOffset As Integer)
            mbDirty = mbDirty Or (Not mnExpMaxOffset = nExpMaxOffset)
            mnExpMaxOffset = nExpMaxOffset
        End Set
    End Property

    ''' <summary>
    ''' Returns the live list, so Add or Remove on it changes the settings without setting Dirty.
    ''' Clone fills the new object's list through this property.
    ''' </summary>
    Public ReadOnly Property Equivalencies As List(Of IOptionSearchEquivalency) Implements IOptionSearchSettings.Equivalencies
        Get
            Return mlistEquivalencies
        End Get
    End Property

    ''' <summary>
    ''' Returns the live list, with the same rule as Equivalencies: direct edits skip change
    ''' tracking, while UpdateDistances sets Dirty.
    ''' </summary>
    Public ReadOnly Property Distances As List(Of IOptionSearchDistance) Implements IOptionSearchSettings.Distances
        Get
            Return mlistDistances
        End Get
    End Property
End Class
