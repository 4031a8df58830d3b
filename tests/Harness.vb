<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs each test on the one UI thread, as the program runs its window, in a fresh TEMP laid out
''' by the start command's stubs/stage (ndstool.exe, 7za.exe and patch.7z in TEMP/twewy-esp), and
''' stubs/ on PATH for the exit's cmd. Dialogs are answered by title from a timer on that thread.
''' </summary>
Module Harness
    Public ReadOnly Stubs As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "stubs"))
    Public Temp As String
    Public Work As String
    ReadOnly Polls As New List(Of Windows.Forms.Timer)
    'One thread runs every test: WinForms under Mono posts all worker events to the thread of its first context
    ReadOnly Bodies As New Concurrent.BlockingCollection(Of Action)
    ReadOnly Ui As Thread = StartUi()

    Function StartUi() As Thread
        Dim Runner As New Thread(Sub()
                                     SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
                                     For Each Body As Action In Bodies.GetConsumingEnumerable()
                                         Body()
                                     Next
                                 End Sub) With {.IsBackground = True}
        Runner.SetApartmentState(ApartmentState.STA)
        Runner.Start()
        Return Runner
    End Function

    Sub RunInWorkFolder(ByVal Body As Action)
        Temp = Path.Combine(Path.GetTempPath(), "parcheador-" & Guid.NewGuid().ToString("N"))
        Work = Path.Combine(Temp, "twewy-esp")
        Environment.SetEnvironmentVariable("TEMP", Temp)
        If Not Environment.GetEnvironmentVariable("PATH").StartsWith(Stubs) Then Environment.SetEnvironmentVariable("PATH", Stubs & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
        Run("sh", """" & Path.Combine(Stubs, "stage") & """ """ & Work & """")
        Dim Failure As Exception = Nothing
        Dim Done As New ManualResetEventSlim()
        Bodies.Add(Sub()
                       Try
                           Body()
                       Catch ex As Exception
                           Failure = ex
                       Finally
                           For Each Poll As Windows.Forms.Timer In Polls
                               Poll.Dispose()
                           Next
                           For Each Open As Form In Application.OpenForms.Cast(Of Form).ToList()
                               Open.Dispose()
                           Next
                           Polls.Clear()
                           Done.Set()
                       End Try
                   End Sub)
        Done.Wait()
        If Directory.Exists(Temp) Then Directory.Delete(Temp, True)
        If Failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(Failure).Throw()
    End Sub

    'Answers the next window with this title, once it is open
    Sub Answer(ByVal Title As String, ByVal Reply As Action(Of Form))
        Dim Poll As New Windows.Forms.Timer With {.Interval = 50}
        Polls.Add(Poll)
        AddHandler Poll.Tick, Sub()
                                  Dim Window As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(Open) Open.Text = Title)
                                  If Window Is Nothing Then Return
                                  Poll.Dispose()
                                  Reply(Window)
                              End Sub
        Poll.Start()
    End Sub

    Sub WaitFor(ByVal Condition As Func(Of Boolean))
        Dim Deadline As Date = Now.AddMinutes(2)
        Do Until Condition()
            If Now > Deadline Then Throw New TimeoutException()
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
    End Sub

    Function ShowMainForm() As Parcheador_TWEWY_Final.Form1
        Dim Main As New Parcheador_TWEWY_Final.Form1()
        Main.Show()
        Return Main
    End Function

    Sub Run(ByVal Program As String, ByVal Arguments As String)
        Using Tool As Process = Process.Start(New ProcessStartInfo(Program, Arguments) With {.UseShellExecute = False})
            Tool.WaitForExit()
            If Tool.ExitCode <> 0 Then Throw New Exception(Program & " " & Arguments & " failed")
        End Using
    End Sub

    'A DS header: the title, the game code at 0x00C and the rest left for the stand-in to fill
    Function Header(ByVal GameCode As String) As Byte()
        Dim Bytes(&H1FF) As Byte
        Text.Encoding.ASCII.GetBytes("TEST IMAGE").CopyTo(Bytes, 0)
        Text.Encoding.ASCII.GetBytes(GameCode).CopyTo(Bytes, &HC)
        Return Bytes
    End Function

    ''' <summary>
    ''' Makes a small image with the ndstool stand-in: one ARM9 overlay, a file that the patch
    ''' replaces (data/Apl_Fuk/muestra.txt) and files of its own in and outside the Apl_ folders.
    ''' </summary>
    Function MakeImage(ByVal GameCode As String) As String
        Dim Parts As String = Path.Combine(Temp, "parts")
        Directory.CreateDirectory(Path.Combine(Parts, "overlay"))
        File.WriteAllBytes(Path.Combine(Parts, "header.bin"), Header(GameCode))
        File.WriteAllBytes(Path.Combine(Parts, "arm9.bin"), Enumerable.Repeat(CByte(9), 700).ToArray())
        File.WriteAllBytes(Path.Combine(Parts, "arm7.bin"), Enumerable.Repeat(CByte(7), 300).ToArray())
        File.WriteAllBytes(Path.Combine(Parts, "y9.bin"), New Byte(31) {})
        File.WriteAllBytes(Path.Combine(Parts, "y7.bin"), New Byte() {})
        File.WriteAllText(Path.Combine(Parts, "overlay", "overlay_0000.bin"), "overlay")
        Dim Banner As Byte() = Enumerable.Repeat(CByte(&HAB), &H840).ToArray()
        Banner(0) = 1
        Banner(1) = 0
        File.WriteAllBytes(Path.Combine(Parts, "banner.bin"), Banner)
        For Each Name As String In {"data/Apl_Fuk/muestra.txt", "data/Apl_Hir/propio.txt", "data/Otro/propio.txt"}
            Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(Parts, Name)))
            File.WriteAllText(Path.Combine(Parts, Name), "original " & Name)
        Next
        Dim Image As String = Path.Combine(Temp, "imagen.nds")
        Run(Path.Combine(Work, "ndstool.exe"), "-c """ & Image & """" & PartOptions(Parts))
        Return Image
    End Function

    Sub Unpack(ByVal Image As String, ByVal Parts As String)
        Directory.CreateDirectory(Parts)
        Run(Path.Combine(Work, "ndstool.exe"), "-x """ & Image & """" & PartOptions(Parts))
    End Sub

    Function PartOptions(ByVal Parts As String) As String
        Return String.Format(" -9 ""{0}/arm9.bin"" -7 ""{0}/arm7.bin"" -y9 ""{0}/y9.bin"" -y7 ""{0}/y7.bin"" -d ""{0}/data"" -y ""{0}/overlay"" -t ""{0}/banner.bin"" -h ""{0}/header.bin""", Parts)
    End Function
End Module
