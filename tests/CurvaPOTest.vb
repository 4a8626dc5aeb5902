''' <summary>
''' The pushover curve window, reached as a user reaches it: data opened, calculation run, moment
''' diagram shown, then "+" past the load conditions to the pushover.
''' </summary>
Public Class CurvaPOTest

    <Fact>
    Sub Pushover_CurvaConUnPuntoPerPassoEMarcatoreSulPasso()
        FiloUI.Esegui(Sub()
                          Dim Base = FiloUI.Principale()
                          Dim NoDati As Boolean
                          Info.FI = FiloUI.FileDati("PUSHOVER.TXT")
                          Base.ApriFileDati(NoDati)
                          Assert.False(NoDati)
                          Base.MnuEseguiCalcolo.PerformClick()
                          Base.MnuDiagrM.PerformClick()
                          Base.BtnCCincr.PerformClick()
                          Assert.Equal(1, CurrPO)

                          ' al passo 0 nulla si è spostato: la deformata coincide con lo schema
                          Base.MnuDeformata.PerformClick()
                          FiloUI.Ridisegna(Base.PicGrafico)
                          Assert.EndsWith("amplificata x 1", Base.LblScale.Text)

                          Dim Finestra = Global.Tel2016.My.MyProject.Forms.CurvaPO
                          Assert.True(Finestra.Visible)
                          Dim Grafico = Finestra.DiagrammaChr
                          ' all'apertura il grafico e la lista stanno nella finestra
                          Assert.InRange(Grafico.Right, 1, Finestra.ClientSize.Width)
                          Assert.InRange(Grafico.Bottom, 1, Finestra.ClientSize.Height)
                          Assert.InRange(Finestra.SelezioneCmb.Right, 1, Finestra.ClientSize.Width)
                          FiloUI.Ridisegna(Grafico)
                          Dim Passi As Integer = TelG.PO(1).Stato.Passo
                          Assert.True(Passi > 1)
                          Assert.Equal(Passi + 1, Grafico.Series("CurvaPO").Points.Count)
                          Assert.Equal(0.0, Grafico.Series("PuntoPO").Points(0).XValue)

                          ' il passo scelto nella finestra principale sposta il marcatore
                          Base.BtnPincr.PerformClick()
                          FiloUI.Ridisegna(Grafico)
                          Assert.Equal(TelG.PO(1).Dt(1) - TelG.PO(1).Dt(0), Grafico.Series("PuntoPO").Points(0).XValue, 6)
                          Assert.Contains("Passo  1", Base.LblPasso.Text)

                          Base.BtnCCdecr.PerformClick()
                          Assert.False(Finestra.Visible)
                      End Sub)
    End Sub

End Class
