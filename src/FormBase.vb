' Main window of the frame-analysis program. It reads an input file, runs the calculation selected
' by Info.Prog (TELGEN, TELRET or TELSPA), shows the data echo, the report and the drawings, and
' writes the report and the tabular result files to disk. Menu handlers set the view code
' SceltaVis (0 none, 1 scheme, 2 to 5 diagrams and deformed shape, 6 echo, 7 report, 8 info)
' through ResetSceltaVis and the Seleziona routines, then call AggiornaImmagine, whose repaint
' runs PicGrafico_Paint. CurrCondCar, CurrPasso and CurrTelaio hold the displayed load entry, step
' and spatial frame; the arrow buttons move them and MostraCC shows them. RisultDaSalvare is
' raised after each calculation and cleared by a save, and closing, exiting or opening new data
' ask to save while it is set.
Imports System.IO
Imports System.IO.File
Public Class FormBase

    Private CurrTelaio As Integer = 1     'Telaio corrente (per telai spaziali)
    ''' <summary>
    ''' Starts at 0 and is set to 1 after each calculation. Values 1 to TelG.nCar select a load
    ''' condition, and values from TelG.nCar+1 to TelG.nCar+TelG.nPO select a pushover entry, whose
    ''' index is the value minus TelG.nCar.
    ''' </summary>
    Private CurrCondCar As Integer = 0   'Condizione di carico corrente
    Private ExistRisult As Boolean = False    'Settato = TRUE se l'analisi è stata fatta e ci sono risultati
    Private RisultDaSalvare As Boolean = False  'Settato a TRUE se i risultati non sono stati salvati; da usare per richiedere salvataggio

    '========================================================================================================
    Private Sub FormBase_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Out flag filled by the calculation routines; when it comes back True, nothing is printed
        ' and the handler stops.
        Dim Un As Boolean
        ' Set by ApriFileDati when no usable data was read; it gates the scheme menu and the
        ' unattended run.
        Dim NoDati As Boolean

        Me.Text = "Tel2016 - 5.3.k"
        MnuInfoTel.Text = "Il programma Tel2016"

        ' Hides every view control and clears SceltaVis, so nothing is drawn before data exists.
        ResetSceltaVis()

        ' Calculation, saving and every view stay disabled until data is read (ApriFileDati) or a
        ' calculation succeeds (MnuEseguiCalcolo_Click).
        MnuEseguiCalcolo.Enabled = False
        MnuSalvaRis.Enabled = False
        MnuSalvaExcel.Enabled = False
        MnuVisSchema.Enabled = False
        MnuDiagrM.Enabled = False
        MnuDiagrV.Enabled = False
        MnuDiagrN.Enabled = False
        MnuDeformata.Enabled = False
        MnuEcoDati.Enabled = False
        MnuRisultati.Enabled = False

        VisualizzaPO = False

        ' Fills Info with the general settings, including the input name FI, the program kind Prog
        ' and the EseguiEChiudi switch, which ApriFileDati and the branch below depend on.
        Tel2016.ImpostazioniGenerali(Info)
        ' ApriFileDati also enables the calculation, selects the scheme view and resets the scales
        ' and the unsaved flag when the data is valid.
        ApriFileDati(NoDati)
        If Not NoDati Then
            MnuVisSchema.Enabled = True
        End If

        ' Unattended mode: calculate, print, save the report and the tables, then close without
        ' any dialog.
        If Info.EseguiEChiudi And Not NoDati Then
            ' The data is read a second time before the calculation starts.
            ApriFileDati(NoDati)
            If NoDati Then Stop
            ' Controlla i file e, se non è indicato, ricava il nome del file di output
            If Not Tel2016.VerificaFile(Info.FI, Info.FO) Then Exit Sub
            ' Empties the report buffer so the printed results do not follow the output of an
            ' earlier run.
            Call InpOut.ResetTesto(TxtOut)
            ' TELRET runs the same general solver as TELGEN. Its results are converted to the
            ' rectangular-frame layout only when printing (ConvRisultatiRet).
            If Info.Prog = "TELGEN" Or Info.Prog = "TELRET" Then
                TelGen.EseguiCalcoloGen(TelG, Un)
            ElseIf Info.Prog = "TELSPA" Then
                TelSpa.EseguiCalcoloSpa(TelS, Un)
            End If
            ' A True flag from the calculation ends the unattended run without writing any file
            ' and without closing the form.
            If Un Then
                Exit Sub
            Else
                ' The printer is chosen by the same Info.Prog value as the solver, so TxtOut
                ' always holds the report of the last calculation.
                If Info.Prog = "TELGEN" Then
                    TelGen.StampaGen(TxtOut, TelG)
                ElseIf Info.Prog = "TELRET" Then
                    ' The TELRET results must be converted into TelR before StampaRet and the
                    ' TELRET table exports below, which read TelR.
                    TelRet.ConvRisultatiRet(TelG, TelR)
                    TelRet.StampaRet(TxtOut, TelG, TelR)
                ElseIf Info.Prog = "TELSPA" Then
                    TelSpa.StampaSpa(TxtOut, TelS)
                End If
            End If
            ' Shows the first load condition, as after an interactive calculation.
            CurrCondCar = 1
            MostraCC()
            ' The unsaved flag is raised and then cleared around SalvaOutput, so the closing
            ' prompt in FormBase_FormClosing does not appear after the report has been written to
            ' Info.FO.
            ExistRisult = True
            RisultDaSalvare = True
            InpOut.SalvaOutput(TxtOut, Info.FO)
            RisultDaSalvare = False

            ' The six table buffers are emptied first, so a buffer that no branch below fills
            ' keeps NumRighe 0 and no file is written for it.
            Call InpOut.ResetTesto(TxtAST)
            Call InpOut.ResetTesto(TxtPIL)
            Call InpOut.ResetTesto(TxtSPI)
            Call InpOut.ResetTesto(TxtSPN)
            Call InpOut.ResetTesto(TxtSPO)
            Call InpOut.ResetTesto(TxtTRA)
            ' Same export sequence as MnuSalvaExcel_Click: each frame kind fills only the tables
            ' it has.
            If Info.Prog = "TELGEN" Then
                ' Member, node and transverse tables are written only when at least one load
                ' condition exists. With only pushover entries, just the per-entry tables below
                ' are produced.
                If TelG.nCar > 0 Then
                    Call ProCom.OutputExcel_Aste(TxtAST, True, 0, TelG, SezCorr)
                    Call ProCom.OutputExcel_SpoNod(TxtSPN, True, 0, TelG)
                    Call ProCom.OutputExcel_SpoTrav(TxtSPO, True, 0, TelG)
                End If
                ' One buffer set per pushover entry, indexed 1 to TelG.nPO; index 0 is allocated
                ' by ReDim but not used.
                If TelG.nPO > 0 Then
                    ReDim TxtAstPO(TelG.nPO), TxtSpnPO(TelG.nPO), TxtSpoPO(TelG.nPO)
                    For i As Short = 1 To TelG.nPO
                        Call InpOut.ResetTesto(TxtAstPO(i))
                        Call InpOut.ResetTesto(TxtSpnPO(i))
                        Call InpOut.ResetTesto(TxtSpoPO(i))
                    Next
                    ' The PO export routines take the whole arrays and fill every entry in one
                    ' call.
                    Call ProCom.OutputExcel_AstePO(TxtAstPO, True, 0, TelG, SezCorr)
                    Call ProCom.OutputExcel_SpoNodPO(TxtSpnPO, True, 0, TelG)
                    Call ProCom.OutputExcel_SpoTravPO(TxtSpoPO, True, 0, TelG)
                End If
            ElseIf Info.Prog = "TELRET" Then
                ' The foundation-beam rows (TraviFon) go into the same TRA buffer with False,
                ' after the beam rows, only when TelR.Wnkl is set.
                Call ProCom.OutputExcel_Travi(TxtTRA, True, 0, TelR, SezCorr)
                If TelR.Wnkl Then
                    Call ProCom.OutputExcel_TraviFon(TxtTRA, False, 0, TelR, SezCorr)
                End If
                Call ProCom.OutputExcel_Pilastri(TxtPIL, True, 0, TelR, SezCorr)
                ' The transverse displacement table for TELRET is built from TelG, the
                ' general-solver results, not from TelR.
                Call ProCom.OutputExcel_SpoTrav(TxtSPO, True, 0, TelG)
            ElseIf Info.Prog = "TELSPA" Then
                ' Each First flag is True only for the first frame that writes into its buffer and
                ' False for every later one, so the calls after it get False.
                Dim FirstTravi, FirstAste, FirstNodi, FirstTravT, FirstPilast As Boolean
                FirstTravi = True : FirstAste = True : FirstNodi = True : FirstPilast = True : FirstTravT = True
                ' Floor displacements of the spatial structure are exported once, before the loop
                ' over its frames.
                Call ProCom.OutputExcel_SpoImp(TxtSPI, TelS)
                ' Frames are numbered 1 to TelS.TZ, and k is passed to every export so each row
                ' carries its frame number.
                For k As Short = 1 To TelS.TZ
                    ' Every frame, whatever its type, contributes to the SPO buffer, so FirstTravT
                    ' is cleared after the first iteration.
                    Call ProCom.OutputExcel_SpoTrav(TxtSPO, FirstTravT, k, TelS.TelG(k))
                    FirstTravT = False
                    ' TipoTel "G" frames give member and node tables; "R" frames give beam,
                    ' foundation-beam and column tables; other codes add only the SPO rows.
                    If TelS.TipoTel(k) = "G" Then
                        Call ProCom.OutputExcel_Aste(TxtAST, FirstAste, k, TelS.TelG(k), SezCorr)
                        Call ProCom.OutputExcel_SpoNod(TxtSPN, FirstNodi, k, TelS.TelG(k))
                        FirstAste = False
                        FirstNodi = False
                    ElseIf TelS.TipoTel(k) = "R" Then
                        Call ProCom.OutputExcel_Travi(TxtTRA, FirstTravi, k, TelS.TelR(k), SezCorr)
                        If TelS.TelR(k).Wnkl Then
                            Call ProCom.OutputExcel_TraviFon(TxtTRA, False, k, TelS.TelR(k), SezCorr)
                        End If
                        Call ProCom.OutputExcel_Pilastri(TxtPIL, FirstPilast, k, TelS.TelR(k), SezCorr)
                        FirstTravi = False
                        FirstPilast = False
                    End If
                Next
            End If
            ' File names are built as folder, backslash, input base name and a fixed extension;
            ' for example, input "C:\dati\tel1.dat" gives "C:\dati\tel1.AST". The backslash is
            ' added only when PercorsoFile returns a non-empty folder.
            Dim Percor As String = Funzioni.PercorsoFile(Info.FI)
            If Percor <> "" Then Percor = Percor & "\"
            ' Only buffers that received rows are written, so stale files from other frame kinds
            ' are neither created nor overwritten.
            If TxtAST.NumRighe > 0 Then Call InpOut.SalvaOutput(TxtAST, Percor & NomeFileSenzaEst(Info.FI) & ".AST")
            If TxtPIL.NumRighe > 0 Then Call InpOut.SalvaOutput(TxtPIL, Percor & NomeFileSenzaEst(Info.FI) & ".PIL")
            If TxtSPI.NumRighe > 0 Then Call InpOut.SalvaOutput(TxtSPI, Percor & NomeFileSenzaEst(Info.FI) & ".SPI")
            If TxtSPN.NumRighe > 0 Then Call InpOut.SalvaOutput(TxtSPN, Percor & NomeFileSenzaEst(Info.FI) & ".SPN")
            If TxtSPO.NumRighe > 0 Then Call InpOut.SalvaOutput(TxtSPO, Percor & NomeFileSenzaEst(Info.FI) & ".SPO")
            If TxtTRA.NumRighe > 0 Then Call InpOut.SalvaOutput(TxtTRA, Percor & NomeFileSenzaEst(Info.FI) & ".TRA")
            ' Loops from 1 to TelG.nPO; when nPO is 0 the loop body does not run.
            For i As Short = 1 To TelG.nPO
                ' Str(2) returns " 2" with a leading space for the sign, so Trim is needed to get
                ' "-PO2" in names such as "tel1-PO2.AST".
                If TxtAstPO(i).NumRighe > 0 Then Call InpOut.SalvaOutput(TxtAstPO(i), Percor & NomeFileSenzaEst(Info.FI) & "-PO" & Trim(Str(i)) & ".AST")
                If TxtSpnPO(i).NumRighe > 0 Then Call InpOut.SalvaOutput(TxtSpnPO(i), Percor & NomeFileSenzaEst(Info.FI) & "-PO" & Trim(Str(i)) & ".SPN")
                If TxtSpoPO(i).NumRighe > 0 Then Call InpOut.SalvaOutput(TxtSpoPO(i), Percor & NomeFileSenzaEst(Info.FI) & "-PO" & Trim(Str(i)) & ".SPO")
            Next

            ' Chiusa dopo il ritorno da Load: Me.Close() dentro Load fa fallire il ciclo dei messaggi di Mono
            Me.BeginInvoke(New MethodInvoker(AddressOf Me.Close))

        End If

    End Sub
    '========================================================================================================
    Private Sub FormBase_SizeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        ' Redraws only while a graphical view 1 to 5 is active; text views keep their docked box.
        If SceltaVis >= 1 And SceltaVis <= 5 Then AggiornaImmagine()
    End Sub
    '========================================================================================================
    Private Sub FormBase_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Dim MsgRes As Integer
        Dim ContLoop As Boolean = True

        ' A nonzero CurrPO means the pushover curve window is shown; it is closed before any
        ' prompt.
        If CurrPO > 0 Then CurvaPO.Close()

        ' The question repeats until the results are saved or the user answers No. If the save
        ' dialog is cancelled, SalvaRisultati leaves the flag set and the question comes back.
        While RisultDaSalvare And ContLoop
            MsgRes = MsgBox("ATTENZIONE: i risultati non sono stati salvati. Vuoi farlo?", MsgBoxStyle.YesNo)
            If MsgRes = vbYes Then
                SalvaRisultati()
            ElseIf MsgRes = vbNo Then
                RisultDaSalvare = False
            End If
        End While
    End Sub
    '========================================================================================================
    Private Sub ApriDatiToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ApriDatiToolStripMenuItem.Click
        Dim OpenDia As OpenFileDialog
        Dim NoDati As Boolean
        Dim Ret As Boolean = True
        Dim MsgRes As Integer


        ' Clears the pushover display switch before a new file can replace the data that the
        ' switch refers to.
        VisualizzaPO = False

        ' Salva i risultati se sono stati modificati
        While RisultDaSalvare And Ret
            ' Cancel leaves the loop with Ret False and abandons the opening, keeping the current
            ' data and results.
            MsgRes = MsgBox("ATTENZIONE: i risultati non sono stati salvati. Vuoi farlo?", MsgBoxStyle.YesNoCancel)
            If MsgRes = vbYes Then
                SalvaRisultati()
            ElseIf MsgRes = vbCancel Then
                Ret = False
            ElseIf MsgRes = vbNo Then
                RisultDaSalvare = False
            End If
        End While
        If Not Ret Then Exit Sub

        ' When the dialog is dismissed, FileName stays empty and the current data is kept.
        OpenDia = New OpenFileDialog
        OpenDia.Filter = "File di input per Tel2016 (*.*)|*.*"
        OpenDia.ShowDialog()
        If OpenDia.FileName <> "" Then
            Info.FI = OpenDia.FileName
            ' The default report name takes the input's folder and base name with ".out";
            ' SalvaRisultati offers it later.
            Info.FO = PercorsoFile(Info.FI) & "\" & NomeFileSenzaEst(Info.FI) & ".out"
            ' Result views are disabled before reading, because the old results do not belong to
            ' the new data; ApriFileDati enables only the scheme and the calculation.
            MnuDiagrM.Enabled = False
            MnuDiagrV.Enabled = False
            MnuDiagrN.Enabled = False
            MnuDeformata.Enabled = False
            MnuEcoDati.Enabled = False
            MnuRisultati.Enabled = False
            ApriFileDati(NoDati)
            ' Both save menus stay off until MnuEseguiCalcolo_Click runs a calculation on the new
            ' data.
            MnuSalvaRis.Enabled = False
            MnuSalvaExcel.Enabled = False
        End If
    End Sub
    '========================================================================================================
    Private Sub MnuEseguiCalcolo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuEseguiCalcolo.Click
        Dim Un As Boolean

        ' Empties the report so a repeated calculation does not append to the previous report.
        Call InpOut.ResetTesto(TxtOut)
        ' TELGEN and TELRET share the general solver; TELSPA has its own.
        If Info.Prog = "TELGEN" Or Info.Prog = "TELRET" Then
            TelGen.EseguiCalcoloGen(TelG, Un)
        ElseIf Info.Prog = "TELSPA" Then
            TelSpa.EseguiCalcoloSpa(TelS, Un)
        End If
        ' When the solver reports failure, the handler leaves at once: menus, counters and the
        ' unsaved flag keep their previous state.
        If Un Then
            Exit Sub
        Else
            ' Diagrams, deformed shape and report become available only after a successful
            ' calculation.
            MnuDiagrM.Enabled = True
            MnuDiagrV.Enabled = True
            MnuDiagrN.Enabled = True
            MnuDeformata.Enabled = True
            MnuRisultati.Enabled = True
            ' The branch must match the solver call above: for TELRET the conversion into TelR
            ' must come before StampaRet.
            If Info.Prog = "TELGEN" Then
                TelGen.StampaGen(TxtOut, TelG)
            ElseIf Info.Prog = "TELRET" Then
                TelRet.ConvRisultatiRet(TelG, TelR)
                TelRet.StampaRet(TxtOut, TelG, TelR)
            ElseIf Info.Prog = "TELSPA" Then
                TelSpa.StampaSpa(TxtOut, TelS)
            End If
        End If
        ' Saving the report and exporting the tables are enabled only now, since both read the
        ' results just produced.
        MnuSalvaRis.Enabled = True
        MnuSalvaExcel.Enabled = True
        ' Every new calculation restarts the display from the first load condition; the pushover
        ' index is left as it was.
        CurrCondCar = 1
        LblCondCar.Visible = True
        MostraCC()
        ExistRisult = True
        ' Raised so that closing, exiting or opening another file asks to save the new report.
        RisultDaSalvare = True

    End Sub
    '========================================================================================================
    Private Sub MnuSalvaRis_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuSalvaRis.Click
        SalvaRisultati()
    End Sub
    '========================================================================================================
    Private Sub MnuSalvaExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuSalvaExcel.Click
        ' Rebuilds every table from the current results each time, so repeated exports write the
        ' same files again.
        Dim Path As String
        Call InpOut.ResetTesto(TxtAST)
        Call InpOut.ResetTesto(TxtPIL)
        Call InpOut.ResetTesto(TxtSPI)
        Call InpOut.ResetTesto(TxtSPN)
        Call InpOut.ResetTesto(TxtSPO)
        Call InpOut.ResetTesto(TxtTRA)
        ' Same export sequence as the unattended branch of FormBase_Load, with the same buffers
        ' and the same First-flag rules.
        If Info.Prog = "TELGEN" Then
            If TelG.nCar > 0 Then
                Call ProCom.OutputExcel_Aste(TxtAST, True, 0, TelG, SezCorr)
                Call ProCom.OutputExcel_SpoNod(TxtSPN, True, 0, TelG)
                Call ProCom.OutputExcel_SpoTrav(TxtSPO, True, 0, TelG)
            End If
            If TelG.nPO > 0 Then
                ReDim TxtAstPO(TelG.nPO), TxtSpnPO(TelG.nPO), TxtSpoPO(TelG.nPO)
                For i As Short = 1 To TelG.nPO
                    Call InpOut.ResetTesto(TxtAstPO(i))
                    Call InpOut.ResetTesto(TxtSpnPO(i))
                    Call InpOut.ResetTesto(TxtSpoPO(i))
                Next
                Call ProCom.OutputExcel_AstePO(TxtAstPO, True, 0, TelG, SezCorr)
                Call ProCom.OutputExcel_SpoNodPO(TxtSpnPO, True, 0, TelG)
                Call ProCom.OutputExcel_SpoTravPO(TxtSpoPO, True, 0, TelG)
            End If
        ElseIf Info.Prog = "TELRET" Then
            Call ProCom.OutputExcel_Travi(TxtTRA, True, 0, TelR, SezCorr)
            If TelR.Wnkl Then
                Call ProCom.OutputExcel_TraviFon(TxtTRA, False, 0, TelR, SezCorr)
            End If
            Call ProCom.OutputExcel_Pilastri(TxtPIL, True, 0, TelR, SezCorr)
            Call ProCom.OutputExcel_SpoTrav(TxtSPO, True, 0, TelG)
        ElseIf Info.Prog = "TELSPA" Then
            Dim FirstTravi, FirstAste, FirstNodi, FirstTravT, FirstPilast As Boolean
            FirstTravi = True : FirstAste = True : FirstNodi = True : FirstPilast = True : FirstTravT = True
            Call ProCom.OutputExcel_SpoImp(TxtSPI, TelS)
            For k As Short = 1 To TelS.TZ
                Call ProCom.OutputExcel_SpoTrav(TxtSPO, FirstTravT, k, TelS.TelG(k))
                FirstTravT = False
                If TelS.TipoTel(k) = "G" Then
                    Call ProCom.OutputExcel_Aste(TxtAST, FirstAste, k, TelS.TelG(k), SezCorr)
                    Call ProCom.OutputExcel_SpoNod(TxtSPN, FirstNodi, k, TelS.TelG(k))
                    FirstAste = False
                    FirstNodi = False
                ElseIf TelS.TipoTel(k) = "R" Then
                    Call ProCom.OutputExcel_Travi(TxtTRA, FirstTravi, k, TelS.TelR(k), SezCorr)
                    If TelS.TelR(k).Wnkl Then
                        Call ProCom.OutputExcel_TraviFon(TxtTRA, False, k, TelS.TelR(k), SezCorr)
                    End If
                    Call ProCom.OutputExcel_Pilastri(TxtPIL, FirstPilast, k, TelS.TelR(k), SezCorr)
                    FirstTravi = False
                    FirstPilast = False
                End If
            Next
        End If
        ' Files go next to the input file, not next to the report saved with SalvaRisultati.
        Path = Funzioni.PercorsoFile(Info.FI)
        If Path <> "" Then Path = Path & "\"
        If TxtAST.NumRighe > 0 Then Call InpOut.SalvaOutput(TxtAST, Path & NomeFileSenzaEst(Info.FI) & ".AST")
        If TxtPIL.NumRighe > 0 Then Call InpOut.SalvaOutput(TxtPIL, Path & NomeFileSenzaEst(Info.FI) & ".PIL")
        If TxtSPI.NumRighe > 0 Then Call InpOut.SalvaOutput(TxtSPI, Path & NomeFileSenzaEst(Info.FI) & ".SPI")
        If TxtSPN.NumRighe > 0 Then Call InpOut.SalvaOutput(TxtSPN, Path & NomeFileSenzaEst(Info.FI) & ".SPN")
        If TxtSPO.NumRighe > 0 Then Call InpOut.SalvaOutput(TxtSPO, Path & NomeFileSenzaEst(Info.FI) & ".SPO")
        If TxtTRA.NumRighe > 0 Then Call InpOut.SalvaOutput(TxtTRA, Path & NomeFileSenzaEst(Info.FI) & ".TRA")
        ' The per-entry files use the arrays sized by the TelG.nPO branch above.
        For i As Short = 1 To TelG.nPO
            If TxtAstPO(i).NumRighe > 0 Then Call InpOut.SalvaOutput(TxtAstPO(i), Path & NomeFileSenzaEst(Info.FI) & "-PO" & Trim(Str(i)) & ".AST")
            If TxtSpnPO(i).NumRighe > 0 Then Call InpOut.SalvaOutput(TxtSpnPO(i), Path & NomeFileSenzaEst(Info.FI) & "-PO" & Trim(Str(i)) & ".SPN")
            If TxtSpoPO(i).NumRighe > 0 Then Call InpOut.SalvaOutput(TxtSpoPO(i), Path & NomeFileSenzaEst(Info.FI) & "-PO" & Trim(Str(i)) & ".SPO")
        Next
    End Sub
    '========================================================================================================
    Private Sub MnuSalvaImpost_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuSalvaImpost.Click
        ' Passes eight fields of Info; the routine called is responsible for writing them.
        SalvaImpostazioni(Info.DefEst, Info.DefTag, Info.SistInt, Info.CalcRig, Info.SovrCQC, Info.OutMod, Info.ScalaPx, Info.ScalaPy)
    End Sub
    '========================================================================================================
    Private Sub MnuEsci_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuEsci.Click
        Dim ContLoop As Boolean = True
        Dim MsgRes As Integer

        ' The pushover curve window is closed during the prompt and shown again after it when
        ' CurrPO is nonzero.
        If CurrPO > 0 Then CurvaPO.Close()

        While RisultDaSalvare And ContLoop
            MsgRes = MsgBox("ATTENZIONE: i risultati non sono stati salvati. Vuoi farlo?", MsgBoxStyle.YesNoCancel)
            If MsgRes = vbYes Then
                SalvaRisultati()
            ElseIf MsgRes = vbCancel Then
                ContLoop = False
                If CurrPO > 0 Then CurvaPO.Show()   'Altrimenti non lo apre
            ElseIf MsgRes = vbNo Then
                RisultDaSalvare = False
            End If
        End While
        ' ContLoop is False only after Cancel, which keeps the form open.
        If ContLoop Then Me.Close()
        If CurrPO > 0 Then CurvaPO.Show()   'Altrimenti non lo apre

    End Sub
    '========================================================================================================
    Private Sub MnuImpostazioniCalcolo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuImpostazioniCalcolo.Click
        FormImpostazCalcolo.Show()

    End Sub
    '========================================================================================================
    Private Sub SchermoToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SchermoToolStripMenuItem.Click
        ImpostaSchermo.Show()

    End Sub
    '========================================================================================================
    Public Sub ConNodiToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConNodiToolStripMenuItem.Click
        ' Flips the check mark by hand, then repaints; PicGrafico_Paint reads the check state to
        ' decide whether nodes are drawn and picked.
        If ConNodiToolStripMenuItem.CheckState = CheckState.Checked Then
            ConNodiToolStripMenuItem.CheckState = CheckState.Unchecked
        Else
            ConNodiToolStripMenuItem.CheckState = CheckState.Checked
        End If
        AggiornaImmagine()

    End Sub
    '========================================================================================================
    Private Sub ConVincoliToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConVincoliToolStripMenuItem.Click
        ' Same toggle for restraints: when checked, PicGrafico_Paint draws both the node
        ' restraints and the transverse restraints in the scheme view.
        If ConVincoliToolStripMenuItem.CheckState = CheckState.Checked Then
            ConVincoliToolStripMenuItem.CheckState = CheckState.Unchecked
        Else
            ConVincoliToolStripMenuItem.CheckState = CheckState.Checked
        End If
        AggiornaImmagine()
    End Sub
    '========================================================================================================
    Private Sub MnuScalaL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuScalaL.Click
        ' FormScale is one shared dialog, relabelled by each scale menu before it is shown. "Auto"
        ' appears when the matching Auto flag is set, otherwise the current value from Str, which
        ' has a leading space.
        FormScale.Text = "Scala lunghezze"
        FormScale.LblScala.Text = "1 :"
        FormScale.LblUnit.Text = ""
        ' AutoLs is set again by ApriFileDati for every new file, so a manual length scale lasts
        ' only until other data is opened.
        If Scala.AutoLs Then
            FormScale.ComboBoxScala.Text = "Auto"
        Else
            FormScale.ComboBoxScala.Text = Str(Scala.Ls)
        End If
        FormScale.Show()

    End Sub
    '========================================================================================================
    Private Sub MnuScalaM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuScalaM.Click
        ' Moment scale, expressed as the value for 1 mm; same pattern as MnuScalaL_Click, using
        ' AutoM and Scala.M.
        FormScale.Text = "Scala momento"
        FormScale.LblScala.Text = "1 mm ="
        FormScale.LblUnit.Text = "kNm"
        If Scala.AutoM Then
            FormScale.ComboBoxScala.Text = "Auto"
        Else
            FormScale.ComboBoxScala.Text = Str(Scala.M)
        End If
        FormScale.Show()

    End Sub
    '========================================================================================================
    Private Sub MnuScalaV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuScalaV.Click
        ' Shear scale, same pattern, using AutoV and Scala.V.
        FormScale.Text = "Scala taglio"
        FormScale.LblScala.Text = "1 mm ="
        FormScale.LblUnit.Text = "kN"
        If Scala.AutoV Then
            FormScale.ComboBoxScala.Text = "Auto"
        Else
            FormScale.ComboBoxScala.Text = Str(Scala.V)
        End If
        FormScale.Show()

    End Sub
    '========================================================================================================
    Private Sub MnuScalaN_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuScalaN.Click
        ' Axial-force scale, same pattern, using AutoN and Scala.N.
        FormScale.Text = "Scala sforzo normale"
        FormScale.LblScala.Text = "1 mm ="
        FormScale.LblUnit.Text = "kN"
        If Scala.AutoN Then
            FormScale.ComboBoxScala.Text = "Auto"
        Else
            FormScale.ComboBoxScala.Text = Str(Scala.N)
        End If
        FormScale.Show()

    End Sub
    '========================================================================================================
    Private Sub MnuScalaDef_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuScalaDef.Click
        ' The deformed shape is shown multiplied by the factor Scala.Def; same pattern, using
        ' AutoDef.
        FormScale.Text = "Scala deformata"
        FormScale.LblScala.Text = "amplificata x"
        FormScale.LblUnit.Text = ""
        If Scala.AutoDef Then
            FormScale.ComboBoxScala.Text = "Auto"
        Else
            FormScale.ComboBoxScala.Text = Str(Scala.Def)
        End If
        FormScale.Show()

    End Sub
    '========================================================================================================
    Private Sub MnuVisSchema_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuVisSchema.Click
        ' Selects view 1, then forces the repaint that draws it.
        SelezionaSchema()
        AggiornaImmagine()

    End Sub
    '========================================================================================================
    Private Sub MnuDiagrM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuDiagrM.Click
        ' View 2. SelezionaDiagM also calls MostraCC, so the load-condition controls appear with
        ' the diagram.
        SelezionaDiagM()
        AggiornaImmagine()

    End Sub
    '========================================================================================================
    Private Sub MnuDiagrV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuDiagrV.Click
        ' View 3, handled by the same drawing path as views 2, 4 and 5.
        SelezionaDiagV()
        AggiornaImmagine()

    End Sub
    '========================================================================================================
    Private Sub MnuDiagrN_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuDiagrN.Click
        ' View 4.
        SelezionaDiagN()
        AggiornaImmagine()

    End Sub
    '========================================================================================================
    Private Sub MnuDeformata_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuDeformata.Click
        ' View 5; PicGrafico_Paint passes SceltaVis - 1, that is 4, to DisegnaDiagramma.
        SelezionaDeformata()
        AggiornaImmagine()

    End Sub
    '========================================================================================================
    Private Sub MnuEcoDati_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuEcoDati.Click
        ' Text views use codes above 5, so the repaint handlers ignore them and the text box stays
        ' on top.
        ResetSceltaVis()
        SceltaVis = 6
        MnuEcoDati.Checked = True
        MnuEcoDati.CheckState = CheckState.Checked
        ' Shows the echo of the data, which InterpretaDati filled while reading.
        CaricaBoxOutput(TxtEco.a)

    End Sub
    '========================================================================================================
    Private Sub MnuRisultati_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuRisultati.Click
        ' View 7 shows the report printed by the last calculation.
        ResetSceltaVis()
        SceltaVis = 7
        MnuRisultati.Checked = True
        MnuRisultati.CheckState = CheckState.Checked
        CaricaBoxOutput(TxtOut.a)

    End Sub
    '========================================================================================================
    Private Sub BtnCCincr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCCincr.Click
        ' Clamps to the last entry. For example, with nCar 3 and nPO 2, going from 4 to 5 stops at
        ' 5 and disables the forward button; from 5 it stays at 5.
        CurrCondCar = Math.Min(TelG.nCar + TelG.nPO, CurrCondCar + 1)
        If CurrCondCar = TelG.nCar + TelG.nPO Then
            BtnCCincr.Enabled = False
        Else
            BtnCCincr.Enabled = True
        End If
        If CurrCondCar = 1 Then
            BtnCCdecr.Enabled = False
        Else
            BtnCCdecr.Enabled = True
        End If
        ' Entries past nCar are pushover entries: CurrCondCar 4 with nCar 3 gives CurrPO 1. The
        ' step restarts at 0 and the curve window is shown; a load condition hides it and sets
        ' CurrPO to 0.
        If CurrCondCar <= TelG.nCar Then
            CurrPO = 0
            CurvaPO.Hide()
        Else
            CurrPO = CurrCondCar - TelG.nCar
            CurrPasso = 0
            CurvaPO.Show()
        End If
        MostraCC()
        AggiornaImmagine()
    End Sub
    '========================================================================================================
    Private Sub BtnCCdecr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCCdecr.Click
        ' Clamps at 1, so going back from entry 1 keeps it and disables the back button.
        CurrCondCar = Math.Max(1, CurrCondCar - 1)
        If CurrCondCar = TelG.nCar + TelG.nPO Then
            BtnCCincr.Enabled = False
        Else
            BtnCCincr.Enabled = True
        End If
        If CurrCondCar = 1 Then
            BtnCCdecr.Enabled = False
        Else
            BtnCCdecr.Enabled = True
        End If
        If CurrCondCar <= TelG.nCar Then
            CurrPO = 0
            CurvaPO.Hide()
        Else
            CurrPO = CurrCondCar - TelG.nCar
            CurrPasso = 0
            CurvaPO.Show()
        End If
        MostraCC()
        AggiornaImmagine()
    End Sub
    '========================================================================================================
    Private Sub BtnPincr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnPincr.Click
        ' Steps run from 0 to TelG.PO(CurrPO).Stato.Passo; the clamp keeps CurrPasso within the
        ' result arrays indexed by it in PicGrafico_Paint and MostraCC.
        CurrPasso = Math.Min(TelG.PO(CurrPO).Stato.Passo, CurrPasso + 1)
        If CurrPasso = TelG.PO(CurrPO).Stato.Passo Then
            BtnPincr.Enabled = False
        Else
            BtnPincr.Enabled = True
        End If
        If CurrPasso = 0 Then
            BtnPdecr.Enabled = False
        Else
            BtnPdecr.Enabled = True
        End If
        MostraCC()
        AggiornaImmagine()

    End Sub
    '========================================================================================================
    Private Sub BtnPdecr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnPdecr.Click
        ' Lower bound of the step is 0, the first step of the pushover entry.
        CurrPasso = Math.Max(0, CurrPasso - 1)
        If CurrPasso = TelG.PO(CurrPO).Stato.Passo Then
            BtnPincr.Enabled = False
        Else
            BtnPincr.Enabled = True
        End If
        If CurrPasso = 0 Then
            BtnPdecr.Enabled = False
        Else
            BtnPdecr.Enabled = True
        End If
        MostraCC()
        AggiornaImmagine()

    End Sub
    '========================================================================================================
    Private Sub BtnTincr_Click(sender As System.Object, e As System.EventArgs) Handles BtnTincr.Click
        ' Frames of the spatial structure are numbered 1 to TelS.TZ. PicGrafico_Paint sets the
        ' enabled state of both frame buttons at the limits.
        CurrTelaio = Math.Min(TelS.TZ, CurrTelaio + 1)
        AggiornaImmagine()

    End Sub
    '========================================================================================================
    Private Sub BtnTdecr_Click(sender As System.Object, e As System.EventArgs) Handles BtnTdecr.Click
        CurrTelaio = Math.Max(1, CurrTelaio - 1)
        AggiornaImmagine()

    End Sub
    '========================================================================================================
    Private Sub PicGrafico_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PicGrafico.MouseClick
        ' In the scheme view, a click repaints so the node or member nearest to the cursor is
        ' highlighted and described in LblToolTip.
        If SceltaVis = 1 Then AggiornaImmagine()
    End Sub
    '========================================================================================================
    Private Sub PicGrafico_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PicGrafico.Paint
        Dim GraphOrig As Point  'Coordinate in pixel fissate di una (qualsiasi) origine delle coordinate
        Dim Xn, Yn As Double, Xm, Ym As Double     'Estremi per scala automatica
        Dim xMC, yMC As Double  'Coord del punto medio
        Dim Msg As String

        ' Only the five graphical views draw. The text views (6, 7 and 8) and the empty view 0
        ' leave the picture untouched.
        If SceltaVis < 1 Or SceltaVis > 5 Then Exit Sub

        ' For a spatial structure, TelCorr becomes the frame selected by CurrTelaio; for plane
        ' frames TelCorr is used as it was set elsewhere.
        If Info.Prog = "TELSPA" Then
            LblTelaio.Visible = True
            BtnTincr.Visible = True
            BtnTdecr.Visible = True
            If CurrTelaio = TelS.TZ Then BtnTincr.Enabled = False Else BtnTincr.Enabled = True
            If CurrTelaio = 1 Then BtnTdecr.Enabled = False Else BtnTdecr.Enabled = True
            LblTelaio.Text = "Telaio " & Str(CurrTelaio)
            TelCorr = TelS.TelG(CurrTelaio)
        Else
            LblTelaio.Visible = False
            BtnTincr.Visible = False
            BtnTdecr.Visible = False
        End If

        ' The drawing area follows the form size, less 10 pixels across and 60 down for borders,
        ' menu and labels.
        PixW = Me.Width - 10
        PixH = Me.Height - 60

        ' Bounding box of the node coordinates, taken over nodes 1 to TelCorr.Nodi.
        Xn = Min1D(1, TelCorr.Nodi, TelCorr.X)
        Xm = Max1D(1, TelCorr.Nodi, TelCorr.X)
        Yn = Min1D(1, TelCorr.Nodi, TelCorr.Y)
        Ym = Max1D(1, TelCorr.Nodi, TelCorr.Y)
        ' Centre of the bounding box, multiplied by 1000 before being divided by the scale factors
        ' below.
        xMC = (Xm + Xn) / 2 * 1000
        yMC = (Ym + Yn) / 2 * 1000
        ' A zero scale would divide by zero in the next two lines, so it is recomputed even when
        ' Auto is off.
        If Scala.AutoLs Or Scala.Ls = 0 Then Scala.Ls = AutoScaleL()
        ' Places the origin so the box centre falls in the middle of the area. For example, xMC
        ' 4000, Ls 50, ScalaPx 0.2 and PixW 1000 give 100 - 400 + 500 would be 4000/50/0.2 = 400,
        ' so GraphOrig.X = -400 + 500 = 100.
        GraphOrig.X = -xMC / Scala.Ls / Info.ScalaPx + PixW / 2
        ' The sign is opposite to X because screen Y grows downward while the structure's Y grows
        ' upward.
        GraphOrig.Y = +yMC / Scala.Ls / Info.ScalaPy + PixH / 2

        LblScale.Visible = True
        ' Under Mono each change of the label repaints the picture under it: the label is hidden
        ' here only outside the scheme, which sets it once from its own result.
        If SceltaVis <> 1 Then LblToolTip.Visible = False
        ' Case 1 draws the scheme with cursor picking. Cases 2 to 5 draw the undeformed scheme
        ' plus the diagram selected by SceltaVis.
        Select Case SceltaVis

            Case 1  'Schema
                Dim Pix, Pix1, Pix2, Mid As Point
                Dim d1, d2, d12 As Double
                Dim dMinN, dMin1, dMinA As Double
                Dim nn, Nn1, Nn2, NA As Short

                ' Zero means nothing is highlighted: nn is the picked node, Nn2 the picked member,
                ' and Nn1 and NA are the nearest candidates before the distance check.
                nn = 0 : Nn2 = 0 : Nn1 = 0 : NA = 0
                ' Cursor position in screen pixels, moved into picture coordinates by subtracting
                ' the form location and fixed border offsets.
                Pix = Windows.Forms.Cursor.Position
                Pix.X = Pix.X - Location.X - 4         'Non tiene conto del bordo
                Pix.Y = Pix.Y - Location.Y - 54         'Non tiene conto di menu, tab e bordo
                ' Nodes are picked only when they are drawn. With nodes hidden, nn stays 0 and
                ' members are picked instead.
                If ConNodiToolStripMenuItem.CheckState = CheckState.Checked Then
                    nn = 0
                    dMinN = 10000
                    ' Linear search for the node whose pixel position is nearest the cursor; Mid
                    ' keeps that position for the tooltip.
                    For i As Short = 1 To TelCorr.Nodi
                        Pix1 = Punto(GraphOrig, TelCorr.X(i), TelCorr.Y(i))
                        d1 = Distanza(Pix1, Pix)
                        If d1 < dMinN Then Nn1 = i : dMinN = d1 : Mid = Pix1
                    Next
                    ' A node counts as picked only within 10 pixels; otherwise nn stays 0 and
                    ' DisegnaNodi gets no node to highlight.
                    If dMinN < 10 Then nn = Nn1
                    Call DisegnaNodi(nn, e, TelCorr.Nodi, TelCorr.X, TelCorr.Y, GraphOrig)
                    If nn > 0 Then
                        ' Shifts the tooltip 3 pixels right and 6 down so it does not cover the
                        ' node.
                        Mid.X = Mid.X + 3
                        Mid.Y = Mid.Y + 6
                        LblToolTip.Location = Mid
                        LblToolTip.Text = "nodo" & Str(nn) & ", " & NumFormat("x =###.##", TelCorr.X(nn)) & ", " & NumFormat("y =###.##", TelCorr.Y(nn))
                    End If
                End If
                ' Members are searched only when no node was picked, so a node near a member's end
                ' wins over the member.
                If nn = 0 Then
                    dMinA = 10000
                    ' Each member end is looked up through TelCorr.Estr(j, 1) and Estr(j, 2) as
                    ' node numbers, then converted to pixels.
                    For j As Short = 1 To TelCorr.Aste
                        Pix1 = Punto(GraphOrig, TelCorr.X(TelCorr.Estr(j, 1)), TelCorr.Y(TelCorr.Estr(j, 1)))
                        Pix2 = Punto(GraphOrig, TelCorr.X(TelCorr.Estr(j, 2)), TelCorr.Y(TelCorr.Estr(j, 2)))
                        d1 = Distanza(Pix1, Pix)
                        d2 = Distanza(Pix2, Pix)
                        d12 = Distanza(Pix1, Pix2)
                        ' The distance is computed only when the cursor is nearer to each end than
                        ' the ends are to each other, which keeps the cursor roughly beside the
                        ' member and also ensures d12 is not zero.
                        If d1 < d12 And d2 < d12 Then
                            ' Distance from the cursor to the member line, from the three side
                            ' lengths by Heron's formula: height = sqrt((a²+b²+c²)² - 2(a⁴+b⁴+c⁴))
                            ' / 2 / c. For d12 10, d1 6, d2 8: sqrt(40000 - 30784) = 96, and 96 /
                            ' 2 / 10 = 4.8.
                            dMin1 = (Math.Sqrt((d12 ^ 2 + d1 ^ 2 + d2 ^ 2) ^ 2 - 2 * (d12 ^ 4 + d1 ^ 4 + d2 ^ 4))) / 2 / d12
                            ' For the nearest member so far, the tooltip anchor goes at one third
                            ' of the way from the first end to the second.
                            If dMin1 < dMinA Then NA = j : dMinA = dMin1 : Mid.X = (2 * Pix1.X + Pix2.X) / 3 : Mid.Y = (2 * Pix1.Y + Pix2.Y) / 3
                        End If
                    Next
                    ' Same 10-pixel tolerance as for nodes; beyond it no member is highlighted.
                    If dMinA < 10 Then
                        Nn2 = NA
                    End If
                End If
                ' Drawn after the search so the picked member, if any, is drawn highlighted; 0
                ' draws none.
                Call DisegnaSchema(Nn2, e, TelCorr.Nodi, TelCorr.X, TelCorr.Y, TelCorr.Aste, TelCorr.Estr, GraphOrig)

                If Nn2 > 0 Then
                    Mid.X = Mid.X + 3
                    Mid.Y = Mid.Y + 6
                    LblToolTip.Location = Mid
                    LblToolTip.Text = "asta" & Str(Nn2) & ", " & TelCorr.TipoAsta(Nn2) & ", " & SezCorr.Sigla(TelCorr.NT(Nn2))
                End If
                ' The tooltip is shown only when a node or a member was picked; the texts set
                ' above stay hidden otherwise.
                LblToolTip.Visible = (nn > 0 Or Nn2 > 0)

                ' Restraints are drawn last, over the members.
                If ConVincoliToolStripMenuItem.CheckState = CheckState.Checked Then
                    Call DisegnaVincoli(e, TelCorr.Nodi, TelCorr.X, TelCorr.Y, TelCorr.V, GraphOrig)
                    Call DisegnaVincoliTraversi(e, TelCorr.Nodi, TelCorr.X, TelCorr.Y, TelCorr.Traversi, TelCorr.NI, GraphOrig)
                End If

                LblScale.Text = "Scala lunghezze 1 :" & Str(Scala.Ls)

            ' DisegnaDiagramma gets SceltaVis - 1, so moment, shear, axial force and deformed
            ' shape arrive as 1, 2, 3 and 4.
            Case 2, 3, 4, 5
                Call DisegnaSchema(0, e, TelCorr.Nodi, TelCorr.X, TelCorr.Y, TelCorr.Aste, TelCorr.Estr, GraphOrig)
                Dim kN_t As String
                ' The unit in the scale label follows the unit system in Info.SistInt: kN when
                ' set, t otherwise.
                If Info.SistInt Then kN_t = " kN" Else kN_t = " t"
                Msg = "Scala lunghezze 1 :" & Str$(Scala.Ls)
                ' A load condition draws its own result set. A pushover entry draws the results of
                ' step CurrPasso and then the hinges formed up to that step.
                If CurrCondCar <= TelG.nCar Then
                    Dim nCondizCorr As Short
                    nCondizCorr = CurrCondCar
                    ' Guards against CurrCondCar 0, the value before any calculation, which would
                    ' index a result set that does not exist.
                    If nCondizCorr > 0 Then
                        Call DisegnaDiagramma(e, SceltaVis - 1, TelCorr.Nodi, TelCorr.X, TelCorr.Y, TelCorr.Aste, TelCorr.Estr, TelCorr.TipoAsta, TelCorr.Ris(nCondizCorr), GraphOrig)
                    End If
                Else
                    ' TelCorr.PO and the steps are indexed with CurrPO and CurrPasso, kept in
                    ' range by the condition and step buttons.
                    Call DisegnaDiagramma(e, SceltaVis - 1, TelCorr.Nodi, TelCorr.X, TelCorr.Y, TelCorr.Aste, TelCorr.Estr, TelCorr.TipoAsta, TelCorr.PO(CurrPO).Ris(CurrPasso), GraphOrig)
                    Call DisegnaCerniere(e, TelCorr.Nodi, TelCorr.X, TelCorr.Y, TelCorr.Aste, TelCorr.TipoAsta, TelCorr.Estr, TelCorr.PO(CurrPO).Stato.Cer1, TelCorr.PO(CurrPO).Stato.Cer2, TelCorr.PO(CurrPO).Stato.CrV1, TelCorr.PO(CurrPO).Stato.CrV2, TelCorr.PO(CurrPO).Stato.Passo, CurrPasso, GraphOrig)
                End If
                ' The label always shows the length scale, plus the scale of the chosen diagram on
                ' a second line (Chr(10)).
                If SceltaVis = 2 Then
                    Msg = Msg & Chr(10) & "Scala momento 1 mm =" & Str(Scala.M)
                    Msg = Msg & kN_t & "m"
                    LblScale.Text = Msg
                ElseIf SceltaVis = 3 Then
                    Msg = Msg & Chr(10) & "Scala taglio 1 mm =" & Str(Scala.V)
                    Msg = Msg & kN_t
                    LblScale.Text = Msg
                ElseIf SceltaVis = 4 Then
                    Msg = Msg & Chr(10) & "Scala sforzo normale 1 mm =" & Str(Scala.N)
                    Msg = Msg & kN_t
                    LblScale.Text = Msg
                ElseIf SceltaVis = 5 Then
                    Msg = Msg & Chr(10) & "Scala deformata: amplificata x" & Str(Scala.Def)
                    LblScale.Text = Msg
                End If


        End Select

    End Sub
    '========================================================================================================
    Public Sub AggiornaImmagine()
        ' Toggling Visible off and on makes the picture box repaint, which runs PicGrafico_Paint.
        ' It also hides the text views, so the picture is shown instead of them.
        PicGrafico.Visible = False
        PicGrafico.Visible = True
        LblOutput.Visible = False
        BoxOutput.Visible = False

    End Sub
    '========================================================================================================
    Public Sub ApriFileDati(ByRef NoDati As Boolean)

        'Dato che il programma è event-driven, la routine viene richiamata per la definizione di
        'nuovo file di dati senza che il programma sia terminato, 
        If Info.FI = "" Then Info.FileDati = False Else Info.FileDati = VerificaFileInput(Info.FI, Info.Prog, Info.Vers)
        ' The data is parsed only when VerificaFileInput accepts the file for Info.Prog and
        ' Info.Vers; an empty name counts as no data.
        If Info.FileDati Then
            'Il file di input è conforme con il programma indicato
            Call InpOut.ResetTesto(TxtInp)
            ' The load, result and other arrays of TelG are cut back to index 0, so nothing from
            ' the previous file survives the new reading.
            ReDim TelG.Car(0), TelG.Ris(0), TelG.FMod(0)
            ' The file lines go into TxtInp; InterpretaDati then builds the structure, the echo
            ' text and NoDati from them.
            Call InpOut.LeggiDati(Info.FI, TxtInp.a, TxtInp.NumRighe)
            Call InterpretaDati(Info, TxtInp, TxtEco, TxtOut, NoDati)

        Else
            NoDati = True
        End If
        ' In unattended mode no control is touched, and the scales and the unsaved flag are left
        ' as they are.
        If Info.EseguiEChiudi Then
            'Non è richiesta l'interazione con l'utente
        Else
            'Definisce come inizialmente non utilizzabile la parte relativa alla visualizzazione
            ResetSceltaVis()
            ' The echo is offered whenever reading produced it, even when the data turned out
            ' unusable, so errors can be traced.
            If TxtEco.NumRighe > 0 Then MnuEcoDati.Enabled = True

            ' With no data, only a centred message is shown; calculation and the scheme stay as
            ' they were, disabled at load.
            If NoDati Then
                'In questo caso abilita solo il messaggio di assenza di dati
                LblOutput.Visible = True
                LblOutput.Text = "Dati non definiti"
                LblOutput.TextAlign = ContentAlignment.MiddleCenter
            Else
                'In questo caso abilita la visualizzazione dello schema e propone il disegno iniziale; non
                'vengono abilitati i diagrammi, che sono utilizzabili soltanto dopo l'analisi
                MnuVisSchema.Enabled = True
                MnuEseguiCalcolo.Enabled = True
                SelezionaSchema()
                AggiornaImmagine()

                ' Every new structure starts with automatic scales, so values chosen for the
                ' previous file are not reused.
                Scala.AutoLs = True
                Scala.AutoM = True
                Scala.AutoV = True
                Scala.AutoN = True
                Scala.AutoDef = True
            End If
            ' A new file restarts from the first spatial frame, because the old frame number may
            ' exceed the new count.
            CurrTelaio = 1
            ExistRisult = False
            RisultDaSalvare = False
        End If

    End Sub
    '========================================================================================================
    Public Sub SalvaRisultati()
        Dim Dialogo As New SaveFileDialog
        Dim Nome As String

        ' The dialog proposes the last report name, or the input's base name with ".out" when no
        ' report name is set.
        If Info.FO <> "" Then
            Nome = NomeFileConEst(Info.FO)
        Else
            Nome = NomeFileSenzaEst(Info.FI) & ".out"
        End If
        Dialogo.FileName = Nome
        Dialogo.Filter = "File di output per Tel2016 (*.*)|*.*"
        ' Cancelling leaves RisultDaSalvare as it was, which makes the prompting loops ask again.
        If Dialogo.ShowDialog() = Windows.Forms.DialogResult.Cancel Then Exit Sub
        If Dialogo.FileName <> "" Then
            Info.FO = Dialogo.FileName
            Call InpOut.SalvaOutput(TxtOut, Info.FO)
        End If
        ' Cleared after a confirmed dialog, even when it returned an empty name and nothing was
        ' written.
        RisultDaSalvare = False

    End Sub
    '========================================================================================================
    Public Sub ResetSceltaVis()
        ' Clears every view choice and hides every label, button and output area, so each
        ' Seleziona routine starts from a blank state and turns on only what its view needs.
        SceltaVis = 0
        MnuVisSchema.Checked = False
        MnuVisSchema.CheckState = CheckState.Unchecked
        MnuDiagrM.Checked = False
        MnuDiagrM.CheckState = CheckState.Unchecked
        MnuDiagrV.Checked = False
        MnuDiagrV.CheckState = CheckState.Unchecked
        MnuDiagrN.Checked = False
        MnuDiagrN.CheckState = CheckState.Unchecked
        MnuDeformata.Checked = False
        MnuDeformata.CheckState = CheckState.Unchecked
        MnuEcoDati.Checked = False
        MnuEcoDati.CheckState = CheckState.Unchecked
        MnuRisultati.Checked = False
        MnuRisultati.CheckState = CheckState.Unchecked
        LblCondCar.Visible = False
        LblOutput.Visible = False
        LblPasso.Visible = False
        LblScale.Visible = False
        LblTelaio.Visible = False
        LblToolTip.Visible = False
        BoxOutput.Visible = False
        PicGrafico.Visible = False
        BtnCCincr.Visible = False
        BtnCCdecr.Visible = False
        BtnPincr.Visible = False
        BtnPdecr.Visible = False
        BtnTincr.Visible = False
        BtnTdecr.Visible = False

    End Sub
    '========================================================================================================
    Public Sub SelezionaSchema()
        ' Scheme view, code 1; the load-condition controls stay hidden because MostraCC is not
        ' called.
        ResetSceltaVis()
        SceltaVis = 1
        MnuVisSchema.Checked = True
        MnuVisSchema.CheckState = CheckState.Checked

    End Sub
    '========================================================================================================
    Public Sub SelezionaDiagM()
        ' The reset comes first because it hides the controls that MostraCC then shows again.
        ResetSceltaVis()
        SceltaVis = 2
        MostraCC()
        MnuDiagrM.Checked = True
        MnuDiagrM.CheckState = CheckState.Checked

    End Sub
    '========================================================================================================
    Public Sub SelezionaDiagV()
        ResetSceltaVis()
        SceltaVis = 3
        MostraCC()
        MnuDiagrV.Checked = True
        MnuDiagrV.CheckState = CheckState.Checked

    End Sub
    '========================================================================================================
    Public Sub SelezionaDiagN()
        ResetSceltaVis()
        SceltaVis = 4
        MostraCC()
        MnuDiagrN.Checked = True
        MnuDiagrN.CheckState = CheckState.Checked

    End Sub
    '========================================================================================================
    Public Sub SelezionaDeformata()
        ResetSceltaVis()
        SceltaVis = 5
        MostraCC()
        MnuDeformata.Checked = True
        MnuDeformata.CheckState = CheckState.Checked

    End Sub
    '========================================================================================================
    Public Sub CaricaBoxOutput(ByVal Txt() As String)
        ' Fills the text box with the given lines. Docking it to Fill lets it cover the form, and
        ' the picture and its labels are hidden so only text shows.
        BoxOutput.Lines = Txt
        BoxOutput.Visible = True
        LblScale.Visible = False
        PicGrafico.Visible = False
        BoxOutput.Dock = DockStyle.Fill
        LblToolTip.Visible = False

    End Sub
    '========================================================================================================
    Public Sub MostraCC()
        ' Load-condition controls apply only to views 2 to 5; every other view hides them through
        ' NascondiCC.
        If SceltaVis = 2 Or SceltaVis = 3 Or SceltaVis = 4 Or SceltaVis = 5 Then
            LblCondCar.Visible = True
            ' Up to nCar the label shows a load condition and hides the step controls. Beyond it
            ' shows the pushover entry and its current step.
            If CurrCondCar <= TelG.nCar Then
                LblCondCar.Text = "Condizione di carico " & Str(CurrCondCar)
                LblPasso.Visible = False
                BtnPincr.Visible = False
                BtnPdecr.Visible = False
                VisualizzaPO = False
            Else
                LblCondCar.Text = "Pushover " & Str(CurrPO)
                ' The step label also shows the ag value of that step, formatted with three
                ' decimals followed by "g".
                LblPasso.Text = "Passo " & Str(CurrPasso) & " - ag = " & FormatPlus("#.### g", TelCorr.PO(CurrPO).ag(CurrPasso), "", "", "", "", "", "", "")
                LblPasso.Visible = True
                BtnPincr.Visible = True
                BtnPdecr.Visible = True
                ' Step buttons are disabled at the last step, Stato.Passo, and at step 0, matching
                ' the clamps in the step handlers.
                If CurrPasso = TelG.PO(CurrPO).Stato.Passo Then BtnPincr.Enabled = False Else BtnPincr.Enabled = True
                If CurrPasso = 0 Then BtnPdecr.Enabled = False Else BtnPdecr.Enabled = True
                VisualizzaPO = True
            End If
            ' The arrows appear only when there is more than one entry in total (load conditions
            ' plus pushover entries).
            If TelG.nCar + TelG.nPO > 1 Then
                BtnCCincr.Visible = True
                BtnCCdecr.Visible = True
                If CurrCondCar = TelG.nCar + TelG.nPO Then BtnCCincr.Enabled = False Else BtnCCincr.Enabled = True
                If CurrCondCar = 1 Then BtnCCdecr.Enabled = False Else BtnCCdecr.Enabled = True
            Else
                BtnCCincr.Visible = False
                BtnCCdecr.Visible = False
            End If
        Else
            NascondiCC()
        End If
    End Sub
    '========================================================================================================
    Public Sub NascondiCC()
        ' Hides the load-condition and step controls without touching the rest of the view.
        LblCondCar.Visible = False
        BtnCCincr.Visible = False
        BtnCCdecr.Visible = False
        LblPasso.Visible = False
        BtnPincr.Visible = False
        BtnPdecr.Visible = False

    End Sub
    '========================================================================================================
    Private Sub MnuInfoTel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuInfoTel.Click
        ' The array is sized 21 and filled from index 1, so index 0 is left empty; NumRighe is set
        ' to the 21 lines written.
        ReDim TxtInfo.a(21)

        TxtInfo.a(1) = "Tel2016" & Chr(9) & "versione 5.3.k del 09.16"
        TxtInfo.a(2) = ""
        TxtInfo.a(3) = "Il programma Tel2016 è una evoluzione dei programmi TELGEN, TELRET e TELSPA, descritti nel libro: M. Rossi, L. Bianchi. Analisi matriciale di strutture intelaiate. CUEN, Napoli, 1990."
        TxtInfo.a(4) = ""
        TxtInfo.a(5) = "Evoluzione del programma"
        TxtInfo.a(6) = ""
        TxtInfo.a(7) = "Fin dalla versione 1.1, scritta in Quick Basic 4.5 da Marco Rossi e Luca Bianchi e descritta nel libro, il programma consente di esprimere i valori forniti sia in riferimento al Sistema Internazionale (scelta di default) che al Sistema Tecnico (selezionato nel momento in cui il programma viene mandato in esecuzione, avviandolo con l’opzione /ST)."
        TxtInfo.a(8) = "A partire dalla versione 2.0, modificata da Marco Rossi, il programma consente di analizzare la struttura anche mediante una analisi modale."
        TxtInfo.a(9) = "La versione 2.2 ha recepito tutte le modifiche apportate nella versione 1998 ai programmi TELRET e TELGEN e, in particolare, la possibilità di avere tratti rigidi agli estremi delle aste dei telai a maglie rettangolari e la possibilità di avere più tipi di aste (pendoli, con cerniera a un’estremità, con tratti rigidi) nei telai generici. Inoltre:"
        TxtInfo.a(10) = "- per i telai a maglie rettangolari è possibile definire un piano di posa non orizzontale;"
        TxtInfo.a(11) = "- per tutti i telai (a maglie rettangolari o generici) vengono espressamente indicati sia gli spostamenti assoluti che quelli relativi dei traversi (si tenga però presente che come spostamento relativo si è considerata la differenza tra gli spostamenti di traversi con numeri consecutivi; in alcuni schemi – come nell’esempio riportato nel capitolo 6, parte seconda, del libro – questi traversi possono essere non adiacenti e in tal caso il valore fornito non ha alcun senso);"
        TxtInfo.a(12) = "- è possibile effettuare la sovrapposizione modale anche col metodo CQC."
        TxtInfo.a(13) = "La versione 2.3 aggiunge la possibilità di effettuare il calcolo bloccando la rotazione degli impalcati (vedi opzione /NOROT)."
        TxtInfo.a(14) = "La versione 3.0, sviluppata in Visual Basic 5 da Paolo Verdi e denominata Tel2001, nasce dalla necessità di unificare e rendere più agevole l’interfaccia utente dei tre programmi TELGEN, TELRET e TELSPA. Essa però introduce anche rilevanti modifiche, quali:"
        TxtInfo.a(15) = "- la possibilità di personalizzare le impostazioni di default tramite un file di inizializzazione;"
        TxtInfo.a(16) = "- la possibilità di inserire commenti nel file di input;"
        TxtInfo.a(17) = "- la possibilità di analizzare telai spaziali insistenti su un graticcio di travi di fondazione."
        TxtInfo.a(18) = "Questa versione ha subito piccoli ritocchi successivi, principalmente per eliminare alcuni errori riscontrati dagli utenti."
        TxtInfo.a(19) = "La versione 4.0, ripresa da Marco Rossi e denominata Tel2006, rappresenta una fase di passaggio verso il Visual Basic 2005, Express Edition, ed ha avuto una diffusione solo locale. Essa è stata infatti rimpiazzata dopo poco tempo dalla versione 4.2, scritta ancora da Marco Rossi e denominata Tel2007, e successivamente dalla versione 4.4."
        TxtInfo.a(20) = "Nell’agosto 2008 è stata avviata una revisione generale del programma, finalizzata all’aggiunta di un’interfaccia grafica (versione 5.0, denominata Tel2008)."
        TxtInfo.a(21) = "Nel 2014 è stata impostata una una nuova versione del programma, con l'obiettivo di inserire l'analisi non lineare (versione 5.3, ora denominata Tel2016)."
        TxtInfo.NumRighe = 21

        ResetSceltaVis()
        ' Code 8 is a text view like 6 and 7, so the repaint handlers do not draw over it.
        SceltaVis = 8
        CaricaBoxOutput(TxtInfo.a)

    End Sub
    '========================================================================================================
    Private Sub MnuInfoGenerali_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuInfoGenerali.Click
        ' Same pattern with 20 lines: index 0 unused, NumRighe 20, shown as text view 8.
        ReDim TxtInfo.a(20)

        TxtInfo.a(1) = "Modalità di utilizzazione del programma"
        TxtInfo.a(2) = ""
        TxtInfo.a(3) = "Informazioni dettagliate per l'utilizzazione del programma sono riportate nel file Tel2016-" & Mid("5.3.k", 1, 1) & Mid("5.3.k", 3, 1) & Mid("5.3.k", 5, 1) & ", che deve essere consultato attentamente prima dell'uso."
        TxtInfo.a(4) = ""
        TxtInfo.a(5) = "La gestione del programma è basata su una interfaccia interattiva dotata di menu e di un’area di lavoro grafica e di testo."
        TxtInfo.a(6) = "L’esecuzione del programma richiede che vengano fornite preliminarmente alcune informazioni generali, che possono essere definite interattivamente dall’utente o assegnate come valori di default."
        TxtInfo.a(7) = "I dati che descrivono geometria e carichi della struttura da analizzare devono essere forniti mediante un file preparato in precedenza, mediante un qualsiasi editor di testi. Il nome del file dati deve essere indicato al programma mediante la voce ‘Apri file dati’ del menu ‘File’."
        TxtInfo.a(8) = "Il calcolo viene avviato mediante il comando 'Esegui calcolo' del menu 'File'."
        TxtInfo.a(9) = "I risultati possono essere visualizzati in maniera grafica oltre che stampati come relazione o salvati sotto forma di tabelle, facilmente importabili in fogli elettronici come Excel."
        TxtInfo.a(10) = ""
        TxtInfo.a(11) = "Ciascuna esecuzione del programma consente la risoluzione di uno schema geometrico soggetto a più condizioni di carico, col seguente ordine:"
        TxtInfo.a(12) = "- gruppo di dati che descrivono la geometria dello schema"
        TxtInfo.a(13) = "- gruppo di dati che descrivono la prima condizione di carico"
        TxtInfo.a(14) = "- gruppo di dati che descrivono la seconda condizione di carico"
        TxtInfo.a(15) = "....."
        TxtInfo.a(16) = "- gruppo di dati che descrivono l’ultima condizione di carico"
        TxtInfo.a(17) = "I dati necessari per descrivere lo schema geometrico e di carico vengono letti dal programma in un file preparato preliminarmente dall’utente; il file dati può essere scritto mediante il programma Blocco note (Notepad) di Windows o un qualsiasi programma di gestione testi tra quelli esistenti in commercio, purché memorizzato come puro testo, senza informazioni di formattazione. I dati sono elencati in dettaglio nel file citato all'inizio, separatamente per telaio piano generico, telaio piano a maglie rettangolari o trapezie e telaio spaziale."
        TxtInfo.a(18) = "I dati devono essere riportati nel file in maniera sequenziale, separati da virgole o da andate a capo. Possono essere inseriti commenti, preceduti da un apice (tutto quanto segue l’apice in una riga del file dati viene considerato commento ed ignorato dal programma)."
        TxtInfo.a(19) = "In fase di lettura dati il programma genera un ""eco dei dati"", cioè un testo che indica ciascun valore letto ed il modo in cui esso è stato interpretato. Se il programma non riesce ad interpretare i dati, si consiglia di esaminare attentamente l’eco dei dati per individuare il primo dei valori letto in maniera non corrispondente ai desideri dell’utente. Ciò può aiutare l’individuazione dell’errore e la succes-siva sua correzione."
        TxtInfo.a(20) = "I risultati vengono visualizzati nell’area di lavoro, sotto forma di relazione o in maniera grafica. La relazione di calcolo può essere salvata in un file di testo indicato dall’utente."
        TxtInfo.NumRighe = 20

        ResetSceltaVis()
        SceltaVis = 8
        CaricaBoxOutput(TxtInfo.a)

    End Sub
    '========================================================================================================
    Private Sub MnuInfoCondizioni_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuInfoCondizioni.Click
        ' Same pattern with 9 lines, several of them empty on purpose as spacing, shown as text
        ' view 8.
        ReDim TxtInfo.a(9)

        TxtInfo.a(1) = "Tel2016" & Chr(9) & "versione 5.3.k del 09.16"
        TxtInfo.a(2) = ""
        TxtInfo.a(3) = ""
        TxtInfo.a(4) = "Il programma può essere utilizzato liberamente per attività di ricerca, purché ne venga citato l'autore."
        TxtInfo.a(5) = ""
        TxtInfo.a(6) = "Il programma può essere usato liberamente anche per attività professionale."
        TxtInfo.a(7) = ""
        TxtInfo.a(8) = "La scelta dei dati ed in generale di tutti i parametri del programma, che condizionano i risultati, è responsabilità di chi utilizza il programma."
        TxtInfo.a(9) = ""
        TxtInfo.NumRighe = 9

        ResetSceltaVis()
        SceltaVis = 8
        CaricaBoxOutput(TxtInfo.a)

    End Sub
    '========================================================================================================
End Class
