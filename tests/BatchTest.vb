''' <summary>
''' Batch mode as a user runs it: the built exe in a folder holding the data file.
''' </summary>
Public Class BatchTest

    <Fact>
    Sub Mensola_ScriveRelazioneETabelleEdEsceConZero()
        Dim Cartella As String = IO.Path.Combine(IO.Path.GetTempPath(), "tel2016-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(Cartella)
        Try
            IO.File.Copy(FiloUI.FileDati("MENSOLA.TXT"), IO.Path.Combine(Cartella, "MENSOLA.TXT"))
            Dim Avvio As New ProcessStartInfo("mono", """" & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Tel2016.exe") & """ /INP=MENSOLA.TXT /E")
            Avvio.WorkingDirectory = Cartella
            Avvio.UseShellExecute = False
            Avvio.RedirectStandardError = True
            Avvio.EnvironmentVariables("MONO_IOMAP") = "all"
            Using Processo As Process = Process.Start(Avvio)
                Dim Errori As String = Processo.StandardError.ReadToEnd()
                If Not Processo.WaitForExit(60000) Then Processo.Kill()
                Assert.Equal("", Errori)
                Assert.Equal(0, Processo.ExitCode)
            End Using
            ' senza /OUT= il nome della relazione è ricavato da quello dei dati
            Dim Relazione As String = IO.File.ReadAllText(IO.Path.Combine(Cartella, "MENSOLA.TXT.out"))
            Assert.Contains("  2           0.000      -0.556      -0.278", Relazione)
            For Each Estensione As String In {".AST", ".SPN", ".SPO"}
                Assert.True(IO.File.Exists(IO.Path.Combine(Cartella, "MENSOLA" & Estensione)), Estensione)
            Next
        Finally
            IO.Directory.Delete(Cartella, True)
        End Try
    End Sub

End Class
