' Wraps the outcome of asynchronous calls to a remote web service, with one event-argument class
' per operation, each derived from AsyncCompletedEventArgs. Each class gets an object array, an
' exception, a cancellation flag and the caller's state through a Friend constructor, so only code
' in the same assembly can build one. Every property reads one fixed slot of that array: slot 0
' feeds Result and the later slots feed the named values in ascending order. Every getter first
' calls RaiseExceptionIfNecessary, so a failed or cancelled call throws on any read instead of
' returning data. Option Strict Off allows implicit narrowing and late binding anywhere in the
' file.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


'''<summary>
'''Provides data for the LoginUserCompleted event.
'''</summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class LoginUserCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' Holds what the call returned, with the date result in slot 0. Only the array reference is
    ''' stored, so a later change to the caller's array shows through here.
    ''' </summary>
    Private results() As Object
    
    ''' <summary>
    ''' Friend scope keeps construction inside this assembly. The caller must supply the values in
    ''' the slot order the getters read, because nothing here checks that order.
    ''' </summary>
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        ' Handing exception and cancelled to the base class is what later makes
        ' RaiseExceptionIfNecessary throw. userState comes back unchanged through the UserState
        ' property.
        MyBase.New(exception, cancelled, userState)
        ' No null or length check happens here, so a short or missing array fails only later, when
        ' a getter indexes it: IndexOutOfRangeException for a short array, NullReferenceException
        ' for Nothing.
        Me.results = results
    End Sub
    
    '''<summary>
    '''Gets the result of the requested Web method.
    '''</summary>
    Public ReadOnly Property Result() As Date
        Get
            ' When an error was passed, this throws TargetInvocationException with that error as
            ' InnerException. Otherwise, if Cancelled is True, it throws
            ' InvalidOperationException. The error case is checked first, and both checks come
            ' before the array is touched.
            Me.RaiseExceptionIfNecessary
            ' Nothing in slot 0 converts to Date's default value, midnight on 1 January 0001,
            ' rather than throwing. A value that cannot be turned into a date raises
            ' InvalidCastException.
            Return CType(Me.results(0),Date)
        End Get
    End Property
End Class

'''<summary>
'''Provides data for the GetOmniDataSettingsCompleted event.
'''</summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class GetOmniDataSettingsCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' Three slots are read from this array: an integer result at 0 and string arrays at 1 and 2.
    ''' </summary>
    Private results() As Object
    
    ''' <summary>
    ''' Same contract as the other constructors here: the exception and the flag go to the base
    ''' class and gate every later read.
    ''' </summary>
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<summary>
    '''Gets the result of the requested Web method.
    '''</summary>
    Public ReadOnly Property Result() As Integer
        Get
            Me.RaiseExceptionIfNecessary
            ' CType goes through VB's runtime conversion, so a boxed number of another numeric
            ' type still converts, and Nothing gives 0. A boxed value beyond Integer's range
            ' raises OverflowException.
            Return CType(Me.results(0),Integer)
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property asItems() As String()
        Get
            Me.RaiseExceptionIfNecessary
            ' The same array instance comes back on every read, so writing into it changes what
            ' later reads of this property return.
            Return CType(Me.results(1),String())
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property asValues() As String()
        Get
            Me.RaiseExceptionIfNecessary
            ' Nothing ties this array's length to asItems. A consumer walking both in step must
            ' check both lengths.
            Return CType(Me.results(2),String())
        End Get
    End Property
End Class

