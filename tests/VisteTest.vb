''' <summary>
''' The Visualizza views and the ? menu, through FormBase's menu items and buttons.
''' </summary>
Public Class VisteTest

    <Fact>
    Sub Schema_NodiEVincoliSiAttivanoESiDisattivano()
        FiloUI.Esegui(Sub()
                          Dim Base = FiloUI.Principale()
                          Dim NoDati As Boolean
                          Info.FI = FiloUI.FileDati("MENSOLA.TXT")
                          Base.ApriFileDati(NoDati)
                          Base.MnuVisSchema.PerformClick()
                          ' The start state is whatever earlier tests left, so each item is
                          ' compared with its own Prima. Two clicks must restore it, and the first
                          ' must change it.
                          For Each Voce As ToolStripMenuItem In {Base.ConNodiToolStripMenuItem, Base.ConVincoliToolStripMenuItem}
                              Dim Prima As CheckState = Voce.CheckState
                              Voce.PerformClick()
                              Assert.NotEqual(Prima, Voce.CheckState)
                              Voce.PerformClick()
                              Assert.Equal(Prima, Voce.CheckState)
                          Next
                          FiloUI.Ridisegna(Base.PicGrafico)
                          ' LblScale is written during painting, so it is read after Ridisegna.
                          Assert.StartsWith("Scala lunghezze 1 :", Base.LblScale.Text)
                      End Sub)
    End Sub

    <Fact>
    Sub Schema_IlNodoSottoIlCursoreMostraIlSuoTestoEIlDisegnoSiFerma()
        FiloUI.Esegui(Sub()
                          Dim Base = FiloUI.Principale()
                          Dim NoDati As Boolean
                          Info.FI = FiloUI.FileDati("PUSHOVER.TXT")
                          Base.ApriFileDati(NoDati)
                          Base.MnuVisSchema.PerformClick()
                          ' Conta counts the paints caused by hovering. Past 50 it sets SceltaVis
                          ' to 0 to leave the schema view.
                          Dim Disegni As Integer
                          ' un disegno senza fine viene interrotto, altrimenti DoEvents non torna
                          Dim Conta As PaintEventHandler = Sub()
                                                                   Disegni += 1
                                                                   If Disegni > 50 Then SceltaVis = 0
                                                               End Sub
                          FiloUI.Ridisegna(Base.PicGrafico)
                          ' il centro dei nodi (2, 1.5) cade al centro dell'area di disegno; il nodo 4 è in (4, 3)
                          Cursor.Position = New Drawing.Point(Base.Location.X + 4 + PixW / 2 + 2000 / Scala.Ls / Info.ScalaPx,
                                                             Base.Location.Y + 54 + PixH / 2 - 1500 / Scala.Ls / Info.ScalaPy)
                          ' The handler is added after the first Ridisegna, so only paints caused
                          ' by the hover are counted.
                          AddHandler Base.PicGrafico.Paint, Conta
                          Try
                              Base.PicGrafico.Invalidate()
                              Dim Fine As Date = Now.AddSeconds(2)
                              ' Two seconds of DoEvents let the mouse position be seen, the
                              ' tooltip shown and any repaints run. Sleep keeps the loop from
                              ' spinning.
                              Do While Now < Fine
                                  Application.DoEvents()
                                  Thread.Sleep(10)
                              Loop
                          Finally
                              ' The handler is removed even on failure, so later tests sharing
                              ' this form do not keep counting.
                              RemoveHandler Base.PicGrafico.Paint, Conta
                          End Try
                          Assert.True(Base.LblToolTip.Visible)
                          Assert.Equal("nodo 4, x =  4.00, y =  3.00", Base.LblToolTip.Text)
                          ' At least one paint must happen, and at most 10 in two seconds, so the
                          ' drawing has stopped rather than repainting without end.
                          Assert.InRange(Disegni, 1, 10)
                      End Sub)
    End Sub

    <Fact>
    Sub Diagrammi_ScalaECondizioneDiCaricoConIPulsanti()
        FiloUI.Esegui(Sub()
                          Dim Base = FiloUI.ApriECalcola("CEDIMENTO.TXT")
                          Dim Viste = {Base.MnuDiagrM, Base.MnuDiagrV, Base.MnuDiagrN, Base.MnuDeformata}
                          Dim Scale = {"Scala momento 1 mm =", "Scala taglio 1 mm =", "Scala sforzo normale 1 mm =", "Scala deformata: amplificata x"}
                          For k As Integer = 0 To 3
                              Viste(k).PerformClick()
                              ' The four views map to SceltaVis 2 to 5: moment 2, shear 3, axial
                              ' force 4, deformed shape 5.
                              Assert.Equal(k + 2, SceltaVis)
                              FiloUI.Ridisegna(Base.PicGrafico)
                              Assert.Contains(Scale(k), Base.LblScale.Text)
                          Next
                          Assert.Equal("Condizione di carico  1", Base.LblCondCar.Text)
                          Base.BtnCCincr.PerformClick()
                          Assert.Equal("Condizione di carico  2", Base.LblCondCar.Text)
                          ' CEDIMENTO.TXT has two load conditions, so at the second the increment
                          ' button is disabled.
                          Assert.False(Base.BtnCCincr.Enabled)
                          Base.BtnCCdecr.PerformClick()
                          Assert.Equal("Condizione di carico  1", Base.LblCondCar.Text)

                          ' mensola orizzontale: nessuno spostamento lungo x né estensione lungo y,
                          ' la scala viene dalla sola freccia (3 m / 10 / 0.556 mm)
                          FiloUI.ApriECalcola("MENSOLA.TXT")
                          Base.MnuDeformata.PerformClick()
                          FiloUI.Ridisegna(Base.PicGrafico)
                          ' 3000 / 10 = 300, and 300 / 0.556 ≈ 539.6, which is shown as 540.
                          Assert.EndsWith("amplificata x 540", Base.LblScale.Text)
                      End Sub)
    End Sub

    <Fact>
    Sub Info_TreTestiNelRiquadroDiOutput()
        FiloUI.Esegui(Sub()
                          Dim Base = FiloUI.Principale()
                          Dim Voci = {Base.MnuInfoTel, Base.MnuInfoGenerali, Base.MnuInfoCondizioni}
                          Dim Inizi = {"Tel2016" & vbTab & "versione 5.3.k", "Modalità di utilizzazione del programma", "Tel2016" & vbTab & "versione 5.3.k"}
                          For k As Integer = 0 To 2
                              Voci(k).PerformClick()
                              ' Each of the three info items switches to view 8 and fills
                              ' BoxOutput.
                              Assert.Equal(8, SceltaVis)
                              Assert.True(Base.BoxOutput.Visible)
                              ' Lines(1), the second line, is checked. The first and third texts
                              ' begin with the same program and version header.
                              Assert.StartsWith(Inizi(k), Base.BoxOutput.Lines(1))
                          Next
                      End Sub)
    End Sub

End Class
