Imports Parcheador_TWEWY_Final

''' <summary>
''' Every test runs its body through RunInWorkFolder, so it runs on the harness UI thread with a
''' fresh TEMP. Each Answer is registered before the click that opens its dialog, and its timer
''' ticks inside that dialog's modal loop on the same thread.
''' </summary>
Public Class PatchingTests
    ''' <summary>
    ''' Holds the files the patch is expected to put into the image; Substring(Patch.Length + 1)
    ''' drops this folder and its separator to get the matching relative path in an unpacked image.
    ''' </summary>
    ReadOnly Patch As String = Path.Combine(Stubs, "patch")

    'Picks the image in the open dialog that "Parchear" shows
    Sub ChooseImage(ByVal Main As Form1, ByVal Image As String)
        ' The answer below only presses the accept button, so the path must already be in FileName
        ' when the dialog opens.
        Main.OpenFileDialog1.FileName = Image
        Answer("Cargar ROM para parchear", Sub(Dialog) Dialog.AcceptButton.PerformClick())
    End Sub

    'Accepts the message with this title; the function returned tells whether it was shown
    Function Acknowledge(ByVal Title As String) As Func(Of Boolean)
        ' Captured by both closures: the reply sets it once the message appears, and the returned
        ' function reads it later, so callers check it only after the click or WaitFor has
        ' returned.
        Dim Shown As Boolean = False
        Answer(Title, Sub(Message)
                          Shown = True
                          Message.AcceptButton.PerformClick()
                      End Sub)
        Return Function() Shown
    End Function

    'After a run the work folders are gone and a new run can start
    Sub AssertReadyAgain(ByVal Main As Form1)
        ' Both the rom and patch subfolders of Work must be gone after success, cancel or error
        ' alike.
        Assert.False(Directory.Exists(Path.Combine(Work, "rom")) Or Directory.Exists(Path.Combine(Work, "patch")))
        ' Parchear shown again, and Acerca de plus both voice choices enabled again.
        Assert.True(Main.Button1.Visible And Main.Button2.Enabled And Main.RadioButton_VocesEspañolas.Enabled And Main.RadioButton_VocesInglesas.Enabled)
        Assert.False(Main.PictureBox2.Visible)
        ' The progress label is back at its start value.
        Assert.Equal("0%", Main.Label1.Text)
    End Sub

    <Fact>
    Sub SpanishVoicesPatchTheWholeTreeAndSaveA128MiBImage()
        RunInWorkFolder(Sub()
                            Dim Main As Form1 = ShowMainForm()
                            ChooseImage(Main, MakeImage("AWLP"))
                            Main.SaveFileDialog1.FileName = Path.Combine(Temp, "TWEWY_ESP.nds")
                            Answer("Guardar ROM parcheada", Sub(Dialog) Dialog.AcceptButton.PerformClick())
                            ' Button1 hides at once while the run goes on; WaitFor pumps events
                            ' until it shows again, failing after two minutes.
                            Main.Button1.PerformClick()
                            Assert.False(Main.Button1.Visible)
                            WaitFor(Function() Main.Button1.Visible)

                            Dim Saved As Byte() = File.ReadAllBytes(Main.SaveFileDialog1.FileName)
                            ' 134217728 is 128 × 1024 × 1024, the exact size the saved image must
                            ' have.
                            Assert.Equal(134217728L, Saved.Length)
                            ' Every byte after the used size stored at 0x80 must be the 0x30 fill,
                            ' not zero.
                            Assert.All(Saved.Skip(BitConverter.ToInt32(Saved, &H80)), Sub(Padding) Assert.Equal(CByte(&H30), Padding))
                            Unpack(Main.SaveFileDialog1.FileName, Path.Combine(Temp, "saved"))
                            ' Each data file of the patch, plus its banner, must come back byte
                            ' for byte after unpacking the saved image.
                            For Each Patched As String In Directory.GetFiles(Path.Combine(Patch, "data"), "*", SearchOption.AllDirectories).Append(Path.Combine(Patch, "banner.bin"))
                                Assert.Equal(File.ReadAllBytes(Patched), File.ReadAllBytes(Path.Combine(Temp, "saved", Patched.Substring(Patch.Length + 1))))
                            Next
                            Assert.Equal(File.ReadAllBytes(Path.Combine(Patch, "header.bin")).Take(&H10), File.ReadAllBytes(Path.Combine(Temp, "saved", "header.bin")).Take(&H10))
                            ' Files the patch does not carry keep their original text, inside and
                            ' outside the Apl_ folders.
                            Assert.Equal("original data/Apl_Hir/propio.txt", File.ReadAllText(Path.Combine(Temp, "saved", "data", "Apl_Hir", "propio.txt")))
                            Assert.Equal("original data/Otro/propio.txt", File.ReadAllText(Path.Combine(Temp, "saved", "data", "Otro", "propio.txt")))
                            Assert.Equal("overlay", File.ReadAllText(Path.Combine(Temp, "saved", "overlay", "overlay_0000.bin")))
                            AssertReadyAgain(Main)
                        End Sub)
    End Sub

    <Fact>
    Sub EnglishVoicesApplyOnlyBannerHeaderAndAplFoldersAndCancellingTheSaveBringsTheButtonsBack()
        RunInWorkFolder(Sub()
                            Dim Main As Form1 = ShowMainForm()
                            Main.RadioButton_VocesInglesas.Checked = True
                            ChooseImage(Main, MakeImage("AWLP"))
                            Dim Parts As String = Path.Combine(Temp, "patched")
                            ' The intermediate Work/patched.nds is unpacked while the save dialog
                            ' is still open, before cancelling it.
                            Answer("Guardar ROM parcheada", Sub(Dialog)
                                                                Unpack(Path.Combine(Work, "patched.nds"), Parts)
                                                                Dialog.CancelButton.PerformClick()
                                                            End Sub)
                            ' Cancelling the save is expected to end in this message.
                            Dim Cancelled As Func(Of Boolean) = Acknowledge("Operación detenida")
                            Main.Button1.PerformClick()
                            WaitFor(Function() Main.Button1.Visible)

                            Assert.Equal(File.ReadAllBytes(Path.Combine(Patch, "banner.bin")), File.ReadAllBytes(Path.Combine(Parts, "banner.bin")))
                            Assert.Equal(File.ReadAllBytes(Path.Combine(Patch, "header.bin")).Take(&H10), File.ReadAllBytes(Path.Combine(Parts, "header.bin")).Take(&H10))
                            ' Each folder under patch/data is expected to hold a muestra.txt that
                            ' replaces the one in the folder of the same name.
                            For Each Folder As String In Directory.GetDirectories(Path.Combine(Patch, "data"))
                                Assert.Equal(File.ReadAllText(Path.Combine(Folder, "muestra.txt")), File.ReadAllText(Path.Combine(Parts, "data", Path.GetFileName(Folder), "muestra.txt")))
                            Next
                            ' With English voices no muestra.txt may land directly in data.
                            Assert.False(File.Exists(Path.Combine(Parts, "data", "muestra.txt")))
                            Assert.Equal("original data/Apl_Hir/propio.txt", File.ReadAllText(Path.Combine(Parts, "data", "Apl_Hir", "propio.txt")))
                            Assert.Equal("original data/Otro/propio.txt", File.ReadAllText(Path.Combine(Parts, "data", "Otro", "propio.txt")))

                            Assert.True(Cancelled())
                            AssertReadyAgain(Main)
                        End Sub)
    End Sub

    ''' <summary>
    ''' AXYZ differs from the game code AWLP that the other tests use.
    ''' </summary>
    <Fact>
    Sub ImageWithoutTheGameCodeIsRefused()
        RunInWorkFolder(Sub()
                            Dim Main As Form1 = ShowMainForm()
                            ChooseImage(Main, MakeImage("AXYZ"))
                            Dim Refused As Func(Of Boolean) = Acknowledge("La ROM seleccionada no es válida.")
                            Main.Button1.PerformClick()
                            ' Checked right after the click with no WaitFor, so the refusal must
                            ' have been shown and answered before PerformClick returned.
                            Assert.True(Refused())
                            ' The refused image must not start either worker.
                            Assert.False(Main.BackgroundWorker1.IsBusy Or Main.BackgroundWorker2.IsBusy)
                            Assert.True(Main.Button1.Visible And Main.Button2.Enabled)
                        End Sub)
    End Sub

    <Fact>
    Sub DamagedImageShowsTheErrorRemovesTheWorkFoldersAndBringsTheButtonsBack()
        RunInWorkFolder(Sub()
                            Dim Main As Form1 = ShowMainForm()
                            'The header has the game code, but its ARM9 size runs past the end of the image
                            Dim Damaged As Byte() = Header("AWLP")
                            ' The ARM9 size at 0x2C becomes 0x100000, one MiB, while the file is
                            ' only the 0x200-byte header, so unpacking cannot slice that part.
                            BitConverter.GetBytes(&H100000).CopyTo(Damaged, &H2C)
                            File.WriteAllBytes(Path.Combine(Temp, "dañada.nds"), Damaged)
                            ChooseImage(Main, Path.Combine(Temp, "dañada.nds"))
                            Dim Failed As Func(Of Boolean) = Acknowledge("Error")
                            Main.Button1.PerformClick()
                            WaitFor(Function() Main.Button1.Visible)
                            Assert.True(Failed())
                            AssertReadyAgain(Main)
                        End Sub)
    End Sub

    'Saves a patched.nds of this size to Target through the save worker
    Sub SavePatched(ByVal Main As Form1, ByVal Size As Long, ByVal Target As String)
        ' SetLength fills the file with Size zero bytes, so no patching run is needed before
        ' saving.
        Using Patched As FileStream = File.Create(Path.Combine(Work, "patched.nds"))
            Patched.SetLength(Size)
        End Using
        Main.SaveFileDialog1.FileName = Target
        ' Runs only the save worker; WaitFor pumps events so its completion handlers run on this
        ' thread.
        Main.BackgroundWorkerS.RunWorkerAsync()
        WaitFor(Function() Not Main.BackgroundWorkerS.IsBusy)
    End Sub

    <Fact>
    Sub SavePadsAnImageNearTheLimitToExactly128MiB()
        RunInWorkFolder(Sub()
                            Dim Main As Form1 = ShowMainForm()
                            ' 134217728 − 1026 = 134216702 bytes, which the save is expected to
                            ' pad to 128 MiB.
                            SavePatched(Main, 134217728 - 1026, Path.Combine(Temp, "TWEWY_ESP.nds"))
                            Assert.Equal(134217728L, New FileInfo(Main.SaveFileDialog1.FileName).Length)
                        End Sub)
    End Sub

    <Fact>
    Sub AFailedSaveIsReportedAndKeepsThePatchedImage()
        RunInWorkFolder(Sub()
                            Dim Main As Form1 = ShowMainForm()
                            Dim Failed As Func(Of Boolean) = Acknowledge("Error")
                            'A folder that no one may write to, not even root
                            SavePatched(Main, 134217728 - 1024, "/proc/TWEWY_ESP.nds")
                            Assert.True(Failed())
                            ' Created 1024 bytes short, patched.nds is expected at 128 MiB, so the
                            ' padding is written into it in place and stays after the failed copy.
                            Assert.Equal(134217728L, New FileInfo(Path.Combine(Work, "patched.nds")).Length)
                        End Sub)
    End Sub
End Class
