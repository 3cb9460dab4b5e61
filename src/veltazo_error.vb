''' <summary>
''' Shared public fields hold the calling routine's name and the message-box prompt and buttons that
''' initError prepares for its L0 handler. RaiseError looks up message text in resourceOwner's
''' resources and raises a VB error offset by vbObjectError.
''' </summary>
Public Module veltazo_error

    ''' <summary>
    ''' Appended after Err.Description so the box explains each button.
    ''' </summary>
    Public myErrPr As String
    Public myBTN As Int32
    Public theAns As Int32

    Public myRoutine, myRoutinePrev As String
    Public BugPlace As String

    ''' <summary>
    ''' Late-bound; if it lacks Resources.ResourceManager the lookup fails and the fallback text is
    ''' used.
    ''' </summary>
    Public resourceOwner As Object
    Public myroutine2 As String

    Public Function initError(ByRef aa As String) As Boolean

        On Error GoTo L0

        myRoutine = "veltazo_error_initError called from " & aa
        myErrPr = vbCrLf & vbCrLf & vbCrLf & "Abort=  Stop" & vbCrLf & "Retry=  Resume" & vbCrLf & "Ignore= Resume Next"

        ' Abort/Retry/Ignore buttons (2) plus the critical icon (16) give 18. The handlers' Select
        ' Case relies on these three answers.
        myBTN = vbAbortRetryIgnore + vbCritical

        Return True

L0:
        MsgBox("InitError: did we come here?")
        theAns = MsgBox(Err.Description & myErrPr, myBTN, "VELTAZO informs error in: " & myRoutine)

        ' Abort has no Resume, so the function ends returning False.
        Select Case theAns
            Case vbAbort
            Case vbRetry
                Resume
            Case vbIgnore
                Resume Next
        End Select

    End Function
#Region "Error Handling and Messages"

    Private Function GetErrorTextFromResource(ByRef ErrorNum As Int32) As String

        On Error GoTo Error_Handler

        ' Error 5 looks up key "str5"; a missing key returns Nothing without raising, so the
        ' fallback is skipped.
        GetErrorTextFromResource =
        resourceOwner.Resources.ResourceManager.GetString("str" & ErrorNum)

' Also reached on success by falling through, hence the check of Err.Number.
Error_Handler:
        If Err.Number <> 0 Then
            GetErrorTextFromResource = "An unknown error has occurred!"
        End If

    End Function
    Public Sub RaiseError(ByRef ErrorNumber As Int32, ByRef Source As String)

        Dim ErrorText As String

        ErrorText = GetErrorTextFromResource(ErrorNumber)

        ' Example: ErrorNumber 5 raises -2147221504 + 5 = -2147221499.
        Err.Raise(vbObjectError + ErrorNumber,
                    Source, ErrorText)

    End Sub


#End Region

End Module
