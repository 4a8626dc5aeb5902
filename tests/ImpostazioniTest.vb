''' <summary>
''' Impostazioni > Calcolo and File > Salva impostazioni.
''' </summary>
Public Class ImpostazioniTest

    ''' <summary>
    ''' Ok copies the dialog's controls into Info, while Annulla leaves Info as it was.
    ''' </summary>
    <Fact>
    Sub Calcolo_OkMemorizzaAnnullaLascia()
        Dim Prima As InformazioniPerEsecuzione
        Try
            FiloUI.Esegui(Sub()
                              Dim Base = FiloUI.Principale()
                              ' Prima is read on the UI thread after Principale has run the start,
                              ' so Finally restores the loaded settings for later tests.
                              Prima = Info   ' dopo l'avvio, che carica le impostazioni
                              Info.DefTag = False : Info.SovrCQC = True : Info.OutMod = 0.05
                              Base.MnuImpostazioniCalcolo.PerformClick()
                              Dim Dialogo = Global.Tel2016.My.MyProject.Forms.FormImpostazCalcolo
                              ' The dialog shows OutMod as a percentage: 0.05 shows as "5", and
                              ' "20" is stored as 0.2.
                              Assert.Equal("5", Dialogo.TxtOutMod.Text)
                              Dialogo.ChkDefTag.Checked = True
                              Dialogo.BtnSRSS.Checked = True
                              Dialogo.TxtOutMod.Text = "20"
                              Dialogo.BtnOk.PerformClick()
                              Assert.True(Info.DefTag)
                              ' Choosing SRSS turns SovrCQC off.
                              Assert.False(Info.SovrCQC)
                              Assert.Equal(0.2F, Info.OutMod)

                              Base.MnuImpostazioniCalcolo.PerformClick()
                              Dialogo = Global.Tel2016.My.MyProject.Forms.FormImpostazCalcolo
                              Dialogo.ChkDefTag.Checked = False
                              Dialogo.TxtOutMod.Text = "50"
                              Dialogo.BtnAnnulla.PerformClick()
                              ' After Annulla, the edited box and checkbox leave DefTag and OutMod
                              ' unchanged.
                              Assert.True(Info.DefTag)
                              Assert.Equal(0.2F, Info.OutMod)

                              ' con la virgola decimale della cultura la soglia torna intera da Ok
                              Dim Cultura = Thread.CurrentThread.CurrentCulture
                              Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("it-IT")
                              Try
                                  Info.OutMod = 0.055
                                  Base.MnuImpostazioniCalcolo.PerformClick()
                                  Global.Tel2016.My.MyProject.Forms.FormImpostazCalcolo.BtnOk.PerformClick()
                                  ' Ok rewrites OutMod from the box even when nothing was edited.
                                  ' Under it-IT, 0.055 shows as "5.5" or "5,5", and either must be
                                  ' read back to 0.055.
                                  Assert.Equal(0.055F, Info.OutMod)
                              Finally
                                  Thread.CurrentThread.CurrentCulture = Cultura
                              End Try
                          End Sub)
        Finally
            Info = Prima
        End Try
    End Sub

    <Fact>
    Sub SalvaImpostazioni_FileIniRilettoAllAvvio()
        ' The settings file sits beside the executable, where the program is expected to reread it
        ' at start.
        Dim FileIni As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Tel2016.ini")
        Dim Prima As InformazioniPerEsecuzione
        Try
            FiloUI.Esegui(Sub()
                              Dim Base = FiloUI.Principale()
                              Prima = Info   ' dopo l'avvio, che carica le impostazioni
                              Info.DefTag = True : Info.OutMod = 0.15 : Info.ScalaPx = 0.3
                              Base.MnuSalvaImpost.PerformClick()
                          End Sub)
            ' The file is read after Esegui returns, so the write on the UI thread has finished.
            ' True is written as VERO.
            Assert.Contains("DEFTAG=VERO", IO.File.ReadAllLines(FileIni))
            ' Info is set to other values before rereading, so the checks below can pass only if
            ' ImpostazioniGenerali took the values from the file.
            Info.DefTag = False : Info.OutMod = 0.05 : Info.ScalaPx = 0.2
            Tel2016.ImpostazioniGenerali(Info)
            Assert.True(Info.DefTag)
            Assert.Equal(0.15F, Info.OutMod)
            Assert.Equal(0.3F, Info.ScalaPx)
        Finally
            ' The ini is deleted so that later tests do not start from these saved values.
            IO.File.Delete(FileIni)
            Info = Prima
        End Try
    End Sub

End Class