'''<summary>
'''Provides data for the GetOmniDataSettingsV2Completed event.
'''</summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class GetOmniDataSettingsV2CompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' The slot layout matches the settings class above: an integer at 0 and string arrays at 1 and
    ''' 2. The same reading code therefore works for either class.
    ''' </summary>
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<summary>
    '''Gets the result of the requested Web method.
    '''</summary>
    Public ReadOnly Property Result() As Integer
        Get
            Me.RaiseExceptionIfNecessary
            ' Example: results {3, items, values} with no error and no cancellation gives Result =
            ' 3. The same array with cancelled True throws before the 3 is read.
            Return CType(Me.results(0),Integer)
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property asItems() As String()
        Get
            Me.RaiseExceptionIfNecessary
            ' Each property repeats the guard on its own, so after catching an exception from
            ' Result, a read of asItems throws again.
            Return CType(Me.results(1),String())
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property asValues() As String()
        Get
            Me.RaiseExceptionIfNecessary
            ' If the array holds only two elements, this read raises IndexOutOfRangeException,
            ' although Result and asItems still work.
            Return CType(Me.results(2),String())
        End Get
    End Property
End Class

'''<summary>
'''Provides data for the GetOmniDataCorrectionsCompleted event.
'''</summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class GetOmniDataCorrectionsCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' Eight slots, 0 to 7, must be present: an integer result, one date, and six arrays of strings
    ''' or shorts.
    ''' </summary>
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<summary>
    '''Gets the result of the requested Web method.
    '''</summary>
    Public ReadOnly Property Result() As Integer
        Get
            Me.RaiseExceptionIfNecessary
            ' The integer in slot 0 is independent of the arrays. The code draws no link between
            ' it and their lengths.
            Return CType(Me.results(0),Integer)
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property dMostRecentPostedDate() As Date
        Get
            Me.RaiseExceptionIfNecessary
            ' An empty slot 1 becomes the default date, so this property alone cannot tell a
            ' missing date from a real one of 1 January 0001.
            Return CType(Me.results(1),Date)
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property asCountry() As String()
        Get
            Me.RaiseExceptionIfNecessary
            ' Reads slot 2. Slots 2 to 7 are all arrays, and each property returns Nothing when
            ' its slot is Nothing.
            Return CType(Me.results(2),String())
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property asExchange() As String()
        Get
            Me.RaiseExceptionIfNecessary
            ' The string arrays at slots 2, 3 and 5 are read independently. Equal lengths are not
            ' enforced anywhere in this class.
            Return CType(Me.results(3),String())
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property anSymbolType() As Short()
        Get
            Me.RaiseExceptionIfNecessary
            ' Converting to Short() needs an actual Short array in slot 4. An Integer array there
            ' raises InvalidCastException, because arrays of different element types do not
            ' convert.
            Return CType(Me.results(4),Short())
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property asSymbol() As String()
        Get
            Me.RaiseExceptionIfNecessary
            ' Slot 5 sits between the two Short-array slots 4 and 6, so reordering the slots
            ' breaks more than one property at once.
            Return CType(Me.results(5),String())
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property anPeriodicity() As Short()
        Get
            Me.RaiseExceptionIfNecessary
            ' The same element-type rule as slot 4 applies to slot 6.
            Return CType(Me.results(6),Short())
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property anCompression() As Short()
        Get
            Me.RaiseExceptionIfNecessary
            ' Slot 7 is the highest index read, so the results array needs at least eight elements
            ' for this property to work.
            Return CType(Me.results(7),Short())
        End Get
    End Property
End Class

'''<summary>
'''Provides data for the GetEarningsCalendarCompleted event.
'''</summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class GetEarningsCalendarCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' Seven slots: a Boolean at 0, four arrays at 1 to 4, a single date at 5 and error text at 6.
    ''' </summary>
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<summary>
    '''Gets the result of the requested Web method.
    '''</summary>
    Public ReadOnly Property Result() As Boolean
        Get
            Me.RaiseExceptionIfNecessary
            ' Nothing in slot 0 converts to False, so a missing flag reads the same as a false
            ' one.
            Return CType(Me.results(0),Boolean)
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property asSymbol() As String()
        Get
            Me.RaiseExceptionIfNecessary
            ' Slots 1 to 4 are parallel arrays only by convention. This getter returns slot 1
            ' without comparing lengths.
            Return CType(Me.results(1),String())
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property adDatePosted() As Date()
        Get
            Me.RaiseExceptionIfNecessary
            ' Converting to Date() needs an array whose element type is Date.
            Return CType(Me.results(2),Date())
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property adExpectedReportDate() As Date()
        Get
            Me.RaiseExceptionIfNecessary
            ' Reads slot 3, the second Date-array slot. It has the same element-type requirement
            ' as slot 2.
            Return CType(Me.results(3),Date())
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property afConsensusEstimate() As Single()
        Get
            Me.RaiseExceptionIfNecessary
            ' Converting to Single() needs a Single array. A Double array in the slot raises
            ' InvalidCastException.
            Return CType(Me.results(4),Single())
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property dLastPostDate() As Date
        Get
            Me.RaiseExceptionIfNecessary
            ' Unlike slots 2 and 3, slot 5 holds one date, not an array, and Nothing yields the
            ' default date.
            Return CType(Me.results(5),Date)
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property sErrorMsg() As String
        Get
            Me.RaiseExceptionIfNecessary
            ' The error text sits behind the same guard, so when the call itself failed or was
            ' cancelled, this throws instead of returning the text.
            Return CType(Me.results(6),String)
        End Get
    End Property
