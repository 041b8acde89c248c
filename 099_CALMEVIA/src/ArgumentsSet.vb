''' <summary>
''' Holds one argument's name, type, separator and array flags and two extra name strings, with
''' constructors filling different subsets of them.
''' </summary>
Structure ArgumentsSet
    Dim sArgumentName As String  '参数名
    Dim sArgumentType As String  '参数类型
    Dim bIsBar As Boolean        '是否是分隔符
    Dim bIsArray As Boolean      '是否是数组
    Dim sParameterName As String '自定义参数名
    Dim sOriArgument As String   '原参数名

    ''' <summary>
    ''' Defaults the type to "Single", leaves both flags False and both extra names Nothing rather
    ''' than "".
    ''' </summary>
    Sub New(sName As String)
        Me.sArgumentName = sName
        Me.sArgumentType = "Single"
    End Sub


    Sub New(sName As String,
            sType As String,
            bBar As Boolean)
        Me.sArgumentName = sName
        Me.sArgumentType = sType
        Me.bIsBar = bBar
        Me.sParameterName = ""
        Me.sOriArgument = ""
    End Sub

    ''' <summary>
    ''' Only this constructor sets bIsArray; the three-parameter one leaves it False.
    ''' </summary>
    Sub New(sName As String,
            sType As String,
            bBar As Boolean,
            bArray As Boolean)
        Me.sArgumentName = sName
        Me.sArgumentType = sType
        Me.bIsBar = bBar
        Me.bIsArray = bArray
        Me.sParameterName = ""
        Me.sOriArgument = ""
    End Sub

End Structure
