Imports System.Text.RegularExpressions

' The program keeps its state in modules, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Lays the repo's example event out under the one-letter top folder /t (the drive T:\ to the
''' program) and runs the program on it, the way the README starts it.
''' </summary>
Public Module TestEvent
    Public Const EventsRoot As String = "/t/BOS/Events"

    Public ReadOnly Property ProgramFolder As String
        Get
            Return AppDomain.CurrentDomain.BaseDirectory
        End Get
    End Property

    Public Function RepoRoot() As String
        Dim d As New DirectoryInfo(ProgramFolder)
        Do Until Directory.Exists(Path.Combine(d.FullName, "example"))
            d = d.Parent
        Loop
        Return d.FullName
    End Function

    ''' <summary>
    ''' A copy of the example event named sName, its ini keys changed by "Key=Value" entries, and
    ''' the hidden options file with the given options set to Yes. Returns the ini's path.
    ''' </summary>
    Public Function MakeEvent(sName As String, Optional iniChanges() As String = Nothing, Optional hiddenYes() As String = Nothing) As String
        Dim sSource As String = Path.Combine(RepoRoot(), "example/c/BOS/Events")
        Dim sEvent As String = EventsRoot & "/" & sName
        If Directory.Exists(sEvent) Then Directory.Delete(sEvent, True)
        Directory.CreateDirectory(sEvent & "/data")
        Directory.CreateDirectory(sEvent & "/DUMP")
        For Each f In Directory.GetFiles(sSource & "/demo/data")
            File.Copy(f, sEvent & "/data/" & Path.GetFileName(f))
        Next
        Dim sIni As String = File.ReadAllText(sSource & "/demo/PrintPBNdata.ini")
        sIni = SetKey(sIni, "DataFolder", "\t\BOS\Events\" & sName & "\data")
        If iniChanges IsNot Nothing Then
            For Each kv In iniChanges
                sIni = SetKey(sIni, kv.Split("="c)(0), kv.Substring(kv.IndexOf("="c) + 1))
            Next
        End If
        File.WriteAllText(sEvent & "/PrintPBNdata.ini", sIni)
        Dim sHidden As String = File.ReadAllText(sSource & "/HiddenForStandardUser.ini")
        If hiddenYes IsNot Nothing Then
            For Each k In hiddenYes
                sHidden = SetKey(sHidden, k, "Yes")
            Next
        End If
        File.WriteAllText(EventsRoot & "/HiddenForStandardUser.ini", sHidden)
        Return sEvent & "/PrintPBNdata.ini"
    End Function

    Private Function SetKey(sIni As String, sKey As String, sValue As String) As String
        Return Regex.Replace(sIni, "(?m)^" & sKey & "=.*?(\r?)$", sKey & "=" & sValue.Replace("$", "$$") & "$1")
    End Function

    ''' <summary>Four deals, boards 1 to 4, for the converters to write and read.</summary>
    Public ReadOnly ConverterDeals() As String = {
        "N:A643.KJT8.92.AK3 2.653.QJT7.T9842 KQ97.Q9.AK54.J75 JT85.A742.863.Q6",
        "N:AK862.T652.T7.KQ Q7.K3.AQ2.965432 9543.QJ984.83.J7 JT.A7.KJ9654.AT8",
        "N:A3.J76.K7.AKT654 Q62.AKQ42.A865.3 K8754.53.J932.87 JT9.T98.QT4.QJ92",
        "N:T7.AT65.KQ.T7654 KQ984.K83..QJ983 J62.Q72.JT8752.K A53.J94.A9643.A2"}

    ''' <summary>A new empty folder under the temp folder, its name starting with sName.</summary>
    Public Function NewTempFolder(sName As String) As String
        Dim sDir As String = Path.Combine(Path.GetTempPath(), sName & "_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sDir)
        Return sDir
    End Function

    ''' <summary>
    ''' The state the converters start from: the vulnerability names and delimiters that
    ''' fInitialize, private to Main, fills at start, and an empty PBN collection.
    ''' </summary>
    Public Sub ResetConverterState()
        myVUstr(0) = "None" : myVUstr(1) = "NS" : myVUstr(2) = "EW" : myVUstr(3) = "All"
        myChkDelimiter()
        fDestroyPBNcollections()
        fMakeNewPBNCollections()
    End Sub

    ''' <summary>Starts the program with mono; the caller waits or answers its boxes.</summary>
    Public Function StartProgram(sArgs As String, Optional sFolder As String = Nothing) As Process
        Dim psi As New ProcessStartInfo("mono", "HandprintPBN.exe " & sArgs)
        psi.WorkingDirectory = If(sFolder, ProgramFolder)
        psi.UseShellExecute = False
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Return Process.Start(psi)
    End Function

    ''' <summary>Runs the program to its end; True when it ended within the time.</summary>
    Public Function RunProgram(sArgs As String, Optional iSeconds As Integer = 120) As Boolean
        Using p As Process = StartProgram(sArgs)
            If p.WaitForExit(iSeconds * 1000) Then Return True
            p.Kill()
            Return False
        End Using
    End Function

    ''' <summary>
    ''' Waits for a message box titled sTitle and clicks its button sButton; False when none
    ''' showed within the time. Only shown windows count: a closed box of the test process can
    ''' leave its windows behind, unmapped.
    ''' </summary>
    Public Function AnswerBox(sTitle As String, Optional sButton As String = "OK", Optional iSeconds As Integer = 60) As Boolean
        Dim dEnd As DateTime = Now.AddSeconds(iSeconds)
        Do While Now < dEnd
            If Xdotool("search --onlyvisible --name ""^" & sTitle & "$""").Trim <> "" Then
                Threading.Thread.Sleep(500)
                Dim sId As String = Xdotool("search --onlyvisible --name ""^" & sButton & "$""").Trim.Split(CChar(vbLf))(0)
                Xdotool("mousemove --window " & sId & " 5 5 click 1")
                Threading.Thread.Sleep(500)
                Return True
            End If
            Threading.Thread.Sleep(300)
        Loop
        Return False
    End Function

    ''' <summary>Clicks OK on a box titled sTitle, should one show within iSeconds, while the test goes on.</summary>
    Public Sub AnswerLater(sTitle As String, iSeconds As Integer)
        Dim t As New Threading.Thread(Sub() AnswerBox(sTitle, "OK", iSeconds))
        t.IsBackground = True
        t.Start()
    End Sub

    Private Function Xdotool(sArgs As String) As String
        Dim psi As New ProcessStartInfo("xdotool", sArgs)
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        psi.RedirectStandardError = True
        Using p As Process = Process.Start(psi)
            Dim s As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return s
        End Using
    End Function
End Module
