' Models a voting tree in which each node holds one strategy block and an array of child trees,
' nested to any depth. Load and Save map the tree to a CIni store. Each block's UniqueID names a
' section that holds its ProgID, its NumConnections and "Link_n" entries naming the child
' sections, and "Start/Section" names the top section. BuildSortedList flattens the nodes that
' have blocks into a SortedList keyed by UniqueID, and DetermineRank and GetStrategies both read
' that list. The class also searches, clones and compares trees and detects a structurally
' identical tree.
Imports NSVotingEngine
Imports System.IO
Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices

Imports CallaRo
Imports dao
Imports PelviLix
Imports NorriVo

Namespace Global.NSVotingEngine
Public Class CVotingTree
    Implements IComparable

    Public maoTree() As CVotingTree 'Voting Trees can be nested to any level
    Public moBlock As CStrategyBlockBase 'Can be Nothing only if this is the top level
    Public mdSettingsDate As Date 'Date Settings were last saved
    Public msSetup As String
    Public msTemplate As String


    Public Sub New()
        ' An empty child array marks a tree with no connections; Length is then 0.
        ReDim maoTree(-1)
    End Sub

    Public Sub New(ByVal oBlock As CStrategyBlockBase, ByVal sUniqueID As String, ByVal nNumConnectingblocks As Integer)
        moBlock = oBlock
        moBlock.UniqueID = sUniqueID
        ' Makes nNumConnectingblocks empty child slots that the caller must fill; 0 gives an empty
        ' array.
        ReDim maoTree(nNumConnectingblocks - 1)
    End Sub

    Public Sub Load(ByVal sPath As String, ByVal sIniTable As String, ByVal sPassWord As String)
        Load(sPath, sIniTable, sPassWord, Nothing)
    End Sub

    Public Sub Load(ByVal sPath As String, ByVal sIniTable As String, ByVal sPassWord As String, ByVal oDB As Database)
        Dim oIni As New CIni(sPath, sIniTable, (sPassWord), oDB)
        Dim sTopLevelSection As String
        Try

        ' Runs before anything is read, so settings it rewrites are already in place for the reads
        ' below.
        CheckVersion(sPath, oIni)

        sTopLevelSection = Trim(oIni.LoadData("Start", "Section", ""))
        If Len(sTopLevelSection) > 0 Then
            LoadTree(oIni, Me, sTopLevelSection)
        Else
            'No voting tree to set yet, generally first time run
        End If

        ' Falls back to the current time when no SettingsDate is stored.
        mdSettingsDate = oIni.LoadData("General", "SettingsDate", Now)
        msSetup = oIni.LoadData("General", "Setup", "")
        msTemplate = oIni.LoadData("General", "Template", "")

        Finally
            ' The store is disposed even when loading throws.
            oIni.Dispose()
        End Try
    End Sub

    Public Sub Save(ByVal sPath As String, ByVal sIniTable As String)
        Dim oIni As New CIni(sPath, sIniTable)

        ' A tree with no block saves an empty start section, which Load treats as "no tree".
        If moBlock Is Nothing Then
            oIni.SaveData("Start", "Section", "")
        Else
            oIni.SaveData("Start", "Section", moBlock.UniqueID)
            SaveTree(oIni, Me)
        End If

        oIni.SaveData("General", "SettingsDate", Now)
        oIni.SaveData("General", "Setup", msSetup)
        oIni.SaveData("General", "Template", msTemplate)

        oIni.Dispose()
    End Sub

    Public Function Exists(ByVal sUniqueID As String) As Boolean
        Return ExistsTree(sUniqueID, Me)
    End Function

    Public Function DetermineRank() As Integer
        Dim oSortedList As SortedList = GetTreeCollection()
        Dim oTree As CVotingTree
        Dim nRank As Integer
        Dim I As Integer
        For I = 0 To oSortedList.Count - 1
            oTree = oSortedList.GetByIndex(I)
            'If oTree.maoTree is empthy, oTree is the bottom most block = block0, and there is no need to 
            'add its rank One to the rank of its parent. Thus, "If oTree.maoTree.getlength(0), which is the
            '.maoTree upperbound, can be calculated as ((#of parent blocks>0)?#of parent blocks - 1:0)
            If oTree.maoTree.GetLength(0) > 0 Then
                ' A node with n children adds n - 1. For example, a root with three children, one
                ' of which has two leaf children, gives (3-1) + (2-1) = 3.
                nRank += (oTree.maoTree.GetLength(0) - 1)
            End If
        Next
        Return nRank
    End Function

    Public Function GetTreeCollection() As SortedList
        Dim oSortedList As New SortedList

        BuildSortedList(Me, oSortedList)
        Return oSortedList
    End Function

    Private Sub BuildSortedList(ByVal oExistingTree As CVotingTree, ByVal oSortedList As SortedList)
        Dim I As Integer

        ' Nodes without a block are skipped together with their subtrees. SortedList.Add throws if
        ' two blocks share a UniqueID, so IDs must be unique across the tree, and every child slot
        ' must hold a tree.
        If oExistingTree.moBlock IsNot Nothing Then
            oSortedList.Add(oExistingTree.moBlock.UniqueID, oExistingTree)
            For I = 0 To oExistingTree.maoTree.Length - 1
                BuildSortedList(oExistingTree.maoTree(I), oSortedList)
            Next
        End If
    End Sub

    Public Function GetStrategies() As SortedList
        Dim oSortedList As New SortedList
        Dim oStrategies As New SortedList
        Dim oTree As CVotingTree

        BuildSortedList(Me, oSortedList)
        For Each oTree In oSortedList.Values
            If oTree.moBlock IsNot Nothing Then
                oStrategies.Add(oTree.moBlock.UniqueID, oTree.moBlock)
            End If
        Next

        Return oStrategies
    End Function

    Public Function IsCircularReference(ByVal oTree As CVotingTree) As Boolean
        If maoTree.Length = 0 Then
            'If current tree is at the bottom of the tree, 
            'then there can't be anything circular regardless of the new tree structure
            Return False
        ElseIf oTree.maoTree.Length <> maoTree.Length Then
            'If we don't have the same number of connections then 
            'we don't have to contain any circular references
            Return False
        Else
            'Only have to check if we have same number of connections
            IsCircularReference = IsCircularReference(oTree, Me, False)
        End If
    End Function

    ''' <summary>
    ''' Returns True only when both trees have the same shape and the same UniqueID at every
    ''' position, checked depth-first. For example, A(B,C) against A(B,C) gives True, while A(B,C)
    ''' against A(C,B) fails at the first child. bTreeBottom is set once a matching leaf is reached,
    ''' and bAndBeforeMe stays True, so at the last child the result is True whenever every child
    ''' matched.
    ''' </summary>
    Protected Function IsCircularReference(ByVal oTree As CVotingTree, ByVal oCurrentTree As CVotingTree, ByRef bTreeBottom As Boolean) As Boolean
        Dim bAndBeforeMe As Boolean = True
        Dim nIndex As Integer
        Dim bCircular As Boolean

        '
        'Return false if we don't have the same number of connections
        'or the same block on this level
        '
        If oTree.maoTree.Length = oCurrentTree.maoTree.Length And oTree.moBlock.UniqueID = oCurrentTree.moBlock.UniqueID Then
            If oCurrentTree.maoTree.Length = 0 Then
                bTreeBottom = True
                Return True
            End If
            bCircular = True

        Else
            Return False
        End If

        For nIndex = 0 To oTree.maoTree.Length - 1


            If IsCircularReference(oTree.maoTree(nIndex), oCurrentTree.maoTree(nIndex), bTreeBottom) Then

                If nIndex < oTree.maoTree.Length - 1 Then
                    bCircular = bCircular And bAndBeforeMe
                Else
                    If bTreeBottom Then
                        IsCircularReference = True
                        Exit For
                    End If
                    IsCircularReference = bCircular And bAndBeforeMe
                    Exit For
                End If

            Else
                Return False
            End If

        Next
    End Function

    Private Sub LoadTree(ByVal oIni As CIni, ByVal oTree As CVotingTree, ByVal sSection As String)
        Dim sChildSection As String
        Dim nOrder As Integer
        Dim nNumConnections As Integer
        Dim sProgID As String = Nothing

        Try

            sProgID = Trim(oIni.LoadData(sSection, "ProgID", ""))
            ' A section without a ProgID leaves this node without a block, and the node is then
            ' treated like an empty tree.
            If Len(sProgID) = 0 Then Return

            sProgID = CVotingEngineLib.ProgIDFixup(sProgID, "NSVotingEngine")
            ' The stored ProgID is first passed through ProgIDFixup, and the block it creates
            ' takes the section name as its UniqueID.
            oTree.moBlock = CVotingEngineLib.CreateStrategyBlock(sProgID)
            oTree.moBlock.UniqueID = sSection

            'Number of connecting blocks/trees
            nNumConnections = oIni.LoadData(sSection, "NumConnections", 0)

            ' ReDim to -1 gives an empty array when NumConnections is 0 or missing.
            ReDim oTree.maoTree(nNumConnections - 1)
            If nNumConnections <= 0 Then Return

            For nOrder = 0 To oTree.maoTree.Length - 1
                sChildSection = oIni.LoadData(sSection, "Link_" & nOrder.ToString, "")
                oTree.maoTree(nOrder) = New CVotingTree
                LoadTree(oIni, oTree.maoTree(nOrder), sChildSection)
            Next
        Catch ex As Exception
            ' Logs the ProgID being created when anything fails, then rethrows so Load's Finally
            ' still disposes the store.
            Log("Creating Program ID " & sProgID)
            Throw ex
        End Try
    End Sub

    Private Sub SaveTree(ByVal oIni As CIni, ByVal oTree As CVotingTree)
        Dim sSection As String
        Dim nOrder As Integer

        If oTree.moBlock Is Nothing Then Return

        sSection = oTree.moBlock.UniqueID
        ' Stores the block's full type name, which LoadTree later passes through ProgIDFixup and
        ' CreateStrategyBlock.
        oIni.SaveData(sSection, "ProgID", oTree.moBlock.GetType.ToString)
        oIni.SaveData(sSection, "NumConnections", oTree.maoTree.Length)

        For nOrder = 0 To oTree.maoTree.Length - 1
            oIni.SaveData(sSection, "Link_" & nOrder.ToString, oTree.maoTree(nOrder).moBlock.UniqueID)
            SaveTree(oIni, oTree.maoTree(nOrder))
        Next

    End Sub

    Private Function ExistsTree(ByVal sUniqueID As String, ByVal oTree As CVotingTree) As Boolean
        Dim nOrder As Integer

        If oTree Is Nothing Then
            Return False
        End If

        If oTree.moBlock Is Nothing Then Return False

        ' The ID comparison ignores letter case, unlike the SortedList keys used elsewhere.
        If StrComp(oTree.moBlock.UniqueID, sUniqueID, CompareMethod.Text) = 0 Then
            Return True
        Else
            For nOrder = 0 To oTree.maoTree.Length - 1
                If ExistsTree(sUniqueID, oTree.maoTree(nOrder)) Then
                    Return True
                End If
            Next

            Return False
        End If

    End Function

    Public Function Clone() As CVotingTree
        Return CloneTree(Me)
    End Function

    Private Function CloneTree(ByVal oOriginal As MelleNex.CVotingTree) As CVotingTree
        Dim nOrder As Integer
        Dim oReturn As CVotingTree

        If oOriginal.moBlock IsNot Nothing Then
            ' The clone is given the same block object, so blocks are shared, not copied. Only the
            ' tree shape and mdSettingsDate are carried over, and empty child slots stay Nothing.
            oReturn = New MelleNex.CVotingTree(oOriginal.moBlock, oOriginal.moBlock.UniqueID, oOriginal.maoTree.Length)
            oReturn.mdSettingsDate = oOriginal.mdSettingsDate
            For nOrder = 0 To oOriginal.maoTree.Length - 1
                If oOriginal.maoTree(nOrder) IsNot Nothing Then
                    oReturn.maoTree(nOrder) = CloneTree(oOriginal.maoTree(nOrder))
                End If
            Next
        Else
            oReturn = New CVotingTree
            oReturn.mdSettingsDate = oOriginal.mdSettingsDate
        End If

        Return oReturn
    End Function

    Private Sub CheckVersion(ByVal sPath As String, ByVal oIni As CIni)
        Dim sTmp As String

        sTmp = Trim(oIni.LoadData("Default", "Version", ""))

        'Due to the changes in the slope of price calculation 
        'the existing otd's have to be reloaded.
        If sTmp = "2004 R1" Then
            Dim sFile As String = Path.GetFileNameWithoutExtension(sPath)
            Dim sSetup As String = oIni.LoadData("General", "Setup", "")
            'Due to the file names change in ver.10.1.0
            'we need to cope with this case for otd files that were saved in past.
            Dim bShouldClear As Boolean = (String.Compare(sFile, "Breakout (Stocks)", True) = 0 AndAlso String.Compare(sSetup, "Breakout", True) = 0) OrElse _
                                          (String.Compare(sFile, "Reversal (Stocks)", True) = 0 AndAlso String.Compare(sSetup, "Reversal", True) = 0) OrElse _
                                          (String.Compare(sFile, "Trending (Stocks)", True) = 0 AndAlso String.Compare(sSetup, "Trending", True) = 0)
            If bShouldClear Then
                oIni.SaveData("General", "Setup", "")
            End If
            oIni.SaveData("Default", "Version", "2010 R2")
        End If
    End Sub

    Public Function CompareTo(ByVal oObj As Object) As Integer Implements IComparable.CompareTo
        Dim oVotingTree As CVotingTree
        Dim nCompare As Integer
        If oObj Is Nothing Then
            Return 1
        End If

        If TypeOf oObj Is CVotingTree = False Then
            Throw New ArgumentException("Invalid object type (!=CVotingTree).", oObj.ToString)
        End If

        oVotingTree = oObj
        ' Orders first by number of children, so a tree with fewer connections sorts earlier.
        nCompare = maoTree.Length.CompareTo(oVotingTree.maoTree.Length)
        If nCompare <> 0 Then Return nCompare

        If moBlock IsNot Nothing Then
            ' Between trees with equal child counts, one without a block sorts before one with a
            ' block, and two without blocks compare equal.
            If oVotingTree.moBlock Is Nothing Then Return 1
            nCompare = moBlock.UniqueID.CompareTo(oVotingTree.moBlock.UniqueID)
            If nCompare <> 0 Then Return nCompare
            ' When the IDs are equal, children are compared in order and the first difference
            ' decides; both arrays have the same length here because the counts were compared
            ' first.
            For nIndex As Integer = 0 To maoTree.Length - 1
                nCompare = maoTree(nIndex).CompareTo(oVotingTree.maoTree(nIndex))
                If nCompare <> 0 Then Return nCompare
            Next
        Else
            If oVotingTree.moBlock IsNot Nothing Then Return -1
        End If

        Return 0
    End Function
End Class
End Namespace
