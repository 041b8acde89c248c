' Abstract base for a trade period calculator that keeps its periodicity and compression, the base
' periodicity and compression, an offset and a holiday flag, and leaves its lifecycle and locale
' properties to subclasses. It also counts references. AddReference and FreeReference keep
' mlRefCount and the mcolNotify collection of notify sinks in step, and ReferenceCount reports the
' count.
Option Strict Off
Option Explicit On

Public MustInherit Class CTradePeriodPCBase

	'Holds the periodicity of the tradeperiod and its compression

	Protected mnPeriodicity As CallaRo.enuPeriodicity = CallaRo.enuPeriodicity.ptInvalid
	Protected mnCompression As Short = 0
	' the base periodicity of the tradeperiod and its compression
	Protected mnBasePeriodicity As CallaRo.enuPeriodicity = CallaRo.enuPeriodicity.ptInvalid
	Protected mnBaseCompression As Short = 0

	Protected mnOffset As Integer = 0
	''' <summary>
	''' The offset and its periodicity are only stored and returned here, through the Friend
	''' properties below.
	''' </summary>
	Protected mnOffsetPeriodicity As CallaRo.enuPeriodicity = CallaRo.enuPeriodicity.ptInvalid

    Protected mbIgnoreHolidays As Boolean

    Protected mcolNotify As New Collection
    ''' <summary>
    ''' Counts every AddReference call, including calls with Nothing, so it can exceed
    ''' mcolNotify.Count.
    ''' </summary>
    Protected mlRefCount As Integer = 0


    'Private Implementation(s)

    Friend MustOverride Sub Initialize(oTradePeriod As CTradePeriod, nPeriodicity As CallaRo.enuPeriodicity, nCompression As Short, nBasePeriodicity As CallaRo.enuPeriodicity, nBaseCompression As Short)

	Friend MustOverride Sub Terminate()

	Friend MustOverride Sub Destroy()

    Friend MustOverride Sub Reset()


    'Friend Properties

	Friend Property Offset() As Integer
		Get
			Offset = mnOffset
		End Get
		Set
			mnOffset = value
		End Set
	End Property

	Friend Property OffsetPeriodicity() As CallaRo.enuPeriodicity
		Get
            OffsetPeriodicity = mnOffsetPeriodicity
		End Get
		Set
            mnOffsetPeriodicity = Value
		End Set
	End Property

	Friend Property IgnoreHolidays() As Boolean
		Get
			IgnoreHolidays = mbIgnoreHolidays
		End Get
		Set
			mbIgnoreHolidays = value
		End Set
	End Property

	Friend MustOverride Sub Refresh(oTradePeriod As CTradePeriod)

	Friend MustOverride ReadOnly Property Country() As String

	Friend MustOverride ReadOnly Property Exchange() As String

	Friend MustOverride ReadOnly Property CalculatedTimeZone() As CallaRo.enuNSTimeZone

    Friend Sub AddReference(oNotify As PelviLix.ITradePeriodNotify)

        'Keep track of who is using this tradeperiod and only
        'destroy it when no one needs it anymore.
        If oNotify IsNot Nothing Then
            mcolNotify.Add(oNotify)
        End If
        ' The count rises even when no sink is given, and a sink passed twice is stored twice.
        mlRefCount += 1

    End Sub

    Friend Sub FreeReference(oNotify As PelviLix.ITradePeriodNotify)

        'People who call GetReference should call FreeReference.
        If oNotify IsNot Nothing Then
            ' Collection indexes start at 1, and only the first matching entry is removed, so a
            ' sink added twice needs two FreeReference calls.
            For i = 1 To mcolNotify.Count
                If mcolNotify.Item(i) Is oNotify Then
                    mcolNotify.Remove(i)
                    Exit For
                End If
            Next
        End If
        ' The count drops whether or not a sink matched, and it is not held at zero.
        mlRefCount -= 1

    End Sub

    Friend ReadOnly Property ReferenceCount() As Integer
        Get
            ReferenceCount = mlRefCount
        End Get
    End Property


End Class
