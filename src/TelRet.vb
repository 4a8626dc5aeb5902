''' <summary>
''' Reads the description of a plane frame of vertical columns and horizontal beams and converts it
''' into the general frame model that the analysis works on. It also converts that analysis's
''' results back into the column/beam layout and prints the whole report. Everything passes through
''' shared state: the input, echo and output texts, Info, MatCorr, SezCorr, the frame TelR and the
''' general model TelG/TelCorr. The calls must run in order: LeggiDatiRet fills TelR and TelG and
''' sets TelCorr. ConvRisultatiRet then needs TelG.Ris/FMod filled by the analysis and writes
''' TelR.Ris/FMod, which StampaRet reads to rebuild the printout.
''' </summary>
Module TelRet

    ''' <summary>
    ''' Each input routine reports failure through ER, and the sub returns at the first error, so
    ''' arrays sized before that point stay allocated but only partly filled. ER also comes back to
    ''' the caller, which tells it not to go on.
    ''' </summary>
    Public Sub LeggiDatiRet(ByRef ER As Boolean)
        '******************************************************************************************************
        '* LETTURA DEI DATI DEL PROBLEMA DI UN TELAIO PIANO COMPOSTO DI ELEMENTI VERTICALI E ORIZZONTALI RITTI *
        '******************************************************************************************************
        Call InputIntestaz(TxtInp, TxtEco, Info.Prog, Info.Vers, TelR.Intest, ER)
        If ER Then Exit Sub
        Call InputIndRet1(TxtInp, TxtEco, TelR.Pilastri, TelR.Piani, ER)
        If ER Then Exit Sub
        Call InputIndMatSez(TxtInp, TxtEco, Info.Vers, MatCorr.NumMat, SezCorr.NumSez, DomRes.nDom, ER)
        If ER Then Exit Sub
        Call InputIndRet2(TxtInp, TxtEco, Info.DefEst, TelR.Wnkl, TelR.TraRig, ER)
        If ER Then Exit Sub
        ' The counts read by the header routines size every array below. Each upper bound equals
        ' its count, so the code indexes from 1 to N. Beam arrays use Pilas - 1 because beams span
        ' the gaps between adjacent columns.
        Dim Pilas As Integer = TelR.Pilastri
        Dim Pian As Integer = TelR.Piani
        Dim NumSez As Integer = SezCorr.NumSez
        Dim NumMat As Integer = MatCorr.NumMat
        ReDim TelR.NP(Pilas)
        ReDim TelR.HI(Pian)
        ReDim TelR.H(Pilas, Pian)
        ReDim TelR.DL(Pilas)
        ReDim TelR.NB(Pilas - 1, Pian)
        ReDim TelR.NR(Pilas, Pian)
        ' Foundation arrays NF/BF/KF exist only when TelR.Wnkl is set, and TrRigTra/TrRigFon only
        ' for the matching TraRig values. Later routines that receive them must not touch them in
        ' the other cases.
        If TelR.Wnkl Then
            ReDim TelR.NF(Pilas)
            ReDim TelR.BF(Pilas)
            ReDim TelR.KF(Pilas)
        End If
        If TelR.TraRig <> 0 Then
            ReDim TelR.TrRigTra(Pilas - 1, Pian, 2)
        End If
        ReDim TelR.TrRigPil(Pilas, Pian, 2)
        If TelR.TraRig = 2 Then
            ReDim TelR.TrRigFon(Pilas, 2)
        End If
        ReDim MatCorr.E(NumMat)
        ReDim MatCorr.G(NumMat)
        ReDim MatCorr.Ni(NumMat)
        ReDim SezCorr.FS(NumSez)
        ReDim SezCorr.B(NumSez)
        ReDim SezCorr.H(NumSez)
        ReDim SezCorr.A(NumSez)
        ReDim SezCorr.AT(NumSez)
        ReDim SezCorr.I(NumSez)
        ReDim SezCorr.Sigla(NumSez)
        ReDim SezCorr.Mat(NumSez)
        Call InputNumRitti(TxtInp, TxtEco, Pilas, TelR.NP, ER)
        If ER Then Exit Sub
        Call InputAltezze(TxtInp, TxtEco, Pian, Pilas, TelR.AltVar, TelR.HI, TelR.H, ER)
        If ER Then Exit Sub
        Call InputLuci(TxtInp, TxtEco, TelR.Wnkl, Pilas, TelR.DL, ER)
        If ER Then Exit Sub
        Call InputSistMisura(TxtInp, TxtEco, Info.SistInt, ER)
        If ER Then Exit Sub
        ' With no materials declared, a single material is built at index 1 from the elastic
        ' moduli read here, with Ni fixed at 1/10. The ReDim to 1 replaces the zero-length arrays
        ' sized above.
        If NumMat = 0 Then
            Dim Eaca, Gaca, Eleg, Gleg As Double
            Call InputModElast(TxtInp, TxtEco, Info.SistInt, Eaca, Gaca, Eleg, Gleg, ER)
            If ER Then Exit Sub
            ReDim MatCorr.E(1)
            ReDim MatCorr.G(1)
            ReDim MatCorr.Ni(1)
            MatCorr.E(1) = Eleg
            MatCorr.G(1) = Gleg
            MatCorr.Ni(1) = 1 / 10
        Else
            Call InputMateriali(TxtInp, TxtEco, Info.SistInt, MatCorr.NumMat, MatCorr.E, MatCorr.G, MatCorr.Ni, ER)
            If ER Then Exit Sub
        End If
        Call InputSezioni(TxtInp, TxtEco, MatCorr.NumMat, SezCorr.NumSez, SezCorr.FS, SezCorr.B, SezCorr.H, SezCorr.A, SezCorr.I, SezCorr.AT, SezCorr.Sigla, SezCorr.Mat, ER)
        If ER Then Exit Sub
        Call InputAsteRet(TxtInp, TxtEco, TelR.Wnkl, TelR.TraRig, Pian, Pilas, NumSez, TelR.NP, TelR.NB, TelR.NR, TelR.NF, TelR.BF, TelR.KF, TelR.TrRigTra, TelR.TrRigPil, TelR.TrRigFon, ER)
        If ER Then Exit Sub
        ' The column/beam consistency check on sections runs only when Info.DefEst is off. It can
        ' still set ER, which the next line tests.
        If Not Info.DefEst Then
            Call ContrRitti(Pian, Pilas, TelR.NP, TelR.NB, TelR.NR, SezCorr.A, SezCorr.I, ER)
        End If
        If ER Then Exit Sub
        ' The input data are printed in the same order and with the same calls as in StampaRet, so
        ' both reports open with identical data tables.
        Call OutputIntestaz(TxtOut, "TELRET 5.3.k", Info.FI, TelR.Intest)
        Call OutputPiani(TxtOut, TelR.AltVar, Pian, Pilas, TelR.NP, TelR.HI, TelR.H)
        Call OutputAsteRet(TxtOut, Info.SistInt, Pian, Pilas, TelR.Wnkl, TelR.TraRig, TelR.NP, TelR.DL, TelR.NB, TelR.NR, TelR.NF, TelR.BF, TelR.KF, TelR.TrRigTra, TelR.TrRigPil, TelR.TrRigFon, SezCorr.FS, SezCorr.B, SezCorr.H, SezCorr.I)
        Call OutputTabSez(TxtOut, Info.DefTag, NumSez, SezCorr.FS, SezCorr.B, SezCorr.H, SezCorr.A, SezCorr.AT, SezCorr.I, SezCorr.Sigla, SezCorr.Mat)
        If NumMat = 0 Then
            Call OutputModElast(TxtOut, Info.SistInt, Info.DefTag, MatCorr.E(1), MatCorr.G(1))
        Else
            Call OutputMateriali(TxtOut, Info.SistInt, NumMat, MatCorr.E, MatCorr.G, MatCorr.Ni)
        End If
        '   DETERMINAZIONE DI QUANTI E QUALI DELLE AREE SISTEMATE
        '   CORRISPONDONO AI TRAVERSI PER CUI VANNO CONSIDERATE LE RIGIDEZZE
        Dim iCons(0 To 20) As Integer
        Dim Conta As Integer
        ' For each bay K1 (the gap between columns K1 and K1+1), every floor's beam is checked.
        ' The bay is recorded only if no beam in it has a section with nonzero I. After the last
        ' recorded bay, Pilas is stored as an end marker. Example: Pilas = 3, bay 1 all I = 0, bay
        ' 2 with one nonzero I → iCons(1) = 1, iCons(2) = 3, Conta = 2.
        If Info.CalcRig Then
            Conta = 1
            For K1 = 1 To Pilas - 1
                Dim Rig As Integer = 0
                For K2 = 1 To Pian
                    Dim Traverso = TelR.NB(K1, K2)
                    If SezCorr.I(Traverso) <> 0 Then Rig = 1
                Next
                If Rig = 0 Then
                    iCons(Conta) = K1
                    Conta += 1
                End If
            Next
            iCons(Conta) = Pilas
        End If
        ' The sizes of the general model are derived from the grid. Example: Pilas = 3, Pian = 2 →
        ' iNod = 3·3 + 2 = 11, iAst = 5·2 + 3 + 1 = 14, iTra = Int(6 / 2) = 3. These are upper
        ' bounds used to size TelG's arrays before ConverteGeomRet fills them.
        Dim iNod As Integer = Pilas * (Pian + 1) + 2
        Dim iAst As Integer = (2 * Pilas - 1) * Pian + Pilas + 1
        Dim iTra As Integer = Int(Pilas * Pian / 2)
        TelG.Nodi = iNod
        TelG.Aste = iAst
        TelG.Traversi = iTra
        Dim i1, i2, i3, i4, I5, I6 As Integer
        Dim Includi As Boolean
        If TelR.Wnkl Then I6 = Pilas Else I6 = 0
        ReDim TelG.X(iNod)
        ReDim TelG.Y(iNod)
        ReDim TelG.V(iNod)
        ReDim TelG.KV(0, 0)
        ReDim TelG.NI(iNod + iTra)
        ReDim TelG.Estr(iAst, 2)
        ReDim TelG.TipoAsta(iAst)
        ReDim TelG.NT(iAst)
        ReDim TelG.B(iAst)
        ReDim TelG.K(iAst)
        ReDim TelG.TrRig(iAst, 2)
        ReDim TelG.KrMol(iAst, 2)
        ReDim TelG.Easta(iAst)
        ReDim TelG.Gasta(iAst)
        ' ConverteGeomRet receives TelG.Nodi, Aste and Traversi together with the arrays just
        ' sized. The beam-related count is read back from TelG.Traversi on the next line, so the
        ' load arrays use the value the conversion leaves.
        Call ConverteGeomRet(Pian, Pilas, TelR.Wnkl, TelR.TraRig, Info.DefEst, TelR.DL, TelR.H, TelR.NB, TelR.NR, TelR.NF, TelR.BF, TelR.KF, TelR.TrRigTra, TelR.TrRigPil, TelR.TrRigFon, SezCorr.A, SezCorr.I, TelG.Nodi, TelG.Aste, TelG.Traversi, TelG.X, TelG.Y, TelG.V, TelG.NI, TelG.TipoAsta, TelG.Estr, TelG.NT, TelG.B, TelG.K, TelG.TrRig)
        iTra = TelG.Traversi
        TelG.VCed = False
        ' The moduli of each member follow the chain member → section (TelG.NT) → material
        ' (SezCorr.Mat) → MatCorr.E/G. Example: a member with NT = 2 whose section 2 has Mat = 1
        ' takes E(1) and G(1).
        For NAsta = 1 To iAst
            TelG.Easta(NAsta) = MatCorr.E(SezCorr.Mat(TelG.NT(NAsta)))
            TelG.Gasta(NAsta) = MatCorr.G(SezCorr.Mat(TelG.NT(NAsta)))
        Next
        '   IMPOSTAZIONE DEI CARICHI
        TelR.nCar = 0
        ' Load cases are read for as long as AncoraDati finds more input. ReDim Preserve grows the
        ' case arrays by one each pass and keeps the cases already read.
        While AncoraDati(TxtInp, 1)
            TelR.nCar += 1
            TelG.nCar = TelR.nCar
            Dim nCarico As Integer = TelR.nCar
            Call EcoDati(TxtEco, "    Schema di carico n. " & nCarico, ER)
            ReDim Preserve TelR.Car(nCarico)
            ReDim Preserve TelR.IntestCar(nCarico)
            ReDim Preserve TelG.Car(nCarico)
            ReDim Preserve TelG.IntestCar(nCarico)
            Call InputIntestCar(TxtInp, TxtEco, TelR.IntestCar(nCarico), Info.Vers, ER)
            ' The four indicators and the modal flag come back in i1..i4, Includi and I5. They are
            ' kept on the case and also decide below which load blocks InputCarRet reads and how
            ' the case is printed.
            Call InputIndCarRet(TxtInp, TxtEco, i1, i2, i3, i4, Includi, I5, ER)
            TelR.Car(nCarico).IVert = i1
            TelR.Car(nCarico).IMom = i2
            TelR.Car(nCarico).INod = i3
            TelR.Car(nCarico).IOriz = i4
            TelR.Car(nCarico).MoAn = Includi
            TelR.Car(nCarico).nMod = I5
            ' The per-case load arrays follow the frame layout: beams (Pilas - 1 by Pian), column
            ' nodes (Pilas by Pian) and one entry per value of iTra. Foundation loads exist only
            ' with Wnkl, and their node arrays have Pilas + 1 entries.
            ReDim TelR.Car(nCarico).Q(Pilas - 1, Pian)
            ReDim TelR.Car(nCarico).MN(Pilas, Pian)
            ReDim TelR.Car(nCarico).FYN(Pilas, Pian)
            ReDim TelR.Car(nCarico).FX(iTra)
            If TelR.Wnkl Then
                ReDim TelR.Car(nCarico).QF(Pilas)
                ReDim TelR.Car(nCarico).MNF(Pilas + 1)
                ReDim TelR.Car(nCarico).FYF(Pilas + 1)
            End If
            ReDim TelR.Car(nCarico).Mas(iTra)
            Call InputCarRet(TxtInp, TxtEco, Info.SistInt, TelR.Wnkl, i1, i2, i3, i4, Includi, Pian, Pilas, iTra, TelR.NP, TelG.V, TelR.NB, TelR.NF, SezCorr.A, SezCorr.I, TelR.Car(nCarico).Q, TelR.Car(nCarico).QF, TelR.Car(nCarico).MN, TelR.Car(nCarico).MNF, TelR.Car(nCarico).FYN, TelR.Car(nCarico).FYF, TelR.Car(nCarico).FX, TelR.Car(nCarico).Mas, TelR.Car(nCarico).Spettro, ER)
            If ER Then Exit Sub
            Dim Mas1(iTra) As Double
            Dim Ptot As Double = 0
            For NTrav = 1 To iTra
                If Info.SistInt Then
                    Mas1(NTrav) = TelR.Car(nCarico).Mas(NTrav)
                Else
                    Mas1(NTrav) = TelR.Car(nCarico).Mas(NTrav) / 10
                End If
                Ptot += TelR.Car(nCarico).Mas(NTrav)
            Next
            ' The general-model load arrays are sized from the node and member counts before
            ' ConverteCarRet moves the frame loads onto TelG's nodes and members through TelG.NI.
            ReDim TelG.Car(nCarico).F(iNod, 3)
            ReDim TelG.Car(nCarico).Fast(iAst, 3, 4)
            ReDim TelG.Car(nCarico).P(iAst, 2)
            Call ConverteCarRet(Pilas, Pian, TelR.Wnkl, TelR.NB, TelR.NF, SezCorr.A, SezCorr.I, TelR.Car(nCarico).IVert, TelR.Car(nCarico).IMom, TelR.Car(nCarico).INod, TelR.Car(nCarico).IOriz, TelR.Car(nCarico).Q, TelR.Car(nCarico).QF, TelR.Car(nCarico).MN, TelR.Car(nCarico).MNF, TelR.Car(nCarico).FYN, TelR.Car(nCarico).FYF, TelR.Car(nCarico).FX, iTra, TelG.V, TelG.NI, TelG.Car(nCarico).QN, TelG.Car(nCarico).QA, TelG.Car(nCarico).P, TelG.Car(nCarico).F, TelG.Car(nCarico).TipoAna)
            TelG.Car(nCarico).Spettro = TelR.Car(nCarico).Spettro
            TelG.IntestCar(nCarico) = TelR.IntestCar(nCarico)
            TelG.Car(nCarico).MoAn = TelR.Car(nCarico).MoAn
            TelG.Car(nCarico).nMod = TelR.Car(nCarico).nMod
            TelG.Car(nCarico).Mas = TelR.Car(nCarico).Mas
            ' A case counts as a static load case when IOriz is 1 or any of IVert, IMom, INod is
            ' positive. Its loads are printed, and QA/QN are set to the full member and node
            ' counts, replacing what ConverteCarRet wrote. Otherwise only a case flagged for modal
            ' analysis prints its masses and spectrum. StampaRet applies the same test, so the
            ' static branch wins when both apply.
            If i4 = 1 Or i1 + i2 + i3 > 0 Then
                Call AggiungiRiga(TxtOut, "")
                Call AggiungiRiga(TxtOut, "")
                Call AggiungiRiga(TxtOut, "")
                Call AggiungiRiga(TxtOut, "SCHEMA DI CARICO N." & nCarico)
                Call OutputCarRet(TxtOut, Info.SistInt, TelR.Wnkl, TelR.Car(nCarico).IVert, TelR.Car(nCarico).IMom, TelR.Car(nCarico).INod, TelR.Car(nCarico).IOriz, Pian, Pilas, iTra, TelR.NP, TelG.V, TelR.NB, TelR.NF, SezCorr.A, SezCorr.I, TelR.Car(nCarico).Q, TelR.Car(nCarico).QF, TelR.Car(nCarico).MN, TelR.Car(nCarico).MNF, TelR.Car(nCarico).FYN, TelR.Car(nCarico).FYF, TelR.Car(nCarico).FX)
                TelG.Car(nCarico).QA = iAst
                TelG.Car(nCarico).QN = iNod
            Else
                If Includi Then
                    Call AggiungiRiga(TxtOut, "")
                    Call AggiungiRiga(TxtOut, "")
                    Call AggiungiRiga(TxtOut, "")
                    Call AggiungiRiga(TxtOut, "Schema di carico n. " & nCarico & " - ANALISI MODALE")
                    Call OutputMasseRet(TxtOut, iTra, TelR.Car(nCarico).Mas)
                    Call OutputSpettro(TxtOut, TelR.Car(nCarico).Spettro)
                End If
            End If
        End While '---------------------------------------------------   FINE CARICHI
        ' TelCorr receives the finished general model, which the analysis and the printing of
        ' equilibrium results read from.
        TelCorr = TelG
        TelCorr = TelG
    End Sub

    ''' <summary>
    ''' TelG arrives by value and TelR by reference, so only the frame-side results in TelR.Ris/FMod
    ''' reach the caller. The choice of branch depends only on each case's MoAn flag.
    ''' </summary>
    Public Sub ConvRisultatiRet(ByVal TelG As TelaioGen, ByRef TelR As TelaioRet)

        ' NumTr holds the model's beam count. After every ConverteRisRet call it is written back
        ' to TelG.Traversi, so each following call starts from the count the previous call left in
        ' NumTr.
        Dim NumTr As Integer = TelG.Traversi
        ReDim TelR.Ris(TelG.nCar)
        ReDim TelR.FMod(TelG.nCar)
        For NC = 1 To TelG.nCar
            Dim Includi = TelR.Car(NC).MoAn
            Dim nModi = TelR.Car(NC).nMod
            ' In a plain static case, one ConverteRisRet call maps the general results (.R, .SpRe,
            ' .AzSquil and member-end values M1/M2, V1/V2, N1/N2) into the frame tables of
            ' TelR.Ris(NC).
            If Not Includi Then
                With TelG.Ris(NC)
                    Call ConverteRisRet(TelR.Pilastri, TelR.Piani, TelG.Nodi, TelR.Wnkl, Info.DefEst, TelR.NB, TelR.NR, TelR.NF, SezCorr.A, SezCorr.I, TelR.Ris(NC).SqF, TelR.Ris(NC).SqTrav, TelR.Ris(NC).SpAs, TelR.Ris(NC).SpRe, TelR.Ris(NC).vy, TelR.Ris(NC).rot, TelR.Ris(NC).MS, TelR.Ris(NC).MD, TelR.Ris(NC).VS, TelR.Ris(NC).VD, TelR.Ris(NC).MP, TelR.Ris(NC).MT, TelR.Ris(NC).VR, TelR.Ris(NC).SN, TelR.Ris(NC).MFS, TelR.Ris(NC).MFD, TelR.Ris(NC).VFS, TelR.Ris(NC).VFD, NumTr, TelG.NI, TelG.PI, TelG.N, .R, .SpRe, .AzSquil, .M1, .M2, .V1, .V2, .N1, .N2)
                    TelG.Traversi = NumTr
                End With
            ElseIf Includi Then
                ' Rmod gets nModi as its upper bound, so modes run from 1 to nModi. The modal
                ' quantities are copied as they are, and only the per-mode results need
                ' converting.
                ReDim TelR.FMod(NC).Rmod(nModi)
                With TelG.FMod(NC)
                    TelR.FMod(NC).ModPrinc = .ModPrinc
                    TelR.FMod(NC).EigVal = .EigVal
                    TelR.FMod(NC).EigVet = .EigVet
                    TelR.FMod(NC).T = .T
                    TelR.FMod(NC).Beta = .Beta
                    TelR.FMod(NC).Part = .Part
                    TelR.FMod(NC).MasMod = .MasMod
                    TelR.FMod(NC).Forze = .Forze
                    TelR.FMod(NC).FX = .FX
                    For NM = 1 To nModi
                        With .RMod(NM)
                            Call ConverteRisRet(TelR.Pilastri, TelR.Piani, TelG.Nodi, TelR.Wnkl, Info.DefEst, TelR.NB, TelR.NR, TelR.NF, SezCorr.A, SezCorr.I, TelR.FMod(NC).Rmod(NM).SqF, TelR.FMod(NC).Rmod(NM).SqTrav, TelR.FMod(NC).Rmod(NM).SpAs, TelR.FMod(NC).Rmod(NM).SpRe, TelR.FMod(NC).Rmod(NM).vy, TelR.FMod(NC).Rmod(NM).rot, TelR.FMod(NC).Rmod(NM).MS, TelR.FMod(NC).Rmod(NM).MD, TelR.FMod(NC).Rmod(NM).VS, TelR.FMod(NC).Rmod(NM).VD, TelR.FMod(NC).Rmod(NM).MP, TelR.FMod(NC).Rmod(NM).MT, TelR.FMod(NC).Rmod(NM).VR, TelR.FMod(NC).Rmod(NM).SN, TelR.FMod(NC).Rmod(NM).MFS, TelR.FMod(NC).Rmod(NM).MFD, TelR.FMod(NC).Rmod(NM).VFS, TelR.FMod(NC).Rmod(NM).VFD, NumTr, TelG.NI, TelG.PI, TelG.N, .R, .SpRe, .AzSquil, .M1, .M2, .V1, .V2, .N1, .N2)
                            TelG.Traversi = NumTr
                        End With
                    Next
                    ' MODALE INVILUPPO
                    With TelG.Ris(NC)
                        ' The combined modal envelope sits in TelG.Ris(NC) and is converted into
                        ' TelR.Ris(NC), the same slot a static case uses. StampaRet reads the
                        ' envelope from there.
                        Call ConverteRisRet(TelR.Pilastri, TelR.Piani, TelG.Nodi, TelR.Wnkl, Info.DefEst, TelR.NB, TelR.NR, TelR.NF, SezCorr.A, SezCorr.I, TelR.Ris(NC).SqF, TelR.Ris(NC).SqTrav, TelR.Ris(NC).SpAs, TelR.Ris(NC).SpRe, TelR.Ris(NC).vy, TelR.Ris(NC).rot, TelR.Ris(NC).MS, TelR.Ris(NC).MD, TelR.Ris(NC).VS, TelR.Ris(NC).VD, TelR.Ris(NC).MP, TelR.Ris(NC).MT, TelR.Ris(NC).VR, TelR.Ris(NC).SN, TelR.Ris(NC).MFS, TelR.Ris(NC).MFD, TelR.Ris(NC).VFS, TelR.Ris(NC).VFD, NumTr, TelG.NI, TelG.PI, TelG.N, .R, .SpRe, .AzSquil, .M1, .M2, .V1, .V2, .N1, .N2)
                        TelG.Traversi = NumTr
                    End With
                End With
            End If
        Next

    End Sub

    ''' <summary>
    ''' The output text is cleared and the whole report is rebuilt from TelR and TelG. It therefore
    ''' needs ConvRisultatiRet to have run first for every case up to TelR.nCar.
    ''' </summary>
    Public Sub StampaRet(ByRef TxtOut As Testo, ByVal TelG As TelaioGen, ByVal TelR As TelaioRet)

        ResetTesto(TxtOut)
        Dim nPil = TelR.Pilastri
        Dim nPia = TelR.Piani
        Dim nSez As Integer = SezCorr.NumSez
        Dim nNod As Integer = TelG.Nodi
        Dim nTra As Integer = TelG.Traversi
        Dim nMat As Integer = MatCorr.NumMat

        Call OutputIntestaz(TxtOut, "TELRET 5.3.k", Info.FI, TelR.Intest)
        Call OutputPiani(TxtOut, TelR.AltVar, nPia, nPil, TelR.NP, TelR.HI, TelR.H)
        Call OutputAsteRet(TxtOut, Info.SistInt, nPia, nPil, TelR.Wnkl, TelR.TraRig, TelR.NP, TelR.DL, TelR.NB, TelR.NR, TelR.NF, TelR.BF, TelR.KF, TelR.TrRigTra, TelR.TrRigPil, TelR.TrRigFon, SezCorr.FS, SezCorr.B, SezCorr.H, SezCorr.I)
        Call OutputTabSez(TxtOut, Info.DefTag, nSez, SezCorr.FS, SezCorr.B, SezCorr.H, SezCorr.A, SezCorr.AT, SezCorr.I, SezCorr.Sigla, SezCorr.Mat)
        If nMat = 0 Then
            Call OutputModElast(TxtOut, Info.SistInt, Info.DefTag, MatCorr.E(1), MatCorr.G(1))
        Else
            Call OutputMateriali(TxtOut, Info.SistInt, nMat, MatCorr.E, MatCorr.G, MatCorr.Ni)
        End If

        For i = 1 To TelR.nCar
            With TelR.Car(i)
                Dim Iv = .IVert : Dim Im = .IMom : Dim In_ = .INod : Dim Io = .IOriz
                Dim Includi = .MoAn
                ' This is the same static-case test as when reading. Static results come from
                ' TelR.Ris(i), modal ones from TelR.FMod(i) and, for the envelope, again from
                ' TelR.Ris(i).
                If .IOriz = 1 Or (.IVert + .IMom + .INod) > 0 Then
                    With TelR.Ris(i)
                        Call AggiungiRiga(TxtOut, "")
                        Call AggiungiRiga(TxtOut, "")
                        Call AggiungiRiga(TxtOut, "")
                        Call AggiungiRiga(TxtOut, "SCHEMA DI CARICO N." & i)
                        Call OutputCarRet(TxtOut, Info.SistInt, TelR.Wnkl, TelR.Car(i).IVert, TelR.Car(i).IMom, TelR.Car(i).INod, TelR.Car(i).IOriz, nPia, nPil, nTra, TelR.NP, TelG.V, TelR.NB, TelR.NF, SezCorr.A, SezCorr.I, TelR.Car(i).Q, TelR.Car(i).QF, TelR.Car(i).MN, TelR.Car(i).MNF, TelR.Car(i).FYN, TelR.Car(i).FYF, TelR.Car(i).FX)
                        Dim Traslaz As Boolean
                        ' Traslaz is true only when the floor count equals the beam count of the
                        ' model. Example: Pian = 2 and nTra = 2 → True, and nTra = 3 → False. It
                        ' is passed to every horizontal-displacement printout.
                        If nPia = nTra Then Traslaz = True Else Traslaz = False
                        Call OutputSpoOriz(TxtOut, Traslaz, nTra, .SpAs, .SpRe)
                        Call OutputRisRet(TxtOut, Info.SistInt, 0, nPil, nPia, TelR.Wnkl, TelR.NP, TelR.NB, TelR.NR, TelR.NF, SezCorr.A, SezCorr.I, .vy, .rot, .MS, .MD, .VS, .VD, .MP, .MT, .VR, .SN, .MFS, .MFD, .VFS, .VFD, nNod, nTra, TelG.Nlat, TelG.V, TelG.N)
                        ' Equilibrium is printed with TelCorr.N, whereas the results table above
                        ' takes TelG.N from the TelG argument.
                        Call OutputSquilRet(TxtOut, Info.SistInt, TelR.Wnkl, nPil, nPia, TelR.NP, .SqF, .SqTrav, nNod, nTra, TelG.Nlat, TelG.V, TelCorr.N)
                        Call OutputIpotesiRet(TxtOut, Info.DefEst, Info.DefTag, TelR.Wnkl)
                    End With
                ' A modal case prints masses and spectrum once, then the mode table and the
                ' filtered per-mode results, then the envelope.
                ElseIf .MoAn Then
                    With TelR.FMod(i)
                        Dim nModi = TelR.Car(i).nMod
                        Call AggiungiRiga(TxtOut, "")
                        Call AggiungiRiga(TxtOut, "")
                        Call AggiungiRiga(TxtOut, "")
                        Call AggiungiRiga(TxtOut, "Schema di carico n. " & i & " - ANALISI MODALE")
                        Call OutputMasseRet(TxtOut, nTra, TelR.Car(i).Mas)
                        Call OutputSpettro(TxtOut, TelR.Car(i).Spettro)
                        For NM = 1 To nModi
                            With .Rmod(NM)
                                ' The mode table takes the full modal arrays of the case and the
                                ' mode number NM, which selects the row printed.
                                Call OutputModi(TxtOut, Info.SistInt, nTra, NM, TelR.FMod(i).EigVal, TelR.FMod(i).EigVet, TelR.FMod(i).T, TelR.FMod(i).Beta, TelR.FMod(i).Part, TelR.FMod(i).MasMod, TelR.FMod(i).FX)
                                ' The mode table is printed for every mode, but displacements and
                                ' forces only for modes whose MasMod (a percentage) reaches Info.OutMod·100.
                                If TelR.FMod(i).MasMod(NM) >= Info.OutMod * 100 Then
                                    Dim Traslaz As Boolean
                                    If nPia = nTra Then Traslaz = True Else Traslaz = False
                                    Call OutputSpoOriz(TxtOut, Traslaz, nTra, TelR.FMod(i).Rmod(NM).SpAs, TelR.FMod(i).Rmod(NM).SpRe)
                                    ' Inside this With block the unqualified fields (.vy, .rot,
                                    ' .MS…) belong to the current mode's Rmod(NM), not to the
                                    ' envelope.
                                    Call OutputRisRet(TxtOut, Info.SistInt, 0, nPil, nPia, TelR.Wnkl, TelR.NP, TelR.NB, TelR.NR, TelR.NF, SezCorr.A, SezCorr.I, .vy, .rot, .MS, .MD, .VS, .VD, .MP, .MT, .VR, .SN, .MFS, .MFD, .VFS, .VFD, nNod, nTra, TelG.Nlat, TelG.V, TelG.N)
                                    Call OutputSquilRet(TxtOut, Info.SistInt, TelR.Wnkl, nPil, nPia, TelR.NP, .SqF, .SqTrav, nNod, nTra, TelG.Nlat, TelG.V, TelCorr.N)
                                End If
                            End With
                        Next
                        ' MODALE INVILUPPO
                        With TelR.Ris(i)
                            Call AggiungiRiga(TxtOut, "")
                            ' The heading names the combination method from Info.SovrCQC: SRSS
                            ' when it is off and CQC when it is on. Only the heading depends on
                            ' the flag here.
                            If Not Info.SovrCQC Then
                                Call AggiungiRiga(TxtOut, "Sovrapposizione modale effettuata col metodo SRSS")
                            Else
                                Call AggiungiRiga(TxtOut, "Sovrapposizione modale effettuata col metodo CQC")
                            End If
                            Call AggiungiRiga(TxtOut, "")
                            Call AggiungiRiga(TxtOut, "")
                            Call AggiungiRiga(TxtOut, "ANALISI MODALE - inviluppo dei modi")
                            Dim Traslaz As Boolean
                            If nPia = nTra Then Traslaz = True Else Traslaz = False
                            ' No equilibrium table is printed for the envelope, only its
                            ' displacements and member results from TelR.Ris(i).
                            Call OutputSpoOriz(TxtOut, Traslaz, nTra, .SpAs, .SpRe)
                            Call OutputRisRet(TxtOut, Info.SistInt, 0, nPil, nPia, TelR.Wnkl, TelR.NP, TelR.NB, TelR.NR, TelR.NF, SezCorr.A, SezCorr.I, .vy, .rot, .MS, .MD, .VS, .VD, .MP, .MT, .VR, .SN, .MFS, .MFD, .VFS, .VFD, nNod, nTra, TelG.Nlat, TelG.V, TelG.N)
                        End With
                    End With
                    ' The assumptions note closes a modal case after the envelope, as it closes a
                    ' static case inside its own branch. A case that is neither static nor modal
                    ' prints nothing.
                    Call OutputIpotesiRet(TxtOut, Info.DefEst, Info.DefTag, TelR.Wnkl)
                End If
            End With
        Next
    End Sub

End Module