End Class

'''<summary>
'''Provides data for the EliteTraderNewStrategyCompleted event.
'''</summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class EliteTraderNewStrategyCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' Two slots: the Boolean outcome at 0 and the error text at 1.
    ''' </summary>
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<summary>
    '''Gets the result of the requested Web method.
    '''</summary>
    Public ReadOnly Property Result() As Boolean
        Get
            Me.RaiseExceptionIfNecessary
            ' A slot-0 value that is a string converts through VB's string rules: "True" gives
            ' True, and text that is not a Boolean raises InvalidCastException.
            Return CType(Me.results(0),Boolean)
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property sError() As String
        Get
            Me.RaiseExceptionIfNecessary
            ' A Nothing in slot 1 comes back as Nothing, not an empty string, so callers should
            ' test for both.
            Return CType(Me.results(1),String)
        End Get
    End Property
End Class

'''<summary>
'''Provides data for the EliteTraderGetStrategyNamesCompleted event.
'''</summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class EliteTraderGetStrategyNamesCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' Five slots: a flag, a count, an integer array, a string array and error text at 4.
    ''' </summary>
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<summary>
    '''Gets the result of the requested Web method.
    '''</summary>
    Public ReadOnly Property Result() As Boolean
        Get
            Me.RaiseExceptionIfNecessary
            ' The flag is read independently of the count and arrays, so a False here does not
            ' stop the other properties from returning values.
            Return CType(Me.results(0),Boolean)
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property nStrategyCount() As Integer
        Get
            Me.RaiseExceptionIfNecessary
            ' The count in slot 1 is separate from the array lengths in slots 2 and 3. A count of
            ' 2 with arrays of length 3 passes through unchanged.
            Return CType(Me.results(1),Integer)
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property lStrategyIDs() As Integer()
        Get
            Me.RaiseExceptionIfNecessary
            ' Converting to Integer() needs an Integer array in slot 2.
            Return CType(Me.results(2),Integer())
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property lStrategyNames() As String()
        Get
            Me.RaiseExceptionIfNecessary
            ' Slot 3 is returned without comparing its length to lStrategyIDs, so any pairing of
            ' IDs with names by index must be checked by the consumer.
            Return CType(Me.results(3),String())
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property sError() As String
        Get
            Me.RaiseExceptionIfNecessary
            ' Slot 4 is the last slot read, so the results array needs at least five elements for
            ' this property.
            Return CType(Me.results(4),String)
        End Get
    End Property
End Class

'''<summary>
'''Provides data for the EliteTraderGetStrategiesCompleted event.
'''</summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class EliteTraderGetStrategiesCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' Three slots: a flag, an array of CStrategyName at 1 and error text at 2.
    ''' </summary>
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<summary>
    '''Gets the result of the requested Web method.
    '''</summary>
    Public ReadOnly Property Result() As Boolean
        Get
            Me.RaiseExceptionIfNecessary
            ' Reading Result while Cancelled is True throws InvalidOperationException, even if
            ' slot 0 holds True.
            Return CType(Me.results(0),Boolean)
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property lStrategies() As CStrategyName()
        Get
            Me.RaiseExceptionIfNecessary
            ' The slot must hold an array whose element type is exactly CStrategyName. Nothing
            ' yields Nothing.
            Return CType(Me.results(1),CStrategyName())
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property sError() As String
        Get
            Me.RaiseExceptionIfNecessary
            ' Error text sits at slot 2 here but at slot 1 or 4 in sibling classes, so each
            ' class's indices must be kept separate.
            Return CType(Me.results(2),String)
        End Get
    End Property
