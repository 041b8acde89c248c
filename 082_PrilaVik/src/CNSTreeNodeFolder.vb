' A tree node that shows a symbol-list folder by its FolderName and keeps the folder object so
' callers can reach it through Folder.
Option Strict On
Option Explicit On

Imports CallaRo

Public Class CNSTreeNodeFolder : Inherits CNSTreeNodeBase

#Region "Private Members"

    Private moFolder As CSymbolListFolder

#End Region

#Region "Constructor and destructor"
    ''' <summary>
    ''' We define the folder as a CSymbolListFolder
    ''' </summary>
    Public Sub New(ByVal oFolder As CSymbolListFolder)
        ' oFolder must not be Nothing, because its name is read for the label before the field is
        ' stored.
        MyBase.New(oFolder.FolderName)
        moFolder = oFolder
    End Sub

#End Region

#Region "Properties"

    Public ReadOnly Property Folder() As CSymbolListFolder
        Get
            Return moFolder
        End Get
    End Property
#End Region

End Class
