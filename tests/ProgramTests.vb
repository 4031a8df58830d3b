Imports Parcheador_TWEWY_Final

''' <summary>
''' Drives the application's entry point, the Acerca de box and the Salir button on the harness UI
''' thread.
''' </summary>
Public Class ProgramTests
    <Fact>
    Sub StartShowsTheMainFormWithItsBuild()
        RunInWorkFolder(Sub()
                            Dim Build As String = Nothing
                            ' Found by the main window's title; reads the build label and closes
                            ' the window, which lets the call below return.
                            Answer("Parcheador «The World Ends With You» Final", Sub(Main)
                                                                                    Build = CType(Main, Form1).Label2.Text
                                                                                    Main.Close()
                                                                                End Sub)
                            ' Runs the application on this thread and blocks until its main form
                            ' closes.
                            Global.Parcheador_TWEWY_Final.My.MyApplication.Main(New String() {})
                            Assert.Equal("Build 1023", Build)
                        End Sub)
    End Sub

    <Fact>
    Sub AcercaDeShowsTheTitleAndVersionUntilParchearOrAceptarClosesIt()
        RunInWorkFolder(Sub()
                            Dim Main As Form1 = ShowMainForm()
                            ' The about box opens without blocking, so the test can look it up
                            ' among the open forms.
                            Main.Button2.PerformClick()
                            Dim About As AboutBox1 = Application.OpenForms.OfType(Of AboutBox1).Single()
                            Assert.Equal(Main.Text, About.LabelTitle.Text)
                            Assert.Equal("Versión " & GetType(Form1).Assembly.GetName().Version.ToString(), About.LabelVersion.Text)
                            ' Parchear opens the load dialog; cancelling it still leaves the about
                            ' box closed.
                            Answer("Cargar ROM para parchear", Sub(Dialog) Dialog.CancelButton.PerformClick())
                            Main.Button1.PerformClick()
                            Assert.True(About.IsDisposed)
                            Main.Button2.PerformClick()
                            Application.OpenForms.OfType(Of AboutBox1).Single().OKButton.PerformClick()
                            Assert.Empty(Application.OpenForms.OfType(Of AboutBox1))
                        End Sub)
    End Sub

    <Fact>
    Sub SalirAsksThenFadesOutAndRemovesTheWorkFolder()
        RunInWorkFolder(Sub()
                            Dim Main As Form1 = ShowMainForm()
                            ' Mnemonic ampersands are stripped so the No button is found by its
                            ' visible text.
                            Answer("Salir", Sub(Question) Question.Controls.OfType(Of Button).Single(Function(Choice) Choice.Text.Replace("&", "") = "No").PerformClick())
                            Main.Button3.PerformClick()
                            ' Answering No must neither start the fade timer nor hide the window.
                            Assert.False(Main.Timer2.Enabled)
                            Assert.True(Main.Visible)
                            Answer("Salir", Sub(Question) Question.AcceptButton.PerformClick())
                            Main.Button3.PerformClick()
                            ' Answering Yes fades the window to opacity 0 before it is disposed,
                            ' then the work folder is removed.
                            WaitFor(Function() Main.IsDisposed)
                            Assert.Equal(0, Main.Opacity)
                            WaitFor(Function() Not Directory.Exists(Work))
                        End Sub)
    End Sub
End Class
