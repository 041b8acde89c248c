Imports JalmeRo.CPatternPlotManager
''' <summary>
''' Used to contain a single sub pattern definition for the Settings of the Fractal Pattern.
''' </summary>
Public Class CSubPatternSettings
    Implements IComparable
    Implements ICloneable

    Private msPatternCode As String = ""
    Private msName As String = ""
    Private msUniqueID As String = ""
    Private mbEnabled As Boolean
    Private mnPatternTerm As enuPatternTerm
    Private mbDisplayInFL As Boolean

    Public Property PatternCode As String
        Get
            Return msPatternCode
        End Get
        Set(value As String)
            msPatternCode = value
        End Set
    End Property

    Public Property Name As String
        Get
            Return msName
        End Get
        Set(value As String)
            msName = value
        End Set
    End Property

    Public Property UniqueID As String
        Get
            Return msUniqueID
        End Get
        Set(value As String)
            msUniqueID = value
        End Set
    End Property

    Friend Property Enabled As Boolean
        Get
            Return mbEnabled
        End Get
        Set(value As Boolean)
            mbEnabled = value
        End Set
    End Property

    Friend Property PatternTerm As enuPatternTerm
        Get
            Return mnPatternTerm
        End Get
        Set(value As enuPatternTerm)
            mnPatternTerm = value
        End Set
    End Property

    Friend Property DisplayInFL As Boolean
        Get
            Return mbDisplayInFL
        End Get
        Set(value As Boolean)
            mbDisplayInFL = value
        End Set
    End Property

    ''' <summary>
    ''' Orders by PatternCode, then Name, Enabled, PatternTerm and DisplayInFL. UniqueID is never
    ''' compared, so two settings that differ only in UniqueID return 0.
    ''' </summary>
    Public Function CompareTo(oObj As Object) As Integer Implements IComparable.CompareTo
        Dim nReturn As Integer

        ' Any instance sorts after Nothing.
        If oObj Is Nothing Then
            nReturn = 1
        Else
            'STANDARD COMPARATOR CODE
            'ERROR IF THE PASSED VARIABLE DOES NOT MATCH THE CLASS
            If Not TypeOf (oObj) Is CSubPatternSettings Then Throw New System.ArgumentException("Invalid object to compare to: " & oObj.GetType.ToString)
            'CREATE A POINTER TO THE PASSED VARIABLE
            'ENSURES THAT AUTOCOMPLETE CAN WORK AGAINST THE VARIABLE
            Dim oFill As CSubPatternSettings = CType(oObj, CSubPatternSettings)
            'COMPARE EACH ONE OF THE MEMBERS OF THE CLASS TO DETERMINE IF THE FIRST ONE THAT IS NOT EQUAL (COMPARED TO THE CLASS)
            'IF FOUND THEN EXIT WITH THAT VALUE
            'IF NOT TEST THE NEXT MEMBER
            'NO CODE REQUIRED BY THE USER
            Dim nCompare As Integer
            ' String comparison here is culture-sensitive. It throws if PatternCode or Name was
            ' set to Nothing, because the "" defaults only cover values never assigned.
            nCompare = Me.PatternCode.CompareTo(oFill.PatternCode)
            If nCompare <> 0 Then
                nReturn = nCompare
            Else
                nCompare = Me.Name.CompareTo(oFill.Name)
                If nCompare <> 0 Then
                    nReturn = nCompare
                Else
                    ' For the Boolean fields, False sorts before True.
                    nCompare = Me.Enabled.CompareTo(oFill.Enabled)
                    If nCompare <> 0 Then
                        nReturn = nCompare
                    Else
                        ' Enum values compare by their underlying number, not by name.
                        nCompare = Me.PatternTerm.CompareTo(oFill.PatternTerm)
                        If nCompare <> 0 Then
                            nReturn = nCompare
                        Else
                            nCompare = Me.DisplayInFL.CompareTo(oFill.DisplayInFL)
                            If nCompare <> 0 Then
                                nReturn = nCompare
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' Stays 0 only when all five compared fields match.
        Return nReturn
    End Function

    ''' <summary>
    ''' MemberwiseClone copies every field. Strings are immutable and the rest are value types, so
    ''' changing the copy never affects the original.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        'OBJECT CLONER
        'CREATES AND FILLS A NEW CLASS OF THE SAME TYPE
        'CALLED FROM ONLY ONE PLACE, CORRECTLY CASTING
        'NO CODE NEEDED BY THE USER
        'CLONING IS IMPORTANT IN ORDER TO CREATE
        'A SECOND COPY OF A CLASS. A BYVAL PASS DOES NOT CREATE A SECOND COPY
        'OF A CLASS, INSTEAD IT CREATES A SECOND POINTER TO THE SAME CLASS
        'THIS MEANS THAT A CHANGE IN ANY MEMBER OF THE CLASS MODIFIES AL POINTERS EQUALLY
        'THE CLONE PROCEDURE CREATES A NEW INSTANCE OF THE SAME CLASS TYPE
        'AND EXCHANGES THE MEMBER AND PARAMETER CONTENTS. THIS IS EQUIVALENT TO CREATING
        'A SECOND COPY OF THE ORIGINAL CLASS

        Return MemberwiseClone()
    End Function
End Class
