'======================================================
'	Class:	CAIResults
'	Purpose:	A collection of CAIResult objects
'	Comments:	n/a
'======================================================
Public Class CAIResults
    Inherits CollectionBase


    Public Sub New()
        MyBase.New()
    End Sub


    ''' <summary>
    ''' Reads and writes go through the CollectionBase inner list, so setting an item runs
    ''' OnValidate and OnSet, and a value that is not a CAIResult raises ArgumentException before it
    ''' is stored.
    ''' </summary>
    Public Default Property Item(ByVal nIndex As Integer) As CAIResult
        Get
            Return List.Item(nIndex)
        End Get
        Set(ByVal Value As CAIResult)
            List.Item(nIndex) = Value
        End Set
    End Property

#Region "A U X L I A R Y   M E T H O D S"
    ''' <summary>
    ''' Returns the index the item was given, so on an empty collection the first Add returns 0 and
    ''' the next returns 1.
    ''' </summary>
    Public Overloads Function Add(ByVal oValue As CAIResult) As Integer
        Return List.Add(oValue)
    End Function


    ''' <summary>
    ''' Add the nessesary data for a system result or condition result
    ''' </summary>
    ''' <param name="bSystem">True if it is a system result</param>
    ''' <param name="fValue">Either result value if a system value or truth value if a condition</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Function Add(ByVal bSystem As Boolean, ByVal fValue As Single) As Integer
        ' Builds a CAIResult whose condition flag stays False and whose Bin starts at -1; for
        ' example Add(True, 1.5) on an empty collection stores one system result and returns 0.
        Return Add(New CAIResult(bSystem, fValue))
    End Function


    ''' <summary>
    ''' Add the nessessary data for a condition result
    ''' </summary>
    ''' <param name="bSystem">True if it is a system result</param>
    ''' <param name="fValue">value of the result</param>
    ''' <param name="bCondition">True if it is a condition</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Function Add(ByVal bSystem As Boolean, ByVal fValue As Single, ByVal bCondition As Boolean) As Integer
        ' Same as the two-argument overload but also sets the condition flag, then delegates to
        ' Add(CAIResult) so the same type checks run.
        Return Add(New CAIResult(bSystem, fValue, bCondition))
    End Function

    ''' <summary>
    ''' Returns -1 when the item is not present.
    ''' </summary>
    Public Function IndexOf(ByVal oValue As CAIResult) As Integer
        Return List.IndexOf(oValue)
    End Function

    ''' <summary>
    ''' nIndex may equal Count to append; a larger index makes the inner list throw.
    ''' </summary>
    Public Sub Insert(ByVal nIndex As Integer, ByVal oValue As CAIResult)
        List.Insert(nIndex, oValue)
    End Sub

    ''' <summary>
    ''' Goes through CollectionBase, which validates the value and then runs OnRemove before the
    ''' item is taken out.
    ''' </summary>
    Public Sub Remove(ByVal oValue As CAIResult)
        List.Remove(oValue)
    End Sub

    Public Function Contains(ByVal oValue As CAIResult) As Boolean
        Return List.Contains(oValue)
    End Function
    ' =====================================================
    Protected Overrides Sub OnInsert(ByVal nIndex As Integer, ByVal oValue As Object)
        If String.Compare(oValue.GetType().Name, "CAIResult", True) = 0 Then
        Else
            Throw New ArgumentException("oValue must be of type CAIResult.", "oValue")
        End If
    End Sub
    ''' <summary>
    ''' Uses the same name test as OnInsert, applied to the item being removed.
    ''' </summary>
    Protected Overrides Sub OnRemove(ByVal nIndex As Integer, ByVal oValue As Object)
        If String.Compare(oValue.GetType().Name, "CAIResult", True) = 0 Then
        Else
            Throw New ArgumentException("oValue must be of type CAIResult.", "oValue")
        End If
    End Sub
    ''' <summary>
    ''' Only the incoming value is checked; the value being replaced is not inspected.
    ''' </summary>
    Protected Overrides Sub OnSet(ByVal nIndex As Integer, ByVal oOldValue As Object, ByVal oNewValue As Object)
        If String.Compare(oNewValue.GetType().Name, "CAIResult", True) = 0 Then
        Else
            Throw New ArgumentException("oNewValue must be of type CAIResult.", "oNewValue")
        End If
    End Sub
    ''' <summary>
    ''' CollectionBase runs this check before insert, remove and set, so a wrong type is rejected by
    ''' it before the more specific hooks run.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByVal oValue As Object)
        If String.Compare(oValue.GetType().Name, "CAIResult", True) <> 0 Then _
            Throw New ArgumentException("oValue must be of type CAIResult.")
    End Sub
#End Region

End Class


''' <summary>
''' Carries one probe's rule and record numbers, its scoring statistics and the CAIResult entries
''' gathered for it.
''' </summary>
Public Class CAIProbe
    Private moAIResults As CAIResults
    Private mnRule As Integer
    Private mnRec As Integer
    Private manRuleReqBin As Integer()
    Private mfHitRate As Single
    Private mfFitness As Single
    Private mfStdDev As Single
    Private mbLongSig As Boolean
    Private mfAPR As Single
    Private mnHits As Integer
    Private mfProfitPerTrade As Single
    Private mbDynamic As Boolean
    Private mdDynamicDate As Date
    Private mdDynamicStartDate As Date

    ''' <summary>
    ''' Holds whatever index the caller assigns; this class never reads or changes it.
    ''' </summary>
    Private mnFilterIndex As Integer

    Public Sub New()
        ' The results collection is created here, so every probe starts with an empty, non-null
        ' AIResults.
        moAIResults = New CAIResults()
    End Sub

    Public Sub New(ByVal nRule As Integer, ByVal nRec As Integer)
        ' Chains to the parameterless constructor so this overload also gets its results
        ' collection.
        Me.New()
        mnRule = nRule
        mnRec = nRec
    End Sub

    ''' <summary>
    ''' Only the reference is read-only; callers can still add to and remove from the returned
    ''' collection.
    ''' </summary>
    Public ReadOnly Property AIResults() As CAIResults
        Get
            Return moAIResults
        End Get
    End Property

    Public Property Rule() As Integer
        Get
            Return mnRule
        End Get
        Set(ByVal value As Integer)
            mnRule = value
        End Set
    End Property

    Public Property Rec() As Integer
        Get
            Return mnRec
        End Get
        Set(ByVal value As Integer)
            mnRec = value
        End Set
    End Property

    ''' <summary>
    ''' The array reference is stored and returned as is, so changes a caller makes to the array are
    ''' seen through the probe.
    ''' </summary>
    Public Property RuleReqBin() As Integer()
        Get
            Return manRuleReqBin
        End Get
        Set(ByVal value As Integer())
            manRuleReqBin = value
        End Set
    End Property

    Public Property HitRate() As Single
        Get
            Return mfHitRate
        End Get
        Set(ByVal value As Single)
            mfHitRate = value
        End Set
    End Property

    Public Property Fitness() As Single
        Get
            Return mfFitness
        End Get
        Set(ByVal value As Single)
            mfFitness = value
        End Set
    End Property

    Public Property StdDev() As Single
        Get
            Return mfStdDev
        End Get
        Set(ByVal value As Single)
            mfStdDev = value
        End Set
    End Property

    Public Property APR() As Single
        Get
            Return mfAPR
        End Get
        Set(ByVal value As Single)
            mfAPR = value
        End Set
    End Property

    Public Property Hits() As Integer
        Get
            Return mnHits
        End Get
        Set(ByVal value As Integer)
            mnHits = value
        End Set
    End Property

    Public Property ProfitPerTrade() As Single
        Get
            Return mfProfitPerTrade
        End Get
        Set(ByVal value As Single)
            mfProfitPerTrade = value
        End Set
    End Property

    Public Property LongSig() As Boolean
        Get
            Return mbLongSig
        End Get
        Set(ByVal value As Boolean)
            mbLongSig = value
        End Set
    End Property

    Public Property Dynamic() As Boolean
        Get
            Return mbDynamic
        End Get
        Set(ByVal value As Boolean)
            mbDynamic = value
        End Set
    End Property

    ''' <summary>
    ''' Unless set, this date and DynamicStartDate hold the default Date value.
    ''' </summary>
    Public Property DynamicDate() As Date
        Get
            Return mdDynamicDate
        End Get
        Set(ByVal value As Date)
            mdDynamicDate = value
        End Set
    End Property

    Public Property DynamicStartDate() As Date
        Get
            Return mdDynamicStartDate
        End Get
        Set(ByVal value As Date)
            mdDynamicStartDate = value
        End Set
    End Property

    Public Property FilterIndex() As Integer
        Get
            Return mnFilterIndex
        End Get
        Set(ByVal value As Integer)
            mnFilterIndex = value
        End Set
    End Property
End Class

''' <summary>
''' One result entry that is either a system value or a condition outcome, with optional bin data
''' and flags.
''' </summary>
Public Class CAIResult
    Private mbSystem As Boolean
    Private mfValue As Single
    Private mbCondition As Boolean
    Private mafBins As Single()
    ''' <summary>
    ''' Both constructors start this at -1, so a new result reads as having no bins until a caller
    ''' assigns Bin.
    ''' </summary>
    Private mnBin As Integer ' -1 indicates no bins read in. -2 is not allowed (0 represents no bin)
    Private mbBoolOperator As Boolean
    Private mbSymbol As Boolean
    Private mbGroup As Boolean

    Public Sub New(ByVal bSystem As Boolean, ByVal fValue As Single)
        mbSystem = bSystem
        mfValue = fValue
        mnBin = -1
    End Sub

    Public Sub New(ByVal bSystem As Boolean, ByVal fValue As Single, ByVal bCondition As Boolean)
        mbSystem = bSystem
        mfValue = fValue
        mbCondition = bCondition
        mnBin = -1
    End Sub

    Public Property SystemBased() As Boolean
        Get
            Return mbSystem
        End Get
        Set(ByVal value As Boolean)
            mbSystem = value
        End Set
    End Property

    Public Property Value() As Single
        Get
            Return mfValue
        End Get
        Set(ByVal value As Single)
            mfValue = value
        End Set
    End Property

    Public Property ConditionResult() As Boolean
        Get
            Return mbCondition
        End Get
        Set(ByVal value As Boolean)
            mbCondition = value
        End Set
    End Property

    ''' <summary>
    ''' The array is shared by reference rather than copied, so a caller that edits the returned
    ''' array changes this result's bins as well.
    ''' </summary>
    Public Property Bins() As Single()
        Get
            Return mafBins
        End Get
        Set(ByVal value As Single())
            mafBins = value
        End Set
    End Property

    Public Property Bin() As Integer
        Get
            Return mnBin
        End Get
        Set(ByVal value As Integer)
            mnBin = value
        End Set
    End Property

    Public Property BoolOperator() As Boolean
        Get
            Return mbBoolOperator
        End Get
        Set(ByVal value As Boolean)
            mbBoolOperator = value
        End Set
    End Property

    Public Property Symbol() As Boolean
        Get
            Return mbSymbol
        End Get
        Set(ByVal value As Boolean)
            mbSymbol = value
        End Set
    End Property

    Public Property Group() As Boolean
        Get
            Return mbGroup
        End Get
        Set(ByVal value As Boolean)
            mbGroup = value
        End Set
    End Property
End Class

'==========================================================================================================================
'	Class:	CBinaryDataTable
'	Purpose:	A datatable that can be serialized to binary in or out
'	Comments:	n/a
'==========================================================================================================================
<Serializable()> _
Public Class CBinaryDataTable
    Implements System.Runtime.Serialization.ISerializable

    Private moDataTable As DataTable

    Public Sub New()
        moDataTable = New DataTable()
    End Sub

    Public Sub New(ByVal sName As String)
        moDataTable = New DataTable(sName)
    End Sub

    Public Sub New(ByVal oDataTable As DataTable)
        moDataTable = oDataTable
    End Sub

    ''' <summary>
    ''' Rebuilds the table from the three lists that GetObjectData wrote; column names and type
    ''' names are matched by position, so both lists must be the same length and in the same order.
    ''' </summary>
    Public Sub New(ByVal oData As System.Runtime.Serialization.SerializationInfo, ByVal oContext As System.Runtime.Serialization.StreamingContext)
        'Determine the number of columns and names

        Dim nARFlags As New ArrayList
        Dim nARTypes As New ArrayList
        Dim nARRows As New ArrayList
        Dim o As DataColumn
        Dim r As DataRow
        Dim n As Integer

        moDataTable = New DataTable()

        nARFlags = oData.GetValue("ColNames", GetType(ArrayList))
        nARTypes = oData.GetValue("ColTypes", GetType(ArrayList))
        nARRows = oData.GetValue("DataRows", GetType(ArrayList))

        For n = 0 To nARFlags.Count - 1
            ' Each column type is resolved from its stored full type name, such as "System.Int32".
            o = New DataColumn(nARFlags(n).ToString, Type.GetType(nARTypes(n).ToString))
            moDataTable.Columns.Add(o)
        Next

        For n = 0 To nARRows.Count - 1
            r = moDataTable.NewRow
            ' Each stored row is an object array whose values are placed by position, so its
            ' length must fit the column count.
            r.ItemArray = nARRows(n)
            moDataTable.Rows.Add(r)
        Next
        ' Marks every rebuilt row as Unchanged, so the restored table starts with no pending
        ' changes; the table name is not stored, so the result is unnamed.
        moDataTable.AcceptChanges()
    End Sub

    Public ReadOnly Property DataTable() As DataTable
        Get
            Return moDataTable
        End Get
    End Property

    ''' <summary>
    ''' Callers need the SerializationFormatter permission, because of the Demand attribute.
    ''' </summary>
    <Security.Permissions.SecurityPermission(Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Protected Sub GetObjectData(ByVal oData As System.Runtime.Serialization.SerializationInfo, ByVal oContext As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData

        Dim nARFlags As New ArrayList
        Dim nARTypes As New ArrayList
        Dim nARRows As New ArrayList
        Dim r As DataRow
        Dim o As DataColumn

        ' For example, columns Rule (Int32) and Value (Single) produce ColNames {"Rule","Value"}
        ' and ColTypes {"System.Int32","System.Single"}.
        For Each o In moDataTable.Columns
            nARFlags.Add(o.ColumnName)
            nARTypes.Add(o.DataType.FullName)
        Next

        ' Each row goes in as its ItemArray, an object array in column order; two rows give
        ' DataRows with two arrays of length two.
        For Each r In moDataTable.Rows
            nARRows.Add(r.ItemArray)
        Next

        ' These key names must match the names the deserializing constructor reads.
        oData.AddValue("ColNames", nARFlags)
        oData.AddValue("ColTypes", nARTypes)
        oData.AddValue("DataRows", nARRows)

    End Sub

    ''' <summary>
    ''' Reads one CBinaryDataTable from the current position of the stream; the formatter's result
    ''' is returned as the declared type.
    ''' </summary>
    Public Shared Function Deserialize(ByRef oStream As IO.Stream) As CBinaryDataTable
        Dim oFormatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        ' Type names in the stream are resolved through CDeserializationBinder instead of the
        ' formatter's default lookup.
        oFormatter.Binder = New CDeserializationBinder
        Return oFormatter.Deserialize(oStream)
    End Function

End Class
