''' <summary>
''' Reads the input of a plane frame with traversi, runs static, modal-spectrum,
''' imposed-displacement and pushover analyses on it, and prints the results. LeggiDatiGen fills
''' TelG and the shared material, section and domain tables from TxtInp, echoing to TxtEco, and
''' copies TelG into TelCorr only at the end. EseguiCalcoloGen must run CalcoloGen_1_MatRig before
''' any CalcoloGen_2_Risol, because the solve reads the reduced matrices KTT, KTA, KAA and Klat that
''' the first leaves in TelG. Each pushover is an incremental loop: it rebuilds the stiffness after
''' every change of member state and appends one step at a time through EseguiCalcoloGen_PassoPO.
''' StampaGen then writes the input data and every result into a Testo buffer.
''' </summary>
Module TelGen
    ''' <summary>input tipo e geometria della carpenteria del telaio</summary>
    Public Sub LeggiDatiGen(ByRef ER As Boolean)
        'Variabili ausiliarie:
        Dim i, j As Int32, IntestCar As String
        Dim NumNod, NumAste, NumTrav, NumSez, NumMat, Sez, iPO As Integer
        Dim QuantTemp, NiTemp, ETemp, GTemp As Double

        'INTESTAZIONE:
        ProCom.InputIntestaz(TxtInp, TxtEco, Info.Prog, Info.Vers, TelG.Intest, ER)
        If ER Then Exit Sub

        'INDICAZIONE PRELIMINARE DATI GEOMETRICI:
        ProGen.InputIndGen(TxtInp, TxtEco, TelG.Nodi, TelG.Aste, TelG.Traversi, ER)
        If ER Then Exit Sub

        'INDICAZIONE PRELIMINARE DATI MATERIALI E SEZIONI
        ProCom.InputIndMatSez(TxtInp, TxtEco, Info.Vers, MatCorr.NumMat, SezCorr.NumSez, DomRes.nDom, ER)
        If ER Then Exit Sub
        'TIPO E GEOMETRIA DELLA CARPENTERIA DEL TELAIO
        NumNod = TelG.Nodi : NumAste = TelG.Aste : NumTrav = TelG.Traversi
        NumSez = SezCorr.NumSez : NumMat = MatCorr.NumMat
        ' Loops over these arrays start from index 1. NI gets NumNod + NumTrav slots because, as
        ' EseguiCalcoloGen scans it, it holds one zero-terminated run of node numbers per
        ' traverso.
        ReDim TelG.X(NumNod), TelG.Y(NumNod), TelG.V(NumNod), TelG.KV(NumNod, 3), TelG.SiglaN(NumNod), TelG.SN(NumNod)
        ReDim TelG.NI(NumNod + NumTrav)
        ReDim TelG.TipoAsta(NumAste), TelG.Estr(NumAste, 2), TelG.NT(NumAste), TelG.SA(NumAste)
        ReDim TelG.B(NumAste), TelG.K(NumAste), TelG.TrRig(NumAste, 2), TelG.KrMol(NumAste, 2)
        ReDim TelG.Dom(NumAste, 2), TelG.Easta(NumAste), TelG.Gasta(NumAste)
        ReDim MatCorr.E(NumMat), MatCorr.G(NumMat), MatCorr.Ni(NumMat)
        ReDim SezCorr.FS(NumSez), SezCorr.B(NumSez), SezCorr.H(NumSez), SezCorr.A(NumSez), SezCorr.AT(NumSez), SezCorr.I(NumSez), SezCorr.Sigla(NumSez), SezCorr.Mat(NumSez)
        ReDim DomRes.DatiR(DomRes.nDom)
        TelG.Carp = False
        'carpenteria:
        ProGen.InputNodiGen(TxtInp, TxtEco, TelG.Nodi, TelG.X, TelG.Y, TelG.V, TelG.VCed, TelG.KV, TelG.SiglaN, TelG.Carp, ER)
        If ER Then Exit Sub
        ' With no traversi, DefinisciCarpenteria below is skipped whatever InputNodiGen stored in
        ' Carp.
        If NumTrav = 0 Then TelG.Carp = False
        ProGen.InputTraversiGen(TxtInp, TxtEco, NumTrav, NumNod, TelG.NI, ER)
        If ER Then Exit Sub
        ' The measurement system is read before the elastic data because both material readers
        ' take Info.SistInt.
        ProCom.InputSistMisura(TxtInp, TxtEco, Info.SistInt, ER)
        If ER Then Exit Sub
        ' With NumMat = 0 a single modulus is read and stored as material 1; the earlier ReDim to
        ' size 0 is replaced so that MatCorr.E(1) and G(1) exist for the member loop below and for
        ' StampaGen.
        If NumMat = 0 Then 'modulo elastico e coeff. di Poisson unico per tutti i materiali:
            ProCom.InputModElast(TxtInp, TxtEco, Info.SistInt, QuantTemp, NiTemp, ETemp, GTemp, ER)
            If ER Then Exit Sub
            ReDim MatCorr.E(1), MatCorr.G(1), MatCorr.Ni(1)
            MatCorr.E(1) = ETemp : MatCorr.G(1) = GTemp
            MatCorr.Ni(1) = 0.1
        Else
            ProCom.InputMateriali(TxtInp, TxtEco, Info.SistInt, MatCorr.NumMat, MatCorr.E, MatCorr.G, MatCorr.Ni, ER)
            If ER Then Exit Sub
        End If
        ' Sections are read after materials and receive MatCorr.NumMat, so each section can refer
        ' to a material index read above.
        ProCom.InputSezioni(TxtInp, TxtEco, MatCorr.NumMat, SezCorr.NumSez, SezCorr.FS, SezCorr.B, SezCorr.H, SezCorr.A, SezCorr.I, SezCorr.AT, SezCorr.Sigla, SezCorr.Mat, ER)
        If ER Then Exit Sub
        ProCom.InputDatiDomini(TxtInp, TxtEco, DomRes.nDom, DomRes.DatiR, ER)
        If ER Then Exit Sub
        'descrizione delle aste
        ProGen.InputAsteGen(TxtInp, TxtEco, NumNod, NumAste, NumSez, DomRes.nDom, TelG.Estr, TelG.NT, TelG.TipoAsta, TelG.Wnkl, TelG.B, TelG.K, TelG.TraRig, TelG.TrRig, TelG.MolRot, TelG.KrMol, TelG.Dom, ER)
        If ER Then Exit Sub
        ProGen.AssegnaDomini(TelG.Aste, TelG.Dom, DomRes.DatiR, TelG.Res1, TelG.Res2)
        If TelG.Carp Then ProGen.DefinisciCarpenteria(NumNod, NumAste, NumTrav, TelG.X, TelG.NI, TelG.SiglaN, TelG.Estr, TelG.SN, TelG.SA)

        ' Each member takes E and G from the material of its section: a member with NT = 2, where
        ' section 2 has Mat = 1, gets MatCorr.E(1) and MatCorr.G(1). The analyses read these
        ' per-member values, not the material table.
        For j = 1 To NumAste 'valori iniziali:
            Sez = TelG.NT(j)
            TelG.Easta(j) = MatCorr.E(SezCorr.Mat(Sez))
            TelG.Gasta(j) = MatCorr.G(SezCorr.Mat(Sez))
        Next

        ' Both counters grow as blocks are read; Car, IntestCar, PO and IntestPO are extended with
        ' ReDim Preserve so the entries already read survive.
        TelG.nCar = 0 : TelG.nPO = 0
        Dim Mod_An As Boolean, TipoAn As Short, nMod As Short
        Dim PushOver As Boolean
        PushOver = False
        Mod_An = False
        nMod = 0 : TipoAn = 0 'valori di default alle variabili che vengono lette solo per alcuni schemi di carico
        IntestCar = ""
        ' Each pass reads one block whose heading and analysis-type line decide, through PushOver,
        ' whether it becomes a load case or a pushover.
        Do While InpOut.AncoraDati(TxtInp, 1)
            ProCom.InputIntestCar(TxtInp, TxtEco, IntestCar, Info.Vers, ER)
            ProGen.InputTipoAnalisi(TxtInp, TxtEco, TipoAn, PushOver, Mod_An, nMod, Info.Vers, ER)
            If Not PushOver Then 'caricamento
                TelG.nCar = TelG.nCar + 1 : i = TelG.nCar
                Tel2016.EcoDati(TxtEco, "    Schema di carico n. " & i, ER)

                ReDim Preserve TelG.Car(i), TelG.IntestCar(i)
                ' Every per-member CarAsta entry and the mass array start with only slot 0
                ' allocated; the load readers below receive them in that state.
                ReDim TelG.Car(i).F(NumNod, 3), TelG.Car(i).Fast(NumAste, 3, 4), TelG.Car(i).P(NumAste, 2), TelG.Car(i).CarAsta(NumAste)
                For j = 1 To NumAste
                    ReDim TelG.Car(i).CarAsta(j).x0(0), TelG.Car(i).CarAsta(j).Fx(0), TelG.Car(i).CarAsta(j).Fy(0), TelG.Car(i).CarAsta(j).Mz(0)
                Next
                ReDim TelG.Car(i).Mas(0)
                TelG.IntestCar(i) = IntestCar : TelG.Car(i).TipoAna = TipoAn : TelG.Car(i).MoAn = Mod_An
                ' Input of version 5.1 or earlier goes through InputCarGen51, which takes MoAn and
                ' keeps nMod from the analysis-type line; newer input passes TipoAna, member
                ' types, nMod, CarAsta and SpoTrav to InputCarGen.
                If Val(Info.Vers) <= 5.1 Then
                    TelG.Car(i).nMod = nMod
                    ProGen.InputCarGen51(TxtInp, TxtEco, TelG.Car(i).MoAn, NumNod, NumAste, NumTrav, Info.SistInt, TelG.Car(i).QN, TelG.Car(i).QA, TelG.Car(i).F, TelG.Car(i).P, TelG.Car(i).Mas, TelG.Car(i).Spettro, ER)
                    If ER Then Exit Sub
                Else
                    ProGen.InputCarGen(TxtInp, TxtEco, TelG.Car(i).TipoAna, NumNod, NumAste, NumTrav, Info.SistInt, TelG.TipoAsta, TelG.Car(i).QN, TelG.Car(i).QA, TelG.Car(i).QAf, TelG.Car(i).F, TelG.Car(i).CarAsta, TelG.Car(i).Fast, TelG.Car(i).P, TelG.Car(i).nMod, TelG.Car(i).Mas, TelG.Car(i).Spettro, TelG.Car(i).SpoTrav, ER)
                    If ER Then Exit Sub

                End If
            Else 'analisi pushover
                ' A pushover block stores two load sets: CarV, read like an ordinary static case
                ' with TipoAna forced to 1, and CarF, read only when TipoPO = 1.
                TelG.nPO = TelG.nPO + 1 : iPO = TelG.nPO
                Tel2016.EcoDati(TxtEco, "    Pushover n. " & iPO, ER)

                ReDim Preserve TelG.PO(iPO), TelG.IntestPO(iPO)
                ReDim TelG.PO(iPO).CarV.F(NumNod, 3), TelG.PO(iPO).CarV.Fast(NumAste, 3, 4), TelG.PO(iPO).CarV.P(NumAste, 2), TelG.PO(iPO).CarV.CarAsta(NumAste)
                For j = 1 To NumAste
                    ReDim TelG.PO(iPO).CarV.CarAsta(j).x0(0), TelG.PO(iPO).CarV.CarAsta(j).Fx(0), TelG.PO(iPO).CarV.CarAsta(j).Fy(0), TelG.PO(iPO).CarV.CarAsta(j).Mz(0)
                Next
                ReDim TelG.PO(iPO).CarF.F(NumNod, 3), TelG.PO(iPO).CarF.Fast(NumAste, 3, 4), TelG.PO(iPO).CarF.P(NumAste, 2), TelG.PO(iPO).CarF.CarAsta(NumAste)
                For j = 1 To NumAste
                    ReDim TelG.PO(iPO).CarF.CarAsta(j).x0(0), TelG.PO(iPO).CarF.CarAsta(j).Fx(0), TelG.PO(iPO).CarF.CarAsta(j).Fy(0), TelG.PO(iPO).CarF.CarAsta(j).Mz(0)
                Next
                ' Pushover masses are one per traverso, read by InputMasseGen below.
                ReDim TelG.PO(iPO).Mas(NumTrav)
                TelG.IntestPO(iPO) = IntestCar
                ProGen.InputDatiPO(NumNod, TxtInp, TxtEco, TelG.PO(iPO).TipoPO, TelG.PO(iPO).MetVal, TelG.PO(iPO).SegnoPO, TelG.PO(iPO).nModiPO, TelG.PO(iPO).ModPO, TelG.PO(iPO).PassoPO, TelG.PO(iPO).NodoRif, TelG.PO(iPO).SpoMax, ER)
                If ER Then Exit Sub

                ProGen.InputMasseGen(TxtInp, TxtEco, NumTrav, TelG.PO(iPO).Mas, ER)
                If ER Then Exit Sub
                MoAna.InputSpettro(TxtInp, TxtEco, PushOver, TelG.PO(iPO).Spettro, ER)
                If ER Then Exit Sub
                TelG.PO(iPO).CarV.TipoAna = 1
                'per uniformità con i dati precedenti tutti i carichi vanno definiti con due nodi e un lato come su e giù:
                ProGen.InputCarGen(TxtInp, TxtEco, TelG.PO(iPO).CarV.TipoAna, NumNod, NumAste, NumTrav, Info.SistInt, TelG.TipoAsta, TelG.PO(iPO).CarV.QN, TelG.PO(iPO).CarV.QA, TelG.PO(iPO).CarV.QAf, TelG.PO(iPO).CarV.F, TelG.PO(iPO).CarV.CarAsta, TelG.PO(iPO).CarV.Fast, TelG.PO(iPO).CarV.P, TelG.PO(iPO).CarV.nMod, TelG.PO(iPO).CarV.Mas, TelG.PO(iPO).CarV.Spettro, TelG.PO(iPO).CarV.SpoTrav, ER)
                If ER Then Exit Sub

                ' Only TipoPO 1 has an explicit force pattern in the input; for types 2 and 3
                ' EseguiCalcoloGen_DeterminaRisF derives the pattern from the spectrum.
                If TelG.PO(iPO).TipoPO = 1 Then
                    ProGen.InputForPO(TxtInp, TxtEco, NumNod, TelG.PO(iPO).CarF, ER)
                    If ER Then Exit Sub
                End If
            End If
        Loop

        ' Reached only when every input step succeeded.
        TelCorr = TelG
    End Sub
    ''' <summary>
    ''' Runs every load case, then every pushover, on TelG. Case i fills Ris(i) and FMod(i);
    ''' pushover ip fills PO(ip).Ris, Vb, Dt and ag step by step. ER becomes True when a solve fails
    ''' or the user rejects unbalanced results, and the loops still go on to the following cases.
    ''' </summary>
    Public Sub EseguiCalcoloGen(ByRef TelG As TelaioGen, ByRef ER As Boolean)
        Dim i, k, ip As Integer
        Dim Car As CarGen
        Dim FM As FormaModaleGen
        Dim R As RisultatiGen

        ' The stiffness is reduced once here for all load cases, since none of them changes member
        ' state; code 5 is the zero pivot named in the message.
        k = 0
        CalcoloGen_1_MatRig(TelG, "", k)
        If k <> 0 Then
            If k = 5 Then MsgBox("ERRORE 5 in TriangK2 - valore 0 nella diagonale principale di KAA (lo schema è labile)")
            Stop
        End If

        ' Both arrays are sized to nCar, so slot 0 also exists; pushovers later use FMod(0) as
        ' scratch modal storage.
        ReDim TelG.FMod(TelG.nCar), TelG.Ris(TelG.nCar)
        For i = 1 To TelG.nCar
            ' Case, modal record and result are taken out, solved and written back, so what
            ' CalcoloGen_2_Risol changes in the case (a modal case has P and F zeroed) is stored
            ' back as well.
            Car = TelG.Car(i) : FM = TelG.FMod(i) : R = TelG.Ris(i)
            CalcoloGen_2_Risol(Info, TelG, Car, R, FM, True, k)
            If k <> 0 Then
                ' Code 11 means CarSoll returned a check value above 10; the user may accept those
                ' results, while any other nonzero code sets ER.
                If k = 11 Then
                    If MsgBox("Squilibri non accettabili nei nodi; devo comunque stampare i risultati?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then ER = True
                Else
                    ER = True
                End If
            End If
            TelG.Car(i) = Car : TelG.FMod(i) = FM : TelG.Ris(i) = R
        Next i

        Dim NTop, j, nI, nT As Short, SolPO As RisultatiGen
        Dim Amu1 As Double
        Dim norma_molt_assegnato, norma_Vb, norma_Vb_precedente, Ymax As Double
        Dim AzCorr As Short
        Dim CodErSenso As Short
        Dim TipoAstaIniz() As String, NTIniz() As Integer, KrMolIniz(,) As Double
        Dim CCorr As Boolean, Delta_t, Mol, Vb As Double, FPO As CarGen
        Dim Delta_Vb_ass As Double

        ' Each pushover starts from the member types, sections and springs as they stand and
        ' restores them at the end, so one pushover does not alter the frame seen by the next.
        For ip = 1 To TelG.nPO
            'nodo di controllo: se non assegnato, il nodo più alto dei traversi
            NTop = TelG.PO(ip).NodoRif
            ' With no control node given, the NI runs are walked (each ends with a zero) and the
            ' node with the greatest Y is kept; the NTop = 0 test takes the first node even if its
            ' Y is not above 0. E.g. runs 4,5,0 and 7,8,0 with Y = 3, 3, 6, 6 give node 7.
            If NTop = 0 Then
                Ymax = 0
                nI = 0
                For nT = 1 To TelG.Traversi
                    Do
                        nI = nI + 1
                        If TelG.NI(nI) <> 0 Then
                            If NTop = 0 Or TelG.Y(TelG.NI(nI)) > Ymax Then
                                NTop = TelG.NI(nI)
                                Ymax = TelG.Y(TelG.NI(nI))
                            End If
                        End If
                    Loop While TelG.NI(nI) <> 0
                Next nT
            End If
            TelG.PO(ip).NodoTop = NTop

            'stato iniziale delle aste:
            ReDim TipoAstaIniz(TelG.Aste), NTIniz(TelG.Aste), KrMolIniz(TelG.Aste, 2)
            For j = 1 To TelG.Aste
                TipoAstaIniz(j) = TelG.TipoAsta(j)
                NTIniz(j) = TelG.NT(j)
                KrMolIniz(j, 1) = TelG.KrMol(j, 1)
                KrMolIniz(j, 2) = TelG.KrMol(j, 2)
            Next j
            ReDim TelG.PO(ip).Stato.Cer1(TelG.Aste), TelG.PO(ip).Stato.CrV1(TelG.Aste), TelG.PO(ip).Stato.Snr1(TelG.Aste)
            ReDim TelG.PO(ip).Stato.Cer2(TelG.Aste), TelG.PO(ip).Stato.CrV2(TelG.Aste), TelG.PO(ip).Stato.Snr2(TelG.Aste)
            ' All six state flags start at -1; an end gets 0 when the member is P, C1 (end 1) or
            ' C2 (end 2), or M, M1, M2 with a zero spring at that end. E.g. type M with KrMol = 0
            ' at end 1 and 5 at end 2 gives Cer1 = 0, Cer2 = -1.
            For j = 1 To TelG.Aste
                TelG.PO(ip).Stato.Cer1(j) = -1
                TelG.PO(ip).Stato.CrV1(j) = -1
                TelG.PO(ip).Stato.Snr1(j) = -1
                TelG.PO(ip).Stato.Cer2(j) = -1
                TelG.PO(ip).Stato.CrV2(j) = -1
                TelG.PO(ip).Stato.Snr2(j) = -1
                If TipoAstaIniz(j) = "P" Or TipoAstaIniz(j) = "C1" Then TelG.PO(ip).Stato.Cer1(j) = 0
                If TipoAstaIniz(j) = "P" Or TipoAstaIniz(j) = "C2" Then TelG.PO(ip).Stato.Cer2(j) = 0
                If (TipoAstaIniz(j) = "M" Or TipoAstaIniz(j) = "M1") And KrMolIniz(j, 1) = 0 Then TelG.PO(ip).Stato.Cer1(j) = 0
                If (TipoAstaIniz(j) = "M" Or TipoAstaIniz(j) = "M2") And KrMolIniz(j, 2) = 0 Then TelG.PO(ip).Stato.Cer2(j) = 0
            Next j

            'CALCOLO u*:
            ReDim TelG.PO(ip).Ris(0)
            ReDim TelG.PO(ip).Ris(0).R(0), TelG.PO(ip).Ris(0).SpAs(0), TelG.PO(ip).Ris(0).SpRe(0), TelG.PO(ip).Ris(0).ForPia(0), TelG.PO(ip).Ris(0).TagPia(0), TelG.PO(ip).Ris(0).AzSquil(0, 3), TelG.PO(ip).Ris(0).AzVel(0, 3), TelG.PO(ip).Ris(0).AzVfix(0, 3)
            ReDim TelG.PO(ip).Ris(0).vx(0), TelG.PO(ip).Ris(0).vy(0), TelG.PO(ip).Ris(0).rot(0), TelG.PO(ip).Ris(0).M1(0), TelG.PO(ip).Ris(0).M2(0), TelG.PO(ip).Ris(0).V1(0), TelG.PO(ip).Ris(0).V2(0), TelG.PO(ip).Ris(0).N1(0), TelG.PO(ip).Ris(0).N2(0), TelG.PO(ip).Ris(0).CarSoll(0), TelG.PO(ip).Ris(0).fi1(0), TelG.PO(ip).Ris(0).fi2(0), TelG.PO(ip).Ris(0).Delta(0)

            ReDim TelG.PO(ip).Vb(0), TelG.PO(ip).Dt(0), TelG.PO(ip).ag(0)
            ' The TipoAna 1 branch of CalcoloGen_2_Risol does not write FM, so FMod(0) is only
            ' passed through here.
            Car = TelG.PO(ip).CarV : FM = TelG.FMod(0) : R = TelG.PO(ip).Ris(0)
            CalcoloGen_2_Risol(Info, TelG, Car, R, FM, True, k)
            If k <> 0 Then ER = True
            TelG.PO(ip).CarV = Car : TelG.PO(ip).Ris(0) = R

            ' Vb and ag start at zero and Dt at the control node's horizontal displacement under
            ' CarV; the targets of ModPO 0 to 2 are measured from this Dt(0).
            TelG.PO(ip).Vb(0) = 0
            TelG.PO(ip).Dt(0) = TelG.PO(ip).Ris(0).vx(NTop)
            TelG.PO(ip).ag(0) = 0

            'carico delle forze unitarie (CarF):
            ReDim FPO.F(TelG.Nodi, 3)
            ReDim FPO.Mas(TelG.Traversi)
            ReDim FPO.SpoTrav(TelG.Traversi)
            ReDim FPO.Fast(TelG.Aste, 3, 4)
            ReDim FPO.P(TelG.Aste, 2)
            ReDim FPO.CarAsta(TelG.Aste)
            For j = 1 To TelG.Aste
                ReDim FPO.CarAsta(j).x0(3), FPO.CarAsta(j).Fx(3), FPO.CarAsta(j).Fy(3), FPO.CarAsta(j).Mz(3)
            Next j
            FPO.Spettro = TelG.PO(ip).Spettro
            ReDim SolPO.R(0), SolPO.SpAs(0), SolPO.SpRe(0), SolPO.ForPia(0), SolPO.TagPia(0), SolPO.AzSquil(0, 3), SolPO.AzVel(0, 3), SolPO.AzVfix(0, 3)
            ReDim SolPO.vx(0), SolPO.vy(0), SolPO.rot(0), SolPO.M1(0), SolPO.M2(0), SolPO.V1(0), SolPO.V2(0), SolPO.N1(0), SolPO.N2(0), SolPO.CarSoll(0), SolPO.fi1(0), SolPO.fi2(0), SolPO.Delta(0)

            'ottimizzazione per diversi metodi di controllo:
            CCorr = True : AzCorr = 0
            Do
                AzCorr = AzCorr + 1
                'SPOSTAMENTI E CIÒ CHE NE DERIVA
                If CCorr Then
                    ' The pattern response SolPO is recomputed on the current member state. A
                    ' failure, or a product of top traverso displacement and base shear that is
                    ' zero or negative, ends the loop and takes back the counter increment.
                    EseguiCalcoloGen_DeterminaRisF(TelG.PO(ip), FPO, SolPO, FM, False, k)
                    If k <> 0 Then AzCorr = AzCorr - 1 : Exit Do
                    'prossimo if solo per il metodo 3):
                    If SolPO.SpAs(TelG.Traversi) * SolPO.TagPia(1) <= 0 Then AzCorr = AzCorr - 1 : Exit Do
                    norma_Vb = SolPO.Vb
                End If
                ' These per-section arrays are created anew on each pass and filled by
                ' MoltF_AstePO together with Amu1 and CodErSenso, which the step choice below
                ' uses.
                Dim TipoCtrlSez(TelG.Aste, 2) As Double, YSez(TelG.Aste, 2) As Double, FSsez(TelG.Aste, 2) As Double
                ProCom.MoltF_AstePO(TelG.Aste, TelG.Res1, TelG.Res2, TelG.PO(ip).Ris(AzCorr - 1), SolPO, TelG.PO(ip).Stato, Amu1, CodErSenso, TipoCtrlSez, YSez, FSsez)
                'queste righe esplicitano la soluzione che rispetta gli spostamenti richiesti
                Select Case TelG.PO(ip).ModPO
                    ' The target is a control displacement measured from Dt(0). The candidate Vb +
                    ' Amu1·vx is rounded up to the next hundred when the move exceeds 100, then
                    ' for ModPO 1 or 2 capped at the next multiple of PassoPO above Vb. E.g. Vb =
                    ' 25, PassoPO = 10, candidate 237: 300, then min(30, 300) = 30, so Mol = 5 /
                    ' vx(NTop).
                    Case 0, 1, 2 'spostamenti di controllo cumulati stile EC8
                        Vb = TelG.PO(ip).Dt(AzCorr - 1) - TelG.PO(ip).Dt(0)
                        norma_molt_assegnato = Vb + Amu1 * SolPO.vx(NTop)
                        If Math.Abs(norma_molt_assegnato - Vb) > 100 Then norma_molt_assegnato = Math.Sign(norma_molt_assegnato) * Int(Math.Abs(norma_molt_assegnato) / 100 + 1.00001) * 100
                        If TelG.PO(ip).ModPO <> 0 Then norma_molt_assegnato = Math.Sign(norma_molt_assegnato) * Math.Min(Int(Math.Abs(Vb) / TelG.PO(ip).PassoPO + 1.00001) * TelG.PO(ip).PassoPO, Math.Abs(norma_molt_assegnato))
                        Mol = (norma_molt_assegnato - Vb) / SolPO.vx(NTop)
                    ' For ModPO 3 the target is the next multiple of PassoPO strictly above |Vb|,
                    ' with the sign of Vb + Amu1·norma_Vb; e.g. Vb = 40, PassoPO = 20 gives 60,
                    ' and Mol is the share of the pattern's base shear needed to get there.
                    Case 3 'spostamenti assegnati totali
                        Vb = TelG.PO(ip).Vb(AzCorr - 1)
                        norma_molt_assegnato = Vb + Amu1 * norma_Vb
                        norma_molt_assegnato = Math.Sign(norma_molt_assegnato) * Int(Math.Abs(Vb) / TelG.PO(ip).PassoPO + 1.00001) * TelG.PO(ip).PassoPO
                        Mol = (norma_molt_assegnato - Vb) / norma_Vb
                End Select

                ' The step is appended before the member state is updated, so PO.Ris(AzCorr)
                ' exists for the checks that follow.
                EseguiCalcoloGen_PassoPO(AzCorr, Mol, norma_Vb, NTop, SolPO, TelG.PO(ip))
                'queste righe aggiornano lo stato delle aste, correggendo ove necessario le molle concentrate (e solo queste):
                ProCom.AggiornaStatoPO_F(TelG.Aste, TipoCtrlSez, YSez, FSsez, Mol, TelG.PO(ip).Stato, CCorr)
                If CCorr Then
                    ' Only ModPO 0 with CodErSenso 3 may insert an extra zero-multiplier step,
                    ' which moves AzCorr on by one.
                    If TelG.PO(ip).ModPO = 0 And CodErSenso = 3 Then
                        'si ricerca il punto da cui partire a ritroso per correggere
                        If ProGen.ChkAzioniCorr(TelG.Aste, TelG.PO(ip).Stato, TelG.PO(ip).Ris(AzCorr), TelG.Res1, TelG.Res2) Then
                            'ricomincia dal precedente sia Vb che AzCorr (che potrebbe valere zero)
                            EseguiCalcoloGen_SalvaPassoPO(AzCorr, norma_Vb, NTop, SolPO, TelG.PO(ip))
                        End If
                    End If

                    ' After the correction the members are redefined from the initial types and
                    ' springs plus the updated state, so the next CalcoloGen_1_MatRig sees the new
                    ' stiffness; an error here sets k, which ends the loop.
                    ProGen.CorrezionePassoPO_Gen(AzCorr, TelG, TipoAstaIniz, KrMolIniz, NTop, FM, 3, TelG.PO(ip), ER)
                    If ER Then k = 1
                    ProGen.DefinisciAsta_PO(TelG.Aste, TelG.PO(ip).Stato, TipoAstaIniz, KrMolIniz, TelG.TipoAsta, TelG.NT, TelG.KrMol)
                End If

            Loop Until k > 0 Or Math.Abs(TelG.PO(ip).Dt(AzCorr)) + 0.00001 >= TelG.PO(ip).SpoMax
            ' If the loop stopped short of SpoMax, the analysis goes on with imposed displacements
            ' in steps of PassoPO, or of 100 when PassoPO is 0.
            If Math.Abs(TelG.PO(ip).Dt(AzCorr)) - TelG.PO(ip).Dt(0) < TelG.PO(ip).SpoMax Then
                Delta_t = TelG.PO(ip).PassoPO : If Delta_t = 0 Then Delta_t = 100

                Dim TagV As Double

                'CONTINUAZIONE DEL PASSO DI CARICO "AzCorr" PER IL CALCOLO DELLA ACCELERAZIONE DI CONTROLLO
                Delta_Vb_ass = MoAna.Risposta(100, TelG.PO(ip).Spettro) * 9.81 * 253.30295910584442
                EseguiCalcoloGen_DeterminaRisF_SpoAss(TelG.Traversi, Delta_Vb_ass, TelG.PO(ip), FPO, SolPO, FM, TagV, False, k)
                ' Codes 5 and 6 come from rebuilding the stiffness; then no further steps are
                ' added.
                If k = 5 Or k = 6 Then
                    MsgBox("Pushover " & ip & ": non è stato possibile arrivare allo spostamento richiesto")
                Else
                    norma_Vb = SolPO.Vb

                    Do
                        AzCorr = AzCorr + 1
                        ' Each extra step targets the next multiple of Delta_t above the current
                        ' displacement from Dt(0); the previous line only supplies the sign. E.g.
                        ' previous 45, Delta_t 10: 55, then Int(5.50001)·10 = 50, and Mol = 5 /
                        ' 1000 / Delta_Vb_ass.
                        norma_Vb_precedente = (TelG.PO(ip).Dt(AzCorr - 1) - TelG.PO(ip).Dt(0))
                        norma_molt_assegnato = norma_Vb_precedente + Math.Sign(norma_Vb_precedente) * Delta_t
                        norma_molt_assegnato = Math.Sign(norma_molt_assegnato) * Int(Math.Abs(norma_Vb_precedente) / Delta_t + 1.00001) * Delta_t

                        Mol = (norma_molt_assegnato - norma_Vb_precedente) / 1000 / Delta_Vb_ass

                        EseguiCalcoloGen_PassoPO(AzCorr, Mol, norma_Vb, NTop, SolPO, TelG.PO(ip))
                    Loop Until Math.Abs(TelG.PO(ip).Dt(AzCorr)) + 0.00001 >= TelG.PO(ip).SpoMax
                End If

            End If
            'ripristino dello stato iniziale delle aste:
            For j = 1 To TelG.Aste
                ' Types, sections and end springs changed by the corrections are put back, so the
                ' modal run below and the next pushover start from the input frame.
                TelG.TipoAsta(j) = TipoAstaIniz(j)
                TelG.NT(j) = NTIniz(j)
                TelG.KrMol(j, 1) = KrMolIniz(j, 1)
                TelG.KrMol(j, 2) = KrMolIniz(j, 2)
            Next j

            'calcolo dell'accelerazione tramite analisi modale sullo stesso schema
            If TelG.PO(ip).TipoPO = 1 Then
                FPO.TipoAna = 2
                FPO.MoAn = True
                FPO.nMod = TelG.Traversi
                FPO.Mas = TelG.PO(ip).Mas
                FPO.Spettro = TelG.PO(ip).Spettro
                k = 0
                CalcoloGen_1_MatRig(TelG, "", k)
                If k <> 0 Then
                    If k = 5 Then MsgBox("ERRORE 5 in TriangK2 - valore 0 nella diagonale principale di KAA (lo schema è labile)")
                    Stop
                End If
                CalcoloGen_2_Risol(Info, TelG, FPO, SolPO, FM, True, k)
                If k <> 0 Then ER = True
                If ER Then Stop
                Dim VtrFin, VtrIniz, TagFin As Double
                VtrFin = FM.T(1)
                VtrIniz = SolPO.vx(NTop)
                TagFin = SolPO.Vb
                ProCom.CalcoloAg(TelG.PO(ip).MetVal, TelG.Traversi, TelG.PO(ip).Vb, TelG.PO(ip).Dt, VtrFin, TagFin, VtrIniz, TelG.PO(ip).Spettro, TelG.PO(ip).Ris(1).ForPia, TelG.PO(ip).Mas, TelG.PO(ip).ag)
            End If
            ' With an empty file name EseguiCalcoloGen_VbAssegnati returns without writing
            ' anything.
            EseguiCalcoloGen_VbAssegnati("", TelG.PO(ip).ag, TelG.PO(ip).Vb, TelG.PO(ip).Dt)
            If TelG.PO(ip).ModPO <> 0 Then ProGen.CancellaPassi(TelG.PO(ip).PassoPO, TelG.Aste, TelG.PO(ip))

        Next ip
        ' TelCorr receives the analysed frame with all case and pushover results.
        TelCorr = TelG
    End Sub
    ''' <summary>
    ''' Solves the lateral pattern on the current member state into RisF and writes the pattern load
    ''' into CarF; it reads TelG, which is not among its parameters, and rebuilds its Klat first.
    ''' TipoPO 1 uses the horizontal input forces CarF.F(i,1); type 2 uses the modal spectrum
    ''' response with at most Traversi modes; type 3 then imposes that modal response as traversi
    ''' displacements and re-solves.
    ''' </summary>
    Private Sub EseguiCalcoloGen_DeterminaRisF(ByRef PO As Pushover, ByRef CarF As CarGen, ByRef RisF As RisultatiGen, ByRef FM As FormaModaleGen, ByVal MostraEr As Boolean, ByRef ErCod As Integer)
        Dim i, j As Short

        ' Result arrays are cut to slot 0 so no values from the previous pass remain.
        ReDim RisF.vx(0), RisF.vy(0), RisF.rot(0), RisF.M1(0), RisF.M2(0), RisF.V1(0), RisF.V2(0), RisF.N1(0), RisF.N2(0), RisF.ForPia(0), RisF.SpAs(0), RisF.SpRe(0), RisF.AzSquil(0, 3), RisF.R(0)
        ErCod = 0
        CalcoloGen_1_MatRig(TelG, "", ErCod) 'TelG.Klat viene ricalcolata
        If ErCod <> 0 Then Exit Sub
        If PO.TipoPO = 1 Then
            'carico delle forze unitarie:
            ReDim CarF.F(TelG.Nodi, 3)
            For i = 1 To TelG.Nodi : CarF.F(i, 1) = PO.CarF.F(i, 1) : Next
            ' QN = Nodi with TipoAna 1 sends the solve into the static branch; the other load
            ' counts are set to 0.
            CarF.QN = TelG.Nodi : CarF.QAf = 0 : CarF.QA = 0 : CarF.MoAn = False : CarF.TipoAna = 1
            CarF.Spettro = PO.Spettro
            CalcoloGen_2_Risol(Info, TelG, CarF, RisF, FM, MostraEr, ErCod)
            If ErCod <> 0 Then Exit Sub

            'forze di piano:
            ProGen.CalcolaForzeTraversi(TelG.Traversi, TelG.NI, CarF.F, RisF.ForPia)

        ElseIf PO.TipoPO = 2 Then 'se il pushover dipende da uno spettro a scelta solo con i coeff. di partecip.
            CarF.TipoAna = 2 : CarF.MoAn = True : CarF.nMod = Math.Min(PO.nModiPO, TelG.Traversi) : CarF.Mas = PO.Mas

            CarF.Spettro = PO.Spettro
            CalcoloGen_2_Risol(Info, TelG, CarF, RisF, FM, MostraEr, ErCod)
            If ErCod <> 0 Then Exit Sub
        ElseIf PO.TipoPO = 3 Then 'pushover dipende da uno spettro a scelta e ci sono i parametro eta e zita
            ' Type 3 first runs the same modal solve as type 2, then feeds the modal traversi
            ' displacements, multiplied by 1000 to match the division by 1000 in the TipoAna 3
            ' branch, into a solve that replaces RisF.
            CarF.TipoAna = 2 : CarF.MoAn = True : CarF.nMod = Math.Min(PO.nModiPO, TelG.Traversi) : CarF.Mas = PO.Mas
            CarF.Spettro = PO.Spettro
            CalcoloGen_2_Risol(Info, TelG, CarF, RisF, FM, MostraEr, ErCod)
            If ErCod <> 0 Then Exit Sub

            CarF.TipoAna = 3 : CarF.MoAn = False
            ReDim CarF.SpoTrav(TelG.Traversi)
            'entrambi gli schemi hanno gli spostamenti indotti dallo spettro, per cui:
            For j = 1 To TelG.Traversi : CarF.SpoTrav(j) = RisF.SpAs(j) * 1000 : Next
            CalcoloGen_2_Risol(Info, TelG, CarF, RisF, FM, MostraEr, ErCod)
            If ErCod <> 0 Then Exit Sub
        End If

        ' For the spectrum-based types, SegnoPO 2 reverses the direction by negating every result
        ' array and Vb.
        If (PO.TipoPO = 2 Or PO.TipoPO = 3) And PO.SegnoPO = 2 Then
            Matrix.ProdottoCostVet(-1, RisF.R, RisF.R, ErCod)
            Matrix.ProdottoCostVet(-1, RisF.SpAs, RisF.SpAs, ErCod)
            Matrix.ProdottoCostVet(-1, RisF.SpRe, RisF.SpRe, ErCod)
            Matrix.ProdottoCostMat(-1, RisF.AzSquil, RisF.AzSquil, ErCod)
            Matrix.ProdottoCostVet(-1, RisF.ForPia, RisF.ForPia, ErCod)
            Matrix.ProdottoCostVet(-1, RisF.TagPia, RisF.TagPia, ErCod)
            Matrix.ProdottoCostVet(-1, RisF.vx, RisF.vx, ErCod)
            Matrix.ProdottoCostVet(-1, RisF.vy, RisF.vy, ErCod)
            Matrix.ProdottoCostVet(-1, RisF.rot, RisF.rot, ErCod)
            Matrix.ProdottoCostVet(-1, RisF.M1, RisF.M1, ErCod)
            Matrix.ProdottoCostVet(-1, RisF.M2, RisF.M2, ErCod)
            Matrix.ProdottoCostVet(-1, RisF.V1, RisF.V1, ErCod)
            Matrix.ProdottoCostVet(-1, RisF.V2, RisF.V2, ErCod)
            Matrix.ProdottoCostVet(-1, RisF.N1, RisF.N1, ErCod)
            Matrix.ProdottoCostVet(-1, RisF.N2, RisF.N2, ErCod)
            Matrix.ProdottoCostVet(-1, RisF.fi1, RisF.fi1, ErCod)
            Matrix.ProdottoCostVet(-1, RisF.fi2, RisF.fi2, ErCod)
            Matrix.ProdottoCostVet(-1, RisF.Delta, RisF.Delta, ErCod)
            RisF.Vb = -RisF.Vb
        End If
    End Sub
    ''' <summary>
    ''' Finds the multiplier of the TipoPO 1 force pattern that gives traverso NumTrav the
    ''' horizontal displacement SpoTrav, then solves the frame under that displacement state. From
    ''' Klat·u = Molt·Forz with u(NumTrav) known, column NumTrav of a copy of Klat is replaced by
    ''' -Forz and its old terms times SpoTrav move to the right side, so the solution holds the
    ''' other traversi displacements and, at NumTrav, Molt.
    ''' </summary>
    Private Sub EseguiCalcoloGen_DeterminaRisF_SpoAss(ByVal NumTrav As Integer, ByVal SpoTrav As Single, ByRef PO As Pushover, ByRef CarF As CarGen, ByRef RisF As RisultatiGen, ByRef FM As FormaModaleGen, ByRef Molt As Double, ByVal MostraEr As Boolean, ByRef ErCod As Integer)
        Dim LavPosiz As Boolean, Forz() As Double, j As Short, i As Integer
        Dim nTr As Integer = TelG.Traversi
        Dim Km(nTr, nTr), Kmi(nTr, nTr) As Double
        Dim sol(nTr), Par(nTr) As Double

        ReDim RisF.vx(0), RisF.vy(0), RisF.rot(0), RisF.M1(0), RisF.M2(0), RisF.V1(0), RisF.V2(0), RisF.N1(0), RisF.N2(0), RisF.ForPia(0), RisF.SpAs(0), RisF.SpRe(0), RisF.AzSquil(0, 3), RisF.R(0)

        ErCod = 0
        CalcoloGen_1_MatRig(TelG, "", ErCod) 'TelG.Klat viene ricalcolata

        ' Codes 5 and 6 leave RisF with slot 0 only and return to the caller, which then reports
        ' that the displacement could not be reached.
        If ErCod = 5 Or ErCod = 6 Then
        Else
            If ErCod <> 0 And ErCod <> 5 And ErCod <> 6 Then Stop
            'carico delle forze unitarie:
            ReDim CarF.F(TelG.Nodi, 3)
            For j = 1 To TelG.Nodi : CarF.F(j, 1) = PO.CarF.F(j, 1) : Next

            ' When the pattern puts no force on any traverso, a unit force on every traverso is
            ' used instead.
            ReDim Forz(TelG.Traversi) : ProGen.CalcolaForzeTraversi(TelG.Traversi, TelG.NI, CarF.F, Forz)
            LavPosiz = True
            For i = 1 To TelG.Traversi : If Forz(i) <> 0 Then LavPosiz = False
            Next i
            If LavPosiz Then
                For i = 1 To TelG.Traversi : Forz(i) = 1 : Next
            End If

            Matrix.DuplicaMat(TelG.Klat, Km, ErCod)
            If ErCod <> 0 Then Stop
            For j = 1 To TelG.Traversi
                ' The right side must be taken before the column is overwritten. E.g. two
                ' traversi, NumTrav = 2, Klat = [[a,b],[b,c]], forces f1, f2, imposed s: a·u1 -
                ' f1·M = -b·s and b·u1 - f2·M = -c·s give u1 and M.
                sol(j) = -Km(j, NumTrav) * SpoTrav
                Km(j, NumTrav) = -Forz(j) 'CARICO -1* LA FORMA MODALE
            Next j

            Matrix.DuplicaMat(Km, Kmi, ErCod) : If ErCod <> 0 Then Stop
            Matrix.InversaMat(Kmi, ErCod) : If ErCod <> 0 Then Stop
            Matrix.ProdottoMatVet(Kmi, sol, Par, ErCod) : If ErCod <> 0 Then Stop

            ' Displacements go into CarF.SpoTrav multiplied by 1000, to match the TipoAna 3
            ' branch; CarF.SpoTrav must already have Traversi slots, as the caller allocates. The
            ' top traverso keeps SpoTrav and Molt is returned.
            For j = 1 To TelG.Traversi
                If j = NumTrav Then
                    CarF.SpoTrav(j) = SpoTrav * 1000
                    Molt = Par(j)
                Else : CarF.SpoTrav(j) = Par(j) * 1000
                End If
            Next j
            ' The nodal forces are scaled by Molt so that ForPia, gathered from them after the
            ' solve, matches the imposed state.
            For j = 1 To TelG.Nodi : CarF.F(j, 1) = CarF.F(j, 1) * Molt : Next
            CarF.QN = TelG.Nodi : CarF.QAf = 0 : CarF.QA = 0 : CarF.MoAn = False : CarF.TipoAna = 3
            CarF.Spettro = PO.Spettro
            CalcoloGen_2_Risol(Info, TelG, CarF, RisF, FM, MostraEr, ErCod)
            If ErCod <> 0 Then Stop
            ProGen.CalcolaForzeTraversi(TelG.Traversi, TelG.NI, CarF.F, RisF.ForPia)

        End If
    End Sub
    ''' <summary>
    ''' Appends step Passo: the arrays grow by one keeping earlier steps, Vb accumulates Vb·MoltF,
    ''' the step result is built from the previous one and RisF scaled by MoltF, and Dt is the
    ''' control node's horizontal displacement. E.g. Vb(2) = 120, pattern Vb 40, MoltF 0.5 give
    ''' Vb(3) = 140. ag grows by MoltF times the spectral value only for TipoPO 2 and 3; for type 1
    ''' it stays 0 until CalcoloAg.
    ''' </summary>
    Private Sub EseguiCalcoloGen_PassoPO(ByVal Passo As Short, ByVal MoltF As Double, ByVal Vb As Double, ByVal NodoTop As Short, ByVal RisF As RisultatiGen, ByRef PO As Pushover)
        'escluso qui il caso degli spostamenti imposti
        Dim Acc As Double
        ReDim Preserve PO.Ris(Passo), PO.MoltF(Passo), PO.Vb(Passo), PO.Dt(Passo), PO.ag(Passo)
        ReDim PO.Ris(Passo).R(0), PO.Ris(Passo).SpAs(0), PO.Ris(Passo).SpRe(0), PO.Ris(Passo).ForPia(0), PO.Ris(Passo).TagPia(0), PO.Ris(Passo).AzSquil(0, 3), PO.Ris(Passo).AzVel(0, 3), PO.Ris(Passo).AzVfix(0, 3)
        ReDim PO.Ris(Passo).vx(0), PO.Ris(Passo).vy(0), PO.Ris(Passo).rot(0), PO.Ris(Passo).M1(0), PO.Ris(Passo).M2(0), PO.Ris(Passo).V1(0), PO.Ris(Passo).V2(0), PO.Ris(Passo).N1(0), PO.Ris(Passo).N2(0), PO.Ris(Passo).CarSoll(0), PO.Ris(Passo).fi1(0), PO.Ris(Passo).fi2(0), PO.Ris(Passo).Delta(0)
        If PO.Spettro.TipoSpettro = 1 Then Acc = PO.Spettro.Asp(1) Else Acc = PO.Spettro.Alfa
        PO.Stato.Passo = Passo
        PO.MoltF(Passo) = MoltF
        PO.Vb(Passo) = PO.Vb(Passo - 1) + Vb * MoltF
        ProGen.RisultatiFinePassoPO(TelG.Nodi, TelG.Aste, TelG.Traversi, TelG.X, TelG.Y, TelG.Estr, PO.CarV.CarAsta, MoltF, PO.Ris(Passo - 1), RisF, PO.Ris(Passo))
        PO.Dt(Passo) = PO.Ris(Passo).vx(NodoTop)
        If PO.TipoPO = 2 Or PO.TipoPO = 3 Then PO.ag(Passo) = PO.ag(Passo - 1) + MoltF * Acc
    End Sub
    ''' <summary>
    ''' Records a step with zero multiplier: Passo is advanced for the caller, Vb and ag repeat the
    ''' previous values, and the step result is built from the previous one with RisF weighted by 0.
    ''' </summary>
    Private Sub EseguiCalcoloGen_SalvaPassoPO(ByRef Passo As Short, ByVal Vb As Double, ByVal NodoTop As Short, ByVal RisF As RisultatiGen, ByRef PO As Pushover)
        Dim MoltF As Double
        Passo = Passo + 1
        ReDim Preserve PO.Ris(Passo), PO.MoltF(Passo), PO.Vb(Passo), PO.Dt(Passo), PO.ag(Passo)
        MoltF = 0
        PO.Stato.Passo = Passo
        PO.MoltF(Passo) = MoltF
        PO.Vb(Passo) = PO.Vb(Passo - 1) + Vb * MoltF
        ProGen.RisultatiFinePassoPO(TelG.Nodi, TelG.Aste, TelG.Traversi, TelG.X, TelG.Y, TelG.Estr, PO.CarV.CarAsta, MoltF, PO.Ris(Passo - 1), RisF, PO.Ris(Passo))
        PO.Dt(Passo) = PO.Ris(Passo).vx(NodoTop)
        If PO.TipoPO = 2 Or PO.TipoPO = 3 Then PO.ag(Passo) = PO.ag(Passo - 1)
    End Sub
    ''' <summary>
    ''' For each base shear read from file FI, interpolates control displacement and acceleration
    ''' along the pushover curve and writes them to FI without its extension plus .out; the first
    ''' output line is the origin 0, 0, Dt(0).
    ''' </summary>
    Private Sub EseguiCalcoloGen_VbAssegnati(ByVal FI As String, ByVal ag() As Double, ByVal Vb() As Double, ByVal Dt() As Double)
        Dim nV As Int16, VbEst, agPO, DtPO As Double, FivbVA As Int16, indice, Z As Int16, DimV As Double, VVivb() As String, Imon() As Integer
        'carica le forze del PUSHOVER al fissato spostamente di un vertice assegnato (di norma, di controllo)
        If FI = "" Then Exit Sub
        ReDim VVivb(0)
        InpOut.LeggiDati(FI, VVivb, nV)
        FivbVA = FreeFile()
        FileOpen(FivbVA, Funzioni.NomeSenzaEstens(FI) & ".out", OpenMode.Output)
        Print(FivbVA, 0, 0, Dt(0), ControlChars.Cr) 'spostamento orizzontale del telaio nullo se nullo il Vb
        indice = 1
        ' indice is not reset between values, so values must be in increasing order to be found;
        ' one equal to a Vb entry or outside the curve is not written, and once indice passes
        ' UBound(Vb) the remaining values are dropped. E.g. Vb = 0, 50, 100 and values 30, 70 fall
        ' in steps 1 and 2.
        For Z = 1 To nV
            DimV = Val(VVivb(Z))
            Do
                If DimV > Vb(indice - 1) And DimV < Vb(indice) Then
                    VbEst = DimV
                    DtPO = Funzioni.ValInterpol(DimV, Vb(indice - 1), Vb(indice), Dt(indice - 1), Dt(indice))
                    agPO = Funzioni.ValInterpol(DimV, Vb(indice - 1), Vb(indice), ag(indice - 1), ag(indice))
                    Print(FivbVA, agPO, VbEst, DtPO, ControlChars.Cr)
                    Exit Do
                End If
                indice = indice + 1
                If indice > UBound(Vb) Then Exit For
            Loop
        Next Z
        ' FileClose receives an array of file numbers, hence the one-element Imon.
        ReDim Imon(0) : Imon(0) = FivbVA : FileClose(Imon)
    End Sub


    '------------------------------------------
    Public Sub CalcoloGen_1_MatRig(ByRef TelG As TelaioGen, ByVal OutMatLat As String, ByRef ErCod As Integer)
        ' Builds and reduces the stiffness of the frame in its current member state. Incognite
        ' numbers the unknowns in N, KTT, KTA and the banded KAA are assembled, then
        ' Triangolarizza reduces them and fills Klat, which the modal and imposed-displacement
        ' solves use; a nonzero ErCod returns before the optional dump.
        Dim NumNod, NumAste, NumTrav As Integer
        Dim j, NtrU, NVertU, SBU, NoLatU As Integer

        NumNod = TelG.Nodi : NumAste = TelG.Aste : NumTrav = TelG.Traversi
        ' Klat is emptied first, so a frame with no lateral unknowns is left with a single zero
        ' slot instead of an earlier matrix.
        ReDim TelG.Klat(0, 0)

        ReDim TelG.N(NumNod, 3)
        ReDim TelG.PI(NumTrav)
        ' PI is filled with 1, 2, … NumTrav before Incognite receives it.
        For j = 1 To NumTrav : TelG.PI(j) = j : Next j

        'determinazione delle incognite:
        ProCom.Incognite(NumNod, NumAste, NumTrav, TelG.TipoAsta, TelG.Estr, TelG.V, TelG.NI, TelG.PI, TelG.NodFond, TelG.F_nodo, TelG.N, TelG.F_spo, NtrU, NoLatU, NVertU, SBU)
        TelG.Ntr = NtrU : TelG.Nlat = NoLatU : TelG.NZ = NVertU : TelG.SB = SBU
        If NtrU <> NoLatU Then Stop

        If NtrU = 0 Then
            ReDim TelG.KTT(0, 0), TelG.KTA(0, NVertU - NtrU)
        Else
            ReDim TelG.KTT(NtrU, NtrU), TelG.KTA(NtrU, NVertU - NtrU), TelG.Klat(NtrU, NtrU)
        End If
        ' KAA holds the NVertU - NtrU remaining unknowns in band form, SBU columns wide.
        ReDim TelG.KAA(NVertU - NtrU, SBU)
        ProCom.MatRigStruttura(Info.DefTag, TelG.VCed, NumNod, NumAste, TelG.Estr, TelG.TipoAsta, TelG.NT, TelG.TrRig, TelG.KrMol, TelG.X, TelG.Y, TelG.KV, SezCorr.A, SezCorr.AT, SezCorr.I, TelG.K, TelG.B, TelG.Easta, TelG.Gasta, TelG.N, NtrU, SBU, TelG.KTT, TelG.KTA, TelG.KAA)

        ProCom.Triangolarizza(NtrU, SBU, TelG.KTT, TelG.KTA, TelG.KAA, TelG.Klat, ErCod)
        If ErCod <> 0 Then Exit Sub

        ' With a file name, Klat is written row after row, NtrU values per row.
        If OutMatLat <> "" Then
            Dim NumFile As Short
            NumFile = FreeFile()
            FileOpen(NumFile, OutMatLat, OpenMode.Output)
            Dim h, Y As Integer
            For h = 1 To NtrU : For Y = 1 To NtrU : Print(NumFile, TelG.Klat(h, Y)) : Next : Next
            FileClose(NumFile)
        End If
    End Sub
    ''' <summary>
    ''' Solves one load set on the already reduced frame; TipoAna picks static loads (1), modal
    ''' spectrum (2) or imposed traversi displacements (3). Each branch sizes RG, gets the unknowns
    ''' in Qnt or RG.R, then member actions through CarSoll, nodal displacements and end rotations.
    ''' ErCod 11 is set at the end when CarSoll's check value exceeds 10, even after a successful
    ''' solve.
    ''' </summary>
    Public Sub CalcoloGen_2_Risol(ByVal Info As InformazioniPerEsecuzione, ByRef TelG As TelaioGen, ByRef CG As CarGen, ByRef RG As RisultatiGen, ByRef FM As FormaModaleGen, ByVal MostraEr As Boolean, ByRef ErCod As Integer)
        'i dati del telaio nudo sono contenuti in TelG; quelli del carico esterno in CG; i risultati del calcolo saranno contenuti in RG; i risultati del calcolo dinamico saranno contenuti in FM

        Dim Sist_Intern As Boolean
        Dim wM() As Double
        Dim i, j, k, NumNod, NumAste, NumTrav As Integer
        Dim NtrU, NoLatU, NVertU, SBU, nmodi As Integer
        Dim aMasse(), MassaTot, Forza As Double
        Dim i_mod As Integer
        Dim TipoAna As Int16
        Dim CarSollec As Double
        Dim Qnt() As Double


        Sist_Intern = Info.SistInt
        NumNod = TelG.Nodi : NumAste = TelG.Aste : NumTrav = TelG.Traversi : NtrU = TelG.Ntr : NoLatU = TelG.Nlat : NVertU = TelG.NZ : SBU = TelG.SB
        TipoAna = CG.TipoAna
        'quantità date:
        ReDim aMasse(NumTrav)

        If TipoAna = 1 And (CG.QN > 0 Or CG.QAf > 0 Or CG.QA > 0) Then 'sollecitazioni concentrate e/o distribuite fisse
            'modifica del 30/06/2014, compatibile con la precedente situazione in cui spesso non venivano corretti gli spostamenti (e il calcolo veniva fatto direttamente con la rot conv)
            ReDim RG.vx(NumNod), RG.vy(NumNod), RG.rot(NumNod), RG.M1(NumAste), RG.M2(NumAste), RG.V1(NumAste), RG.V2(NumAste), RG.N1(NumAste), RG.N2(NumAste), RG.CarSoll(NumAste), RG.fi1(NumAste), RG.fi2(NumAste), RG.Delta(NumAste)
            ReDim RG.ForPia(NtrU), RG.TagPia(NtrU), RG.SpAs(NtrU), RG.SpRe(NtrU), RG.AzSquil(NumNod, 3), RG.R(NVertU)
            ReDim Qnt(NVertU)
            ProCom.TermNoto(TelG.TraRig, NumNod, NumAste, TelG.X, TelG.Y, SezCorr.A, SezCorr.I, TelG.Easta, TelG.TipoAsta, TelG.Estr, TelG.NT, TelG.K, TelG.B, TelG.TrRig, TelG.KrMol, TelG.N, CG.P, CG.F, CG.Fast, Qnt)
            RG.Vb = 0
            ' Floor forces are the first NtrU load terms and TagPia sums them from the top down.
            ' E.g. ForPia = 10, 20, 30 gives TagPia = 60, 50, 30 and Vb = 60.
            For i = 1 To NtrU
                RG.ForPia(i) = Qnt(i)
                RG.Vb = RG.Vb + RG.ForPia(i)
            Next i
            For i = NtrU To 1 Step -1
                If i = NtrU Then RG.TagPia(i) = RG.ForPia(i) Else RG.TagPia(i) = RG.TagPia(i + 1) + RG.ForPia(i)
            Next i

            ' RisolveK2 overwrites Qnt with the unknowns; SpRe is each traverso's displacement
            ' minus the one below, with Qnt(0) used for the first.
            SolSist.RisolveK2(TelG.KTT, TelG.KTA, TelG.KAA, SBU, 0, Qnt, True, ErCod) 'Qnt contiene il risultato
            If ErCod > 0 Then Return
            For i = 1 To NtrU : RG.SpAs(i) = Qnt(i) : RG.SpRe(i) = Qnt(i) - Qnt(i - 1) : Next
            ProCom.CarSoll(Info.DefTag, TelG.TraRig, NumNod, TelG.V, TelG.KV, NumAste, TelG.X, TelG.Y, SezCorr.A, SezCorr.AT, SezCorr.I, TelG.Easta, TelG.Gasta, TelG.TipoAsta, TelG.Estr, TelG.NT, TelG.K, TelG.B, TelG.TrRig, TelG.KrMol, TelG.N, CG.CarAsta, CG.P, CG.Fast, CG.F, Qnt, RG.AzSquil, RG.AzVel, RG.AzVfix, RG.N1, RG.V1, RG.M1, RG.N2, RG.V2, RG.M2, RG.CarSoll, CarSollec)
            RG.R = Qnt : ProGen.SpostamentiNodiGen(NumNod, TelG.N, Qnt, RG.vx, RG.vy, RG.rot)

            ProGen.RotazioneEstremi(NumAste, TelG.Estr, TelG.X, TelG.Y, TelG.NT, SezCorr.A, SezCorr.I, TelG.Easta, RG.vx, RG.vy, RG.M1, RG.M2, RG.N2, CG.P, CG.Fast, RG.fi1, RG.fi2, RG.Delta)

        ElseIf TipoAna = 2 Then 'se è prevista una analisi modale dinamica:
            'analisi modale:
            nmodi = CG.nMod
            ReDim FM.EigVal(NumTrav), FM.EigVet(NumTrav, NumTrav), FM.T(nmodi), FM.Beta(nmodi), FM.Part(nmodi), FM.MasMod(nmodi), FM.Forze(NumTrav, nmodi), FM.FX(NumTrav, nmodi), FM.RMod(nmodi)
            ReDim wM(nmodi)
            MassaTot = 0
            For i = 1 To NumTrav
                ' MassaTot is the sum of the masses after the conversion.
                If Sist_Intern Then aMasse(i) = CG.Mas(i) Else aMasse(i) = CG.Mas(i) / 10 'trasformazione effettuata all'interno!
                MassaTot = MassaTot + aMasse(i)
            Next i
            ' AnalisiModale works on Klat, so CalcoloGen_1_MatRig must already have run for the
            ' current member state.
            MoAna.AnalisiModale(TelG.Klat, aMasse, MassaTot, NumTrav, nmodi, MostraEr, FM.EigVal, FM.EigVet, FM.T, FM.Part, FM.MasMod, FM.Forze, wM, ErCod)
            If ErCod > 0 Then Return

            'calcolo dell'azione e della risposta dinamica sovrapposte col metodo sqrt(somma dei quadrati):

            Dim ModPpale As Double
            ModPpale = 0
            ' Beta is the spectrum response at each period and the modal floor force is
            ' Beta·Part·9.81 times the mode's force shape. ModPrinc ends as the mode with the
            ' largest MasMod, the first one on ties.
            For i_mod = 1 To nmodi
                FM.Beta(i_mod) = MoAna.Risposta(FM.T(i_mod), CG.Spettro)
                Forza = FM.Beta(i_mod) * FM.Part(i_mod) * 9.81
                For j = 1 To NumTrav
                    FM.FX(j, i_mod) = Forza * FM.Forze(j, i_mod)
                Next j
                If FM.MasMod(i_mod) > ModPpale Then FM.ModPrinc = i_mod : ModPpale = FM.MasMod(i_mod)
            Next i_mod

            ' Each mode is solved as a static state: the caller's CG.P and CG.F are zeroed (CG is
            ' ByRef), the lateral unknowns are AmpCoeff times the eigenvector, and RisolveK2 in
            ' its mode 2 completes Qnt from them, as the imposed-displacement branch does.
            For i_mod = 1 To nmodi
                ReDim RG.vx(NumNod), RG.vy(NumNod), RG.rot(NumNod), RG.M1(NumAste), RG.M2(NumAste), RG.V1(NumAste), RG.V2(NumAste), RG.N1(NumAste), RG.N2(NumAste), RG.fi1(NumAste), RG.fi2(NumAste), RG.Delta(NumAste)

                ReDim RG.ForPia(NoLatU), RG.TagPia(NoLatU), RG.SpAs(NtrU), RG.SpRe(NtrU), RG.AzSquil(NumNod, 3), RG.R(NVertU)
                ReDim Qnt(NVertU)
                Matrix.AzzeraMat(CG.P)
                Matrix.AzzeraMat(CG.F)
                Dim AmpCoeff As Double
                AmpCoeff = FM.Beta(i_mod) * FM.Part(i_mod) * 9.81 / FM.EigVal(i_mod)
                'LOOP PER SOLLECITAZIONE MODALE
                k = 0
                For j = 1 To NumTrav
                    Qnt(j) = AmpCoeff * FM.EigVet(j, i_mod)
                    k = k + 1
                    CG.F(TelG.NI(k), 1) = FM.FX(j, i_mod)
                    Do
                        k = k + 1
                    Loop While TelG.NI(k) <> 0
                Next j

                SolSist.RisolveK2(TelG.Klat, TelG.KTA, TelG.KAA, SBU, 2, Qnt, True, ErCod)
                If ErCod > 0 Then Return
                RG.Vb = 0
                For j = 1 To NtrU
                    RG.SpAs(j) = Qnt(j)
                    RG.SpRe(j) = Qnt(j) - Qnt(j - 1)
                    RG.ForPia(j) = FM.FX(j, i_mod)
                    RG.Vb = RG.Vb + RG.ForPia(j)
                Next j
                For j = NtrU To 1 Step -1
                    If j = NtrU Then RG.TagPia(j) = RG.ForPia(j) Else RG.TagPia(j) = RG.TagPia(j + 1) + RG.ForPia(j)
                Next j

                ProCom.CarSoll(Info.DefTag, TelG.TraRig, NumNod, TelG.V, TelG.KV, NumAste, TelG.X, TelG.Y, SezCorr.A, SezCorr.AT, SezCorr.I, TelG.Easta, TelG.Gasta, TelG.TipoAsta, TelG.Estr, TelG.NT, TelG.K, TelG.B, TelG.TrRig, TelG.KrMol, TelG.N, CG.CarAsta, CG.P, CG.Fast, CG.F, Qnt, RG.AzSquil, RG.AzVel, RG.AzVfix, RG.N1, RG.V1, RG.M1, RG.N2, RG.V2, RG.M2, RG.CarSoll, CarSollec)
                RG.R = Qnt
                ProGen.SpostamentiNodiGen(NumNod, TelG.N, Qnt, RG.vx, RG.vy, RG.rot)
                ProGen.RotazioneEstremi(NumAste, TelG.Estr, TelG.X, TelG.Y, TelG.NT, SezCorr.A, SezCorr.I, TelG.Easta, RG.vx, RG.vy, RG.M1, RG.M2, RG.N2, CG.P, CG.Fast, RG.fi1, RG.fi2, RG.Delta)


                ' The complete per-mode result is kept in RMod before Qnt is reallocated for the
                ' next mode.
                FM.RMod(i_mod) = RG
                ReDim Qnt(NVertU)

            Next i_mod
            ' Modes are combined by SRSS unless Info.SovrCQC is set; CQC uses ω = √EigVal and a
            ' fixed damping ratio of 0.05, both kept in FM for printing.
            If Not Info.SovrCQC Then
                RG = ProCom.SovrapposizioneSRSS(FM.RMod, NumNod, NumAste, NtrU, NoLatU, NVertU, nmodi, FM.ModPrinc)
            Else
                ReDim FM.Omega(nmodi), FM.Rgrec(nmodi, nmodi) : FM.zita = 0.05
                For i_mod = 1 To nmodi
                    FM.Omega(i_mod) = Math.Sqrt(FM.EigVal(i_mod))
                Next i_mod
                MoAna.CoeffInvMod(nmodi, FM.Omega, FM.zita, FM.Rgrec)
                RG = ProCom.SovrapposizioneCQC(FM.RMod, NumNod, NumAste, NtrU, NoLatU, NVertU, nmodi, FM.ModPrinc, FM.Rgrec)
            End If

            'azioni dovute ad assegnazione di spostamenti
        ElseIf TipoAna = 3 Then
            ReDim RG.vx(NumNod), RG.vy(NumNod), RG.rot(NumNod), RG.M1(NumAste), RG.M2(NumAste), RG.V1(NumAste), RG.V2(NumAste), RG.N1(NumAste), RG.N2(NumAste), RG.fi1(NumAste), RG.fi2(NumAste), RG.Delta(NumAste)
            ReDim RG.ForPia(NtrU), RG.TagPia(NtrU), RG.SpAs(NtrU), RG.SpRe(NtrU), RG.AzSquil(NumNod, 3), RG.R(NVertU)
            ' Floor forces are Klat times the imposed displacements; SpoTrav holds 1000 times the
            ' displacement, so TagPia and R are divided by 1000 while ForPia keeps the factor.
            ' E.g. SpoTrav = 5, 10 gives R = 0.005, 0.010.
            Matrix.ProdottoMatVet(TelG.Klat, CG.SpoTrav, RG.ForPia, ErCod)
            If ErCod > 0 Then Return

            RG.TagPia(NumTrav) = RG.ForPia(NumTrav) / 1000
            For j = NumTrav - 1 To 1 Step -1
                RG.TagPia(j) = RG.TagPia(j + 1) + RG.ForPia(j) / 1000
            Next j
            ' Vb is the cumulative force at the lowest traverso.
            RG.Vb = RG.TagPia(1)
            For j = 1 To NumTrav : RG.R(j) = CG.SpoTrav(j) / 1000 : Next
            SolSist.RisolveK2(TelG.Klat, TelG.KTA, TelG.KAA, SBU, 2, RG.R, True, ErCod)
            If ErCod > 0 Then Return
            For j = 1 To NtrU : RG.SpAs(j) = RG.R(j) : RG.SpRe(j) = RG.R(j) - RG.R(j - 1) : Next
            ProCom.CarSoll(Info.DefTag, TelG.TraRig, NumNod, TelG.V, TelG.KV, NumAste, TelG.X, TelG.Y, SezCorr.A, SezCorr.AT, SezCorr.I, TelG.Easta, TelG.Gasta, TelG.TipoAsta, TelG.Estr, TelG.NT, TelG.K, TelG.B, TelG.TrRig, TelG.KrMol, TelG.N, CG.CarAsta, CG.P, CG.Fast, CG.F, RG.R, RG.AzSquil, RG.AzVel, RG.AzVfix, RG.N1, RG.V1, RG.M1, RG.N2, RG.V2, RG.M2, RG.CarSoll, CarSollec)
            ProGen.SpostamentiNodiGen(NumNod, TelG.N, RG.R, RG.vx, RG.vy, RG.rot)
            ProGen.RotazioneEstremi(NumAste, TelG.Estr, TelG.X, TelG.Y, TelG.NT, SezCorr.A, SezCorr.I, TelG.Easta, RG.vx, RG.vy, RG.M1, RG.M2, RG.N2, CG.P, CG.Fast, RG.fi1, RG.fi2, RG.Delta)

        ElseIf TipoAna = 4 Then
            Stop
        Else
            Stop
        End If

        If CarSollec > 10 Then ErCod = 11
    End Sub

    ''' <summary>Output dei risultati</summary>
    ''' <param name="TxtOut">Deve già essere allocata la memoria</param>
    Public Sub StampaGen(ByRef TxtOut As Testo, ByVal TelG As TelaioGen)
        'parametri per la Stampa:
        Dim i As Integer, respsu As Short
        'parametri aggiuntivi per Telaio Generale:
        Dim CarGen As CarGen, FM As FormaModaleGen
        Dim nmod As Integer

        ' The buffer is cleared first, so each call writes a full report: heading, nodes, members,
        ' section table, materials or the single modulus, domains, then every load case and every
        ' pushover.
        InpOut.ResetTesto(TxtOut)
        Dim NumNod, NumAste, NumTrav, NumSez, NumMat As Integer

        NumNod = TelG.Nodi : NumAste = TelG.Aste : NumTrav = TelG.Traversi
        NumSez = SezCorr.NumSez : NumMat = MatCorr.NumMat
        ProCom.OutputIntestaz(TxtOut, "TELGEN 5.3.k", Info.FI, TelG.Intest)
        'OUTDati_Comuni:

        ProGen.OutputNodiGen(TxtOut, NumNod, TelG.X, TelG.Y, TelG.V, TelG.VCed, TelG.KV, TelG.Ntr, TelG.N, TelG.Carp, TelG.SN)
        ProGen.OutputAsteGen(TxtOut, Info.SistInt, Info.DefTag, TelG.Wnkl, TelG.TraRig, TelG.MolRot, NumAste, TelG.NT, TelG.TipoAsta, TelG.Estr, SezCorr.FS, SezCorr.B, SezCorr.H, SezCorr.A, SezCorr.AT, SezCorr.I, SezCorr.Sigla, SezCorr.Mat, TelG.B, TelG.K, TelG.TrRig, TelG.KrMol, TelG.Carp, TelG.SA, DomRes.nDom, TelG.Dom)
        ProCom.OutputTabSez(TxtOut, Info.DefTag, NumSez, SezCorr.FS, SezCorr.B, SezCorr.H, SezCorr.A, SezCorr.AT, SezCorr.I, SezCorr.Sigla, SezCorr.Mat)

        ' NumMat = 0 means LeggiDatiGen stored one modulus in slot 1.
        If NumMat = 0 Then
            ProCom.OutputModElast(TxtOut, Info.SistInt, Info.DefTag, MatCorr.E(1), MatCorr.G(1))
        Else
            ProCom.OutputMateriali(TxtOut, Info.SistInt, NumMat, MatCorr.E, MatCorr.G, MatCorr.Ni)
        End If
        If DomRes.nDom > 0 Then ProGen.OutputDomini(TxtOut, DomRes.nDom, DomRes.DatiR)

        Dim RisGen As RisultatiGen
        ' Each case prints by its TipoAna: static results from Ris(i); modal results per mode from
        ' FMod(i) followed by the combined envelope in Ris(i); imposed-displacement results from
        ' Ris(i).
        For i = 1 To TelG.nCar
            CarGen = TelG.Car(i)
            InpOut.AggiungiRiga(TxtOut, "")
            InpOut.AggiungiRiga(TxtOut, "")
            InpOut.AggiungiRiga(TxtOut, "")
            If CarGen.TipoAna = 1 Then
                RisGen = TelG.Ris(i)
                InpOut.AggiungiRiga(TxtOut, "SCHEMA DI CARICO N." & i & " - analisi lineare con azioni concentrate o distribuite")
                If TelG.IntestCar(i) <> "" Then InpOut.AggiungiRiga(TxtOut, "") : InpOut.AggiungiRiga(TxtOut, TelG.IntestCar(i))

                ProGen.OutputCarGen(TxtOut, Info.SistInt, NumNod, NumAste, CarGen.QN, CarGen.QAf, CarGen.QA, CarGen.F, CarGen.Fast, CarGen.P)
                If NumTrav > 0 Then ProCom.OutputSpoOriz(TxtOut, True, NumTrav, RisGen.SpAs, RisGen.SpRe)
                ProGen.OutputRisGen(TxtOut, Info.SistInt, NumNod, NumAste, NumTrav, TelG.Nlat, TelG.V, TelG.KV, TelG.NI, TelG.PI, TelG.N, RisGen.R, RisGen.vx, RisGen.vy, RisGen.rot, RisGen.M1, RisGen.M2, RisGen.V1, RisGen.V2, RisGen.N1, RisGen.N2, RisGen.AzSquil, RisGen.AzVel, RisGen.AzVfix, False)
                ProGen.OutputIpotesiGen(TxtOut, Info.DefTag, TelG.Wnkl)
            ElseIf CarGen.TipoAna = 2 Then 'analisi modale
                FM = TelG.FMod(i)
                nmod = CarGen.nMod

                InpOut.AggiungiRiga(TxtOut, "SCHEMA DI CARICO N." & i & " - analisi modale con spettro di risposta")
                If TelG.IntestCar(i) <> "" Then InpOut.AggiungiRiga(TxtOut, "") : InpOut.AggiungiRiga(TxtOut, TelG.IntestCar(i))
                ProGen.OutputMasseGen(TxtOut, NumTrav, CarGen.Mas)
                MoAna.OutputSpettro(TxtOut, CarGen.Spettro)
                For respsu = 1 To nmod
                    RisGen = FM.RMod(respsu)

                    MoAna.OutputModi(TxtOut, Info.SistInt, NumTrav, respsu, FM.EigVal, FM.EigVet, FM.T, FM.Beta, FM.Part, FM.MasMod, FM.FX)
                    ' Modes below the OutMod modal mass are still in the envelope. Only their
                    ' detailed output is left out. MasMod is a percentage, OutMod a fraction.
                    If FM.MasMod(respsu) >= Info.OutMod * 100 Then
                        ' Nodal displacements are rebuilt from R before printing; these calls pass
                        ' False as the last argument, while the envelope call below passes True.
                        ProGen.SpostamentiNodiGen(NumNod, TelG.N, RisGen.R, RisGen.vx, RisGen.vy, RisGen.rot)
                        ProGen.OutputRisGen(TxtOut, Info.SistInt, NumNod, NumAste, NumTrav, TelG.Nlat, TelG.V, TelG.KV, TelG.NI, TelG.PI, TelG.N, RisGen.R, RisGen.vx, RisGen.vy, RisGen.rot, RisGen.M1, RisGen.M2, RisGen.V1, RisGen.V2, RisGen.N1, RisGen.N2, RisGen.AzSquil, RisGen.AzVel, RisGen.AzVfix, False)
                    Else
                        InpOut.AggiungiRiga(TxtOut, "") : InpOut.AggiungiRiga(TxtOut, "Spostamenti e caratteristiche di sollecitazione presi in considerazione ma non stampati")
                    End If
                Next respsu
                RisGen = TelG.Ris(i)
                InpOut.AggiungiRiga(TxtOut, "")
                If Not Info.SovrCQC Then
                    InpOut.AggiungiRiga(TxtOut, "Sovrapposizione modale effettuata col metodo SRSS")
                Else
                    ' With CQC the values stored by CalcoloGen_2_Risol in Omega, zita and Rgrec
                    ' are printed; with SRSS a single line states the method.
                    TelSpa.OutputCoeffCQC(TxtOut, CarGen.nMod, FM.Omega, FM.zita, FM.Rgrec)
                End If
                InpOut.AggiungiRiga(TxtOut, "") : InpOut.AggiungiRiga(TxtOut, "") : InpOut.AggiungiRiga(TxtOut, "ANALISI MODALE - inviluppo dei modi")
                If NumTrav > 0 Then ProCom.OutputSpoOriz(TxtOut, True, NumTrav, RisGen.SpAs, RisGen.SpRe)
                ProGen.OutputRisGen(TxtOut, Info.SistInt, NumNod, NumAste, NumTrav, TelG.Nlat, TelG.V, TelG.KV, TelG.NI, TelG.PI, TelG.N, RisGen.R, RisGen.vx, RisGen.vy, RisGen.rot, RisGen.M1, RisGen.M2, RisGen.V1, RisGen.V2, RisGen.N1, RisGen.N2, RisGen.AzSquil, RisGen.AzVel, RisGen.AzVfix, True)
                ProGen.OutputIpotesiGen(TxtOut, Info.DefTag, TelG.Wnkl)

            ElseIf CarGen.TipoAna = 3 Then
                RisGen = TelG.Ris(i)
                InpOut.AggiungiRiga(TxtOut, "SCHEMA DI CARICO N." & i & " - analisi lineare con spostamenti orizzontali dei traversi imposti")
                If TelG.IntestCar(i) <> "" Then InpOut.AggiungiRiga(TxtOut, "") : InpOut.AggiungiRiga(TxtOut, TelG.IntestCar(i))
                ProGen.OutputSpoTrav(TxtOut, NumTrav, CarGen.SpoTrav)
                If NumTrav > 0 Then ProCom.OutputSpoOriz(TxtOut, True, NumTrav, RisGen.SpAs, RisGen.SpRe)
                ProGen.OutputRisGen(TxtOut, Info.SistInt, NumNod, NumAste, NumTrav, TelG.Nlat, TelG.V, TelG.KV, TelG.NI, TelG.PI, TelG.N, RisGen.R, RisGen.vx, RisGen.vy, RisGen.rot, RisGen.M1, RisGen.M2, RisGen.V1, RisGen.V2, RisGen.N1, RisGen.N2, RisGen.AzSquil, RisGen.AzVel, RisGen.AzVfix, False)
                ProGen.OutputIpotesiGen(TxtOut, Info.DefTag, TelG.Wnkl)

            End If
        Next i

        ' Each pushover prints its data, masses, spectrum and vertical loads, the force pattern
        ' only for TipoPO 1, and the step table up to Stato.Passo, the last step recorded.
        For i = 1 To TelG.nPO
            InpOut.AggiungiRiga(TxtOut, "")
            InpOut.AggiungiRiga(TxtOut, "")
            InpOut.AggiungiRiga(TxtOut, "")
            InpOut.AggiungiRiga(TxtOut, "ANALISI PUSHOVER N." & CStr(i))
            If TelG.IntestPO(i) <> "" Then InpOut.AggiungiRiga(TxtOut, "") : InpOut.AggiungiRiga(TxtOut, TelG.IntestPO(i))
            ProGen.OutputDatiPO(TxtOut, TelG.PO(i).TipoPO, TelG.PO(i).ModPO, TelG.PO(i).PassoPO, TelG.PO(i).NodoTop, TelG.PO(i).MetVal)
            ProGen.OutputMasseGen(TxtOut, NumTrav, TelG.PO(i).Mas)
            MoAna.OutputSpettro(TxtOut, TelG.PO(i).Spettro)
            CarGen = TelG.PO(i).CarV
            ProGen.OutputCarGen(TxtOut, Info.SistInt, NumNod, NumAste, CarGen.QN, CarGen.QAf, CarGen.QA, CarGen.F, CarGen.Fast, CarGen.P)
            If TelG.PO(i).TipoPO = 1 Then
                ProGen.OutputForPO(TxtOut, NumNod, TelG.PO(i).CarF.F)
            End If
            ProGen.OutputVbDt(TxtOut, TelG.PO(i).Stato.Passo, TelG.PO(i).Vb, TelG.PO(i).Dt, TelG.PO(i).ag, TelG.PO(i).Stato, TelG.TipoAsta)

        Next i

    End Sub


End Module
