' Keeps an ordered, typed list of symbol list folders on top of CollectionBase's inner List, with
' lookup by folder reference or by FolderID string. Removing by ID goes through the ID lookup
' first.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

#If TARGET_DB = "ACCESS" Then

Imports PrilaVik.modPrilaVikMain

''' <summary>
''' Collection class for the list of SymbolListFolder objects
''' </summary>
<ComClass("9DB819FE-D06D-4102-B021-1B98822F24CE", "D41181A2-79EE-4F80-B1C5-C88A5465A04E", "E0922301-8CA0-4957-AFCB-421B5FF728A1")>
Public Class CSymbolListFolderCollection
    Inherits CollectionBase

    Default Public Property Item(ByVal index As Integer) As CSymbolListFolder
        Get
            Return CType(List(index), CSymbolListFolder)
        End Get
        Set(ByVal Value As CSymbolListFolder)
            List(index) = Value
        End Set
    End Property

    Public Function AddFolder(ByVal oFolder As CSymbolListFolder) As CSymbolListFolder
        List.Add(oFolder)
        Return oFolder
    End Function

    'find the item in the list
    Public Function IndexOf(ByVal oFolder As CSymbolListFolder) As Integer
        ' CSymbolListFolder does not override Equals, so this matches the same instance, not a
        ' folder with equal ID and name.
        Return List.IndexOf(oFolder)
    End Function

    'find the item in the list
    Public Function IndexOf(ByVal sFolderID As String) As Integer
        Dim nListIndex As Integer

        ' Linear scan where the first folder whose FolderID matches wins, so with duplicate IDs
        ' later ones are never found.
        For nListIndex = 0 To List.Count - 1
            If CType(List.Item(nListIndex), CSymbolListFolder).FolderID = sFolderID Then
                Return nListIndex
            End If
        Next

        Return -1

    End Function


    Public Sub Insert(ByVal index As Integer, ByVal oFolder As CSymbolListFolder)
        List.Insert(index, oFolder)
    End Sub

    Public Function Remove(ByVal sFolderID As String) As Boolean
        Dim index As Integer = IndexOf(sFolderID)
        ' When no folder has the ID, IndexOf gives -1, so nothing is removed and False is
        ' returned.
        If (index >= 0 AndAlso index < List.Count) Then
            List.RemoveAt(index)
            Return True
        End If
        Return False
    End Function

    Public Sub Remove(ByVal oFolder As CSymbolListFolder)
        ' CollectionBase's Remove throws ArgumentException for an absent item, so this check turns
        ' that case into a silent no-op.
        If List.Contains(oFolder) Then
            List.Remove(oFolder)
        End If
    End Sub

    Public Function Contains(ByVal oFolder As CSymbolListFolder) As Boolean
        Return List.Contains(oFolder)
    End Function

    Public ReadOnly Property Count() As Integer
        Get
            Return List.Count
        End Get
    End Property

End Class
#End IF
