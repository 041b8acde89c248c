''' <summary>
''' Opens a help file for a control through the WinForms Help class. Each shared method picks which
''' pane to show: the table of contents, the index, a topic given by its ID, or the search pane with
''' an empty query.
''' </summary>
Public Class CHTMLHelp

    Sub New()
    End Sub

    Public Shared Sub DisplayContents(ByVal ctlControl As Control, ByVal sPath As String)
        Help.ShowHelp(ctlControl, sPath, HelpNavigator.TableOfContents)
    End Sub

    Public Shared Sub DisplayIndex(ByVal ctlControl As Control, ByVal sPath As String)
        Help.ShowHelp(ctlControl, sPath, HelpNavigator.Index)
    End Sub

    Public Shared Sub DisplayTopic(ByVal ctlControl As Control, ByVal sPath As String, ByVal sTopicID As String)
        Help.ShowHelp(ctlControl, sPath, HelpNavigator.Topic, sTopicID)
    End Sub

    Public Shared Sub DisplaySearch(ByVal ctlControl As Control, ByVal sPath As String)
        Help.ShowHelp(ctlControl, sPath, HelpNavigator.Find, "")
    End Sub

End Class
