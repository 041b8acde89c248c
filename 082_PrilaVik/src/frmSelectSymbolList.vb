''' <summary>
''' Picks a list (in no folder; written for this project from its callers, CTesting's start-list
''' test and ctlOmniScans' Add start list): the lists of every folder but the list being edited.
''' </summary>
Public Class frmSelectSymbolList
    Inherits System.Windows.Forms.Form

    Private ReadOnly lstLists As New ListBox With {.Location = New Point(8, 8), .Size = New Size(268, 220)}
    Private ReadOnly cmdOK As New Button With {.Text = TL("OK"), .Location = New Point(120, 236), .DialogResult = DialogResult.OK}
    Private ReadOnly cmdCancel As New Button With {.Text = TL("Cancel"), .Location = New Point(201, 236), .DialogResult = DialogResult.Cancel}
    Private ReadOnly moLists As New List(Of CSymbolList)

    Public Sub New()
        Text = TL("Select List")
        FormBorderStyle = FormBorderStyle.FixedDialog
        ClientSize = New Size(284, 268)
        Controls.AddRange(New Control() {lstLists, cmdOK, cmdCancel})
        AcceptButton = cmdOK
        CancelButton = cmdCancel
    End Sub

    Public Sub Initialize(ByVal colFolders As CSymbolListFolderCollection, ByVal oForList As CSymbolList)
        moLists.Clear()
        lstLists.Items.Clear()
        For Each oFolder As CSymbolListFolder In colFolders
            For Each oList As CSymbolList In oFolder.Lists
                If oForList Is Nothing OrElse oList.ListID <> oForList.ListID Then
                    moLists.Add(oList)
                    lstLists.Items.Add(oFolder.FolderName & " \ " & oList.ListName)
                End If
            Next
        Next
    End Sub

    ''' <summary>The list chosen, or Nothing</summary>
    Public ReadOnly Property SelectedList() As CSymbolList
        Get
            Return If(lstLists.SelectedIndex < 0, Nothing, moLists(lstLists.SelectedIndex))
        End Get
    End Property

End Class
