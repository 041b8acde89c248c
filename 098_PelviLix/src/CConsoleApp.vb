' Wraps a console job so that it can be retried, report results by mail and optionally wait for
' Enter, with its behaviour driven by /Retry, /EMail and /Silent on the command line. The
' constructor reads those switches once. Run calls the job delegate in a loop, logs distinct
' exceptions, and decides whether to retry or give up. It calls the cleanup delegate after every
' attempt. The shared CommandLine helpers find a switch by the text before its colon and parse the
' text after it.
Imports System.IO

Public Class CConsoleApp

  Private msName As String
  Private mbRetry As Boolean
  Private mnRetryTimeout As Integer
  Private mbSendEmail As Boolean
  Private mbRunSilent As Boolean

  Public Delegate Sub RunDelegate()
  Public Delegate Sub CleanupDelegate(ByVal bError As Boolean, ByRef sErrors As String)

  Public Sub New(ByVal sName As String)
    ' Prefixes the machine name, so that every mail subject reads like "HOST.Job Error".
    msName = System.Environment.MachineName & "." & sName
    mbRetry = CommandLineSwitchPresent("/Retry")
    mbSendEmail = CommandLineSwitchPresent("/EMail")
    mbRunSilent = CommandLineSwitchPresent("/Silent")

    ' A bare /Retry, or one with a value that is not an integer, gives -1; any value of 0 or less
    ' then means retry without a time limit.
    If mbRetry Then
      If Not CommandLineInteger("/Retry", mnRetryTimeout) Then
        mnRetryTimeout = -1
      End If
    End If

  End Sub


  Public Property Retry() As Boolean
    Get
      Return mbRetry
    End Get
    Set(ByVal value As Boolean)
      mbRetry = value
    End Set
  End Property

  Public Property RetryTimeout() As Integer
    Get
      Return mnRetryTimeout
    End Get
    Set(ByVal value As Integer)
      mnRetryTimeout = value
    End Set
  End Property

  Public Property SendEmail() As Boolean
    Get
      Return mbSendEmail
    End Get
    Set(ByVal value As Boolean)
      mbSendEmail = value
    End Set
  End Property

  Public Property RunSilent() As Boolean
    Get
      Return mbRunSilent
    End Get
    Set(ByVal value As Boolean)
      mbRunSilent = value
    End Set
  End Property

  Public Overridable Sub [Run](ByVal oRunMethod As RunDelegate, ByVal oCleanupMethod As CleanupDelegate)

    Dim bRunAgain As Boolean = True
    Dim oLastError As Exception
    Dim bError As Boolean
    Dim sErrors As String
    Dim nTryCount As Integer
    Dim dStartTime As Date

    ' Create new log file
    CFileLog.Initialize("")

    ' Elapsed time is measured from before the first attempt, so the timeout caps all attempts
    ' together rather than each one.
    dStartTime = Now

    While bRunAgain

      Try
        oRunMethod()
        Exit While

      Catch ex As Exception

        ' Check that it is not the same error
        ' This happens when the strategy is launching
        ' a Performance object that gets the datapoint
        ' and send the email through the same test
        ' oUtility object.
        If oLastError Is Nothing OrElse ex.ToString <> oLastError.ToString Then
          CFileLog.LogException(ex)
          oLastError = ex
        End If

        ' bError is never reset, so after any failed attempt no success or warning mail is sent,
        ' even if a later retry succeeds.
        bError = True

        If Retry Then

          ' With /Retry:600, attempts stop at the first failure that occurs more than 600 seconds
          ' after the start.
          If RetryTimeout > 0 AndAlso Now.Subtract(dStartTime).TotalSeconds > RetryTimeout Then
            CFileLog.LogException(ex)
            CFileLog.LogWarning(AppName(), "Re-tried {0} times. Can't retry anymore: Timeout", nTryCount)
            bRunAgain = False
          Else
            System.Threading.Thread.Sleep(30000)
            nTryCount += 1
            Console.WriteLine("{0}: Retrying Process ({1})...", Now, nTryCount)
          End If
        Else
          bRunAgain = False
        End If

        If Not bRunAgain Then
          ' The exit code is set only when the loop gives up, not for failures that are retried.
          System.Environment.ExitCode = -1
        End If

        If Not bRunAgain AndAlso SendEmail Then
          ' A failed mail is logged and absorbed, so that cleanup still runs and the loop still
          ' ends.
          Try
            Email(msName & " Error", ex.ToString)
          Catch ex2 As Exception
            CFileLog.LogException(ex2)
            bError = True
          End Try
        End If

      Finally
        ' Runs after every attempt, including the successful one that leaves through Exit While;
        ' sErrors is passed ByRef so cleanup can hand back accumulated warnings for the final
        ' mail.
        oCleanupMethod(bError, sErrors)
      End Try
    End While

    ' Send Information mail saying that the process ran successfully
    ' end EXIT. This way we won't get the second Error mail.
    If SendEmail And Not bError Then
      ' Warning text is cut to at most 5000 characters before mailing.
      If Not sErrors Is Nothing AndAlso sErrors.Length > 0 Then
        ' Just in case we have an accumulated warning set of error,
        ' Send it as an Warning.
        Email(msName & " Warning", sErrors.Substring(0, Math.Min(sErrors.Length, 5000)))
      Else
        Email(String.Format("{0} Successfully Executed ({1}).", msName, Now), "")
      End If
    End If

    If Not RunSilent Then
      Console.WriteLine(vbCrLf + "Press Enter to EXIT...")
      Console.ReadLine()
    End If

  End Sub

  ''' <summary>
  ''' Index 0 (the program path) is never searched, so any result above 0 means the switch was
  ''' found.
  ''' </summary>
  Public Shared Function CommandLineSwitchPresent(ByVal sSwitch As String) As Boolean
    Dim nSwitchIndex As Integer
    nSwitchIndex = CommandLineSwitchInternal(sSwitch)

    Return nSwitchIndex > 0
  End Function

  Public Shared Function CommandLineDate(ByVal sSwitch As String, ByRef dDate As Date) As Boolean

    ' Predefine null date so that VS doesn't show a warning on dDate use
    dDate = #1/1/1900#

    Dim nSwitchIndex As Integer = CommandLineSwitchInternal(sSwitch)
    Dim sArguments As String()

    If nSwitchIndex < 0 Then
      Return False
    End If

    sArguments = System.Environment.GetCommandLineArgs
    ' Parses the text after the first colon; an argument with no colon gives IndexOf -1, so the
    ' whole argument is parsed.
    dDate = Date.Parse(sArguments(nSwitchIndex).Substring(sArguments(nSwitchIndex).IndexOf(":") + 1))
    Return True

  End Function

  Public Shared Function CommandLineInteger(ByVal sSwitch As String, ByRef nVal As Integer) As Boolean

    Dim nSwitchIndex As Integer = CommandLineSwitchInternal(sSwitch)
    Dim sArguments As String()

    If nSwitchIndex < 0 Then
      Return False
    End If

    sArguments = System.Environment.GetCommandLineArgs
    ' "/Retry:600" yields 600; "/Retry" alone parses "/Retry", which fails and returns False.
    If Not Integer.TryParse(sArguments(nSwitchIndex).Substring(sArguments(nSwitchIndex).IndexOf(":") + 1), nVal) Then
      Return False
    End If
    Return True


  End Function


  Public Shared Function CommandLineString(ByVal sSwitch As String, ByRef sVal As String) As Boolean

    Dim nSwitchIndex As Integer = CommandLineSwitchInternal(sSwitch)
    Dim sArguments As String()

    If nSwitchIndex < 0 Then
      Return False
    End If

    sArguments = System.Environment.GetCommandLineArgs
    sVal = sArguments(nSwitchIndex).Substring(sArguments(nSwitchIndex).IndexOf(":") + 1)
    Return True


  End Function


  Private Shared Function CommandLineSwitchInternal(ByVal sSwitch As String) As Integer

    Dim sArguments As String()
    Dim sToken As String
    Dim i As Integer, u As Integer
    Dim nPos As Integer

    sArguments = System.Environment.GetCommandLineArgs
    u = sArguments.Length - 1

    ' Starts at 1 to skip the executable path; the first matching argument wins when a switch is
    ' repeated.
    For i = 1 To u
      nPos = sArguments(i).IndexOf(":")

      ' A colon at position 0 is not treated as a separator, so the whole trimmed argument becomes
      ' the token.
      If nPos > 0 Then
        sToken = sArguments(i).Substring(0, nPos)
      Else
        sToken = sArguments(i).TrimEnd
      End If

      If String.Compare(sToken, sSwitch, True) = 0 Then
        Return i
      End If
    Next

    Return -1

  End Function


End Class
