' Patches a ROM image the user picks, working in a folder under TEMP, and saves the result where
' the user chooses. A click first checks the ROM by extracting its header and searching it for a
' marker string. One of two BackgroundWorkers, chosen by the voice radio buttons, then unpacks the
' patch archive, extracts the ROM with ndstool.exe, lays patch files over it and rebuilds
' patched.nds. Its completion handler asks for a save path and hands off to BackgroundWorkerS,
' which pads the image and moves it there. Each completion path deletes the rom and patch folders
' and re-enables the controls that were locked at the start, and closing the form fades it out
' before the whole working folder is removed.
Imports System.ComponentModel

Public Class Form1
    'Allow for dragging
    Const WM_NCHITTEST As Integer = &H84
    ''' <summary>
    ''' Window message and hit-test codes used below: the hit-test message, the client and caption
    ''' results, and a double-click in the non-client area.
    ''' </summary>
    Const HTCLIENT As Integer = &H1
    Const HTCAPTION As Integer = &H2
    Const WM_NCLBUTTONDBLCLK As Integer = &HA3

    'Override WndProc
    Protected Overrides Sub WndProc(ByRef m As Message)
        ' The default handler computes the hit test first. Only a client-area result in the top 20
        ' pixels of the client is rewritten to caption, so that strip drags the window like a
        ' title bar. The empty branch for non-client double-clicks swallows them, so
        ' double-clicking that strip does not maximize or restore the window.
        If (m.Msg = WM_NCHITTEST) Then
            MyBase.WndProc(m)
            If (m.Result.ToInt32() = HTCLIENT) And (Me.PointToClient(Cursor.Position).Y <= 20) Then m.Result = New IntPtr(HTCAPTION)
        ElseIf (m.Msg = WM_NCLBUTTONDBLCLK) Then
        Else
            ' All remaining messages go to the default handler unchanged.
            MyBase.WndProc(m)
        End If
    End Sub

    'Version counter
    Dim CurrentBuild As Single = 1023

    'Fading in/out at beginning and end
    Dim Faded As Boolean = False

    Private Sub Form1_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' Timer1 drives the fade-in, and the label shows the build counter.
        Timer1.Start()
        Label2.Text = "Build " & CurrentBuild
    End Sub


    ''' <summary>
    ''' Checks the chosen ROM before any patching. A valid ROM locks the controls and starts the
    ''' worker for the selected voice option; an invalid one only shows a message.
    ''' </summary>
    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        If AboutBox1.Visible = True Then AboutBox1.Close()
        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' code-check is emptied first so the search below sees only the header from this ROM,
            ' not one left by an earlier check.
            If My.Computer.FileSystem.DirectoryExists(Environ("TEMP") & "\twewy-esp\code-check") Then My.Computer.FileSystem.DeleteDirectory(Environ("TEMP") & "\twewy-esp\code-check", FileIO.DeleteDirectoryOption.DeleteAllContents)
            My.Computer.FileSystem.CreateDirectory(Environ("TEMP") & "\twewy-esp\code-check")
            ' Shell with Wait set to True blocks until ndstool.exe exits, so header.bin exists
            ' before the search. Only the header is extracted here.
            Shell("""" & Environ("TEMP") & "\twewy-esp\ndstool.exe"" -x """ & OpenFileDialog1.FileName & """ -h """ & Environ("TEMP") & "\twewy-esp\code-check\header.bin""", AppWinStyle.Hide, True)
            Dim ValidRom As Boolean = False
            ' FindInFiles with ignoreCase False does a case-sensitive search of the top-level
            ' files for the marker. Any match marks the ROM valid, and the loop below only tests
            ' whether the collection has items.
            Dim MatchingFiles As Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.FindInFiles(Environ("TEMP") & "\twewy-esp\code-check", "AWLP", False, FileIO.SearchOption.SearchTopLevelOnly)
            For Each MatchingFile In MatchingFiles
                ValidRom = True
            Next
            If (ValidRom = True) Then
                ' The controls stay locked until a completion handler re-enables them, which keeps
                ' a second run from starting over the same working folders while a worker is busy.
                Button2.Enabled = False
                Button1.Visible = False
                RadioButton_VocesEspañolas.Enabled = False
                RadioButton_VocesInglesas.Enabled = False
                PictureBox2.Visible = True
                If RadioButton_VocesEspañolas.Checked = True Then
                    BackgroundWorker1.RunWorkerAsync()
                ElseIf RadioButton_VocesInglesas.Checked = True Then
                    BackgroundWorker2.RunWorkerAsync()
                End If
            Else
                MsgBox("¡Esa ROM no es del «The World Ends With You»!", MsgBoxStyle.OkOnly, "La ROM seleccionada no es válida.")
                Exit Sub
            End If
        End If

    End Sub

    ''' <summary>
    ''' Worker that applies the full patch. The steps run in a fixed order, each Shell call waits
    ''' for its process, and progress is reported at 0, 10, 50, 60 and 100 percent between them. Any
    ''' exception ends the run and reaches the completion handler as e.Error.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(sender As System.Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Try
            BackgroundWorker1.ReportProgress(0)
            ' 7za.exe extracts patch.7z into the working folder with -aoa, which overwrites files
            ' left by an earlier run without prompting. The copy step below expects this to
            ' produce a patch folder.
            Shell("""" & Environ("TEMP") & "\twewy-esp\7za.exe"" x -aoa -psge00GJ3 -o""" & Environ("TEMP") & "\twewy-esp"" """ & Environ("TEMP") & "\twewy-esp\patch.7z""", AppWinStyle.Hide, True)
            BackgroundWorker1.ReportProgress(10)
            My.Computer.FileSystem.CreateDirectory(Environ("TEMP") & "\twewy-esp\rom")
            ' Unpacks the ROM into rom: both CPU binaries, their overlay tables, the overlay and
            ' data folders, the banner and the header, each to the path the rebuild step reads
            ' back.
            Shell("""" & Environ("TEMP") & "\twewy-esp\ndstool.exe"" -x """ & OpenFileDialog1.FileName & """ -9 """ & Environ("TEMP") & "\twewy-esp\rom\arm9.bin"" -7 """ & Environ("TEMP") & "\twewy-esp\rom\arm7.bin"" -y9 """ & Environ("TEMP") & "\twewy-esp\rom\y9.bin"" -y7 """ & Environ("TEMP") & "\twewy-esp\rom\y7.bin"" -d """ & Environ("TEMP") & "\twewy-esp\rom\data"" -y """ & Environ("TEMP") & "\twewy-esp\rom\overlay"" -t """ & Environ("TEMP") & "\twewy-esp\rom\banner.bin"" -h """ & Environ("TEMP") & "\twewy-esp\rom\header.bin""", AppWinStyle.Hide, True)
            BackgroundWorker1.ReportProgress(50)
            ' Every file in patch overwrites or adds to the matching path in rom, so patch must
            ' mirror rom's layout.
            My.Computer.FileSystem.CopyDirectory(Environ("TEMP") & "\twewy-esp\patch", Environ("TEMP") & "\twewy-esp\rom", True)
            BackgroundWorker1.ReportProgress(60)
            ' Rebuilds patched.nds from the same set of parts extracted above. The tool's exit
            ' status is not checked here, so a failed rebuild shows up only as a missing
            ' patched.nds in the completion handler.
            Shell("""" & Environ("TEMP") & "\twewy-esp\ndstool.exe"" -c """ & Environ("TEMP") & "\twewy-esp\patched.nds"" -9 """ & Environ("TEMP") & "\twewy-esp\rom\arm9.bin"" -7 """ & Environ("TEMP") & "\twewy-esp\rom\arm7.bin"" -y9 """ & Environ("TEMP") & "\twewy-esp\rom\y9.bin"" -y7 """ & Environ("TEMP") & "\twewy-esp\rom\y7.bin"" -d """ & Environ("TEMP") & "\twewy-esp\rom\data"" -y """ & Environ("TEMP") & "\twewy-esp\rom\overlay"" -t """ & Environ("TEMP") & "\twewy-esp\rom\banner.bin"" -h """ & Environ("TEMP") & "\twewy-esp\rom\header.bin""", AppWinStyle.Hide, True)
            BackgroundWorker1.ReportProgress(100)
        Catch ex As Exception
            'Error catching routine: the error is handed on to RunWorkerCompleted as e.Error
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Raised on the UI thread for each ReportProgress call, so the bar and label can be updated
    ''' directly.
    ''' </summary>
    Private Sub BackgroundWorker1_ProgressChanged(sender As System.Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        ProgressBar1.Value = e.ProgressPercentage
        Label1.Text = e.ProgressPercentage & "%"
    End Sub

    ''' <summary>
    ''' Decides between saving and resetting after the full-patch worker. Only when the save dialog
    ''' is accepted do cleanup and re-enabling wait for BackgroundWorkerS.
    ''' </summary>
    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        ' Success needs a run with no error and a patched.nds. Any failure in the steps before it
        ' shows up here as the error branch, even when an earlier run left a patched.nds behind.
        If e.Error Is Nothing And My.Computer.FileSystem.FileExists(Environ("TEMP") & "\twewy-esp\patched.nds") = True Then
            Me.Show()
            If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                BackgroundWorkerS.RunWorkerAsync()
            Else
                MsgBox("Guardado de la ROM parcheada cancelado.", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Operación detenida")
                ' On cancel, patched.nds stays in the working folder. Only rom and patch are
                ' removed, and the controls return to their starting state.
                If My.Computer.FileSystem.DirectoryExists(Environ("TEMP") & "\twewy-esp\rom") = True Then My.Computer.FileSystem.DeleteDirectory(Environ("TEMP") & "\twewy-esp\rom", FileIO.DeleteDirectoryOption.DeleteAllContents)
                If My.Computer.FileSystem.DirectoryExists(Environ("TEMP") & "\twewy-esp\patch") = True Then My.Computer.FileSystem.DeleteDirectory(Environ("TEMP") & "\twewy-esp\patch", FileIO.DeleteDirectoryOption.DeleteAllContents)
                Button2.Enabled = True
                Button1.Visible = True
                RadioButton_VocesEspañolas.Enabled = True
                RadioButton_VocesInglesas.Enabled = True
                PictureBox2.Visible = False
                Label1.Text = "0%"
            End If
        Else
            ' The error path does the same reset; patched.nds is not deleted here either.
            MsgBox("Ha ocurrido un problema al intentar parchear el archivo. Asegúrate de que ningún tipo de antivirus/firewall esté bloqueando el parcheador e inténtalo de nuevo.", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Error")
            If My.Computer.FileSystem.DirectoryExists(Environ("TEMP") & "\twewy-esp\rom") = True Then My.Computer.FileSystem.DeleteDirectory(Environ("TEMP") & "\twewy-esp\rom", FileIO.DeleteDirectoryOption.DeleteAllContents)
            If My.Computer.FileSystem.DirectoryExists(Environ("TEMP") & "\twewy-esp\patch") = True Then My.Computer.FileSystem.DeleteDirectory(Environ("TEMP") & "\twewy-esp\patch", FileIO.DeleteDirectoryOption.DeleteAllContents)
            Button2.Enabled = True
            Button1.Visible = True
            RadioButton_VocesEspañolas.Enabled = True
            RadioButton_VocesInglesas.Enabled = True
            PictureBox2.Visible = False
            Label1.Text = "0%"
        End If
    End Sub

    ''' <summary>
    ''' Same sequence and progress steps as BackgroundWorker1_DoWork, except that only selected
    ''' parts of the patch are applied.
    ''' </summary>
    Private Sub BackgroundWorker2_DoWork(sender As System.Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker2.DoWork
        Try
            BackgroundWorker2.ReportProgress(0)
            Shell("""" & Environ("TEMP") & "\twewy-esp\7za.exe"" x -aoa -psge00GJ3 -o""" & Environ("TEMP") & "\twewy-esp"" """ & Environ("TEMP") & "\twewy-esp\patch.7z""", AppWinStyle.Hide, True)
            BackgroundWorker2.ReportProgress(10)
            My.Computer.FileSystem.CreateDirectory(Environ("TEMP") & "\twewy-esp\rom")
            Shell("""" & Environ("TEMP") & "\twewy-esp\ndstool.exe"" -x """ & OpenFileDialog1.FileName & """ -9 """ & Environ("TEMP") & "\twewy-esp\rom\arm9.bin"" -7 """ & Environ("TEMP") & "\twewy-esp\rom\arm7.bin"" -y9 """ & Environ("TEMP") & "\twewy-esp\rom\y9.bin"" -y7 """ & Environ("TEMP") & "\twewy-esp\rom\y7.bin"" -d """ & Environ("TEMP") & "\twewy-esp\rom\data"" -y """ & Environ("TEMP") & "\twewy-esp\rom\overlay"" -t """ & Environ("TEMP") & "\twewy-esp\rom\banner.bin"" -h """ & Environ("TEMP") & "\twewy-esp\rom\header.bin""", AppWinStyle.Hide, True)
            BackgroundWorker2.ReportProgress(50)
            ' Only the banner, the header and the listed Apl_ folders under data are taken from
            ' patch, so the rest of rom keeps the ROM's own files. CopyDirectory with overwrite
            ' True merges into the existing folder, replacing files that share a name.
            My.Computer.FileSystem.CopyFile(Environ("TEMP") & "\twewy-esp\patch\banner.bin", Environ("TEMP") & "\twewy-esp\rom\banner.bin", True)
            My.Computer.FileSystem.CopyFile(Environ("TEMP") & "\twewy-esp\patch\header.bin", Environ("TEMP") & "\twewy-esp\rom\header.bin", True)
            My.Computer.FileSystem.CopyDirectory(Environ("TEMP") & "\twewy-esp\patch\data\Apl_Fuk", Environ("TEMP") & "\twewy-esp\rom\data\Apl_Fuk", True)
            My.Computer.FileSystem.CopyDirectory(Environ("TEMP") & "\twewy-esp\patch\data\Apl_Fur", Environ("TEMP") & "\twewy-esp\rom\data\Apl_Fur", True)
            My.Computer.FileSystem.CopyDirectory(Environ("TEMP") & "\twewy-esp\patch\data\Apl_Hir", Environ("TEMP") & "\twewy-esp\rom\data\Apl_Hir", True)
            My.Computer.FileSystem.CopyDirectory(Environ("TEMP") & "\twewy-esp\patch\data\Apl_Hor", Environ("TEMP") & "\twewy-esp\rom\data\Apl_Hor", True)
            My.Computer.FileSystem.CopyDirectory(Environ("TEMP") & "\twewy-esp\patch\data\Apl_Kit", Environ("TEMP") & "\twewy-esp\rom\data\Apl_Kit", True)
            My.Computer.FileSystem.CopyDirectory(Environ("TEMP") & "\twewy-esp\patch\data\Apl_Mor", Environ("TEMP") & "\twewy-esp\rom\data\Apl_Mor", True)
            My.Computer.FileSystem.CopyDirectory(Environ("TEMP") & "\twewy-esp\patch\data\Apl_Sug", Environ("TEMP") & "\twewy-esp\rom\data\Apl_Sug", True)
            My.Computer.FileSystem.CopyDirectory(Environ("TEMP") & "\twewy-esp\patch\data\Apl_Suy", Environ("TEMP") & "\twewy-esp\rom\data\Apl_Suy", True)
            My.Computer.FileSystem.CopyDirectory(Environ("TEMP") & "\twewy-esp\patch\data\Apl_Tak", Environ("TEMP") & "\twewy-esp\rom\data\Apl_Tak", True)
            My.Computer.FileSystem.CopyDirectory(Environ("TEMP") & "\twewy-esp\patch\data\Apl_Usr", Environ("TEMP") & "\twewy-esp\rom\data\Apl_Usr", True)
            BackgroundWorker2.ReportProgress(60)
            Shell("""" & Environ("TEMP") & "\twewy-esp\ndstool.exe"" -c """ & Environ("TEMP") & "\twewy-esp\patched.nds"" -9 """ & Environ("TEMP") & "\twewy-esp\rom\arm9.bin"" -7 """ & Environ("TEMP") & "\twewy-esp\rom\arm7.bin"" -y9 """ & Environ("TEMP") & "\twewy-esp\rom\y9.bin"" -y7 """ & Environ("TEMP") & "\twewy-esp\rom\y7.bin"" -d """ & Environ("TEMP") & "\twewy-esp\rom\data"" -y """ & Environ("TEMP") & "\twewy-esp\rom\overlay"" -t """ & Environ("TEMP") & "\twewy-esp\rom\banner.bin"" -h """ & Environ("TEMP") & "\twewy-esp\rom\header.bin""", AppWinStyle.Hide, True)
            BackgroundWorker2.ReportProgress(100)
        Catch ex As Exception
            'Error catching routine: the error is handed on to RunWorkerCompleted as e.Error
            Throw
        End Try
    End Sub

    Private Sub BackgroundWorker2_ProgressChanged(sender As System.Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker2.ProgressChanged
        ProgressBar1.Value = e.ProgressPercentage
        Label1.Text = e.ProgressPercentage & "%"
    End Sub

    ''' <summary>
    ''' Mirror of BackgroundWorker1_RunWorkerCompleted. Keep both alike, since either worker can
    ''' come before BackgroundWorkerS.
    ''' </summary>
    Private Sub BackgroundWorker2_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles BackgroundWorker2.RunWorkerCompleted
        If e.Error Is Nothing And My.Computer.FileSystem.FileExists(Environ("TEMP") & "\twewy-esp\patched.nds") = True Then
            Me.Show()
            If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                BackgroundWorkerS.RunWorkerAsync()
            Else
                MsgBox("Guardado de la ROM parcheada cancelado.", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Operación detenida")
                If My.Computer.FileSystem.DirectoryExists(Environ("TEMP") & "\twewy-esp\rom") = True Then My.Computer.FileSystem.DeleteDirectory(Environ("TEMP") & "\twewy-esp\rom", FileIO.DeleteDirectoryOption.DeleteAllContents)
                If My.Computer.FileSystem.DirectoryExists(Environ("TEMP") & "\twewy-esp\patch") = True Then My.Computer.FileSystem.DeleteDirectory(Environ("TEMP") & "\twewy-esp\patch", FileIO.DeleteDirectoryOption.DeleteAllContents)
                Button2.Enabled = True
                Button1.Visible = True
                RadioButton_VocesEspañolas.Enabled = True
                RadioButton_VocesInglesas.Enabled = True
                PictureBox2.Visible = False
                Label1.Text = "0%"
            End If
        Else
            MsgBox("Ha ocurrido un problema al intentar parchear el archivo. Asegúrate de que ningún tipo de antivirus/firewall esté bloqueando el parcheador e inténtalo de nuevo.", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Error")
            If My.Computer.FileSystem.DirectoryExists(Environ("TEMP") & "\twewy-esp\rom") = True Then My.Computer.FileSystem.DeleteDirectory(Environ("TEMP") & "\twewy-esp\rom", FileIO.DeleteDirectoryOption.DeleteAllContents)
            If My.Computer.FileSystem.DirectoryExists(Environ("TEMP") & "\twewy-esp\patch") = True Then My.Computer.FileSystem.DeleteDirectory(Environ("TEMP") & "\twewy-esp\patch", FileIO.DeleteDirectoryOption.DeleteAllContents)
            Button2.Enabled = True
            Button1.Visible = True
            RadioButton_VocesEspañolas.Enabled = True
            RadioButton_VocesInglesas.Enabled = True
            PictureBox2.Visible = False
            Label1.Text = "0%"
        End If
    End Sub

    ''' <summary>
    ''' Runs after the user has picked a save path. It pads patched.nds and then moves it there.
    ''' </summary>
    Private Sub BackgroundWorkerS_DoWork(sender As System.Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorkerS.DoWork
        ' 134217728 bytes is 128 MiB (2^27), the size the saved image is padded to.
        ' Bulk appends of 1024 bytes run while the file is under 134216704 bytes, which is 1024
        ' below 128 MiB, so they never pass it. Single-byte appends then bring it to exactly
        ' 134217728.
        Do While My.Computer.FileSystem.GetFileInfo(Environ("TEMP") & "\twewy-esp\patched.nds").Length < 134216704
            ' Each pass appends the ASCII bytes of a run of '0' characters, so the padding is the
            ' byte 0x30, not zero bytes. Example: a 134,000,000-byte file takes 212 bulk passes to
            ' reach 134,217,088 bytes, then 640 single bytes to reach 134,217,728.
            My.Computer.FileSystem.WriteAllBytes(Environ("TEMP") & "\twewy-esp\patched.nds", New System.Text.ASCIIEncoding().GetBytes("0000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000"), True)
        Loop
        ' An image already at or above 134217728 bytes skips both loops and is moved without
        ' padding.
        Do While My.Computer.FileSystem.GetFileInfo(Environ("TEMP") & "\twewy-esp\patched.nds").Length < 134217728
            My.Computer.FileSystem.WriteAllBytes(Environ("TEMP") & "\twewy-esp\patched.nds", New System.Text.ASCIIEncoding().GetBytes("0"), True)
        Loop
        ' MoveFile with overwrite True replaces any existing file at the chosen path. If it
        ' throws, the exception reaches the completion handler as e.Error.
        My.Computer.FileSystem.MoveFile(Environ("TEMP") & "\twewy-esp\patched.nds", SaveFileDialog1.FileName, True)
    End Sub

    Private Sub BackgroundWorkerS_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles BackgroundWorkerS.RunWorkerCompleted
        ' This runs whether or not the save worked. patched.nds is normally gone after the move;
        ' when the move failed the user is told and patched.nds is kept, so the result is not lost.
        If e.Error IsNot Nothing Then MsgBox("No se ha podido guardar la ROM parcheada: " & e.Error.Message & vbCrLf & vbCrLf & "La ROM parcheada sigue en «" & Environ("TEMP") & "\twewy-esp\patched.nds».", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Error")
        ' The rom and patch working folders are removed on every outcome of the save.
        If My.Computer.FileSystem.DirectoryExists(Environ("TEMP") & "\twewy-esp\rom") = True Then My.Computer.FileSystem.DeleteDirectory(Environ("TEMP") & "\twewy-esp\rom", FileIO.DeleteDirectoryOption.DeleteAllContents)
        If My.Computer.FileSystem.DirectoryExists(Environ("TEMP") & "\twewy-esp\patch") = True Then My.Computer.FileSystem.DeleteDirectory(Environ("TEMP") & "\twewy-esp\patch", FileIO.DeleteDirectoryOption.DeleteAllContents)
        ' A patched.nds left over is deleted only after a successful move. After a failed move it
        ' is kept at the path named in the message above.
        If e.Error Is Nothing And My.Computer.FileSystem.FileExists(Environ("TEMP") & "\twewy-esp\patched.nds") = True Then My.Computer.FileSystem.DeleteFile(Environ("TEMP") & "\twewy-esp\patched.nds")
        ' These controls were locked when patching began in Button1_Click.
        Button2.Enabled = True
        Button1.Visible = True
        RadioButton_VocesEspañolas.Enabled = True
        RadioButton_VocesInglesas.Enabled = True
        PictureBox2.Visible = False
        Label1.Text = "0%"
    End Sub

    ''' <summary>
    ''' Button2 is disabled during patching, so the about box opens only while idle. Button1_Click
    ''' closes it when a new check starts.
    ''' </summary>
    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        AboutBox1.Show()
    End Sub

    Private Sub Button3_Click(sender As System.Object, e As System.EventArgs) Handles Button3.Click
        ' A confirmed exit still goes through Form1_FormClosing, so the fade-out runs first.
        If MsgBox("¿Seguro que quieres salir del parcheador?", MsgBoxStyle.YesNo, "Salir") = MsgBoxResult.Yes Then Me.Close()
    End Sub

    ''' <summary>
    ''' Closing happens twice. The first request is cancelled and starts Timer2's fade-out; Timer2
    ''' then sets Faded and calls Close again, and that second request goes through.
    ''' </summary>
    Private Sub Form1_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Faded = False Then
            e.Cancel = True
            Timer2.Start()
        ElseIf Faded = True Then
            ' Removes the whole working folder, tools and archive included, through cmd with Wait
            ' set to False, so the form does not wait for the deletion.
            Shell("cmd /c rd /s /q """ & Environ("TEMP") & "\twewy-esp""", AppWinStyle.Hide, False)
        End If
    End Sub

    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick
        ' The fade-in raises Opacity by 0.05 per tick and stops once it reaches 0.95. It yields
        ' while Timer2 is fading out, so the two timers do not fight.
        If Me.Opacity < 0.95 And Timer2.Enabled = False Then Me.Opacity = Me.Opacity + 0.05
    End Sub

    Private Sub Timer2_Tick(sender As System.Object, e As System.EventArgs) Handles Timer2.Tick
        ' The fade-out lowers Opacity by 0.05 per tick. Once Opacity is 0 it marks Faded and
        ' closes the form again.
        If Me.Opacity > 0 Then
            Me.Opacity = Me.Opacity - 0.05
        ElseIf Me.Opacity = 0 Then
            Faded = True
            Me.Close()
        End If
    End Sub
End Class
