' Shows a dialog saying a task is not responding or is ending, and records whether the user ended
' it or cancelled. Callers set TaskName, hIcon and Prompt before the form loads, because Load
' builds the title, picture and message from them. The Win16NotResponding prompt starts a
' half-second timer that advances the shared counter in veltazo_BOSprocesses and shows the form
' once. Cancelled reports the choice, and setting it also hides the form.
Imports VB = Microsoft.VisualBasic
Public Class FNotResponding
    Dim m_Caption As String
    Dim m_hIcon As Integer
    ''' <summary>
    ''' True after the Cancel button or a user close of the window; False after the other button or
    ''' when the timer stops on error 380.
    ''' </summary>
    Dim m_Cancelled As Boolean
    Dim m_Prompt As Prompts
    Dim m_Wait As Integer
    Private Const cmdEndNow = 0
    Private Const cmdCancel = 1

    Public Enum Prompts
        Win32NotResponding
        Win16Waiting
        Win16NotResponding
    End Enum

    Public Property Cancelled() As Boolean
        Get
            Cancelled = m_Cancelled
        End Get
        Set(ByVal Value As Boolean)
            m_Cancelled = Value
            ' Hiding here lets a caller record the outcome and dismiss the dialog in one
            ' assignment.
            Me.Hide()
        End Set
    End Property

    Public WriteOnly Property hIcon() As Integer
        Set(ByVal Value As Integer)
            m_hIcon = Value
        End Set
    End Property

    Public WriteOnly Property Prompt() As Prompts
        Set(ByVal Value As Prompts)
            m_Prompt = Value
        End Set
    End Property

    Public WriteOnly Property TaskName() As String
        Set(ByVal Value As String)
            ' Trimmed so that a name made only of spaces has length zero and adds no suffix to the
            ' title in Load.
            m_Caption = Trim(Value)
        End Set
    End Property

    Public WriteOnly Property Wait() As Integer
        Set(ByVal Value As Integer)
            m_Wait = Value
        End Set
    End Property

    Private Sub cmdGetInternethelp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim sHtmlHelp As String
        Dim sPdfHelp As String

        sHtmlHelp = ("help/html/settings.html")
        sPdfHelp = ("settings.pdf")
        veltazoMain.bOK = fGetHelp(sHtmlHelp, sPdfHelp)
    End Sub

    Private Sub Form_Initialize()
        m_Wait = 10 '5 is too short, 10 mostly OK
    End Sub

    Private Sub FNotResponding_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        MsgBox("This form and is function needs " & vbCrLf _
            & "programmming to do what it is " & vbCrLf _
            & "intended for.", MsgBoxStyle.Information, "Advice by VELTAZO 2011-10-09")
        ' A nonzero length counts as True, so TaskName " Setup " turns the title into the existing
        ' text plus " - Setup".
        If VB.Len(m_Caption) Then Me.Text = Me.Text & " - " & m_Caption

        Dim iIcon As Integer

        ' A zero handle leaves the picture box empty.
        If m_hIcon Then
            PictureBox1.Image = veltazo_BOSprocesses.CreatePicture(m_hIcon, iIcon, 0, 0)
        End If
        Me.Icon = Nothing

        ' This runs on each Load, so Label2 moves down another 30 units every time the form is
        ' loaded again.
        Label2.Top = Label2.Top + 30
        Select Case m_Prompt
            Case Prompts.Win32NotResponding
                Label1.Text = "This program is not responding."
            Case Prompts.Win16Waiting
                Label1.Text = "The system cannot end this program because it is waiting for a response from you."
            Case Prompts.Win16NotResponding
                Label1.Text = "Ending Program...Please wait."
                ' Only this prompt hides Label2, shows the counter and starts the 500 ms timer;
                ' the other two prompts just set the message.
                Label2.Visible = False
                lblProgress.Text = (veltazo_BOSprocesses.iNewCounter)
                Timer.Interval = 500 '1/2 second
                Timer.Enabled = True
        End Select
    End Sub

    Private Sub FNotResponding_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The Cancel flag is written back unchanged, so the close always goes ahead; only a close
        ' by the user marks the dialog cancelled.
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
        Select Case UnloadMode
            Case System.Windows.Forms.CloseReason.UserClosing
                m_Cancelled = True
        End Select
        eventArgs.Cancel = Cancel
    End Sub

    Private Sub Timer_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer.Tick
        ' Resume Next lets every line run even if one fails, and the Err.Number check at the end
        ' sees an error from any earlier line.
        On Error Resume Next
        '
        If Not (veltazo_BOSprocesses.bFNot_isShown) Then
            ' With the counter starting at 0, the first tick only raises it to 1 and the second
            ' tick shows the form, about one second in; the shared flag stops any later Show.
            If (veltazo_BOSprocesses.iNewCounter > 0) Then
                Show()
                veltazo_BOSprocesses.bFNot_isShown = True '  IMPORTANT DO NOT DELETE!
            End If
        End If
        '
        veltazo_BOSprocesses.iNewCounter = veltazo_BOSprocesses.iNewCounter + 1
        lblProgress.Text = (veltazo_BOSprocesses.iNewCounter)
        lblProgress.Refresh()
        ' On error 380 the timer stops and the form hides with the outcome recorded as not
        ' cancelled.
        If (Err.Number = 380) Then
            Timer.Enabled = False
            Me.Hide()
            m_Cancelled = False
        End If
    End Sub

    Private Sub _Command1_0_Click(sender As Object, e As EventArgs) Handles _Command1_0.Click
        ' The button at index 0 records not cancelled; index 1 below records cancelled.
        m_Cancelled = False
        Me.Hide()
    End Sub

    Private Sub _Command1_1_Click(sender As Object, e As EventArgs) Handles _Command1_1.Click
        m_Cancelled = True
        Me.Hide()
    End Sub
End Class