End Class

'''<summary>
'''Provides data for the EliteTraderRenameStrategyCompleted event.
'''</summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class EliteTraderRenameStrategyCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' The same two-slot layout as the other flag-plus-error classes: Boolean at 0, text at 1.
    ''' </summary>
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<summary>
    '''Gets the result of the requested Web method.
    '''</summary>
    Public ReadOnly Property Result() As Boolean
        Get
            Me.RaiseExceptionIfNecessary
            ' Example: results {True, Nothing} gives Result True and sError Nothing.
            Return CType(Me.results(0),Boolean)
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property sError() As String
        Get
            Me.RaiseExceptionIfNecessary
            ' The error text is read on each access, not cached, so each read goes through the
            ' guard again.
            Return CType(Me.results(1),String)
        End Get
    End Property
End Class

'''<summary>
'''Provides data for the EliteTraderSaveAccountCompleted event.
'''</summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class EliteTraderSaveAccountCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' Two slots, Boolean and text, in that order.
    ''' </summary>
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<summary>
    '''Gets the result of the requested Web method.
    '''</summary>
    Public ReadOnly Property Result() As Boolean
        Get
            Me.RaiseExceptionIfNecessary
            ' A boxed number in slot 0 converts as non-zero True and zero False under VB's Boolean
            ' conversion.
            Return CType(Me.results(0),Boolean)
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property sError() As String
        Get
            Me.RaiseExceptionIfNecessary
            ' Slot 1 must exist even when the flag is True, or this read raises
            ' IndexOutOfRangeException.
            Return CType(Me.results(1),String)
        End Get
    End Property
End Class

'''<summary>
'''Provides data for the EliteTraderSavePositionCompleted event.
'''</summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class EliteTraderSavePositionCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' Same two-slot layout: outcome at 0, message at 1.
    ''' </summary>
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<summary>
    '''Gets the result of the requested Web method.
    '''</summary>
    Public ReadOnly Property Result() As Boolean
        Get
            Me.RaiseExceptionIfNecessary
            ' The guard runs before the slot is read, so an error supplied to the constructor
            ' hides whatever slot 0 holds.
            Return CType(Me.results(0),Boolean)
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property sError() As String
        Get
            Me.RaiseExceptionIfNecessary
            ' Returns slot 1 as given. No trimming or empty-string substitution happens.
            Return CType(Me.results(1),String)
        End Get
    End Property
End Class

'''<summary>
'''Provides data for the EliteTraderSaveOrderCompleted event.
'''</summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class EliteTraderSaveOrderCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' Two slots: Boolean then String.
    ''' </summary>
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<summary>
    '''Gets the result of the requested Web method.
    '''</summary>
    Public ReadOnly Property Result() As Boolean
        Get
            Me.RaiseExceptionIfNecessary
            ' If the results array is Nothing while no error or cancellation was passed, this read
            ' raises NullReferenceException.
            Return CType(Me.results(0),Boolean)
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property sError() As String
        Get
            Me.RaiseExceptionIfNecessary
            ' The message text comes only from slot 1. The base class's Error is a separate
            ' channel for transport-level failures.
            Return CType(Me.results(1),String)
        End Get
    End Property
End Class

'''<summary>
'''Provides data for the EliteTraderSaveOrder2Completed event.
'''</summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class EliteTraderSaveOrder2CompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' The same Boolean-then-String layout as the earlier order-saving class.
    ''' </summary>
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<summary>
    '''Gets the result of the requested Web method.
    '''</summary>
    Public ReadOnly Property Result() As Boolean
        Get
            Me.RaiseExceptionIfNecessary
            ' The flag and the text are independent reads, so a consumer may find True together
            ' with non-empty text.
            Return CType(Me.results(0),Boolean)
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property sError() As String
        Get
            Me.RaiseExceptionIfNecessary
            ' A non-string in slot 1 is turned into text by VB's conversion. For example, a boxed
            ' 7 reads as "7".
            Return CType(Me.results(1),String)
        End Get
    End Property
