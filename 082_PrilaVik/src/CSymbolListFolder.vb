Option Explicit On
Option Strict On

Imports PelviLix.modLegacy
Imports System.Runtime.InteropServices

#If TARGET_DB = "ACCESS" Then

Imports PrilaVik.modPrilaVikMain

''' <summary>
''' The SymbolListFolder class that represents a folder of Symbol
''' Lists.
''' </summary>
''' <remarks>This class represents the concept of a Folder in the
''' Symbol Lists tree.  Each SymbolListFolder contains a collection
''' of SymbolLists and provides properties and methods to access
''' and manage the underlying symbols. </remarks>
<ComClass("160D7864-125B-442F-BE7F-7D4B65F49554", "A3EDB995-43FC-4886-B951-E139AE7D197C", "A22759C1-F1C2-40F2-ACE1-352DB3CD5EDB")>
Public Class CSymbolListFolder
    Implements IComparable

    ' local variable(s) to hold property value(s)
    Private msFolderName As String      'local copy
    Private msFolderID As String        'local copy
    Private mbIsEditable As Boolean     'local copy
    Private mbIsDeletable As Boolean    'local copy
    Private mbIsViewable As Boolean     'local copy

    ' Cached list of SymbolLists that represent the "universe" of
    ' symbols in the folder and which can be defined by User
    ' Additions/Deletions/SymbolList creation, etc.
    Private moSymbolLists As CSymbolListCollection


    Public Sub New(ByVal sFolderName As String)
        MyBase.New()

        ' The ID comes from GetUniqueFolderID and the name is stored without IsValidFolderName, so
        ' an empty name given here is kept.
        msFolderID = GetUniqueFolderID()
        msFolderName = sFolderName

    End Sub
    ''' <summary>
    ''' The Name of the list as defined by the user.
    ''' </summary>
    Public Property FolderName() As String
        Get
            Return msFolderName
        End Get
        Set(ByVal Value As String)
            ' Names that fail validation (zero length) are dropped silently; the old name stays
            ' and no error is raised.
            If IsValidFolderName(Value) Then
                msFolderName = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The unique ID for this list.
    ''' </summary>
    Public Property FolderID() As String
        Get
            Return msFolderID
        End Get
        Set(ByVal Value As String)
            msFolderID = Value
        End Set
    End Property

    ''' <summary>
    ''' The collection of symbols added and loaded from this List.
    ''' </summary>
    Public ReadOnly Property Lists() As CSymbolListCollection
        Get
            ' Created on first read, so every member that enumerates Lists also allocates the
            ' collection on a folder that never had one.
            If moSymbolLists Is Nothing Then
                moSymbolLists = New CSymbolListCollection
            End If
            Return moSymbolLists
        End Get
    End Property


    ''' <summary>
    ''' Determines whether contents of the list can be modified
    ''' or if some other data source will be updating the list
    ''' (i.e. if the list is representing a custom group, systems,
    ''' sectors, markets, etc.).
    ''' </summary>
    Public Property IsEditable() As Boolean
        Get
            Return mbIsEditable
        End Get
        Set(ByVal Value As Boolean)
            mbIsEditable = Value
        End Set
    End Property

    ''' <summary>
    ''' Determines if the list can be deleted by a user or part of
    ''' the application.
    ''' </summary>
    Public Property IsDeletable() As Boolean
        Get
            Return mbIsDeletable
        End Get
        Set(ByVal Value As Boolean)
            mbIsDeletable = Value
        End Set
    End Property


    ''' <summary>
    ''' Determines if the list or any of its sublists have been analyzed
    ''' by determining whether all the List corresponding to a folder
    ''' have been analyzed or not</summary>
    Public ReadOnly Property IsAnalyzed() As Boolean
        Get
            ' An empty folder returns False. Or does not short-circuit, so IsAnyChildAnalyzed is
            ' evaluated even when IsAnalyzed is already True.
            For Each oSymbolList As CSymbolList In Lists
                If (oSymbolList.IsAnalyzed Or oSymbolList.IsAnyChildAnalyzed) Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Boolean property to indicate whether symbols in this folder
    ''' can be viewed in a SymbolList form or dialog.  Otherwise, the list
    ''' is for system use only.
    ''' </summary>
    Public Property IsViewable() As Boolean
        Get
            Return mbIsViewable
        End Get
        Set(ByVal Value As Boolean)
            mbIsViewable = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns boolean true if the folder is the Static/Predefined Lists folder
    ''' or false if not.  Static/Predefined lists folder is used to organize the
    ''' default, predefined symbol lists that OmniScan comes with.
    ''' </summary>
    ''' <remarks>Does this by checking to see if the FolderID = "0".
    ''' </remarks>
    Public ReadOnly Property IsStaticFolder() As Boolean
        Get
            ' String.Compare is case-sensitive here, so "0" is the only static ID.
            Return (String.Compare(FolderID, "0") = 0)
        End Get
    End Property

    ''' <summary>
    ''' Returns boolean true if the folder is the OmniVest Lists folder or
    ''' false otherwise.  OmniVest lists folder is used to organize the
    ''' default, predefined symbol lists that OmniScan comes with.
    ''' </summary>
    ''' <remarks>Does this by checking to see if the FolderID = "OMNIVEST_ID".
    ''' </remarks>
    Public ReadOnly Property IsOmniVestFolder() As Boolean
        Get
            Return (String.Compare(FolderID, "OMNIVEST_ID") = 0)
        End Get
    End Property
    ''' <summary>
    ''' Returns boolean true if the folder is the CustomGroup Lists folder or
    ''' false otherwise.  CustomGroup lists folder is used to organize the
    ''' default, CustomGroup, symbol lists that OmniScan comes with.
    ''' </summary>
    ''' <remarks>Does this by checking to see if the FolderID = "MYGROUPS".
    ''' </remarks>
    Public ReadOnly Property IsCustomGroupFolder() As Boolean
        Get
            Return (String.Compare(FolderID, "MYGROUPS") = 0)
        End Get
    End Property

    ''' <summary>
    ''' Returns boolean true if the folder is a dynamic (not USER defined
    ''' static folder) "OmniScan Lists" folder and not the Static or
    ''' User defined lists folder.  OmniScan lists folder is used to
    ''' organize dynamic, predefined symbol lists based on user analyzed symbol lists.
    ''' </summary>
    ''' <remarks>Does this checking to see if the folder is not any of the
    ''' static, OmniVest, customgroup or PairTrader folders. e.g.,
    ''' "0", "OMNIVEST_ID", "MYGROUPS", "PairTrader"
    ''' </remarks>
    Public ReadOnly Property IsOmniScanFolder() As Boolean
        Get
            ' Any folder that matches none of the four special checks counts as OmniScan,
            ' including negative-ID user folders.
            Return (IsStaticFolder = False AndAlso IsCustomGroupFolder = False AndAlso IsPairTraderFolder = False AndAlso IsOmniVestFolder = False)
        End Get
    End Property

    ''' <summary>
    ''' Returns boolean true if the folder is the PairTrader Lists folder or
    ''' false otherwise.  PairTrader lists folder is used to organize the
    ''' default, PairTrader, symbol lists that OmniScan comes with.
    ''' </summary>
    ''' <remarks>Does this by checking to see if the FolderName = "PairTrader".
    ''' </remarks>
    Public ReadOnly Property IsPairTraderFolder() As Boolean
        Get
            ' Unlike the other special checks, this one tests FolderName, not FolderID, so
            ' renaming a folder changes its classification.
            Return (String.Compare(FolderName, "PairTrader") = 0)
        End Get
    End Property

    ''' <summary>
    ''' Returns boolean true if the folder is a user defined folder
    ''' as a result when they they try to create and edit a symbol group list.
    ''' </summary>
    ''' <remarks>Does this by checking to see if the numeric FolderID is negative.
    ''' </remarks>
    Public ReadOnly Property IsUserFolder() As Boolean
        Get
            ' Convert.ToInt32 throws FormatException for a non-numeric ID such as "OMNIVEST_ID" or
            ' "MYGROUPS", so only call this on folders with an integer FolderID.
            Return Convert.ToInt32(FolderID) < 0
        End Get
    End Property

    ''' <summary>
    ''' Returns true if all list(s) in this folder are always analyzed, false otherwise.
    ''' </summary>
    Public ReadOnly Property IsAlwaysAnalyzed() As Boolean
        Get
            ' An empty folder is never reported as always analyzed.
            If (Lists.Count = 0) Then
                Return False
            End If
            For Each oSymbolList As CSymbolList In Lists
                ' A list with BasedOn = "U" fails the check even when its own IsAlwaysAnalyzed is
                ' True.
                If oSymbolList.BasedOn = "U" Or Not oSymbolList.IsAlwaysAnalyzed Then
                    Return False
                End If
            Next
            Return True
        End Get

    End Property

    ''' <summary>
    ''' Adds the specified Symbol List and its corresponding symbols
    ''' specific to a particular folder and creates a collection of symbols
    ''' </summary>
    ''' <returns>boolean true if successfully added, false otherwise.</returns>
    Public Function AddList(ByVal sListName As String) As Boolean
        ' The new list is tied to this folder's FolderID. Success means the collection returned a
        ' non-Nothing list.
        Return If(Lists.AddList(New CSymbolList(sListName, FolderID)) IsNot Nothing, True, False)
    End Function

    Public Function AddList(ByVal oSymbolList As CSymbolList) As CSymbolList
        ' The argument is returned whatever the collection does with it, so the result does not
        ' signal success.
        Lists.AddList(oSymbolList)
        Return oSymbolList
    End Function
    ''' <summary>
    ''' Deletes the specified Symbol List and its corresponding symbols
    ''' specific to a particular folder.
    ''' </summary>
    ''' <returns>boolean true if successfully deleted, false otherwise.</returns>
    Public Function DeleteList(ByVal sListID As String) As Boolean
        Return Lists.Remove(sListID)
    End Function
    ''' <summary>
    ''' Deletes the specified Symbol List and its corresponding symbols
    ''' specific to a particular folder.
    ''' </summary>
    ''' <returns>boolean true if successfully deleted, false otherwise.</returns>
    Public Function DeleteList(ByVal oSymbolList As CSymbolList) As Boolean
        Return Lists.Remove(oSymbolList)
    End Function

    Public Function IsValidFolderName(ByVal sNewValue As String) As Boolean
        Return sNewValue.Length > 0
    End Function

    ''' <summary>
    ''' Copies elements of the current object to the object
    ''' passed in as input.  Copies all data elements including
    ''' FolderID, SymbolID, FolderName, SymbolName, adds symbol
    ''' elements into the collection, etc.
    ''' </summary>
    ''' <param name="bAnalyzedOnly">If true, only analyzed lists are copied else all lists are copied to the object.</param>
    Public Sub CopyTo(ByVal oFolder As CSymbolListFolder, ByVal bAnalyzedOnly As Boolean)

        ' Private fields are copied directly, so FolderName validation is skipped on the target.
        oFolder.msFolderName = msFolderName
        oFolder.msFolderID = msFolderID
        oFolder.mbIsEditable = mbIsEditable
        oFolder.mbIsDeletable = mbIsDeletable
        oFolder.mbIsViewable = mbIsViewable

        ' Only an already-created collection is read, so copying does not allocate lists on the
        ' source. Lists are appended to the target without clearing what it already holds.
        If (Not moSymbolLists Is Nothing) Then
            For Each oSymbolList As CSymbolList In moSymbolLists
                ' When bAnalyzedOnly is False every list is copied. Otherwise a list is copied if
                ' it or any child is analyzed.
                If (Not bAnalyzedOnly Or oSymbolList.IsAnalyzed Or oSymbolList.IsAnyChildAnalyzed) Then
                    ' The copy keeps the source list's FolderID, which matches the target because
                    ' msFolderID was copied above.
                    Dim oNewSymbolList As New CSymbolList(oSymbolList.ListName, oSymbolList.FolderID)
                    ' The flag is passed down so the copied list is filtered by the same rule.
                    oSymbolList.CopyTo(oNewSymbolList, bAnalyzedOnly)
                    oFolder.AddList(oNewSymbolList)
                End If
            Next
        End If

    End Sub

    'loops through all lists in this folder to find out if the folder contains a List
    'with the Timeframe that matches oTimeframe candidate with the filter option.
    Public Function ContainsTimeframe(ByVal nTimeframeFilter As enuTimeframeFilter, ByVal oTimeframe As PelviLix.CPeriod, ByVal bOnlyThisTimeframe As Boolean) As Boolean
        Dim bContainsTimeframe As Boolean = False

        ' NONE matches every folder, including an empty one.
        If (nTimeframeFilter = enuTimeframeFilter.NONE) Then
            Return True
        End If

        ' There is no early exit, so ContainsTimeframe runs on every list even after a match.
        For Each oSymbolList As CSymbolList In Lists
            If (oSymbolList.ContainsTimeframe(nTimeframeFilter, oTimeframe, bOnlyThisTimeframe)) Then
                bContainsTimeframe = True
            End If
        Next
        Return bContainsTimeframe

    End Function

    Private Function CreateSymbolListFromID(ByVal sListID As String) As Boolean
        Return True
    End Function


    Private Function GetUniqueFolderID() As String
        Return ""
    End Function


    ''' <summary>
    ''' This method is the default compare method and returns true if the
    ''' current object can be compared to the object passed in.
    ''' <example>
    ''' Examples of usage:
    ''' <code>
    ''' <para> Dim oObj as Object</para>
    ''' <para> if(oObj.CompareTo(obj)=0) then</para>
    ''' Do some action
    ''' <para>End iF</para>
    ''' </code> </example>
    ''' </summary>
    ''' <returns>An Integer 0 if the two objects are equal.<para> 1 if
    ''' the two items are different objects e.g., Symbol list vs Symbol
    ''' list folder.</para><para> Any other non-zero number if the two
    ''' items are different. </para></returns>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Dim oFolder As CSymbolListFolder
        ' Accepts a folder, or a string that is resolved first as a folder ID and then as a folder
        ' name. Nothing and any other type give -1.
        If (TypeOf obj Is CSymbolListFolder) Then
            oFolder = CType(obj, CSymbolListFolder)
        Else
            If (TypeOf obj Is String) Then
                oFolder = goSymbolListManager.FindFolderByID(Nothing, CStr(obj))
                If (oFolder Is Nothing) Then
                    oFolder = goSymbolListManager.FindFolderByName(Nothing, CStr(obj))
                End If
                If (oFolder Is Nothing) Then
                    Return -1
                End If
            Else
                Return -1
            End If
        End If
        ' Resolves to the typed overload, because oFolder is declared as CSymbolListFolder.
        Return CompareTo(oFolder)
    End Function

    ''' <summary>
    ''' This method is the function that handles comparison of this and the folder
    ''' </summary>
    ''' <returns>An Integer 0 if the two objects are equal.<para> 1 if
    ''' the two items are different objects e.g., Symbol list vs Symbol
    ''' list folder.</para><para> Any other non-zero number if the two
    ''' items are different. </para></returns>
    Public Function CompareTo(ByVal oFolder As CSymbolListFolder) As Integer
        ' This is an equality test: 0 only when both FolderID and FolderName match
        ' case-sensitively, -1 otherwise. It gives no ordering.
        If (String.Compare(oFolder.FolderID, FolderID) = 0 AndAlso _
            String.Compare(oFolder.FolderName, FolderName) = 0) Then
            Return 0
        End If
        Return -1
    End Function

    End Class
#End If
