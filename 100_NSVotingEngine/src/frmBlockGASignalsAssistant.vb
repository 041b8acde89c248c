' Shows a read-only summary of a genetic algorithm run in a dialog that sizes itself to its text.
' The constructor has SetupInfo fill the information label from CheckKBs, then AdjustLabelHeight
' estimates how many wrapped lines each label needs and sets its height. Finally the window height
' is set from the resized information label. The order matters: text must be set before it is
' measured, and labels must be resized before the form height is computed.
Imports CallaRo.modLocalize
Imports System.Drawing.Graphics
Imports System.Drawing.Drawing2D
Imports NSVotingEngineResource
Imports System.Drawing
Imports System.IO
Public Class frmBlockGASignalsAssistant


    Sub New(ByVal sPath As String, ByVal sUniqueID As String)
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        Dim tmp As New VotingEngineResource
        InitializeComponent()

        ' Must run before AdjustLabelHeight, because the measurement reads the label's current
        ' text.
        SetupInfo(sPath, sUniqueID)

        ' needed for label height extension
        AdjustLabelHeight(lblParameters.Width, lblParameters)
        AdjustLabelHeight(lblInformation.Width, lblInformation)
        ' Client height is the label bottom plus an 8 pixel gap plus the OK button; adding Height
        ' minus ClientSize.Height converts that to the full window height, including title bar and
        ' borders.
        Me.Height = lblInformation.Bottom + 8 + cmdOK.Height + (Me.Height - Me.ClientSize.Height)

    End Sub


    ''' <summary>
    ''' Simulates word wrapping word by word and counts lines. The label height is the line count
    ''' times the height of one measured sample line.
    ''' </summary>
    Private Sub AdjustLabelHeight(ByVal fAreaWidth As Single, ByVal oLabel As Label)
        Dim g As Graphics = Me.CreateGraphics()
        Dim SizeF As SizeF
        Dim sText, sSubText As String
        Dim sLine, sNewLine As String
        Dim iLines As Integer
        Dim iIndex1, iIndex2 As Integer
        Dim sChar As String
        Dim asLines(0) As String

        sText = oLabel.Text

        sLine = ""
        sChar = ""
        sNewLine = ""
        iLines = 1
        iIndex1 = 0
        iIndex2 = 0


        ' An empty caption collapses the label to zero height and skips measuring.
        If Len(oLabel.Text) = 0 Then
            oLabel.Height = 0
            g.Dispose()
            Exit Sub
        End If
        SizeF = g.MeasureString("TEST STRING", oLabel.Font)

        'parse the label caption
        While sText <> ""

            sSubText = ""
            iIndex1 = InStr(sText, " ")
            iIndex2 = InStr(sText, vbCrLf)
            ' Takes whichever comes first, a space or a CRLF. A word keeps its trailing space, and
            ' RTrim drops it when measuring.
            If iIndex1 <> 0 And (iIndex1 < iIndex2 Or iIndex2 = 0) Then
                sSubText = Mid(sText, 1, iIndex1)
                sText = Mid(sText, iIndex1 + 1)
            ElseIf iIndex2 <> 0 And (iIndex2 < iIndex1 Or iIndex1 = 0) Then
                iLines += 1
                ReDim Preserve asLines(asLines.GetLength(0))
                asLines(asLines.GetLength(0) - 1) = sLine
                ' A hard break always starts a new line. If the line just ended plus the text up
                ' to the break is wider than the area, one extra wrapped line is counted.
                If g.MeasureString(sLine & Mid(sText, 1, iIndex2 - 1), oLabel.Font).Width > fAreaWidth Then iLines += 1
                sLine = ""
                sSubText = ""
                sText = Mid(sText, iIndex2 + 2) 'vbCrLf is 2 characters
            Else
                sSubText = sText
                sText = ""
            End If

            If g.MeasureString(RTrim(sLine & sSubText), oLabel.Font).Width <= fAreaWidth Then
                sLine = sLine & sSubText
            Else
                ' A single word wider than the area is split character by character. If 10
                ' characters fit, a 25 character word fills two lines, and the last 5 characters
                ' stay in sLine.
                If g.MeasureString(RTrim(sSubText), oLabel.Font).Width > fAreaWidth Then
                    'if there is a not dividable word that is longer than the complete width
                    If sLine <> "" Then iLines += 1
                    sNewLine = ""

                    For iIndex1 = 0 To sSubText.Length - 1
                        sNewLine = sNewLine & sSubText.Chars(iIndex1)
                        If g.MeasureString(RTrim(sNewLine), oLabel.Font).Width > fAreaWidth Then
                            ReDim Preserve asLines(asLines.GetLength(0))
                            asLines(asLines.GetLength(0) - 1) = Mid(sNewLine, 1, Len(sNewLine) - 1)

                            iLines += 1
                            sNewLine = sSubText.Chars(iIndex1)
                        End If
                    Next iIndex1

                    sLine = sNewLine
                Else
                    ' Normal wrap: the current line is closed and this word begins the next one.
                    ReDim Preserve asLines(asLines.GetLength(0))
                    asLines(asLines.GetLength(0) - 1) = sLine
                    iLines += 1
                    sLine = sSubText
                End If
            End If
        End While

        ' For example, 3 lines with a 13 pixel line height give a 39 pixel label.
        oLabel.Height = iLines * SizeF.Height

        g.Dispose()
    End Sub

    Private Sub SetupInfo(ByVal sPath As String, ByVal sUniqueID As String)
        Dim bLoggedOn, bUsed, bSilent As Boolean
        Dim grid, output, header As String
        Dim oGeneticAlgorithm As New DaldeVex.CGeneticAlgorithm

        grid = ""
        output = ""
        header = ""

        oGeneticAlgorithm.Path = sPath
        oGeneticAlgorithm.Name = sUniqueID

        oGeneticAlgorithm.CheckKBs(System.DateTime.MinValue, _
                        bLoggedOn, bUsed, bSilent, _
                        grid, output, header, _
                        0, 0)


        ' The not-run message appears only when grid and output are both empty.
        If grid.Length = 0 And output.Length = 0 Then
            lblInformation.Text = TL("The Genetic Algorithm was not run yet.")
            Exit Sub
        End If

        ' Grid, a blank line, the output, then the header on its own line.
        lblInformation.Text = grid & vbCrLf & vbCrLf & _
                               output & vbCrLf & _
                               header
    End Sub

    ''' <summary>
    ''' Sets the window, title and button captions through TL.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Assistant for Genetic Algorithm")
        lblTitle.Text = TL("Genetic Algorithm")
        cmdOK.Text = TL("&OK")
    End Sub


    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.Close()
    End Sub

   
End Class