End Class

'''<summary>
'''Provides data for the EliteTraderSaveOrder3Completed event.
'''</summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class EliteTraderSaveOrder3CompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' The same two-slot layout again.
    ''' </summary>
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<summary>
    '''Gets the result of the requested Web method.
    '''</summary>
    Public ReadOnly Property Result() As Boolean
        Get
            Me.RaiseExceptionIfNecessary
            ' Result depends only on slot 0. Slot 1 is never consulted to derive it.
            Return CType(Me.results(0),Boolean)
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property sError() As String
        Get
            Me.RaiseExceptionIfNecessary
            ' Both getters share one array, so a change to slot 1 through the constructor's array
            ' is visible here.
            Return CType(Me.results(1),String)
        End Get
    End Property
End Class

'''<summary>
'''Provides data for the EliteTraderVerifyOpenPositionsCompleted event.
'''</summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class EliteTraderVerifyOpenPositionsCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' Three slots: a flag, an ETPosition array at 1 and error text at 2.
    ''' </summary>
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<summary>
    '''Gets the result of the requested Web method.
    '''</summary>
    Public ReadOnly Property Result() As Boolean
        Get
            Me.RaiseExceptionIfNecessary
            ' Reading the flag first and then the array goes through the guard twice. The outcome
            ' is the same because the state fixed at construction does not change.
            Return CType(Me.results(0),Boolean)
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property lAbandonedPositions() As ETPosition()
        Get
            Me.RaiseExceptionIfNecessary
            ' The slot must hold an ETPosition array of that exact element type. An empty slot
            ' returns Nothing, not a zero-length array.
            Return CType(Me.results(1),ETPosition())
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property sError() As String
        Get
            Me.RaiseExceptionIfNecessary
            ' Error text sits at slot 2, after the array, so the results array needs three
            ' elements.
            Return CType(Me.results(2),String)
        End Get
    End Property
End Class

'''<summary>
'''Provides data for the EliteTraderStrategyHasNonSimulatedTradesCompleted event.
'''</summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class EliteTraderStrategyHasNonSimulatedTradesCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' Only slot 0 is read. Any further elements in the array are ignored.
    ''' </summary>
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<summary>
    '''Gets the result of the requested Web method.
    '''</summary>
    Public ReadOnly Property Result() As Boolean
        Get
            Me.RaiseExceptionIfNecessary
            ' Nothing in slot 0 yields False, which reads the same as a definite no.
            Return CType(Me.results(0),Boolean)
        End Get
    End Property
End Class

'''<summary>
'''Provides data for the EliteTraderStrategyTradeCountOfFundingStyleCompleted event.
'''</summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class EliteTraderStrategyTradeCountOfFundingStyleCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' Three slots: a flag, an integer count at 1 and error text at 2.
    ''' </summary>
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<summary>
    '''Gets the result of the requested Web method.
    '''</summary>
    Public ReadOnly Property Result() As Boolean
        Get
            Me.RaiseExceptionIfNecessary
            ' The flag and the count are not checked against each other. For example, False with a
            ' count of 5 is returned as given.
            Return CType(Me.results(0),Boolean)
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property nTradeCount() As Integer
        Get
            Me.RaiseExceptionIfNecessary
            ' Nothing in slot 1 converts to 0, so a missing count is indistinguishable from zero
            ' trades.
            Return CType(Me.results(1),Integer)
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property sError() As String
        Get
            Me.RaiseExceptionIfNecessary
            ' Slot 2 is read only after the guard, like every other getter here.
            Return CType(Me.results(2),String)
        End Get
    End Property
End Class

