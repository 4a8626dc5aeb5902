''' <summary>
''' The built exe run as a user runs it, in a folder of its own holding the data file.
''' </summary>
Public Class BatchTest

    ''' <summary>Runs Tel2016.exe (from Eseguibile's folder) in Cartella and checks a clean exit.</summary>
    Private Shared Sub Avvia(ByVal Cartella As String, ByVal Argomenti As String, ByVal Eseguibile As String)
        Dim Avvio As New ProcessStartInfo("mono", """" & Eseguibile & """ " & Argomenti)
        Avvio.WorkingDirectory = Cartella
        Avvio.UseShellExecute = False
        Avvio.RedirectStandardError = True
        Avvio.EnvironmentVariables("MONO_IOMAP") = "all"
        Using Processo As Process = Process.Start(Avvio)
            Dim Errori As String = Processo.StandardError.ReadToEnd()
            If Not Processo.WaitForExit(60000) Then Processo.Kill()
            ' Mono's X11 layer may warn "Could not set X locale modifiers"; no exception may show
            Assert.DoesNotContain("Exception", Errori)
            Assert.Equal(0, Processo.ExitCode)
        End Using
    End Sub

    Private Shared Function NuovaCartella(ByVal Dati As String) As String
        NuovaCartella = IO.Path.Combine(IO.Path.GetTempPath(), "tel2016-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(NuovaCartella)
        IO.File.Copy(FiloUI.FileDati(Dati), IO.Path.Combine(NuovaCartella, Dati))
    End Function

    <Fact>
    Sub Mensola_ScriveRelazioneETabelleEdEsceConZero()
        Dim Cartella As String = NuovaCartella("MENSOLA.TXT")
        Try
            Avvia(Cartella, "/INP=MENSOLA.TXT /E", IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Tel2016.exe"))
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

    <Fact>
    Sub Avvio_DefaultPoiFileIniPoiRigaDiComando()
        ' Tel2016.ini sta accanto all'eseguibile: programma e file ini in una cartella propria
        Dim Cartella As String = NuovaCartella("TREPIANI.TXT")
        Try
            For Each Nome As String In {"Tel2016.exe", "System.Windows.Forms.DataVisualization.dll"}
                IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Nome), IO.Path.Combine(Cartella, Nome))
            Next
            IO.File.WriteAllLines(IO.Path.Combine(Cartella, "Tel2016.ini"), {"DEFTAG=VERO", "SOVRCQC=FALSO", "FILEOUT=DAL-FILE-INI.OUT"})
            Avvia(Cartella, "/INP=TREPIANI.TXT /S=CQC /E /OM=0.06", IO.Path.Combine(Cartella, "Tel2016.exe"))
            Dim Relazione As String = IO.File.ReadAllText(IO.Path.Combine(Cartella, "DAL-FILE-INI.OUT"))
            Assert.Contains("- tenendo conto della deformazione estensionale delle aste", Relazione)   ' default
            Assert.Contains("- tenendo conto della deformazione a taglio delle aste", Relazione)      ' file ini
            Assert.Contains("Sovrapposizione modale effettuata col metodo CQC", Relazione)           ' riga di comando
            ' /OM= per ultimo: soglia 6 %, il modo 3 (5.79 %) non è stampato
            Assert.Contains("presi in considerazione ma non stampati", Relazione)
        Finally
            IO.Directory.Delete(Cartella, True)
        End Try
    End Sub

End Class
