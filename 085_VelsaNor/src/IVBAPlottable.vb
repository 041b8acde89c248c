''' <summary>
''' Contract for describing a plottable item: its description and short name, each numbered
''' parameter with its fixed value, and the names of its output lines. Param comes in Double, Single
''' and Integer forms, and each form has three levels of detail: the value alone, the value with a
''' display range, and the value with a display range plus an optimization range.
''' </summary>
Public Interface IVBAPlottable

#Region " Metastock Interface "

#Region " Methods "

    Sub Description(ByVal sDescription As String)
    Sub ShortName(ByVal sShortName As String)

    ''' <summary>
    ''' Shortest Param form: parameter ID, name and fixed value only.
    ''' </summary>
    Sub Param(ByVal nParamID As Integer,
            ByVal sName As String,
            ByVal dblFixed As Double)

    Sub Param(ByVal nParamID As Integer,
            ByVal sName As String,
            ByVal fFixed As Single)

    Sub Param(ByVal nParamID As Integer,
            ByVal sName As String,
            ByVal nFixed As Integer)

    ''' <summary>
    ''' Adds the minimum and maximum between which the value is displayed.
    ''' </summary>
    Sub Param(ByVal nParamID As Integer,
            ByVal sName As String,
            ByVal dblFixed As Double,
            ByVal dblDisplayMin As Double,
            ByVal dblDisplayMax As Double)

    Sub Param(ByVal nParamID As Integer,
            ByVal sName As String,
            ByVal fFixed As Single,
            ByVal fDisplayMin As Single,
            ByVal fDisplayMax As Single)

    Sub Param(ByVal nParamID As Integer,
            ByVal sName As String,
            ByVal nFixed As Integer,
            ByVal nDisplayMin As Integer,
            ByVal nDisplayMax As Integer)

    ''' <summary>
    ''' Adds, on top of the display range, a switch that turns optimization on, with the minimum,
    ''' maximum and increment the optimization uses.
    ''' </summary>
    Sub Param(ByVal nParamID As Integer,
            ByVal sName As String,
            ByVal dblFixed As Double,
            ByVal dblDisplayMin As Double,
            ByVal dblDisplayMax As Double,
            ByVal bOptimize As Boolean,
            ByVal dblMin As Double,
            ByVal dblMax As Double,
            ByVal dblInc As Double)

    Sub Param(ByVal nParamID As Integer,
            ByVal sName As String,
            ByVal fFixed As Single,
            ByVal fDisplayMin As Single,
            ByVal fDisplayMax As Single,
            ByVal bOptimize As Boolean,
            ByVal fMin As Single,
            ByVal fMax As Single,
            ByVal fInc As Single)

    Sub Param(ByVal nParamID As Integer,
            ByVal sName As String,
            ByVal nFixed As Integer,
            ByVal nDisplayMin As Integer,
            ByVal nDisplayMax As Integer,
            ByVal bOptimize As Boolean,
            ByVal nMin As Integer,
            ByVal nMax As Integer,
            ByVal nInc As Integer)

    ''' <summary>
    ''' The line names are a ParamArray, so callers can list them inline. nNumLines is passed
    ''' separately from that list.
    ''' </summary>
    Sub InitLineNames(ByVal nNumLines As Integer,
                      ByVal ParamArray asLineNames() As String)

    ''' <summary>
    ''' Sets the parameter count on its own, apart from the Param calls that describe each
    ''' parameter.
    ''' </summary>
    Sub SetNumParameters(ByVal nNumParameters As Integer)

#End Region

#End Region

End Interface