'''<summary>
'''Provides data for the EliteTraderStrategyTradeCountNotOfFundingStyleCompleted event.
'''</summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class EliteTraderStrategyTradeCountNotOfFundingStyleCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' The same three-slot layout as the class above, so both can be read the same way.
    ''' </summary>
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<summary>
    '''Gets the result of the requested Web method.
    '''</summary>
    Public ReadOnly Property Result() As Boolean
        Get
            Me.RaiseExceptionIfNecessary
            ' A slot-0 string such as "False" converts to False. Text that is not a Boolean raises
            ' InvalidCastException.
            Return CType(Me.results(0),Boolean)
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property nTradeCount() As Integer
        Get
            Me.RaiseExceptionIfNecessary
            ' A count that does not fit Integer, such as a boxed Long over about 2.1 billion,
            ' raises OverflowException here.
            Return CType(Me.results(1),Integer)
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property sError() As String
        Get
            Me.RaiseExceptionIfNecessary
            ' Error text sits at slot 2, as in the sibling count classes.
            Return CType(Me.results(2),String)
        End Get
    End Property
End Class

'''<summary>
'''Provides data for the EliteTraderStrategyTotalTradeCountCompleted event.
'''</summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class EliteTraderStrategyTotalTradeCountCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' The same three-slot layout: flag, count, text.
    ''' </summary>
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<summary>
    '''Gets the result of the requested Web method.
    '''</summary>
    Public ReadOnly Property Result() As Boolean
        Get
            Me.RaiseExceptionIfNecessary
            ' Result reads slot 0 only. The count in slot 1 does not affect it.
            Return CType(Me.results(0),Boolean)
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property nTradeCount() As Integer
        Get
            Me.RaiseExceptionIfNecessary
            ' The count comes straight from slot 1. No sum over the other count classes is formed
            ' here.
            Return CType(Me.results(1),Integer)
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property sError() As String
        Get
            Me.RaiseExceptionIfNecessary
            ' A Nothing in slot 2 stays Nothing.
            Return CType(Me.results(2),String)
        End Get
    End Property
End Class

'''<summary>
'''Provides data for the EliteTraderDeleteSimulationRecordsCompleted event.
'''</summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class EliteTraderDeleteSimulationRecordsCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' Two slots: a flag at 0 and error text at 1.
    ''' </summary>
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<summary>
    '''Gets the result of the requested Web method.
    '''</summary>
    Public ReadOnly Property Result() As Boolean
        Get
            Me.RaiseExceptionIfNecessary
            ' The guard throws when cancelled even if the operation's own flag in slot 0 says
            ' True.
            Return CType(Me.results(0),Boolean)
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property sError() As String
        Get
            Me.RaiseExceptionIfNecessary
            ' The message is returned as stored.
            Return CType(Me.results(1),String)
        End Get
    End Property
End Class

'''<summary>
'''Provides data for the LogStartAutoTradeSessionCompleted event.
'''</summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class LogStartAutoTradeSessionCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' A single slot whose value is returned as text.
    ''' </summary>
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<summary>
    '''Gets the result of the requested Web method.
    '''</summary>
    Public ReadOnly Property Result() As String
        Get
            Me.RaiseExceptionIfNecessary
            ' Nothing stays Nothing. Any other value goes through VB's string conversion, so a
            ' boxed 42 reads as "42".
            Return CType(Me.results(0),String)
        End Get
    End Property
End Class

'''<summary>
'''Provides data for the DowJonesAgreementSignedCompleted event.
'''</summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class DowJonesAgreementSignedCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' Two slots: a Boolean at 0 and a single date at 1.
    ''' </summary>
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<summary>
    '''Gets the result of the requested Web method.
    '''</summary>
    Public ReadOnly Property Result() As Boolean
        Get
            Me.RaiseExceptionIfNecessary
            ' Nothing in slot 0 yields False.
            Return CType(Me.results(0),Boolean)
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property dCutoffDate() As Date
        Get
            Me.RaiseExceptionIfNecessary
            ' An empty slot 1 gives the default date of 1 January 0001, which a caller could
            ' mistake for a real date.
            Return CType(Me.results(1),Date)
        End Get
    End Property
End Class

'''<summary>
'''Provides data for the GetDowJonesSymbolsCompleted event.
'''</summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class GetDowJonesSymbolsCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' Four slots: a flag, a date, a string array and an integer count, read in that order.
    ''' </summary>
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<summary>
    '''Gets the result of the requested Web method.
    '''</summary>
    Public ReadOnly Property Result() As Boolean
        Get
            Me.RaiseExceptionIfNecessary
            ' The flag is read independently of the date and the symbols.
            Return CType(Me.results(0),Boolean)
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property dLastServerUpdated() As Date
        Get
            Me.RaiseExceptionIfNecessary
            ' The date in slot 1 is returned as converted. Nothing gives the default date.
            Return CType(Me.results(1),Date)
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property asSymnbols() As String()
        Get
            Me.RaiseExceptionIfNecessary
            ' The array in slot 2 is returned as is. Its length is not compared with nNumSymbols.
            Return CType(Me.results(2),String())
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property nNumSymbols() As Integer
        Get
            Me.RaiseExceptionIfNecessary
            ' The count sits after the array, at slot 3. For example, a count of 10 with an array
            ' of 8 is returned without complaint.
            Return CType(Me.results(3),Integer)
        End Get
    End Property
End Class

'''<summary>
'''Provides data for the GACreateRunIDCompleted event.
'''</summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class GACreateRunIDCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' One slot holding an integer.
    ''' </summary>
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<summary>
    '''Gets the result of the requested Web method.
    '''</summary>
    Public ReadOnly Property Result() As Integer
        Get
            Me.RaiseExceptionIfNecessary
            ' Nothing converts to 0, so a zero here may mean an empty slot rather than a value the
            ' server sent.
            Return CType(Me.results(0),Integer)
        End Get
    End Property
End Class

'''<summary>
'''Provides data for the GACreateRunIDExCompleted event.
'''</summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class GACreateRunIDExCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' The same one-integer layout as the class above.
    ''' </summary>
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<summary>
    '''Gets the result of the requested Web method.
    '''</summary>
    Public ReadOnly Property Result() As Integer
        Get
            Me.RaiseExceptionIfNecessary
            ' A value outside Integer's range raises OverflowException during the conversion.
            Return CType(Me.results(0),Integer)
        End Get
    End Property
End Class

'''<summary>
'''Provides data for the GAGetInputsCompleted event.
'''</summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class GAGetInputsCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' Twelve slots, 0 to 11: an integer result, four string arrays, and integer and single arrays
    ''' split across the remaining slots.
    ''' </summary>
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<summary>
    '''Gets the result of the requested Web method.
    '''</summary>
    Public ReadOnly Property Result() As Integer
        Get
            Me.RaiseExceptionIfNecessary
            ' The integer in slot 0 is not checked against any array length.
            Return CType(Me.results(0),Integer)
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property asInputs() As String()
        Get
            Me.RaiseExceptionIfNecessary
            ' Slots 1, 2, 3 and 5 are string arrays that are read independently. Their lengths may
            ' differ.
            Return CType(Me.results(1),String())
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property asSymbols() As String()
        Get
            Me.RaiseExceptionIfNecessary
            ' Returns slot 2 as stored. Changing its elements changes later reads.
            Return CType(Me.results(2),String())
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property asConditions() As String()
        Get
            Me.RaiseExceptionIfNecessary
            ' Slot 3 holds the third string array.
            Return CType(Me.results(3),String())
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property anInputType() As Integer()
        Get
            Me.RaiseExceptionIfNecessary
            ' Converting to Integer() needs an Integer array. A Short array in slot 4 raises
            ' InvalidCastException.
            Return CType(Me.results(4),Integer())
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property asHash() As String()
        Get
            Me.RaiseExceptionIfNecessary
            ' Slot 5 is the fourth string array, placed after the integer array in slot 4.
            Return CType(Me.results(5),String())
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property afRankPPT() As Single()
        Get
            Me.RaiseExceptionIfNecessary
            ' From slot 6 on, Single arrays sit at even slots and Integer arrays at odd slots:
            ' 6/7, 8/9 and 10/11.
            Return CType(Me.results(6),Single())
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property anNumRunsPPT() As Integer()
        Get
            Me.RaiseExceptionIfNecessary
            ' Slot 7 must hold an Integer array. Its length is not compared with slot 6.
            Return CType(Me.results(7),Integer())
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property afRankHR() As Single()
        Get
            Me.RaiseExceptionIfNecessary
            ' Slot 8 must hold a Single array of that exact element type.
            Return CType(Me.results(8),Single())
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property anNumRunsHR() As Integer()
        Get
            Me.RaiseExceptionIfNecessary
            ' Slot 9 follows the odd-slot Integer-array pattern.
            Return CType(Me.results(9),Integer())
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property afRankEC() As Single()
        Get
            Me.RaiseExceptionIfNecessary
            ' Slot 10 is the last Single-array slot.
            Return CType(Me.results(10),Single())
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property anNumRunsEC() As Integer()
        Get
            Me.RaiseExceptionIfNecessary
            ' Slot 11 is the highest index read, so the results array needs at least twelve
            ' elements.
            Return CType(Me.results(11),Integer())
        End Get
    End Property
End Class

'''<summary>
'''Provides data for the GAGetInputsExCompleted event.
'''</summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class GAGetInputsExCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' The twelve-slot layout is identical to the class above, slot for slot.
    ''' </summary>
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<summary>
    '''Gets the result of the requested Web method.
    '''</summary>
    Public ReadOnly Property Result() As Integer
        Get
            Me.RaiseExceptionIfNecessary
            ' Nothing in slot 0 yields 0.
            Return CType(Me.results(0),Integer)
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property asInputs() As String()
        Get
            Me.RaiseExceptionIfNecessary
            ' Reads slot 1, the first string array.
            Return CType(Me.results(1),String())
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property asSymbols() As String()
        Get
            Me.RaiseExceptionIfNecessary
            ' Reads slot 2. Like the other array slots, Nothing in it returns Nothing.
            Return CType(Me.results(2),String())
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property asConditions() As String()
        Get
            Me.RaiseExceptionIfNecessary
            ' Reads slot 3, the last of the first three string arrays.
            Return CType(Me.results(3),String())
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property anInputType() As Integer()
        Get
            Me.RaiseExceptionIfNecessary
            ' Integer-array slot 4 has the same element-type rule as in the class above.
            Return CType(Me.results(4),Integer())
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property asHash() As String()
        Get
            Me.RaiseExceptionIfNecessary
            ' Slot 5 sits between the integer array in slot 4 and the first Single array in slot
            ' 6.
            Return CType(Me.results(5),String())
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property afRankPPT() As Single()
        Get
            Me.RaiseExceptionIfNecessary
            ' Reads Single array slot 6.
            Return CType(Me.results(6),Single())
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property anNumRunsPPT() As Integer()
        Get
            Me.RaiseExceptionIfNecessary
            ' Reads Integer array slot 7.
            Return CType(Me.results(7),Integer())
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property afRankHR() As Single()
        Get
            Me.RaiseExceptionIfNecessary
            ' Reads Single array slot 8.
            Return CType(Me.results(8),Single())
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property anNumRunsHR() As Integer()
        Get
            Me.RaiseExceptionIfNecessary
            ' Reads Integer array slot 9.
            Return CType(Me.results(9),Integer())
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property afRankEC() As Single()
        Get
            Me.RaiseExceptionIfNecessary
            ' Reads Single array slot 10.
            Return CType(Me.results(10),Single())
        End Get
    End Property
    
    '''<remarks/>
    Public ReadOnly Property anNumRunsEC() As Integer()
        Get
            Me.RaiseExceptionIfNecessary
            ' An array shorter than twelve elements fails here with IndexOutOfRangeException, even
            ' when the earlier slots read fine.
            Return CType(Me.results(11),Integer())
        End Get
    End Property
End Class

'''<summary>
'''Provides data for the CreateNewCustomerRecordCompleted event.
'''</summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class CreateNewCustomerRecordCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' One slot holding an integer result.
    ''' </summary>
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<summary>
    '''Gets the result of the requested Web method.
    '''</summary>
    Public ReadOnly Property Result() As Integer
        Get
            Me.RaiseExceptionIfNecessary
            ' If the call failed or was cancelled, the guard throws before the conversion.
            ' Otherwise Nothing gives 0 and a value out of range raises OverflowException.
            Return CType(Me.results(0),Integer)
        End Get
    End Property
End Class
