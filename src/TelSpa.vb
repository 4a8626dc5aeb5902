' Reads, solves and prints a spatial structure made of plane frames that share impalcati (floor
' levels) and may also rest on a foundation grillage. A frame is either type "G", described node
' by node, or type "R", a rectangular grid that is converted to the general form. LeggiDatiSpa
' must run first: it fills the shared TelS, SezCorr, MatCorr and Info data from TxtInp, echoes to
' TxtEco and stops at the first error through ER. EseguiCalcoloSpa then condenses each frame onto
' its lateral unknowns, lets FormaMatSpa rotate them into the global matrices Kss, Ksp and Kpp,
' and solves each load case statically or by response spectrum. It sends impalcato movements back
' into every frame through Spostamenti, Squilibri_1 and Squilibri_2. Global unknowns run as the x
' translations of impalcati 1..PSZ, then their y translations, then their rotations, then one per
' grillage slot, and StampaSpa writes data and stored results to an output Testo.
Imports System.Math
Module TelSpa

    ''' <summary>
    ''' Reads the whole model in a fixed order that the input file must follow: header, counts,
    ''' section and material indices, grillage size, frame placement, unit system, materials,
    ''' sections, each frame's geometry, then load cases until the input runs out. Every callee
    ''' reports trouble through ER, and each step returns as soon as ER is set, so after an error
    ''' TelS holds only what was read up to that point.
    ''' </summary>
    Public Sub LeggiDatiSpa(ByRef ER As Boolean)

        Dim TZ As Integer
        Dim PSZ As Integer
        Dim PilZ As Integer

        Dim e As Double
        Dim f As Double
        Dim G As Double
        Dim nu As Double

        Dim NumSez As Integer
        Dim NumMat As Integer

        Dim NodR As Integer
        Dim AstR As Integer
        Dim TraR As Integer

        Dim PI As Integer
        Dim NumImp As Integer

        Dim TipoTel$

        Dim tel As Short
        Dim j As Short
        Dim if_ As Short
        Dim scar As Integer

        Dim TelG As TelaioGen
        Dim TelR As TelaioRet
        Dim CarG As CarGen
        Dim CarR As CarRet

        ' The header fills Info.Vers, which later decides whether the grillage count may be absent
        ' from the input and which general-frame load layout is read.
        ProCom.InputIntestaz(TxtInp, TxtEco,
                             Info.Prog, Info.Vers, TelS.Intest, ER)

        If ER Then Exit Sub

        '--- numero di telai, piani del graticcio e dimensione del pilastro fittizio (se esiste)

        InputIndSpa1(TxtInp, TxtEco,
                     TelS.TZ, TelS.PSZ, ER)

        If ER Then Exit Sub

        '--- lettura indici numero sezioni, numero materiali, numero nodi fondaz.
        '--- (estremi del graticcio su pilastro fittizio)

        ProCom.InputIndMatSez(TxtInp, TxtEco,
                              Info.Vers, MatCorr.NumMat, SezCorr.NumSez,
                              DomRes.nDom, ER)

        If ER Then Exit Sub

        ' InputIndSpa2 may step its token back onto the input, so it has to stay the read placed
        ' right before InputPosTelai, which then reads that token as the first frame type.
        InputIndSpa2(TxtInp, TxtEco, Info.Vers, TelS.PilZ, ER)

        If ER Then Exit Sub

        ' Local copies of the counts, used only to size arrays and bound loops; TelS keeps the
        ' authoritative values.
        TZ = TelS.TZ

        PSZ = TelS.PSZ
        PilZ = TelS.PilZ

        NumSez = SezCorr.NumSez
        NumMat = MatCorr.NumMat

        ' Per-frame arrays are sized TZ and used from index 1, matching every frame loop, which
        ' runs 1 To TZ.
        ReDim TelS.TipoTel(TZ)
        ReDim TelS.X0(TZ)
        ReDim TelS.Y0(TZ)
        ReDim TelS.Alfa(TZ)

        ReDim TelS.TelR(TZ)
        ReDim TelS.TelG(TZ)

        ReDim SezCorr.FS(NumSez)
        ReDim SezCorr.B(NumSez)
        ReDim SezCorr.H(NumSez)
        ReDim SezCorr.A(NumSez)
        ReDim SezCorr.I(NumSez)
        ReDim SezCorr.AT(NumSez)
        ReDim SezCorr.Sigla(NumSez)
        ReDim SezCorr.Mat(NumSez)

        ' With NumMat = 0 a single material slot is still allocated, so that index 1 can hold the
        ' one elastic modulus read further on.
        If (NumMat = 0) Then
            ReDim MatCorr.E(1)
            ReDim MatCorr.G(1)
            ReDim MatCorr.Ni(1)
        Else
            ReDim MatCorr.E(NumMat)
            ReDim MatCorr.G(NumMat)
            ReDim MatCorr.Ni(NumMat)
        End If

        ' Placement of all frames is read before any frame geometry; the type code stored here
        ' decides which branch of the frame loop below reads each frame.
        InputPosTelai(TxtInp, TxtEco, TZ,
                      TelS.ExistRet, TelS.TipoTel, TelS.X0, TelS.Y0, TelS.Alfa,
                      ER)

        If ER Then Exit Sub

        ' The unit system is read once and then passed to material, load and printing routines
        ' alike.
        ProCom.InputSistMisura(TxtInp, TxtEco, Info.SistInt, ER)

        If ER Then Exit Sub

        '--- lettura modulo elastico e modulo di elasticita' trasversale
        '--- solo se non ci sono materiali e' necessaria l'identificazione
        '--- (NumMat=0); altrimenti ciascuna sezione resistente
        '--- definisce il proprio materiale

        If NumMat = 0 Then
            ' Of the values InputModElast returns, f and G are stored as material 1, and Ni gets a
            ' fixed value.
            ProCom.InputModElast(TxtInp, TxtEco, Info.SistInt, e, nu, f, G, ER)

            If ER Then Exit Sub

            MatCorr.E(1) = f
            MatCorr.G(1) = G
            MatCorr.Ni(1) = 0.1

        Else

            ' Otherwise every material is read into MatCorr, and each section refers to its
            ' material through SezCorr.Mat.
            ProCom.InputMateriali(TxtInp, TxtEco,
                                  Info.SistInt, MatCorr.NumMat,
                                  MatCorr.E, MatCorr.G, MatCorr.Ni, ER)

            If ER Then Exit Sub

        End If

        ' Sections are read after materials so their material numbers point at entries already
        ' present.
        ProCom.InputSezioni(TxtInp, TxtEco, MatCorr.NumMat, SezCorr.NumSez,
                            SezCorr.FS, SezCorr.B, SezCorr.H, SezCorr.A,
                            SezCorr.I, SezCorr.AT, SezCorr.Sigla, SezCorr.Mat,
                            ER)

        If ER Then Exit Sub

        '--- inizializzazione del vettore dei nodi del graticcio di fondazione;
        '--- i nodi vanno costruiti prima dell'inserimento dei telai ed
        '--- una volta per tutte

        If PilZ > 0 Then

            ' The value -1 marks a free slot: InserisciNodiGraticcio finds the first -1 to know
            ' how many slots are filled, so every slot has to start with it before the first frame
            ' is read.
            ReDim TelS.PilGr(PilZ)

            For scar = 1 To PilZ
                TelS.PilGr(scar) = -1
            Next

        End If

        ' Frames are read in the order given by InputPosTelai; each pass edits local TelG and TelR
        ' and stores them back into TelS before the next frame.
        For tel = 1 To TZ

            TelG = TelS.TelG(tel)
            TelR = TelS.TelR(tel)

            TipoTel = TelS.TipoTel(tel)

            '--- inserimento geometria strutture rettangolari e generali ------

            If TipoTel = "G" Then

                ' A general frame supplies its counts of nodes, members and traversi directly from
                ' the input.
                ProGen.InputIndGen(TxtInp, TxtEco, TelG.Nodi, TelG.Aste, TelG.Traversi, ER)

                NodR = TelG.Nodi
                AstR = TelG.Aste
                TraR = TelG.Traversi

                ' Foundation node arrays are read and sized only when a grillage exists; with PilZ
                ' = 0 InserisciNodiGraticcio returns at once for every frame.
                If TelS.PilZ > 0 Then
                    InputNumNodFond(TxtInp, TxtEco, TelG.NodFond, ER)

                    ReDim TelG.F_nodo(TelG.NodFond)
                    ReDim TelG.F_pil(TelG.NodFond)
                    ReDim TelG.F_spo(TelG.NodFond)
                    If ER Then Exit Sub
                End If

                ReDim TelG.X(NodR)
                ReDim TelG.Y(NodR)
                ReDim TelG.V(NodR)
                ReDim TelG.KV(NodR, 3)
                ReDim TelG.SiglaN(NodR)
                ReDim TelG.SN(NodR)
                ' NI gets room for NodR node entries plus one zero separator per traverso, the
                ' layout Squilibri_1 and Squilibri_2 walk: the nodes of each traverso in turn,
                ' each group closed by a 0.
                ReDim TelG.NI(NodR + TraR)

                ReDim TelG.TipoAsta(AstR)
                ReDim TelG.Estr(AstR, 2)
                ReDim TelG.NT(AstR)
                ReDim TelG.SA(AstR)
                ReDim TelG.B(AstR)
                ReDim TelG.K(AstR)
                ReDim TelG.TrRig(AstR, 2)
                ReDim TelG.Easta(AstR)
                ReDim TelG.Gasta(AstR)

                ' Carp starts False and may be set by InputNodiGen; it is cleared again just below
                ' when the frame has no traversi.
                TelG.Carp = False

                ProGen.InputNodiGen(TxtInp, TxtEco, TelG.Nodi,
                                    TelG.X, TelG.Y, TelG.V, TelG.VCed, TelG.KV,
                                    TelG.SiglaN, TelG.Carp, ER)

                If ER Then Exit Sub

                If TraR = 0 Then TelG.Carp = False

                ' Traversi are read before the members, filling NI with each traverso's node list.
                ProGen.InputTraversiGen(TxtInp, TxtEco, TraR, NodR,
                                        TelG.NI, ER)

                If ER Then Exit Sub

                ProGen.InputAsteGen(TxtInp, TxtEco, NodR, AstR,
                                    NumSez, DomRes.nDom, TelG.Estr, TelG.NT, TelG.TipoAsta,
                                    TelG.Wnkl, TelG.B, TelG.K, TelG.TraRig, TelG.TrRig,
                                    TelG.MolRot, TelG.KrMol, TelG.Dom, ER)

                If ER Then Exit Sub

                ' PI gets one entry per traverso: the impalcato it belongs to, 0 meaning none.
                ' CorrispondenzaPiaSpa later keeps only the traversi with a positive entry.
                ReDim TelG.PI(TraR)

                '--- deve essere inserito dopo i dati sulle aste
                InputCorrispTravImp(TxtInp, TxtEco,
                                    TraR, PSZ, TelG.PI, ER)

                If TelS.PilZ > 0 Then
                    ' Each foundation node is paired with a grillage pillar number; those numbers
                    ' are what InserisciNodiGraticcio and CorrispondenzaPiaSpa match against
                    ' TelS.PilGr.
                    InputNodFond(TxtInp, TxtEco,
                                 TelG.NodFond, TelG.F_nodo, TelG.F_pil, ER)
                End If

            Else  '--- caso di telaio Rettangolare ---------------------------------

                If TipoTel = "R" Then

                    ' A rectangular frame starts from the counts TelR.Pilastri and TelR.Piani,
                    ' kept here as PI and NumImp.
                    ProRet.InputIndRet1(TxtInp, TxtEco, TelR.Pilastri, TelR.Piani, ER)

                    PI = TelR.Pilastri
                    NumImp = TelR.Piani

                    If ER Then Exit Sub

                    ' InputIndRet2 also reads Info.DefEst, so that flag comes from the rectangular
                    ' frame data and is later checked both here and in EseguiCalcoloSpa.
                    ProRet.InputIndRet2(TxtInp, TxtEco,
                                        Info.DefEst, TelR.Wnkl, TelR.TraRig, ER)

                    If ER Then Exit Sub

                    ' Beam arrays get PI - 1 rows, one per bay between adjacent columns, and
                    ' column arrays PI rows, both with one column per impalcato;
                    ' CarSollTrascurRett walks them with the same bounds.
                    ReDim TelR.NP(PI)
                    ReDim TelR.HI(NumImp)
                    ReDim TelR.H(PI, NumImp)
                    ReDim TelR.DL(PI)

                    ReDim TelR.NB(PI - 1, NumImp)
                    ReDim TelR.NR(PI, NumImp)

                    ' Foundation beam arrays exist only when TelR.Wnkl is set; otherwise NF, BF
                    ' and KF stay unallocated.
                    If TelR.Wnkl Then
                        ReDim TelR.NF(PI)

                        ReDim TelR.BF(PI)
                        ReDim TelR.KF(PI)
                    End If

                    ' TrRigTra is allocated only when TraRig is non-zero and TrRigFon only when it
                    ' equals 2, while TrRigPil is always allocated.
                    If TelR.TraRig <> 0 Then ReDim TelR.TrRigTra(PI - 1, NumImp, 2)
                    ReDim TelR.TrRigPil(PI, NumImp, 2)
                    If TelR.TraRig = 2 Then ReDim TelR.TrRigFon(PI, 2)

                    ' Sizes for the equivalent general frame; ConverteGeomRet receives TelG.Nodi,
                    ' Aste and Traversi, and the traverso count is read back after it. For PI = 3
                    ' and NumImp = 2: NodR = 3*3 + 2 = 11, AstR = 5*2 + 3 + 1 = 14, TraR =
                    ' Int(6/2) = 3.
                    NodR = (PI) * (NumImp + 1) + 2
                    AstR = (2 * PI - 1) * NumImp + PI + 1
                    TraR = Int(PI * NumImp / 2)

                    TelG.Nodi = NodR
                    TelG.Aste = AstR
                    TelG.Traversi = TraR

                    ReDim TelG.X(NodR)
                    ReDim TelG.Y(NodR)
                    ReDim TelG.V(NodR)
                    ReDim TelG.KV(NodR, 3)

                    ReDim TelG.NI(NodR + TraR)

                    ReDim TelG.TipoAsta(AstR)
                    ReDim TelG.Estr(AstR, 2)
                    ReDim TelG.NT(AstR)

                    ReDim TelG.B(AstR)
                    ReDim TelG.K(AstR)
                    ReDim TelG.TrRig(AstR, 2)
                    ReDim TelG.Easta(AstR)
                    ReDim TelG.Gasta(AstR)

                    TelG.VCed = False

                    '--- Alloco KV solo perchè successivamente funzioni il controllo
                    '--- nella Subroutine InputAsteGen
                    ReDim TelG.KV(1, 1)

                    '--- numero di ritti per ciascun piano ----------------------------

                    ProRet.InputNumRitti(TxtInp, TxtEco, PI, TelR.NP, ER)

                    If ER Then Exit Sub

                    ' Storey heights come after the column counts per storey, since both are sized
                    ' by PI and NumImp.
                    ProRet.InputAltezze(TxtInp, TxtEco,
                                        NumImp, PI, TelR.AltVar, TelR.HI, TelR.H, ER)

                    If ER Then Exit Sub

                    '--- Lettura o assegnazione delle luci
                    ProRet.InputLuci(TxtInp, TxtEco, TelR.Wnkl, PI, TelR.DL, ER)

                    If ER Then Exit Sub

                    '--- Lettura delle sezioni delle aste; definizione del telaio scomposto
                    '--- (vedi Manuale di TELSPA)
                    ProRet.InputAsteRet(TxtInp, TxtEco,
                                        TelR.Wnkl, TelR.TraRig, NumImp, PI, NumSez,
                                        TelR.NP, TelR.NB, TelR.NR, TelR.NF,
                                        TelR.BF, TelR.KF, TelR.TrRigTra, TelR.TrRigPil,
                                        TelR.TrRigFon, ER)

                    If ER Then Exit Sub

                    ' The column check runs only when DefEst is False, the case OutputIpotesi
                    ' reports as neglecting extensional deformation of columns.
                    If Info.DefEst = False Then
                        ProRet.ContrRitti(NumImp, PI, TelR.NP, TelR.NB, TelR.NR,
                                          SezCorr.A, SezCorr.I, ER)
                    End If

                    If ER Then Exit Sub

                    ' ConverteGeomRet rewrites the rectangular description as a general frame in
                    ' TelG; EseguiCalcoloSpa calls it again with the same inputs before the
                    ' analysis.
                    ProRet.ConverteGeomRet(NumImp, PI, TelR.Wnkl, TelR.TraRig, Info.DefEst, TelR.DL, TelR.H,
                                           TelR.NB, TelR.NR, TelR.NF, TelR.BF, TelR.KF,
                                           TelR.TrRigTra, TelR.TrRigPil, TelR.TrRigFon,
                                           SezCorr.A, SezCorr.I,
                                           TelG.Nodi, TelG.Aste, TelG.Traversi, TelG.X,
                                           TelG.Y, TelG.V, TelG.NI,
                                           TelG.TipoAsta, TelG.Estr, TelG.NT,
                                           TelG.B, TelG.K, TelG.TrRig)

                    '--- in presenza del graticcio di fondazione i piedi dei ritti
                    '--- sono nodi in fondazione

                    If PilZ > 0 Then

                        ' In the converted numbering the foot of column j is node j + 1; for PI =
                        ' 3 the feet are nodes 2, 3 and 4, paired with TelR.NP(1) to NP(3) as
                        ' their grillage pillar numbers.
                        TelG.NodFond = PI

                        ReDim TelG.F_nodo(TelG.NodFond)
                        ReDim TelG.F_pil(TelG.NodFond)
                        ReDim TelG.F_spo(TelG.NodFond)

                        For j = 1 To PI
                            TelG.F_nodo(j) = j + 1
                            TelG.F_pil(j) = TelR.NP(j)
                        Next

                    End If

                    ' The traverso count produced by ConverteGeomRet, not the estimate above,
                    ' sizes PI and bounds the impalcato links read next.
                    TraR = TelG.Traversi

                    ReDim TelG.PI(TraR)

                    ' Impalcato links are read after conversion, one for each traverso of the
                    ' converted frame.
                    InputCorrispTravImp(TxtInp, TxtEco,
                                        TraR, PSZ, TelG.PI, ER)

                End If

            End If

            '--- definizione del valore del modulo elastico

            For if_ = 1 To AstR

                ' Each member takes E and G from the material of its section: NT gives the
                ' section, SezCorr.Mat its material, MatCorr the moduli. With NumMat = 0 the
                ' lookup relies on section materials pointing at slot 1.
                TelG.Easta(if_) = MatCorr.E(SezCorr.Mat(TelG.NT(if_)))
                TelG.Gasta(if_) = MatCorr.G(SezCorr.Mat(TelG.NT(if_)))

            Next

            ' Stored back before the load-case loop, which reads every frame again from TelS.
            TelS.TelG(tel) = TelG
            TelS.TelR(tel) = TelR

            '--- inserimento dei nodi in fondazione nel graticcio

            InserisciNodiGraticcio(TelG.NodFond,
                                   TelG.F_pil, PilZ, TelS.PilGr, ER)

        Next

        '--- lettura degli schemi di carico

        TelS.nCar = 0

        ' Each pass reads one load case; AncoraDati decides whether more data remain, so the
        ' number of cases is not declared anywhere in the input.
        Do While InpOut.AncoraDati(TxtInp, 1) = True

            TelS.nCar = TelS.nCar + 1

            scar = TelS.nCar

            EcoDati(TxtEco,
                    "'--- Schema di carico n. " & scar, ER)

            ' ReDim Preserve grows every per-case array by one slot while keeping the cases
            ' already read.
            ReDim Preserve TelS.IntestCar(scar)
            ReDim Preserve TelS.Car(scar)
            ReDim Preserve TelS.Ris(scar)
            ReDim Preserve TelS.FMod(scar)

            ' Before the case's own data are read, every frame gets load and result slots for it,
            ' so frames without loads still have arrays of the right size.
            For tel = 1 To TZ

                TelG = TelS.TelG(tel)
                TelR = TelS.TelR(tel)

                NodR = TelG.Nodi
                AstR = TelG.Aste
                PI = TelR.Pilastri
                NumImp = TelR.Piani

                ' Each frame's nCar follows the running case count, so after the loop it equals
                ' TelS.nCar.
                TelG.nCar = scar

                ReDim Preserve TelG.Car(scar)
                ReDim Preserve TelR.Car(scar)

                ReDim Preserve TelG.Ris(scar)
                ReDim Preserve TelR.Ris(scar)

                ReDim Preserve TelG.FMod(scar)
                ReDim Preserve TelR.FMod(scar)

                CarG = TelG.Car(scar)

                ' F has three components per node, P two per member and Fast a 3 x 4 block per
                ' member; Mas is reset to a single slot.
                ReDim CarG.F(NodR, 3)
                ReDim CarG.P(AstR, 2)
                ReDim CarG.Fast(AstR, 3, 4)
                ReDim CarG.Mas(0)

                TelG.Car(scar) = CarG

                CarR = TelR.Car(scar)

                ' Rectangular frames get load arrays sized from their columns and impalcati;
                ' general frames get single-slot arrays so every field is allocated.
                If TelS.TipoTel(tel) = "R" Then

                    ReDim CarR.Q(PI - 1, NumImp)
                    ReDim CarR.MN(PI, NumImp)
                    ReDim CarR.FYN(PI, NumImp)
                    ReDim CarR.FX(TraR)
                    ' QF has one entry per column, MNF and FYF one more (PI + 1); without Wnkl all
                    ' three collapse to a single slot.
                    If TelR.Wnkl = True Then
                        ReDim CarR.QF(PI)
                        ReDim CarR.MNF(PI + 1)
                        ReDim CarR.FYF(PI + 1)
                    Else
                        ReDim CarR.QF(0)
                        ReDim CarR.MNF(0)
                        ReDim CarR.FYF(0)
                    End If
                Else
                    ReDim CarR.Q(0, 0)
                    ReDim CarR.MN(0, 0)
                    ReDim CarR.FYN(0, 0)
                    ReDim CarR.FX(0)
                    ReDim CarR.QF(0)
                    ReDim CarR.MNF(0)
                    ReDim CarR.FYF(0)
                End If

                ReDim CarR.Mas(0)

                TelR.Car(scar) = CarR

                TelS.TelG(tel) = TelG
                TelS.TelR(tel) = TelR

            Next

            '--- caricamento intestazione carico

            ProCom.InputIntestCar(TxtInp, TxtEco,
                                  TelS.IntestCar(scar), Info.Vers, ER)

            '--- lettura indicatore esistenza carichi sullo schema spaziale

            InputCarSpa(TxtInp, TxtEco,
                        TelS.Car(scar).ICS, TelS.Car(scar).ICT,
                        TelS.Car(scar).MoAn, TelS.Car(scar).nMod, PSZ,
                        TelS.Car(scar).Xm,
                        TelS.Car(scar).Ym,
                        TelS.Car(scar).Fsx,
                        TelS.Car(scar).Fsy,
                        TelS.Car(scar).Msz,
                        TelS.Car(scar).Mas,
                        TelS.Car(scar).Mro,
                        TelS.Car(scar).MassaTot,
                        TelS.Car(scar).AngSisma,
                        TelS.Car(scar).Spettro,
                        ER)

            '--- immissioni campi CaricoSpa fatte, ed anche in telaio

            For tel = 1 To TZ

                ' Analysis mode and mode count read for the whole structure are copied into every
                ' frame's load, and into the rectangular load too for R frames.
                TelS.TelG(tel).Car(scar).MoAn = TelS.Car(scar).MoAn
                TelS.TelG(tel).Car(scar).nMod = TelS.Car(scar).nMod

                If TelS.TipoTel(tel) = "R" Then

                    TelS.TelR(tel).Car(scar).MoAn = TelS.Car(scar).MoAn
                    TelS.TelR(tel).Car(scar).nMod = TelS.Car(scar).nMod

                End If

            Next

            '--- lettura carico sui singoli telai ----------------

            If TelS.Car(scar).ICT > 0 Then

                ' Frame loads follow in frame order, one block per frame, only when the case
                ' declares them with ICT > 0.
                For tel = 1 To TZ

                    TelG = TelS.TelG(tel)
                    TelR = TelS.TelR(tel)

                    CarG = TelG.Car(scar)
                    CarR = TelR.Car(scar)

                    NodR = TelG.Nodi
                    AstR = TelG.Aste
                    TraR = TelG.Traversi

                    Select Case TelS.TipoTel(tel)

                        Case "G"

                            ' Version 5.1 and earlier use the older general-frame load layout; Val
                            ' reads the leading number of Info.Vers, so "5.1" takes this branch
                            ' and "5.2" the other.
                            If Val(Info.Vers) <= 5.1 Then
                                ProGen.InputCarGen51(TxtInp, TxtEco, False, NodR, AstR, TraR,
                                                     Info.SistInt,
                                                     CarG.QN, CarG.QA,
                                                     CarG.F, CarG.P, CarG.Mas,
                                                     TelS.Car(scar).Spettro,
                                                     ER)
                            Else
                                ' The newer layout also reads per-member load blocks (CarAsta,
                                ' Fast), QAf and SpoTrav.
                                ProGen.InputCarGen(TxtInp, TxtEco,
                                                   1, NodR, AstR, TraR, Info.SistInt,
                                                   TelG.TipoAsta,
                                                   CarG.QN, CarG.QA, CarG.QAf,
                                                   CarG.F, CarG.CarAsta,
                                                   CarG.Fast, CarG.P, CarG.nMod,
                                                   CarG.Mas, TelS.Car(scar).Spettro,
                                                   CarG.SpoTrav, ER)

                                ' Exit Do leaves the whole load-case loop, so with ER set no
                                ' further cases are read and the Sub ends.
                                If ER Then Exit Do
                            End If

                        Case "R"

                            ' PI and NumImp are refreshed per frame because they still hold the
                            ' values of the frame handled last.
                            PI = TelR.Pilastri
                            NumImp = TelR.Piani
                            TraR = TelG.Traversi

                            ' Re-allocating here clears the arrays before the rectangular load is
                            ' read, and FX is sized with this frame's own traverso count.
                            ReDim CarR.Q(PI - 1, NumImp)
                            ReDim CarR.MN(PI, NumImp)
                            ReDim CarR.FYN(PI, NumImp)
                            ReDim CarR.FX(TraR)
                            If TelR.Wnkl = True Then
                                ReDim CarR.QF(PI)
                                ReDim CarR.MNF(PI + 1)
                                ReDim CarR.FYF(PI + 1)
                            End If

                            ' Load indicators come first; they tell InputCarRet which groups of
                            ' values follow.
                            ProRet.InputIndCarRet(TxtInp, TxtEco,
                                                  CarR.IVert, CarR.IMom, CarR.INod, CarR.IOriz,
                                                  CarR.MoAn, CarR.nMod, ER)
                            '--- il numero di impalcati e' implicito
                            '--- nelle immissioni seguenti

                            ProRet.InputCarRet(TxtInp, TxtEco,
                                               Info.SistInt, TelR.Wnkl,
                                               CarR.IVert, CarR.IMom, CarR.INod, CarR.IOriz,
                                               CarR.MoAn,
                                               NumImp, PI, TraR,
                                               TelR.NP, TelG.V, TelR.NB,
                                               TelR.NF, SezCorr.A, SezCorr.I,
                                               CarR.Q,
                                               CarR.QF, CarR.MN,
                                               CarR.MNF, CarR.FYN, CarR.FYF, CarR.FX,
                                               CarR.Mas, TelS.Car(scar).Spettro,
                                               ER)

                            If ER Then Exit Do

                            ' The rectangular load is translated into general-frame loads (QN, QA,
                            ' P, F), the form EseguiCalcoloSpa uses for every frame.
                            ProRet.ConverteCarRet(PI, NumImp, TelR.Wnkl, TelR.NB, TelR.NF, SezCorr.A, SezCorr.I,
                                                  CarR.IVert, CarR.IMom, CarR.INod, CarR.IOriz,
                                                  CarR.Q, CarR.QF, CarR.MN, CarR.MNF,
                                                  CarR.FYN, CarR.FYF, CarR.FX, TraR, TelG.V, TelG.NI,
                                                  CarG.QN, CarG.QA, CarG.P, CarG.F, CarG.TipoAna)

                    End Select

                    ' Both load forms are stored back; StampaSpa prints the rectangular one for R
                    ' frames.
                    TelG.Car(scar) = CarG
                    TelR.Car(scar) = CarR

                    TelS.TelG(tel) = TelG
                    TelS.TelR(tel) = TelR

                Next

            End If

        Loop

    End Sub

    ''' <summary>
    ''' Runs the analysis on what LeggiDatiSpa stored in TelS. It prepares rectangular frames and
    ''' marks foundation nodes, condenses each frame's stiffness onto its lateral unknowns (KTT) and
    ''' adds it into the global matrices through FormaMatSpa, then factorizes those matrices. Each
    ''' load case is solved statically when ICS or ICT is 1 and by modal spectrum otherwise, and the
    ''' impalcato movements are projected back into each frame. A failing step sets ER and returns
    ''' at once.
    ''' </summary>
    Sub EseguiCalcoloSpa(ByRef TelS As TelaioSpa,
                         ByRef ER As Boolean)

        Dim TZ As Integer
        Dim nCar As Integer
        Dim PSZ As Integer
        Dim NumIcogss As Integer
        Dim nCar_s_3 As Integer
        Dim nMod_s As Integer

        Dim tel As Short
        Dim scar As Short

        Dim TelG As TelaioGen
        Dim CarS As CarSpa
        Dim RisS As RisultatiSpa
        Dim CarG As CarGen
        Dim RisG As RisultatiGen
        Dim RegY As FormaModaleSpa
        Dim RegG As FormaModaleGen

        Dim NodR As Integer
        Dim AstR As Integer
        Dim TraR As Integer

        Dim Ntr As Integer
        Dim Nlat As Integer
        Dim NZ As Integer
        Dim SB As Integer

        Dim j As Integer
        Dim i As Short
        Dim k As Short
        Dim ica As Short
        Dim j_ As Short
        Dim riga As Integer
        Dim col As Integer

        Dim iz1cc As Short
        Dim i_ As Short
        Dim ic1 As Short
        Dim ic2 As Short
        Dim iz As Short
        Dim kz As Short
        Dim if_ As Short
        Dim modo As Short

        Dim Alfa_r As Double
        Dim e As Double
        Dim G As Double
        Dim X0_Y0_Seno As Double

        Dim Spy As Double
        Dim Sad As Double
        Dim modos As Double

        Dim dtot As Double
        Dim dtotMod As Double

        Dim indss() As Integer
        Dim Kppcorr(,) As Double
        Dim Kpscorr(,) As Double
        Dim Rt() As Double
        Dim Ra() As Double
        Dim tCornoGra() As Double
        Dim SpostCarGen() As Double
        Dim Selforz() As Double
        Dim MatrMass(,) As Double

        ' NumIcogss is the number of grillage slots; each adds one global unknown after the 3*PSZ
        ' impalcato unknowns.
        NumIcogss = TelS.PilZ

        PSZ = TelS.PSZ

        TZ = TelS.TZ
        nCar = TelS.nCar

        ' Three unknowns per impalcato: for PSZ = 4 there are 12, x translations in 1..4, y in
        ' 5..8 and rotations in 9..12.
        nCar_s_3 = 3 * PSZ

        ' Klat receives a copy of Kss before Kss is factorized, and the modal analysis works on
        ' Klat.
        ReDim TelS.Kss(nCar_s_3, nCar_s_3)
        ReDim TelS.Klat(nCar_s_3, nCar_s_3)

        If NumIcogss > 0 Then

            ' Ksp couples impalcato unknowns to grillage slots and Kpp links grillage slots to
            ' each other; both are filled by FormaMatSpa.
            ReDim TelS.Ksp(nCar_s_3, NumIcogss)
            ReDim TelS.Kpp(NumIcogss, NumIcogss)

        End If

        ' Preparation pass: rectangular frames are rebuilt in general form, and every foundation
        ' node gets the second character of its code string V set to "0" before Incognite, which
        ' receives V, numbers the unknowns.
        For tel = 1 To TZ

            If TelS.TipoTel(tel) = "R" Then

                TelR = TelS.TelR(tel)
                TelG = TelS.TelG(tel)

                ' Here TraR holds the impalcato count and NodR the column count, the argument
                ' order ContrRitti and ConverteGeomRet take.
                TraR = TelR.Piani
                NodR = TelR.Pilastri

                If (Info.DefEst = False) Then

                    ProRet.ContrRitti(TraR, NodR, TelR.NP, TelR.NB, TelR.NR,
                                      SezCorr.A, SezCorr.I, ER)

                End If

                If ER Then Exit Sub

                ' Same conversion as in LeggiDatiSpa, repeated so TelG matches TelR right before
                ' the unknowns are numbered.
                ProRet.ConverteGeomRet(TraR, NodR, TelR.Wnkl, TelR.TraRig, Info.DefEst, TelR.DL, TelR.H,
                                       TelR.NB, TelR.NR, TelR.NF, TelR.BF, TelR.KF,
                                       TelR.TrRigTra, TelR.TrRigPil, TelR.TrRigFon,
                                       SezCorr.A, SezCorr.I,
                                       TelG.Nodi, TelG.Aste, TelG.Traversi,
                                       TelG.X, TelG.Y, TelG.V, TelG.NI,
                                       TelG.TipoAsta, TelG.Estr, TelG.NT,
                                       TelG.B, TelG.K, TelG.TrRig)

                If NumIcogss > 0 Then

                    ' Foot of column i is node i + 1, as in LeggiDatiSpa, tied to pillar NP(i).
                    ReDim TelG.F_nodo(NodR)
                    ReDim TelG.F_pil(NodR)

                    For i = 1 To NodR
                        TelG.F_nodo(i) = i + 1
                        TelG.F_pil(i) = TelR.NP(i)
                        ' Mid$ used as a statement overwrites one character in place: the second
                        ' character of node i + 1's code becomes "0".
                        Mid$(TelG.V(i + 1), 2, 1) = "0"
                    Next i

                End If

                TelS.TelG(tel) = TelG

            Else

                ' General frames only need the code change, since their F_nodo was read from the
                ' input.
                If (TelS.TipoTel(tel) = "G") And
                    (NumIcogss > 0) And
                    (TelS.TelG(tel).NodFond > 0) Then

                    TelG = TelS.TelG(tel)

                    For i = 1 To TelG.NodFond
                        Mid$(TelG.V(TelG.F_nodo(i)), 2, 1) = "0"
                    Next i

                End If

            End If

        Next tel

        '--- calcolo strutturale ---------------------------------------

        For tel = 1 To TZ

            TelG = TelS.TelG(tel)

            NodR = TelG.Nodi
            AstR = TelG.Aste
            TraR = TelG.Traversi

            ' N(node, component) receives the unknown numbers from Incognite, which also returns,
            ' as used below, Ntr (lateral unknowns tied to impalcati), Nlat (all retained lateral
            ' unknowns, grillage ones after the first Ntr), NZ (all unknowns) and SB (band width
            ' of KAA).
            ReDim TelG.N(NodR, 3)

            ProCom.Incognite(NodR, AstR, TraR,
                             TelG.TipoAsta, TelG.Estr, TelG.V, TelG.NI,
                             TelG.PI, TelG.NodFond, TelG.F_nodo, TelG.N,
                             TelG.F_spo, Ntr, Nlat, NZ, SB)

            TelG.Ntr = Ntr
            TelG.Nlat = Nlat
            TelG.NZ = NZ
            TelG.SB = SB

            ' With no lateral unknowns KTT is an empty block and Klat is not allocated.
            If Nlat = 0 Then

                ReDim TelG.KTT(0, 0)
                ReDim TelG.KTA(0, NZ - Nlat)

            Else

                ReDim TelG.KTT(Nlat, Nlat)
                ReDim TelG.KTA(Nlat, NZ - Nlat)
                ReDim TelG.Klat(Nlat, Nlat)

            End If

            ' KAA is kept in band form: NZ - Nlat rows and SB columns.
            ReDim TelG.KAA(NZ - Nlat, SB)

            ProCom.MatRigStruttura(Info.DefTag, TelG.VCed,
                                   NodR, AstR, TelG.Estr, TelG.TipoAsta,
                                   TelG.NT, TelG.TrRig, TelG.KrMol,
                                   TelG.X, TelG.Y, TelG.KV,
                                   SezCorr.A, SezCorr.AT, SezCorr.I,
                                   TelG.K, TelG.B, TelG.Easta, TelG.Gasta,
                                   TelG.N, Nlat, SB, TelG.KTT, TelG.KTA, TelG.KAA)

            ' Mode 1 eliminates the KAA unknowns and leaves the frame's lateral stiffness in KTT;
            ' the loop below mirrors its upper triangle into the lower one, so the code relies on
            ' the upper triangle only.
            SolSist.TriangK2(TelG.KTT, TelG.KTA, TelG.KAA,
                             SB, 1, j)

            ' j is the error code returned; code 5 only raises a message here and the frame loop
            ' goes on.
            If j = 5 Then MsgBox("ERRORE 5 in TriangK2 - valore 0 nella diagonale principale di KAA (lo schema è labile)")

            ' The mirror loop does nothing when Nlat is 0 or 1.
            For riga = 2 To Nlat
                For col = 1 To riga - 1
                    TelG.KTT(riga, col) = TelG.KTT(col, riga)
                Next col
            Next riga

            ' Relies on TelS.PilGr as filled by LeggiDatiSpa: CorNoGra looks up each foundation
            ' pillar there.
            CorrispondenzaPiaSpa(TraR, TelG.NodFond,
                TelG.PI, TelG.F_pil, TelS.PilGr, TelG.CorTrImp, TelG.CorNoGra, ER)

            ' FormaMatSpa adds this frame's rotated KTT into Kss, Ksp and Kpp; frames accumulate,
            ' so the global matrices must start at zero, as the ReDim above leaves them.
            FormaMatSpa(TelG, TelS, tel,
                        Info.NoRotImp, TelG.KTT,
                        TelS.Kss, TelS.Ksp, TelS.Kpp, ER)

            If ER Then Exit Sub

            TelS.TelG(tel) = TelG

        Next

        ' indss goes with Triang and Risolve, the path taken only when there is no grillage.
        ReDim indss(nCar_s_3)

        If NumIcogss = 0 Then

            ' Without a grillage Kss is copied into Klat and then factorized by Triang; a code
            ' above 1 is treated as failure.
            Matrix.DuplicaMat(TelS.Kss, TelS.Klat, j)

            If j > 1 Then

                ER = True
                Exit Sub

            End If

            SolSist.Triang(TelS.Kss, indss, j)

            If j > 1 Then

                ER = True
                Exit Sub

            End If

        Else

            ' Kpp is repacked in band form: row k, column ica holds Kpp(k, k + ica - 1). For 3
            ' slots row 1 holds Kpp(1,1..3), row 2 Kpp(2,2..3), row 3 Kpp(3,3). The band width is
            ' NumIcogss, the value TriangK2 receives.
            ReDim Kppcorr(NumIcogss, NumIcogss)

            For k = 1 To NumIcogss

                For ica = 1 To NumIcogss + 1 - k

                    Kppcorr(k, ica) = TelS.Kpp(k, k + ica - 1)

                Next

            Next

            ' The banded Kppcorr is duplicated into Kpp, giving two band copies: Kpp for
            ' factorizing Kss, Kppcorr for condensing Klat.
            Matrix.DuplicaMat(Kppcorr, TelS.Kpp, j)

            If j > 1 Then

                ER = True
                Exit Sub

            End If

            ' A separate copy of Ksp lets Klat and Kss each go through their own TriangK2 call.
            ReDim Kpscorr(nCar_s_3, NumIcogss)

            Matrix.DuplicaMat(TelS.Ksp, Kpscorr, j)

            If j > 1 Then

                ER = True
                Exit Sub

            End If

            Matrix.DuplicaMat(TelS.Kss, TelS.Klat, j)

            If j > 1 Then

                ER = True
                Exit Sub

            End If

            ' Mode 1 condenses the grillage unknowns out of Klat, so the modal analysis works on
            ' impalcato unknowns only, with the grillage stiffness folded in.
            SolSist.TriangK2(TelS.Klat, Kpscorr, Kppcorr,
                             NumIcogss, 1, j)

            If j = 5 Then MsgBox("ERRORE 5 in TriangK2 - valore 0 nella diagonale principale di KAA (lo schema è labile)")

            If j > 1 Then

                ER = True
                Exit Sub

            End If

            ' Mirrors Klat's upper triangle into its lower one, as done for each frame's KTT.
            For k = 1 To nCar_s_3
                For j_ = 1 To nCar_s_3

                    If k > j_ Then
                        TelS.Klat(k, j_) = TelS.Klat(j_, k)
                    End If

                Next j_
            Next k

            ' Mode 0 prepares Kss, Ksp and Kpp for the RisolveK2 calls made per load case.
            SolSist.TriangK2(TelS.Kss, TelS.Ksp, TelS.Kpp,
                             NumIcogss, 0, j)

            If j = 5 Then MsgBox("ERRORE 5 in TriangK2 - valore 0 nella diagonale principale di KAA (lo schema è labile)")

            If j > 1 Then

                ER = True
                Exit Sub

            End If

        End If

        ' One global vector per load case: 3*PSZ impalcato entries followed by one entry per
        ' grillage slot.
        ReDim TelS.Ris(nCar)

        For scar = 1 To nCar

            ReDim TelS.Ris(scar).Rs(nCar_s_3 + NumIcogss)

        Next

        ' Every frame gets result arrays for every case in advance, so both the static and the
        ' modal branch can take RisG from TelG.Ris(scar).
        For tel = 1 To TZ

            TelG = TelS.TelG(tel)
            ReDim TelG.Ris(nCar)

            '--- parametri per comodità ---

            NodR = TelG.Nodi
            AstR = TelG.Aste
            Ntr = TelG.Ntr
            NZ = TelG.NZ

            For scar = 1 To nCar

                ReDim RisG.R(NZ)
                ReDim RisG.SpAs(Ntr)
                ReDim RisG.SpRe(Ntr)
                ReDim RisG.ForPia(Ntr)
                ReDim RisG.TagPia(Ntr)

                ReDim RisG.AzSquil(AstR, 3)
                ReDim RisG.AzVel(AstR, 3)
                ReDim RisG.AzVfix(NodR, 3)

                ReDim RisG.vx(NodR)
                ReDim RisG.vy(NodR)
                ReDim RisG.rot(NodR)

                ReDim RisG.M1(AstR)
                ReDim RisG.M2(AstR)
                ReDim RisG.V1(AstR)
                ReDim RisG.V2(AstR)
                ReDim RisG.N1(AstR)
                ReDim RisG.N2(AstR)

                ReDim RisG.CarSoll(AstR)
                ReDim RisG.fi1(AstR)
                ReDim RisG.fi2(AstR)
                ReDim RisG.Delta(AstR)

                TelG.Ris(scar) = RisG

            Next scar

            TelS.TelG(tel) = TelG

        Next tel

        For scar = 1 To nCar

            CarS = TelS.Car(scar)

            RisS = TelS.Ris(scar)

            ' ICS = 1: the applied forces form the right-hand side. A force at (Xm, Ym) adds
            ' Fsy*Xm - Fsx*Ym to the moment about the origin; for Fsx = 10, Fsy = 0, Ym = 2, Msz =
            ' 0 the rotation entry is -20. With NoRotImp the rotation entries stay zero.
            If CarS.ICS = 1 Then

                For iz1cc = 1 To PSZ

                    RisS.Rs(iz1cc) = CarS.Fsx(iz1cc)
                    RisS.Rs(iz1cc + PSZ) = CarS.Fsy(iz1cc)

                    If Info.NoRotImp = False Then

                        RisS.Rs(iz1cc + 2 * PSZ) = CarS.Msz(iz1cc) + CarS.Fsy(iz1cc) * CarS.Xm(iz1cc) -
                                                   CarS.Fsx(iz1cc) * CarS.Ym(iz1cc)

                    End If

                Next

            Else

                ' Without impalcato forces the vector starts at zero, so only frame loads, if any,
                ' contribute.
                Matrix.AzzeraVet(RisS.Rs)

            End If

            For tel = 1 To TZ

                TelG = TelS.TelG(tel)
                ' Each frame's R is reset so TermNoto starts from an empty vector.
                ReDim TelG.Ris(scar).R(TelG.NZ)
                TelS.TelG(tel) = TelG

            Next tel

            ' Frame loads are added to the global vector only when ICT equals 1.
            If CarS.ICT = 1 Then

                For tel = 1 To TZ

                    TelG = TelS.TelG(tel)
                    CarG = TelG.Car(scar)
                    RisG = TelG.Ris(scar)

                    NodR = TelG.Nodi
                    AstR = TelG.Aste
                    TraR = TelG.Traversi
                    Ntr = TelG.Ntr
                    Nlat = TelG.Nlat
                    NZ = TelG.NZ
                    SB = TelG.SB

                    ReDim Rt(Nlat)
                    ReDim Ra(NZ - Nlat)

                    ' TermNoto assembles the frame's load vector R from member and node loads;
                    ' RisolveK2 in mode 1 then reduces it onto the lateral unknowns, matching the
                    ' condensation done on the stiffness.
                    ProCom.TermNoto(TelG.TraRig, NodR, AstR,
                                    TelG.X, TelG.Y, SezCorr.A, SezCorr.I,
                                    TelG.Easta, TelG.TipoAsta, TelG.Estr, TelG.NT,
                                    TelG.K, TelG.B, TelG.TrRig, TelG.KrMol, TelG.N,
                                    CarG.P, CarG.F, CarG.Fast,
                                    RisG.R)

                    SolSist.RisolveK2(TelG.KTT, TelG.KTA, TelG.KAA,
                                      SB,
                                      1, RisG.R, True, j)

                    If j > 0 Then

                        ER = True
                        Exit Sub

                    End If

                    ' The first Nlat entries, the reduced loads on lateral unknowns, feed the
                    ' impalcati below; the reduced vector itself stays in RisG.R, where the
                    ' solution phase takes it again.
                    For k = 1 To Nlat

                        Rt(k) = RisG.R(k)

                    Next k

                    For k = Nlat + 1 To NZ

                        Ra(k - Nlat) = RisG.R(k)

                    Next k

                    ' Frame direction: e holds cos(Alfa) and G sin(Alfa) here, and X0_Y0_Seno =
                    ' X0*sin - Y0*cos is the lever arm of a force along the frame about the
                    ' origin. For Alfa = 90, X0 = 5: e = 0, G = 1, arm 5; for Alfa = 0, Y0 = 3: e
                    ' = 1, G = 0, arm -3.
                    Alfa_r = TelS.Alfa(tel) * Math.PI / 180
                    e = Cos(Alfa_r)
                    G = Sin(Alfa_r)
                    X0_Y0_Seno = TelS.X0(tel) * G - TelS.Y0(tel) * e

                    ' Tied traverso i_ feeds impalcato CorTrImp(i_): its reduced load is split
                    ' into x, y and rotation entries by the factors above.
                    For i_ = 1 To Ntr

                        iz = TelG.CorTrImp(i_)
                        kz = iz + PSZ
                        if_ = iz + 2 * PSZ

                        RisS.Rs(iz) = RisS.Rs(iz) + Rt(i_) * e
                        RisS.Rs(kz) = RisS.Rs(kz) + Rt(i_) * G
                        ' The rotation entry is skipped under NoRotImp, keeping the impalcati from
                        ' rotating consistently with FormaMatSpa.
                        If Info.NoRotImp = False Then RisS.Rs(if_) = RisS.Rs(if_) + Rt(i_) * X0_Y0_Seno

                    Next i_

                    ' Grillage unknowns of the frame, Ntr + 1 to Nlat, add straight into the slot
                    ' given by CorNoGra, past the 3*PSZ impalcato entries.
                    If NumIcogss > 0 Then
                        For i_ = Ntr + 1 To Nlat

                            iz = TelG.CorNoGra(i_ - Ntr) + 3 * PSZ
                            RisS.Rs(iz) = RisS.Rs(iz) + Rt(i_)

                        Next i_
                    End If

                    TelG.Ris(scar) = RisG
                    TelS.TelG(tel) = TelG

                Next tel

            End If

            ' Static solution, taken when either kind of load is present; the other branch is the
            ' spectrum analysis.
            If (CarS.ICS = 1) Or (CarS.ICT = 1) Then

                CarS.MoAn = False

                If NumIcogss > 0 Then
                    ' With a grillage the factors from TriangK2 are used, otherwise the Triang
                    ' factors with indss; Rs turns from loads into displacements.
                    SolSist.RisolveK2(TelS.Kss, TelS.Ksp, TelS.Kpp, NumIcogss, 0, RisS.Rs, True, j)
                Else
                    SolSist.Risolve(TelS.Kss, RisS.Rs, indss, j)
                End If

                If j > 0 Then

                    ER = True
                    Exit Sub

                End If

                For tel = 1 To TZ

                    TelG = TelS.TelG(tel)

                    CarG = TelG.Car(scar)

                    CarG.MoAn = False

                    TelS.TelR(tel).Car(scar).MoAn = True

                    RisG = TelG.Ris(scar)

                    NodR = TelG.Nodi
                    AstR = TelG.Aste
                    TraR = TelG.Traversi
                    Ntr = TelG.Ntr
                    Nlat = TelG.Nlat
                    NZ = TelG.NZ
                    SB = TelG.SB

                    ' Displacement and traverso-shift arrays are re-allocated so nothing from the
                    ' advance allocation is carried into this case.
                    ReDim RisG.vx(NodR)
                    ReDim RisG.vy(NodR)
                    ReDim RisG.rot(NodR)

                    ReDim RisG.SpAs(Ntr)
                    ReDim RisG.SpRe(Ntr)

                    ' tCornoGra takes the reduced loads on the lateral unknowns and SpostCarGen
                    ' the rest of R, both left there by the RisolveK2 mode 1 call of the load
                    ' phase.
                    ReDim tCornoGra(Nlat)
                    ReDim SpostCarGen(NZ - Nlat)

                    For ic1 = 1 To Nlat

                        tCornoGra(ic1) = RisG.R(ic1)

                    Next

                    For ic1 = Nlat + 1 To NZ

                        SpostCarGen(ic1 - Nlat) = RisG.R(ic1)

                    Next

                    ' Squilibri_1 must run before Spostamenti, which overwrites tCornoGra with the
                    ' frame's lateral displacements; Squilibri_1 needs the reduced loads.
                    Squilibri_1(NodR, TraR, Ntr, Nlat, TelG.NI, TelG.PI,
                                TelG.F_nodo, tCornoGra, CarG.F, RisG.AzSquil)

                    ' Spostamenti projects the impalcato and grillage displacements in Rs onto
                    ' this frame and completes RisG.R with all its unknowns.
                    Spostamenti(PSZ, Ntr, Nlat, NZ, SB, TelG.CorTrImp, TelG.CorNoGra,
                                TelS.Alfa(tel), TelS.X0(tel), TelS.Y0(tel),
                                TelG.KTT, TelG.KTA, TelG.KAA,
                                RisS.Rs, tCornoGra, SpostCarGen, RisG.R,
                                RisG.SpAs, RisG.SpRe, j)

                    If j > 0 Then

                        ER = True
                        Exit Sub

                    End If

                    ' Squilibri_2 adds KTT times the lateral displacements to the unbalances and
                    ' sums, per tied traverso, the forces stored in ForPia.
                    Squilibri_2(TraR, Ntr, Nlat, TelG.NI, TelG.PI,
                                TelG.F_nodo, tCornoGra,
                                TelG.KTT, RisG.AzSquil, RisG.ForPia, j)

                    If j > 0 Then

                        ER = True
                        Exit Sub

                    End If

                    ReDim RisG.M1(AstR)
                    ReDim RisG.M2(AstR)
                    ReDim RisG.V1(AstR)
                    ReDim RisG.V2(AstR)
                    ReDim RisG.N1(AstR)
                    ReDim RisG.N2(AstR)

                    ReDim RisG.fi1(AstR)
                    ReDim RisG.fi2(AstR)
                    ReDim RisG.Delta(AstR)

                    ' CarSoll derives member end actions from the full displacement vector and the
                    ' loads.
                    ProCom.CarSoll(Info.DefTag, TelG.TraRig, NodR, TelG.V, TelG.KV, AstR, TelG.X, TelG.Y,
                                   SezCorr.A, SezCorr.AT, SezCorr.I,
                                   TelG.Easta, TelG.Gasta, TelG.TipoAsta, TelG.Estr, TelG.NT, TelG.K, TelG.B, TelG.TrRig,
                                   TelG.KrMol, TelG.N, CarG.CarAsta, CarG.P, CarG.Fast, CarG.F,
                                   RisG.R, RisG.AzSquil, RisG.AzVel, RisG.AzVfix,
                                   RisG.N1, RisG.V1, RisG.M1, RisG.N2, RisG.V2, RisG.M2, RisG.CarSoll,
                                   dtot)

                    ' Nodal x, y and rotation are read out of R through the numbering in N.
                    ProGen.SpostamentiNodiGen(NodR, TelG.N, RisG.R, RisG.vx, RisG.vy, RisG.rot)

                    TelG.Ris(scar) = RisG

                    TelS.TelG(tel) = TelG

                Next

            Else  '--- analisi sismica con spettro -----------------------------------

                ' Spectrum branch: InputCarSpa stored the mode count and the impalcato masses for
                ' this case.
                nMod_s = CarS.nMod
                nCar_s_3 = 3 * PSZ

                CarS.MoAn = True

                ' Eigen data are sized on all 3*PSZ impalcato unknowns, per-mode data on the
                ' nMod_s modes requested.
                ReDim RegY.EigVal(nCar_s_3)
                ReDim RegY.EigVet(nCar_s_3, nCar_s_3)
                ReDim RegY.T(nMod_s)
                ReDim RegY.Beta(nMod_s)
                ReDim RegY.Omega(nMod_s)
                ReDim RegY.Part(nMod_s)
                ReDim RegY.MasMod(nMod_s)

                ReDim RegY.Forze(nCar_s_3, nMod_s)
                ReDim RegY.Fsx(PSZ, nMod_s)
                ReDim RegY.Fsy(PSZ, nMod_s)
                ReDim RegY.Msz(PSZ, nMod_s)
                ReDim RegY.Rs(nCar_s_3, nMod_s)
                ReDim RegY.Rgrec(nMod_s, nMod_s)

                ReDim Selforz(nMod_s)

                ' Mass matrix on impalcato unknowns. For m = 10, Mro = 2, Xm = 3, Ym = 1: x and y
                ' diagonals 10, rotation diagonal 10*(4 + 9 + 1) = 140, x-rotation coupling -10,
                ' y-rotation coupling 30. With NoRotImp the couplings are left out but the
                ' rotation diagonal is still set.
                ReDim MatrMass(nCar_s_3, nCar_s_3)

                For i = 1 To PSZ

                    iz = i
                    kz = i + PSZ
                    if_ = i + 2 * PSZ

                    MatrMass(iz, iz) = CarS.Mas(i)
                    MatrMass(kz, kz) = CarS.Mas(i)

                    MatrMass(if_, if_) = CarS.Mas(i) * (CarS.Mro(i) ^ 2 + CarS.Xm(i) ^ 2 + CarS.Ym(i) ^ 2)

                    If Not (Info.NoRotImp) Then

                        MatrMass(iz, if_) = -CarS.Mas(i) * CarS.Ym(i)
                        MatrMass(if_, iz) = MatrMass(iz, if_)

                        MatrMass(kz, if_) = CarS.Mas(i) * CarS.Xm(i)
                        MatrMass(if_, kz) = MatrMass(kz, if_)

                    End If

                Next i

                '--- creo composizione modale nel telaio spaziale

                MoAna.AnalisiModale3D(TelS.Klat, MatrMass,
                                      CarS.MassaTot, PSZ,
                                      nMod_s,
                                      CarS.AngSisma,
                                      RegY.EigVal, RegY.EigVet,
                                      RegY.T, RegY.Part, RegY.MasMod,
                                      RegY.Forze, Selforz, ER)

                ' Circular frequencies are the square roots of the eigenvalues AnalisiModale3D
                ' returns.
                For modo = 1 To nMod_s

                    RegY.Omega(modo) = Sqrt(RegY.EigVal(modo))

                Next modo

                modos = 0.0

                For modo = 1 To nMod_s

                    ' Beta is read from the spectrum at the mode's period; Spy scales it by the
                    ' participation factor and 9.81, and dividing by the eigenvalue gives Sad,
                    ' which scales the mode shape into displacements.
                    RegY.Beta(modo) = MoAna.Risposta(RegY.T(modo),
                                                     CarS.Spettro)
                    Spy = RegY.Beta(modo) * RegY.Part(modo) * 9.81
                    Sad = Spy / RegY.EigVal(modo)

                    For i = 1 To PSZ
                        RegY.Fsx(i, modo) = Spy * RegY.Forze(i, modo)
                        RegY.Fsy(i, modo) = Spy * RegY.Forze(i + PSZ, modo)
                        RegY.Msz(i, modo) = Spy * RegY.Forze(i + 2 * PSZ, modo)

                        ' The rotational force comes about the origin; adding Fsx*Ym - Fsy*Xm
                        ' undoes the shift used for static loads, so Msz is the moment about (Xm,
                        ' Ym), the convention InputCarSpa reads.
                        RegY.Msz(i, modo) = RegY.Msz(i, modo) + RegY.Fsx(i, modo) * CarS.Ym(i) -
                                            RegY.Fsy(i, modo) * CarS.Xm(i)

                    Next

                    For ic2 = 1 To nCar_s_3
                        RegY.Rs(ic2, modo) = Sad * RegY.EigVet(ic2, modo)
                    Next

                    ' ModPrinc is the first mode with the largest MasMod; the strict comparison
                    ' keeps the earlier mode on ties.
                    If RegY.MasMod(modo) > modos Then

                        RegY.ModPrinc = modo
                        modos = RegY.MasMod(modo)

                    End If

                Next

                If Info.SovrCQC = True Then

                    ' zita = 0.05, which OutputCoeffCQC prints as 5 %, feeds the CQC coefficients
                    ' in Rgrec.
                    RegY.zita = 0.05

                    MoAna.CoeffInvMod(nMod_s, RegY.Omega, RegY.zita, RegY.Rgrec)

                End If

                ' Stored before the frame loop so each frame can take ModPrinc from
                ' TelS.FMod(scar).
                TelS.FMod(scar) = RegY

                For tel = 1 To TZ

                    TelG = TelS.TelG(tel)

                    ' Frame-level modal record: RMod gets one result set per mode, while the other
                    ' fields are sized to a single slot.
                    ReDim RegG.RMod(nMod_s)

                    ReDim RegG.EigVal(0)
                    ReDim RegG.EigVet(0, 0)
                    ReDim RegG.T(0)
                    ReDim RegG.Omega(0)
                    ReDim RegG.Beta(0)
                    ReDim RegG.Part(0)
                    ReDim RegG.MasMod(0)
                    ReDim RegG.Forze(0, 0)
                    ReDim RegG.FX(0, 0)
                    ReDim RegG.Rgrec(0, 0)

                    RegG.ModPrinc = TelS.FMod(scar).ModPrinc

                    CarG = TelG.Car(scar)

                    ' Each frame's load is marked as modal with nMod_s modes.
                    CarG.MoAn = True
                    CarG.nMod = nMod_s

                    TelS.TelR(tel).Car(scar).MoAn = True

                    RisG = TelG.Ris(scar)

                    NodR = TelG.Nodi
                    AstR = TelG.Aste
                    TraR = TelG.Traversi
                    Ntr = TelG.Ntr
                    Nlat = TelG.Nlat
                    NZ = TelG.NZ
                    SB = TelG.SB

                    ' The reduced loads and the rest of the frame's R are taken once per frame;
                    ' tCornoGra is refreshed again inside the mode loop.
                    ReDim tCornoGra(Nlat)
                    ReDim SpostCarGen(NZ - Nlat)

                    For ic1 = 1 To Nlat

                        tCornoGra(ic1) = RisG.R(ic1)

                    Next ic1

                    For ic1 = Nlat + 1 To NZ

                        SpostCarGen(ic1 - Nlat) = RisG.R(ic1)

                    Next ic1

                    ReDim TelG.FMod(scar).RMod(nMod_s)

                    ' Every result array is re-allocated for each mode, so each mode starts from
                    ' zeroed arrays.
                    For modo = 1 To nMod_s

                        ReDim RisG.ForPia(Nlat)
                        ReDim RisG.SpAs(Ntr)
                        ReDim RisG.SpRe(Ntr)
                        ReDim RisG.AzSquil(NodR, 3)
                        ReDim RisG.R(NZ)
                        ReDim RisG.M1(AstR)
                        ReDim RisG.M2(AstR)
                        ReDim RisG.V1(AstR)
                        ReDim RisG.V2(AstR)
                        ReDim RisG.N1(AstR)
                        ReDim RisG.N2(AstR)
                        ReDim RisG.fi1(AstR)
                        ReDim RisG.fi2(AstR)
                        ReDim RisG.Delta(AstR)
                        ReDim RisG.vx(NodR)
                        ReDim RisG.vy(NodR)
                        ReDim RisG.rot(NodR)

                        ' The mode's impalcato displacements become the global vector; grillage
                        ' entries start at zero.
                        For ic1 = 1 To 3 * PSZ

                            RisS.Rs(ic1) = RegY.Rs(ic1, modo)

                        Next

                        If NumIcogss > 0 Then

                            For ic1 = 3 * PSZ + 1 To 3 * PSZ + NumIcogss

                                RisS.Rs(ic1) = 0

                            Next

                        End If

                        '--- risoluzione del sistema [K] * {S} = {F}

                        If NumIcogss > 0 Then

                            ' With a grillage, RisolveK2 in mode 2 completes the grillage entries
                            ' of Rs from the impalcato displacements before the frame uses them.
                            SolSist.RisolveK2(TelS.Kss, TelS.Ksp, TelS.Kpp, NumIcogss, 2, RisS.Rs, True, j)

                            If j > 0 Then

                                ER = True
                                Exit Sub

                            End If

                        End If

                        ' Spostamenti overwrites tCornoGra with the mode's values, so each mode
                        ' takes it again from the load case's reactions, as the first one does.
                        For ic1 = 1 To Nlat

                            tCornoGra(ic1) = TelG.Ris(scar).R(ic1)

                        Next ic1

                        ' Same order as the static branch: unbalances from the reduced loads, then
                        ' displacements, then corrections from KTT.
                        Squilibri_1(NodR, TraR, Ntr, Nlat, TelG.NI, TelG.PI,
                                    TelG.F_nodo, tCornoGra, CarG.F, RisG.AzSquil)

                        Spostamenti(PSZ, Ntr, Nlat, NZ, SB, TelG.CorTrImp, TelG.CorNoGra,
                                    TelS.Alfa(tel), TelS.X0(tel), TelS.Y0(tel),
                                    TelG.KTT, TelG.KTA, TelG.KAA,
                                    RisS.Rs, tCornoGra, SpostCarGen, RisG.R,
                                    RisG.SpAs, RisG.SpRe, j)

                        If j > 0 Then

                            ER = True
                            Exit Sub

                        End If

                        Squilibri_2(TraR, Ntr, Nlat, TelG.NI, TelG.PI,
                                    TelG.F_nodo, tCornoGra,
                                    TelG.KTT, RisG.AzSquil, RisG.ForPia, j)

                        If j > 0 Then

                            ER = True
                            Exit Sub

                        End If

                        ProCom.CarSoll(Info.DefTag, TelG.TraRig, NodR, TelG.V, TelG.KV, AstR, TelG.X, TelG.Y,
                                       SezCorr.A, SezCorr.AT, SezCorr.I,
                                       TelG.Easta, TelG.Gasta, TelG.TipoAsta, TelG.Estr, TelG.NT, TelG.K, TelG.B, TelG.TrRig,
                                       TelG.KrMol, TelG.N, CarG.CarAsta, CarG.P, CarG.Fast, CarG.F,
                                       RisG.R, RisG.AzSquil, RisG.AzVel, RisG.AzVfix,
                                       RisG.N1, RisG.V1, RisG.M1, RisG.N2, RisG.V2, RisG.M2, RisG.CarSoll,
                                       dtotMod)

                        ProGen.SpostamentiNodiGen(NodR, TelG.N, RisG.R, RisG.vx, RisG.vy, RisG.rot)

                        ' The complete result of this mode is kept in RMod for combination and for
                        ' per-mode printing.
                        RegG.RMod(modo) = RisG

                    Next modo

                    TelG.FMod(scar) = RegG

                    ' SRSS is used unless Info.SovrCQC is set, in which case the combination also
                    ' takes the Rgrec coefficients; either way the combined set becomes the
                    ' frame's result for the case.
                    If Info.SovrCQC = False Then

                        RisG = ProCom.SovrapposizioneSRSS(RegG.RMod, NodR, AstR,
                                                          Ntr, Nlat, NZ, nMod_s, RegY.ModPrinc)

                    Else

                        RisG = ProCom.SovrapposizioneCQC(RegG.RMod, NodR, AstR,
                                                         Ntr, Nlat, NZ, nMod_s, RegY.ModPrinc, RegY.Rgrec)

                    End If

                    TelG.Ris(scar) = RisG

                    TelS.TelG(tel) = TelG

                Next

            End If

            ' RisS holds the static displacements or, in the spectrum case, the impalcato values
            ' of the last mode processed.
            TelS.Ris(scar) = RisS

        Next scar

        '--- calcolo delle sollecitazioni della parte reticolare in telaio

        For tel = 1 To TZ

            If TelS.TipoTel(tel) = "R" Then

                TelS.TelR(tel).nCar = TelS.TelG(tel).nCar

                ' Results of rectangular frames are translated back from their general-frame form
                ' for printing.
                TelRet.ConvRisultatiRet(TelS.TelG(tel), TelS.TelR(tel))

            End If

        Next

    End Sub

    ''' <summary>
    ''' Sets ValTrasc True only when every axial force, shear and moment at both ends of members 1
    ''' to JZ lies within the threshold; it returns at the first value above it. JZ = 0 leaves
    ''' ValTrasc True.
    ''' </summary>
    Sub CarSollTrascur(ByRef SistInt As Boolean,
                       ByRef JZ As Integer,
                       ByRef N1() As Double, ByRef T1() As Double, ByRef M1() As Double,
                       ByRef N2() As Double, ByRef T2() As Double, ByRef M2() As Double,
                       ByRef ValTrasc As Boolean)

        Dim Soglia As Double
        Dim j1 As Integer

        ' SistInt is the flag that switches output headings between kN and t, so the threshold
        ' follows the unit system.
        If SistInt = True Then
            Soglia = 0.005
        Else
            Soglia = 0.05
        End If

        ValTrasc = True

        For j1 = 1 To JZ

            If Math.Abs(N1(j1)) > Soglia Then
                ValTrasc = False
                Exit Sub
            ElseIf Math.Abs(T1(j1)) > Soglia Then
                ValTrasc = False
                Exit Sub
            ElseIf Math.Abs(M1(j1)) > Soglia Then
                ValTrasc = False
                Exit Sub
            ElseIf Math.Abs(N2(j1)) > Soglia Then
                ValTrasc = False
                Exit Sub
            ElseIf Math.Abs(T2(j1)) > Soglia Then
                ValTrasc = False
                Exit Sub
            ElseIf Math.Abs(M2(j1)) > Soglia Then
                ValTrasc = False
                Exit Sub
            End If

        Next

    End Sub

    ''' <summary>
    ''' Rectangular counterpart of CarSollTrascur: beams (bays 1 to RZ - 1), columns (1 to RZ) and,
    ''' when Wnkl is non-zero, foundation beams are checked impalcato by impalcato from PZ down,
    ''' skipping members whose section ProRet.SezioneNulla reports as null. Callers pass the column
    ''' count as RZ and the impalcato count as PZ.
    ''' </summary>
    Sub CarSollTrascurRett(ByRef SistInt As Boolean,
                           ByRef RZ As Integer, ByRef PZ As Integer,
                           ByRef Wnkl As Integer,
                           ByRef NP() As Integer,
                           ByRef NB(,) As Integer, ByRef NR(,) As Integer,
                           ByRef NF() As Integer,
                           ByRef ZA() As Double, ByRef ZI() As Double,
                           ByRef MS(,) As Double, ByRef MD(,) As Double,
                           ByRef TS(,) As Double, ByRef TD(,) As Double,
                           ByRef MP(,) As Double, ByRef MT(,) As Double,
                           ByRef TR(,) As Double, ByRef Sn(,) As Double,
                           ByRef MFS() As Double, ByRef MFD() As Double,
                           ByRef TFS() As Double, ByRef TFD() As Double,
                           ByRef ValTrasc As Boolean)

        Dim Soglia As Double
        Dim nSez As Integer
        Dim r As Integer
        Dim p As Integer
        Dim MaxNumRitPia As Integer

        If SistInt = True Then
            Soglia = 0.005
        Else
            Soglia = 0.05
        End If

        ValTrasc = True

        For p = 1 To RZ - 1

            For r = PZ To 1 Step -1

                nSez = NB(p, r)

                If Not ProRet.SezioneNulla(nSez, ZA, ZI) Then

                    If Math.Abs(MS(p, r)) > Soglia Then
                        ValTrasc = False
                        Exit Sub
                    ElseIf Math.Abs(MD(p, r)) > Soglia Then
                        ValTrasc = False
                        Exit Sub
                    ElseIf Math.Abs(TS(p, r)) > Soglia Then
                        ValTrasc = False
                        Exit Sub
                    ElseIf Math.Abs(TD(p, r)) > Soglia Then
                        ValTrasc = False
                        Exit Sub
                    End If

                End If

            Next

        Next

        For p = 1 To RZ

            For r = PZ To 1 Step -1

                nSez = NR(p, r)

                If Not ProRet.SezioneNulla(nSez, ZA, ZI) Then

                    If Math.Abs(MT(p, r)) > Soglia Then
                        ValTrasc = False
                        Exit Sub
                    ElseIf Math.Abs(MP(p, r)) > Soglia Then
                        ValTrasc = False
                        Exit Sub
                    ElseIf Math.Abs(TR(p, r)) > Soglia Then
                        ValTrasc = False
                        Exit Sub
                    ElseIf Math.Abs(Sn(p, r)) > Soglia Then
                        ValTrasc = False
                        Exit Sub
                    End If

                End If

            Next

        Next

        '--- controllo delle caratteristiche agenti in fondazione

        If Wnkl <> 0 Then

            MaxNumRitPia = RZ

            ' Foundation arrays are indexed from 0, so this loop covers RZ + 1 entries.
            For r = 0 To MaxNumRitPia

                nSez = NF(r)

                If Not ProRet.SezioneNulla(nSez, ZA, ZI) Then

                    If Math.Abs(MFS(r)) > Soglia Then
                        ValTrasc = False
                        Exit Sub
                    ElseIf Math.Abs(MFD(r)) > Soglia Then
                        ValTrasc = False
                        Exit Sub
                    ElseIf Math.Abs(TFS(r)) > Soglia Then
                        ValTrasc = False
                        Exit Sub
                    ElseIf Math.Abs(TFD(r)) > Soglia Then
                        ValTrasc = False
                        Exit Sub
                    End If

                End If

            Next

        End If

    End Sub

    ''' <summary>
    ''' Builds two lookup tables for FormaMatSpa and the load phase: CorTrImp lists, in traverso
    ''' order, the impalcato of each traverso with a positive entry in PI; CorNoGra gives, for each
    ''' foundation node, the slot of its pillar in PilGr. For PI = {2, 0, 3}: CorTrImp = {2, 3}.
    ''' </summary>
    Sub CorrispondenzaPiaSpa(ByVal KZ As Integer,
                             ByVal NodFond As Integer,
                             ByVal PI() As Integer,
                             ByVal F_pil() As Integer,
                             ByVal PilGr() As Integer,
                             ByRef CorTrImp() As Integer,
                             ByRef CorNoGra() As Integer,
                             ByRef ER As Integer)

        Dim p As Short
        Dim c As Short

        c = 0

        For p = 1 To KZ

            If PI(p) > 0 Then

                c = c + 1

                ' CorTrImp grows one slot per tied traverso; when no traverso is tied it is left
                ' as passed in.
                ReDim Preserve CorTrImp(c)
                CorTrImp(c) = PI(p)

            End If
        Next

        ReDim CorNoGra(NodFond)

        For p = 1 To NodFond

            ' A result of 0 from Funzioni.Cerca is treated as not found, and the run stops with ER
            ' = 1.
            c = Funzioni.Cerca(F_pil(p), PilGr)

            If c = 0 Then
                MsgBox("Esecuzione interrotta: Mancata corrispondenza tra nodi in fondazione del telaio e del graticcio",
                       MsgBoxStyle.Exclamation,
                       "Errore interno in FormaMatSpa")
                ER = 1
                Exit Sub
            Else

                CorNoGra(p) = c

            End If

        Next

    End Sub

    ''' <summary>
    ''' Adds one frame's lateral stiffness into the global matrices. Each tied traverso moves along
    ''' the frame direction (cos, sin) with lever arm X0*sin - Y0*cos, so KTT(i, j) enters the x, y
    ''' and rotation rows of impalcati CorTrImp(i) and CorTrImp(j) multiplied by products of those
    ''' factors; grillage unknowns go to Ksp and Kpp at their CorNoGra slots.
    ''' </summary>
    Sub FormaMatSpa(ByVal TelG As TelaioGen,
                    ByVal TelS As TelaioSpa,
                    ByVal T As Int16,
                    ByVal NoRotImp As Boolean,
                    ByVal KTT(,) As Double,
                    ByRef Kss(,) As Double,
                    ByRef Ksp(,) As Double,
                    ByRef Kpp(,) As Double,
                    ByRef ER As Int32)

        Dim NodR As Int16
        Dim TraR As Int16

        Dim PI As Int16
        Dim nCar_s As Int16
        Dim nCar_g As Int16

        Dim Alfa_r As Double

        Dim i As Int16
        Dim j As Int16
        Dim i_s As Int16
        Dim j_s As Int16
        Dim i_v As Int16
        Dim j_v As Int16
        Dim i_r As Int16
        Dim j_r As Int16

        Dim e As Double
        Dim G As Double
        Dim X0_Y0_Seno As Double

        Dim Kssis As Double
        Dim Kssiv As Double
        Dim Kssir As Double
        Dim Kssvs As Double
        Dim Kssvv As Double
        Dim Kssvr As Double

        ' nCar_s is the frame's Nlat and nCar_g its Ntr; NodR here holds PSZ, the offset between
        ' the x, y and rotation blocks.
        TraR = TelG.Traversi
        nCar_s = TelG.Nlat
        nCar_g = TelG.Ntr

        PI = TelS.PilZ

        NodR = TelS.PSZ

        Alfa_r = TelS.Alfa(T) * Math.PI / 180

        e = Cos(Alfa_r)
        G = Sin(Alfa_r)

        X0_Y0_Seno = TelS.X0(T) * G - TelS.Y0(T) * e

        For i = 1 To nCar_g

            i_s = TelG.CorTrImp(i)
            i_v = i_s + NodR
            i_r = i_v + NodR

            For j = 1 To nCar_g

                j_s = TelG.CorTrImp(j)
                j_v = j_s + NodR
                j_r = j_v + NodR

                ' Factors for KTT(i, j): xx e², xy G·e, x-rot arm·e, yy G², y-rot arm·G, rot-rot
                ' arm². For Alfa = 0 and Y0 = 3 only xx = k, x-rot = -3k and rot-rot = 9k are
                ' non-zero.
                Kssis = KTT(i, j) * e ^ 2
                Kssiv = KTT(i, j) * G * e
                Kssir = KTT(i, j) * X0_Y0_Seno * e
                Kssvs = KTT(i, j) * G ^ 2
                Kssvv = KTT(i, j) * X0_Y0_Seno * G
                Kssvr = KTT(i, j) * X0_Y0_Seno ^ 2

                Kss(i_s, j_s) = Kss(i_s, j_s) + Kssis
                Kss(i_v, j_v) = Kss(i_v, j_v) + Kssvs
                Kss(i_r, j_r) = Kss(i_r, j_r) + Kssvr

                ' With NoRotImp only the three diagonal blocks are added, so the x-y coupling is
                ' dropped as well.
                If NoRotImp = False Then

                    Kss(i_s, j_v) = Kss(i_s, j_v) + Kssiv
                    Kss(i_v, j_s) = Kss(i_v, j_s) + Kssiv
                    Kss(i_s, j_r) = Kss(i_s, j_r) + Kssir
                    Kss(i_r, j_s) = Kss(i_r, j_s) + Kssir
                    Kss(i_v, j_r) = Kss(i_v, j_r) + Kssvv
                    Kss(i_r, j_v) = Kss(i_r, j_v) + Kssvv

                End If

            Next

        Next

        ' Only frames with grillage unknowns (Nlat greater than Ntr) touch Ksp and Kpp.
        If nCar_s <> nCar_g Then

            For i = 1 To nCar_g

                For j_s = nCar_g + 1 To nCar_s

                    i_s = TelG.CorTrImp(i)
                    i_v = i_s + NodR
                    i_r = i_v + NodR

                    j = TelG.CorNoGra(j_s - nCar_g)

                    ' Coupling between impalcato rows and grillage slot j uses the same direction
                    ' factors; Kpp below receives the grillage block of KTT unchanged.
                    Ksp(i_s, j) = Ksp(i_s, j) + KTT(i, j_s) * Cos(Alfa_r)
                    Ksp(i_v, j) = Ksp(i_v, j) + KTT(i, j_s) * Sin(Alfa_r)
                    Ksp(i_r, j) = Ksp(i_r, j) + KTT(i, j_s) * X0_Y0_Seno

                Next

            Next

            For i_s = nCar_g + 1 To nCar_s

                For j_s = nCar_g + 1 To nCar_s

                    i = TelG.CorNoGra(i_s - nCar_g)
                    j = TelG.CorNoGra(j_s - nCar_g)

                    Kpp(i, j) = Kpp(i, j) + KTT(i_s, j_s)

                Next

            Next

        End If

    End Sub

    ''' <summary>
    ''' Reads the impalcato part of a load case. ICS = 1 means static forces, ICS &gt; 1 a spectrum
    ''' analysis with ICS modes, and 0 nothing, which leaves the arrays, MoAn and nMod untouched.
    ''' ICT is only read and echoed here. Impalcato data are listed from the top, PSZ, down to 1.
    ''' </summary>
    Sub InputCarSpa(ByRef tInp As Testo, ByRef tEco As Testo,
                    ByRef ICS As Integer, ByRef ICT As Integer,
                    ByRef MoAn As Boolean, ByRef nMod As Integer,
                    ByVal PSZ As Integer,
                    ByRef Xm() As Double, ByRef Ym() As Double,
                    ByRef Fsx() As Double, ByRef Fsy() As Double, ByRef Msz() As Double,
                    ByRef Mas() As Double, ByRef Mro() As Double,
                    ByRef MassaTot As Double, ByRef AngSisma As Double,
                    ByRef Spettro As DatiSpettro,
                    ByRef ER As Integer)

        Dim j As Integer
        Dim Angolo$

        '--- esistenza del carico (1) oppure no (0) sullo schema spaziale

        ICS = Val(InpOut.PrelevaStringa(tInp, ER))

        EcoDati(tEco,
                "'--- indice di esistenza carichi " &
                "sullo schema spaziale: " & ICS, ER)

        '--- esistenza del carico (1) oppure no (0) sui singoli telai

        ICT = Val(InpOut.PrelevaStringa(tInp, ER))

        EcoDati(tEco,
                "'--- indice di esistenza carichi " &
                "sui singoli telai: " & ICT, ER)

        If ICS = 1 Then
            '--- caricamento statico

            MoAn = False
            nMod = 0

            ' Arrays are re-allocated for each case, so values from a previous case are discarded.
            ReDim Xm(PSZ)
            ReDim Ym(PSZ)

            ReDim Fsx(PSZ)
            ReDim Fsy(PSZ)
            ReDim Msz(PSZ)

            For j = PSZ To 1 Step -1

                Xm(j) = Val(InpOut.PrelevaStringa(tInp, ER))
                Ym(j) = Val(InpOut.PrelevaStringa(tInp, ER))

                Fsx(j) = Val(InpOut.PrelevaStringa(tInp, ER))
                Fsy(j) = Val(InpOut.PrelevaStringa(tInp, ER))
                Msz(j) = Val(InpOut.PrelevaStringa(tInp, ER))

                EcoDati(tEco,
                        "'--- impalcato " & j, ER)

                EcoDati(tEco,
                        "'---   x0 = " & Xm(j) &
                        "   y0 = " & Ym(j) &
                        "   Fx = " & Fsx(j) &
                        "   Fy = " & Fsy(j) &
                        "   M = " & Msz(j), ER)

            Next

        ElseIf ICS > 1 Then

            '--- carico con analisi Modale: ICS indica il numero di modi ------

            MoAn = True
            ' The ICS value doubles as the mode count: ICS = 4 asks for four modes.
            nMod = ICS

            EcoDati(tEco,
                    "'--- richiesta analisi modale, " &
                    "con uso di " & ICS & "modi", ER)

            ' MassaTot sums the impalcato masses and is passed on to the modal analysis.
            MassaTot = 0.0

            '--- lettura giacenze, masse e raggi d'inerzia

            ReDim Xm(PSZ)
            ReDim Ym(PSZ)
            ReDim Mas(PSZ)
            ReDim Mro(PSZ)

            For j = PSZ To 1 Step -1

                Xm(j) = Val(InpOut.PrelevaStringa(tInp, ER))
                Ym(j) = Val(InpOut.PrelevaStringa(tInp, ER))
                Mas(j) = Val(InpOut.PrelevaStringa(tInp, ER))
                Mro(j) = Val(InpOut.PrelevaStringa(tInp, ER))

                EcoDati(tEco,
                        "'--- impalcato " & j, ER)

                EcoDati(tEco,
                        "'---   x0 = " & Xm(j) &
                        "   y0 = " & Ym(j) &
                        " Massa = " & Mas(j) &
                        "   rho = " & Mro(j), ER)

                MassaTot = MassaTot + Mas(j)

            Next

            Angolo$ = UCase(InpOut.PrelevaStringa(tInp, ER))

            EcoDati(tEco,
                    "'--- Direzione (o angolo) sisma = " & Angolo$, ER)

            ' Direction token: "X" is 0 degrees, "Y" 90, anything else is read as degrees through
            ' Val, so a non-numeric token gives 0.
            If Angolo$ = "X" Then
                AngSisma = 0.0
            ElseIf Angolo$ = "Y" Then
                AngSisma = 90
            Else
                AngSisma = Val(Angolo$)
            End If

            '--- lettura dello spettro di risposta al sisma

            MoAna.InputSpettro(tInp, tEco, False, Spettro, ER)

            If ER = -1 Then
                Exit Sub
            End If

        End If

    End Sub

    ''' <summary>
    ''' Reads, for each of the KZ traversi, the impalcato it belongs to. Accepted values run from 0
    ''' to PSZ, 0 meaning not tied; the first value out of range is echoed and then stops the read
    ''' with ER = 1.
    ''' </summary>
    Sub InputCorrispTravImp(ByRef tInp As Testo, ByRef tEco As Testo,
                            ByVal KZ As Integer,
                            ByVal PSZ As Integer, ByRef PI() As Integer,
                            ByRef ER As Integer)

        Dim p As Short

        For p = 1 To KZ

            PI(p) = Val(InpOut.PrelevaStringa(tInp, ER))

            EcoDati(tEco,
                    "'--- traverso " & p &
                    " appartenente all'impalcato " & PI(p), ER)

            If (PI(p) < 0) Or (PI(p) > PSZ) Then

                MsgBox("Esecuzione interrotta: Il numero d'ordine " &
                       Str(PI(p)) &
                       "dell'impalcato corrispondente al traverso " &
                       Str(p) &
                       " non è accettabile",
                       MsgBoxStyle.Exclamation,
                       "Errore durante il controllo dei dati")
                ER = 1
                Exit Sub
            End If

        Next

    End Sub

    ''' <summary>
    ''' Reads NodFond pairs: the frame node, then the grillage pillar it rests on. The caller must
    ''' have sized both arrays to NodFond.
    ''' </summary>
    Sub InputNodFond(ByRef tInp As Testo, ByRef tEco As Testo,
                     ByVal NodFond As Integer,
                     ByRef nodo() As Integer, ByRef pil() As Integer,
                     ByRef ER As Integer)

        Dim p As Integer

        For p = 1 To NodFond

            nodo(p) = Val(InpOut.PrelevaStringa(tInp, ER))

            pil(p) = Val(InpOut.PrelevaStringa(tInp, ER))

            EcoDati(tEco,
                    "'--- il nodo " &
                    Str(nodo(p)) &
                    "è il piede del ritto N° " &
                    Str(pil(p)), ER)

        Next

    End Sub

    ''' <summary>
    ''' Reads how many frame nodes rest on the grillage; the caller sizes F_nodo, F_pil and F_spo
    ''' from this value.
    ''' </summary>
    Sub InputNumNodFond(ByRef tInp As Testo, ByRef tEco As Testo,
                        ByRef NodFond As Integer,
                        ByRef ER As Integer)

        NodFond = Val(InpOut.PrelevaStringa(tInp, ER))

        EcoDati(tEco,
                "'--- nodi appartenenti " &
                "al graticcio di fondazione: " & NodFond, ER)

    End Sub

    ''' <summary>
    ''' Reads the frame count TZ and the impalcato count PSZ, in that order.
    ''' </summary>
    Sub InputIndSpa1(ByRef tInp As Testo, ByRef tEco As Testo,
                     ByRef TZ As Integer,
                     ByRef PSZ As Integer,
                     ByRef ER As Integer)

        TZ = Val(InpOut.PrelevaStringa(tInp, ER))
        PSZ = Val(InpOut.PrelevaStringa(tInp, ER))

        EcoDati(tEco,
                "'--- numero di telai: " & TZ, ER)

        EcoDati(tEco,
                "'--- numero di impalcati: " & PSZ, ER)

    End Sub

    ''' <summary>
    ''' Reads the grillage node count, which inputs older than version 3 may omit. From version 3
    ''' the token is always the count; earlier, "G" or "R" is already the first frame type, so PilZ
    ''' is 0 and RigaCorr steps back for InputPosTelai. For version "2.5": "12" gives 12, "R" gives
    ''' 0.
    ''' </summary>
    Sub InputIndSpa2(ByRef tInp As Testo, ByRef tEco As Testo,
                     ByVal Vers As String,
                     ByRef PilZ As Integer,
                     ByRef ER As Integer)

        Dim Esite As Boolean

        Dim s As String

        s = UCase(InpOut.PrelevaStringa(tInp, ER))

        If (Val(Vers) >= 3) Or
           ((s <> "G") And (s <> "R")) Then

            Esite = True

        Else

            Esite = False

        End If

        If Esite = True Then

            PilZ = Val(s)

            EcoDati(tEco,
                    "'--- numero di nodi del graticcio " &
                    "di travi di fondazione " & PilZ, ER)

        Else
            PilZ = 0

            tInp.RigaCorr = tInp.RigaCorr - 1
        End If

    End Sub

    ''' <summary>
    ''' For each frame reads type code, origin X0 and Y0, and direction; TelRet becomes True if any
    ''' frame is rectangular. The type is checked after echoing, so an invalid code appears in the
    ''' echo before the run stops with ER = 1.
    ''' </summary>
    Sub InputPosTelai(ByRef tInp As Testo, ByRef tEco As Testo,
                      ByRef TZ As Integer,
                      ByRef TelRet As Boolean,
                      ByRef TipoTel() As String,
                      ByRef X0() As Double, ByRef Y0() As Double,
                      ByRef Alfa() As Double,
                      ByRef ER As Integer)

        Dim s As String
        Dim j As Integer

        TelRet = False

        For j = 1 To TZ

            EcoDati(tEco,
                    "'--- Telaio: " & j,
                    ER)

            TipoTel(j) = UCase(InpOut.PrelevaStringa(tInp, ER))

            X0(j) = Val(InpOut.PrelevaStringa(tInp, ER))
            Y0(j) = Val(InpOut.PrelevaStringa(tInp, ER))

            s = UCase(InpOut.PrelevaStringa(tInp, ER))

            If TipoTel(j) = "R" Then TelRet = True

            ' Same direction convention as InputCarSpa: "X" 0 degrees, "Y" 90, otherwise Val of
            ' the token.
            If s = "X" Then
                Alfa(j) = 0.0
            ElseIf s = "Y" Then
                Alfa(j) = 90
            Else
                Alfa(j) = Val(s)
            End If

            EcoDati(tEco,
                    "'---    Tipo: " & TipoTel(j) &
                    "   x = " & X0(j) &
                    "   y = " & Y0(j) &
                    "   Direzione (o angolo) = " & s, ER)

            If (TipoTel(j) <> "G") And
               (TipoTel(j) <> "R") Then

                MsgBox("Esecuzione interrotta: Il codice " &
                       TipoTel(j) &
                       " che identifica la tipologia del telaio " &
                       Str(j) &
                       " non è ammissibile",
                       MsgBoxStyle.Exclamation,
                       "Errore durante l'esecuzione del calcolo")

                ER = 1
                Exit Sub

            End If

        Next

    End Sub

    ''' <summary>
    ''' Appends to PilGr the pillar numbers in F_pil that are not there yet. Filled slots are
    ''' counted from the first -1; with none all PilZ are filled. For PilZ = 4, PilGr = {7, 9, -1,
    ''' -1}, F_pil = {9, 11}: 9 is found, 11 goes into slot 3. An append beyond PilZ stops with ER =
    ''' 1.
    ''' </summary>
    Sub InserisciNodiGraticcio(ByVal NodFond As Int16,
                               ByVal F_pil() As Integer,
                               ByVal PilZ As Integer,
                               ByRef PilGr() As Integer,
                               ByRef ER As Integer)

        Dim i As Int16
        Dim np As Int16
        Dim NumNoGra As Int16

        If PilZ = 0 Then

            Exit Sub

        Else

            np = Funzioni.Cerca(-1, PilGr)

            If np = 0 Then
                NumNoGra = PilZ
            Else
                NumNoGra = np - 1
            End If

            For i = 1 To NodFond

                np = Funzioni.Cerca(F_pil(i), PilGr)

                If np = 0 Then

                    If NumNoGra < PilZ Then

                        NumNoGra = NumNoGra + 1

                        PilGr(NumNoGra) = F_pil(i)

                    Else

                        MsgBox("Esecuzione interrotta: I pilastri appartenenti al graticcio sono più di quanto indicato",
                               MsgBoxStyle.Exclamation,
                               "Errore durante la lettura dati")

                        ER = 1
                        Exit Sub

                    End If

                End If

            Next

        End If

    End Sub

    ''' <summary>
    ''' Prints the CQC header, zita as a percentage (0.05 shows as 5.00 %), the frequencies on one
    ''' row and the nMod x nMod Rgrec matrix, labelled on its first row only.
    ''' </summary>
    Sub OutputCoeffCQC(ByRef Txt As Testo,
                       ByVal nMod As Integer,
                       ByVal Omega() As Double,
                       ByVal zita As Double,
                       ByVal Rgrec(,) As Double)

        Dim riga As String
        Dim i As Short
        Dim r As Short

        AggiungiRiga(Txt,
                     "Sovrapposizione modale effettuata col metodo CQC")

        AggiungiRiga(Txt, "")

        AggiungiRiga(Txt,
                     NumFormat("smorzamento  = ###.## %", zita * 100))

        riga = "omega =       "

        For i = 1 To nMod

            riga = riga & NumFormat("####.##", Omega(i))

        Next

        AggiungiRiga(Txt, riga)

        For i = 1 To nMod

            If i = 1 Then

                riga = "coefficienti ="

            Else

                riga = "              "

            End If

            For r = 1 To nMod

                riga = riga &
                       NumFormat("###.###",
                                 Rgrec(i, r))

            Next

            AggiungiRiga(Txt, riga)

        Next

    End Sub

    ''' <summary>
    ''' Prints impalcato forces from PSZ down to 1, with kN headings and formats when SistInt is
    ''' True and t headings otherwise.
    ''' </summary>
    Sub OutputForzeSpa(ByRef Txt As Testo,
                       ByRef SistInt As Boolean,
                       ByRef PSZ As Integer,
                       ByRef Xm() As Double, ByRef Ym() As Double,
                       ByRef Fsx() As Double, ByRef Fsy() As Double, ByRef Msz() As Double)

        Dim j As Integer

        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "CARICHI AGENTI SULL'INSIEME SPAZIALE")
        AggiungiRiga(Txt, "")

        Dim riga As String

        riga = "Impalcato   Xm (m)     Ym (m)     "

        If SistInt Then

            AggiungiRiga(Txt,
                         riga & "Fx (kN)    Fy (kN)    Mz (kNm)")

        Else

            AggiungiRiga(Txt,
                         riga & "Fx (t)     Fy (t)     Mz (tm)")

        End If

        AggiungiRiga(Txt, "")

        For j = PSZ To 1 Step -1

            riga = NumFormat("   ###     ", j) &
                   NumFormat("###.##     ", Xm(j)) &
                   NumFormat("###.##", Ym(j))

            If SistInt Then

                riga = riga &
                       NumFormat("    #####.##   ", Fsx(j)) &
                       NumFormat("#####.##   ", Fsy(j)) &
                       NumFormat("######.##", Msz(j))

            Else

                riga = riga &
                       NumFormat("   ####.###   ", Fsx(j)) &
                       NumFormat("####.##   ", Fsy(j)) &
                       NumFormat("#####.###", Msz(j))

            End If

            AggiungiRiga(Txt, riga)

        Next

    End Sub

    ''' <summary>
    ''' Appends a fixed set of modelling notes; each flag chooses which sentences appear. TelVCed
    ''' and TelWnkl are the flags gathered by StampaRisultTelG and StampaRisultTelR across frames.
    ''' </summary>
    Sub OutputIpotesi(ByRef Txt As Testo,
                      ByVal TelRet As Boolean,
                      ByVal DefEst As Boolean,
                      ByVal DefTag As Boolean,
                      ByVal TelVCed As Boolean,
                      ByVal TelWnkl As Boolean,
                      ByVal NoRotImp As Boolean)

        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "Il calcolo e' stato eseguito :")
        AggiungiRiga(Txt,
                     "- trascurando l'interazione tra aste di telai distinti che incidono")
        AggiungiRiga(Txt, "  in uno stesso punto nodale")

        If (TelRet = True) And (DefEst = False) Then

            AggiungiRiga(Txt,
                         "- trascurando la deformazione estensionale dei pilastri")
            AggiungiRiga(Txt,
                         "  di telai a maglie rettangolari o trapezie")

        Else

            AggiungiRiga(Txt,
                         "- tenendo conto della deformazione estensionale delle aste")

        End If

        If DefTag = True Then

            AggiungiRiga(Txt,
                         "- tenendo conto della deformazione a taglio delle aste")

            If TelWnkl = True Then

                AggiungiRiga(Txt,
                             "- trascurando la deformazione a taglio delle aste su suolo alla Winkler")

            End If

        Else

            AggiungiRiga(Txt,
                         "- trascurando la deformazione a taglio delle aste")

        End If

        If NoRotImp = True Then

            AggiungiRiga(Txt,
                         "- impedendo la rotazione degli impalcati")

        End If

        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "Attenzione:")
        AggiungiRiga(Txt,
                     "- l'effettivo sforzo normale in ciascun pilastro dello schema spaziale")
        AggiungiRiga(Txt,
                     "  deve essere valutato  come somma  degli sforzi normali dei telai cui")
        AggiungiRiga(Txt,
                     "  esso appartiene")

        If (TelVCed = True) Or
           (TelWnkl = True) Then

            AggiungiRiga(Txt,
                         "- la correttezza dei risultati ottenuti  potrebbe essere inficiata  da")
            AggiungiRiga(Txt,
                         "  cedimenti differenziali  dovuti alla presenza di  vincoli cedevoli o")
            AggiungiRiga(Txt,
                         "  travi di fondazione")

        End If

        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "")

    End Sub

    ''' <summary>
    ''' Prints the position, mass and Mro of each impalcato, top down.
    ''' </summary>
    Sub OutputMasseSpa(ByRef Txt As Testo,
                       ByRef PSZ As Integer,
                       ByRef Xm() As Double,
                       ByRef Ym() As Double,
                       ByRef Mas() As Double,
                       ByRef Mro() As Double)

        Dim j As Integer

        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "MASSE DISPOSTE SUGLI IMPLACATI")
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt,
                     "Impalcato   Xm (m)     Ym (m)      massa (t)     rho (m)")
        AggiungiRiga(Txt, "")

        For j = PSZ To 1 Step -1

            AggiungiRiga(Txt,
                         NumFormat("   ###     ", j) &
                         NumFormat("###.##     ", Xm(j)) &
                         NumFormat("###.##", Ym(j)) &
                         NumFormat("       ####.###      ", Mas(j)) &
                         NumFormat("###.##", Mro(j)))

        Next

    End Sub

    ''' <summary>
    ''' Prints one row per frame with type, origin and angle in degrees.
    ''' </summary>
    Sub OutputPosTelai(ByRef Txt As Testo, ByVal TZ As Integer,
                       ByRef TipoTel() As String,
                       ByRef X0() As Double,
                       ByRef Y0() As Double,
                       ByRef Alfa() As Double)

        Dim j As Integer

        AggiungiRiga(Txt, "DATI GEOMETRICI DELL'INSIEME SPAZIALE")
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt,
                     "telaio   tipo    x (m)     y (m)   angolo (gradi)")
        AggiungiRiga(Txt, "")

        For j = 1 To TZ

            AggiungiRiga(Txt,
                         NumFormat(" ###       ", j) &
                         TipoTel(j) &
                         NumFormat("   ###.##     ", X0(j)) &
                         NumFormat("###.##       ", Y0(j)) &
                         NumFormat("####.##", Alfa(j)))

        Next

    End Sub

    ''' <summary>
    ''' Prints traverso displacements in mm (values times 1000), top down. When Ntr equals KZ, SpAs
    ''' and SpRe are indexed by traverso; otherwise only tied traversi print, with ks counting down
    ''' from Ntr. For KZ = 3, PI = {1, 0, 2}, Ntr = 2: traverso 3 prints SpAs(2), 2 is skipped, 1
    ''' prints SpAs(1).
    ''' </summary>
    Sub OutputSpoOrizG(ByRef Txt As Testo,
                       ByVal Ntr As Integer, ByVal KZ As Integer,
                       ByVal PI() As Integer,
                       ByRef SpAs() As Double, ByRef SpRe() As Double)

        Dim k As Integer
        Dim ks As Integer

        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt,
                     "SPOSTAMENTO ORIZZONTALE DEI TRAVERSI")
        AggiungiRiga(Txt, "")

        If Ntr = KZ Then

            '--- output con distinzione tra spostamento assoluto e relativo

            AggiungiRiga(Txt,
                         " traverso      spostamento      spostamento")
            AggiungiRiga(Txt,
                         "              assoluto (mm)    relativo (mm)")
            AggiungiRiga(Txt, "")

            For k = KZ To 1 Step -1

                AggiungiRiga(Txt,
                             NumFormat("   ##          ", k) &
                             NumFormat("####.###         ", 1000 * SpAs(k)) &
                             NumFormat("####.###", 1000 * SpRe(k)))

            Next

        Else

            '--- output senza distinzione tra spostamento assoluto e relativo

            AggiungiRiga(Txt,
                         " traverso      spostamento")
            AggiungiRiga(Txt,
                         "                   (mm)")
            AggiungiRiga(Txt, "")

            ks = Ntr

            For k = KZ To 1 Step -1

                If PI(k) > 0 Then

                    AggiungiRiga(Txt,
                                 NumFormat("   ##          ", k) &
                                 NumFormat("####.###         ", 1000 * SpAs(ks)))

                    ks = ks - 1

                End If

            Next

        End If

    End Sub

    ''' <summary>
    ''' Prints each impalcato's x, y and rotation entries of Rs times 1000, top down, reading the
    ''' blocks at offsets 0, PSZ and 2*PSZ.
    ''' </summary>
    Sub OutputSpostSpa(ByRef Txt As Testo,
                       ByRef PSZ As Integer,
                       ByRef Rs() As Double)

        Dim j As Integer

        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt,
                     "COMPONENTI DI MOVIMENTO DEGLI IMPALCATI")
        AggiungiRiga(Txt, "")

        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt,
                     "Impalcato     Vx (mm)      Vy (mm)    rotaz.x1000")
        AggiungiRiga(Txt, "")

        For j = PSZ To 1 Step -1

            AggiungiRiga(Txt,
                         NumFormat("   ##  ", j) &
                         NumFormat("     ####.###", 1000 * Rs(j)) &
                         NumFormat("     ####.###", 1000 * Rs(j + PSZ)) &
                         NumFormat("     ####.###", 1000 * Rs(j + 2 * PSZ)))

        Next

    End Sub

    ''' <summary>
    ''' Turns the global displacement vector Rs into one frame's displacements. Each tied lateral
    ''' unknown is its impalcato's x, y and rotation projected on the frame direction, each grillage
    ''' unknown is copied from its slot, and RisolveK2 in mode 2 completes R from these and the
    ''' reduced loads in Ra. Rt is overwritten, which Squilibri_2 depends on.
    ''' </summary>
    Sub Spostamenti(ByVal PSZ As Integer,
                    ByVal Ntr As Integer, ByVal Nlat As Integer,
                    ByVal NZ As Integer, ByVal SB As Integer,
                    ByVal CorTrImp() As Integer,
                    ByVal CorNoGra() As Integer,
                    ByVal Alfa As Double, ByVal X0 As Double,
                    ByVal Y0 As Double,
                    ByVal KTT(,) As Double,
                    ByVal KTA(,) As Double,
                    ByVal KAA(,) As Double,
                    ByVal Rs() As Double,
                    ByRef Rt() As Double,
                    ByRef Ra() As Double,
                    ByRef R() As Double,
                    ByRef SpAs() As Double, ByRef SpRe() As Double,
                    ByRef ErCod As Integer)

        Dim Alfa_Rad As Double
        Dim e As Double
        Dim G As Double
        Dim X0_Y0_seno As Double
        Dim i As Short, j As Short
        Dim iz As Short, kz As Short, if_ As Short

        Alfa_Rad = Alfa * Math.PI / 180
        e = Cos(Alfa_Rad)
        G = Sin(Alfa_Rad)
        X0_Y0_seno = X0 * G - Y0 * e

        Matrix.AzzeraVet(Rt)

        For i = 1 To Ntr
            j = CorTrImp(i)
            kz = j + PSZ
            if_ = kz + PSZ
            ' For Alfa = 0 and Y0 = 3: Rt = x - 3·rotation, the same factors FormaMatSpa used,
            ' applied the other way round.
            Rt(i) = Rs(j) * e + Rs(kz) * G + Rs(if_) * X0_Y0_seno
        Next i

        For i = Ntr + 1 To Nlat
            iz = CorNoGra(i - Ntr) + 3 * PSZ
            Rt(i) = Rs(iz)
        Next i

        ' R is rebuilt as Rt at positions 1..Nlat followed by Ra from Nlat + 1.
        Matrix.InserVet(Rt, R, 1, ErCod)

        Matrix.InserVet(Ra, R, Nlat + 1, ErCod)

        SolSist.RisolveK2(KTT, KTA, KAA, SB, 2, R, True, ErCod)

        ' SpAs gets absolute and SpRe relative traverso shifts; for the first traverso the
        ' previous value is R(0).
        For i = 1 To Ntr
            SpAs(i) = R(i)
            SpRe(i) = (R(i) - R(i - 1))
        Next i

    End Sub

    ''' <summary>
    ''' Starts the unbalance table SqF (IZ nodes, 3 components, zeroed). For each tied traverso, its
    ''' first node in NI gets F in component 1 minus the k-th reduced load; each grillage unknown NL
    ''' + 1..NG gives foundation node F_nodo(m - NL) F minus Rt(m) in component 2. Callers pass Ntr
    ''' as NL and Nlat as NG.
    ''' </summary>
    Sub Squilibri_1(ByVal IZ As Integer, ByVal KZ As Integer,
                    ByVal NL As Integer, ByVal NG As Integer,
                    ByVal NI() As Integer,
                    ByVal PI() As Integer,
                    ByVal F_nodo() As Integer,
                    ByVal Rt() As Double,
                    ByRef F(,) As Double, ByRef SqF(,) As Double)

        ReDim SqF(IZ, 3)

        Dim i As Short
        Dim k As Short
        Dim m As Short

        i = 0
        k = 0

        ' NI walk: i moves to the first node of traverso m, then the Do loop runs i up to its 0
        ' separator. For NI = {5, 6, 0, 8, 0}, traverso 1 uses node 5 and stops on the first 0,
        ' traverso 2 uses node 8.
        For m = 1 To KZ

            i = i + 1

            If PI(m) > 0 Then

                k = k + 1
                SqF(NI(i), 1) = F(NI(i), 1) - Rt(k)

            End If

            Do
                i = i + 1

            Loop While NI(i) <> 0

        Next

        For m = NL + 1 To NG
            SqF(F_nodo(m - NL), 2) = F(F_nodo(m - NL), 2) - Rt(m)
        Next

    End Sub

    ''' <summary>
    ''' Finishes the unbalances: KTT times the lateral displacements Rt is added to the entries
    ''' Squilibri_1 set, and Forza(j) becomes the sum over all nodes of the j-th tied traverso of
    ''' component 1 of F after that addition. Entries Ntr + 1 to NG of Forza stay zero.
    ''' </summary>
    Sub Squilibri_2(ByVal KZ As Integer,
                    ByVal NL As Integer, ByVal NG As Integer,
                    ByVal NI() As Integer,
                    ByVal PI() As Integer,
                    ByVal F_nodo() As Integer,
                    ByVal Rt() As Double,
                    ByVal KTT(,) As Double,
                    ByRef F(,) As Double, ByRef Forza() As Double,
                    ByRef ErCod As Integer)

        Dim i As Int16
        Dim j As Int16
        Dim k As Int16
        Dim VetTempF(NG) As Double

        ReDim Forza(NG)

        Matrix.ProdottoMatVet(KTT, Rt, VetTempF, ErCod)

        i = 0

        For k = 1 To KZ

            i = i + 1

            If PI(k) > 0 Then

                j = j + 1
                F(NI(i), 1) = F(NI(i), 1) + VetTempF(j)
                Forza(j) = F(NI(i), 1)

            End If

            Do
                i = i + 1

                ' Summing carries on over the remaining nodes of a tied traverso up to its 0
                ' separator.
                If (PI(k) > 0) And
                   (NI(i) <> 0) Then

                    Forza(j) = Forza(j) + F(NI(i), 1)

                End If

            Loop While NI(i) <> 0

        Next

        For k = NL + 1 To NG

            F(F_nodo(k - NL), 2) = F(F_nodo(k - NL), 2) + VetTempF(k)

        Next

    End Sub

    ''' <summary>
    ''' Prints per-level stiffness: shear is the sum of Forza from that level up, drift the
    ''' difference of consecutive displacements in mm, stiffness their ratio. For Forza = {10, 20}
    ''' and R = {0.002, 0.005}: displacements 2 and 5, drifts 2 and 3, shears 30 and 20, stiffness
    ''' 15 and 6.667.
    ''' </summary>
    Sub OutputRigidezze(ByRef Txt As Testo,
                        ByVal NG As Integer,
                        ByVal Forza() As Double,
                        ByVal R() As Double)

        Dim j As Integer
        Dim s As String

        Dim Tagliot() As Double
        Dim spostext() As Double
        Dim ds() As Double
        Dim Rig() As Double

        ReDim Tagliot(NG), spostext(NG), ds(NG), Rig(NG)

        For j = 1 To NG

            spostext(j) = R(j) * 1000

        Next

        Tagliot(NG) = Forza(NG)

        For j = NG - 1 To 1 Step -1

            Tagliot(j) = Forza(j) + Tagliot(j + 1)

        Next

        ds(1) = spostext(1)

        For j = 2 To NG

            ds(j) = spostext(j) - spostext(j - 1)

        Next

        For j = 1 To NG

            ' A drift below 1e-10 gets 1e9 instead of a division, and any stiffness of 1e6 or more
            ' prints as +++++++.
            If Math.Abs(ds(j)) > 0.0000000001 Then
                Rig(j) = Tagliot(j) / ds(j)
            Else
                Rig(j) = 1000000000.0
            End If

        Next

        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt,
                     "Rigidezza del telaio a ciascun piano")
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt,
                     "inter     forza      taglio    spo.ass.    spo.rel.     rigidezza")
        AggiungiRiga(Txt,
                     "piano      (kN)       (kN)       (mm)        (mm)        (kN/mm)")

        For j = NG To 1 Step -1

            s = NumFormat("###    ", j) &
                NumFormat("#####.##    ", Forza(j)) &
                NumFormat("#####.##   ", Tagliot(j)) &
                NumFormat("####.####   ", spostext(j)) &
                NumFormat("####.####", ds(j))

            If Rig(j) < 1000000 Then

                AggiungiRiga(Txt,
                             s & NumFormat("   ######.####", Rig(j)))

            Else

                AggiungiRiga(Txt,
                             s & "       +++++++")

            End If

        Next

    End Sub

    ''' <summary>
    ''' Prints one general frame's results for one case or one mode. TelWnkl and TelVced only ever
    ''' get set True here, so they collect across frames for OutputIpotesi. Traverso displacements
    ''' always print; member actions, reactions and the optional stiffness table only when
    ''' CarSollTrascur finds a value above threshold.
    ''' </summary>
    Sub StampaRisultTelG(ByRef Txt As Testo,
                         ByVal TipoTel$,
                         ByVal TelG As TelaioGen,
                         ByVal RG As RisultatiGen,
                         ByRef TelWnkl As Boolean,
                         ByRef TelVced As Boolean,
                         ByVal InvMod As Boolean)

        Dim Nodo As Short
        Dim Asta As Short
        Dim Trav As Short
        Dim ValTrasc As Boolean

        Nodo = TelG.Nodi
        Asta = TelG.Aste
        Trav = TelG.Traversi

        If TelG.Wnkl = True Then
            TelWnkl = True
        End If

        If TelG.VCed = True Then
            TelVced = True
        End If

        CarSollTrascur(Info.SistInt, Asta, RG.N1, RG.V1, RG.M1, RG.N2, RG.V2, RG.M2, ValTrasc)

        OutputSpoOrizG(Txt, TelG.Ntr, Trav, TelG.PI, RG.SpAs, RG.SpRe)

        If ValTrasc = True Then

            AggiungiRiga(Txt, "")
            AggiungiRiga(Txt,
                         "I valori delle caratteristiche della " &
                         "sollecitazione sono trascurabili")

        Else

            ProGen.OutputRisGen(Txt, Info.SistInt, Nodo, Asta, Trav, TelG.Nlat,
                                TelG.V, TelG.KV, TelG.NI, TelG.PI, TelG.N,
                                RG.R, RG.vx, RG.vy, RG.rot,
                                RG.M1, RG.M2, RG.V1, RG.V2,
                                RG.N1, RG.N2, RG.AzSquil, RG.AzVel,
                                RG.AzVfix, InvMod)

            If Info.CalcRig = True Then

                OutputRigidezze(Txt, TelG.Nlat, RG.ForPia, RG.R)

            End If

        End If  '--- fine blocco condizionato da ValTrasc -----------------

    End Sub

    ''' <summary>
    ''' Rectangular counterpart: negligibility via CarSollTrascurRett, then traverso displacements,
    ''' then results and unbalances. NumImpTravInPia is True only when the traverso count equals the
    ''' impalcato count and every traverso has a non-zero impalcato. TelVced is left unchanged.
    ''' </summary>
    Sub StampaRisultTelR(ByRef Txt As Testo,
                         ByVal TipoTel$,
                         ByVal TelG As TelaioGen,
                         ByVal RG As RisultatiGen,
                         ByVal TelR As TelaioRet,
                         ByVal RR As RisultatiRet,
                         ByRef TelWnkl As Boolean,
                         ByRef TelVced As Boolean)

        Dim PI As Short
        Dim NumImp As Short
        Dim Nodo As Short
        Dim Asta As Short
        Dim Trav As Short
        Dim NumImpTravInPia As Boolean
        Dim ric As Short
        Dim ValTrasc As Boolean

        Nodo = TelG.Nodi
        Asta = TelG.Aste
        Trav = TelG.Traversi

        PI = TelR.Pilastri
        NumImp = TelR.Piani

        Trav = TelG.Traversi

        If TelR.Wnkl = True Then
            TelWnkl = True
        End If

        CarSollTrascurRett(Info.SistInt, PI, NumImp, TelR.Wnkl, TelR.NP,
                           TelR.NB, TelR.NR, TelR.NF,
                           SezCorr.A, SezCorr.I,
                           RR.MS, RR.MD, RR.VS, RR.VD,
                           RR.MP, RR.MT, RR.VR, RR.SN,
                           RR.MFS, RR.MFD, RR.VFS, RR.VFD,
                           ValTrasc)

        If NumImp = Trav Then
            NumImpTravInPia = True
        Else
            NumImpTravInPia = False
        End If

        For ric = 1 To Trav

            If TelG.PI(ric) = 0 Then
                NumImpTravInPia = False
            End If

        Next

        ProCom.OutputSpoOriz(Txt, NumImpTravInPia, Trav, RR.SpAs, RR.SpRe)

        If ValTrasc = True Then

            AggiungiRiga(Txt, "")
            AggiungiRiga(Txt,
                         "I valori delle caratteristiche della " &
                         "sollecitazione sono trascurabili")

        Else

            ProRet.OutputRisRet(Txt, Info.SistInt, 0, PI, NumImp, TelR.Wnkl, TelR.NP, TelR.NB, TelR.NR, TelR.NF,
                                SezCorr.A, SezCorr.I,
                                RR.vy, RR.rot,
                                RR.MS, RR.MD, RR.VS, RR.VD,
                                RR.MP, RR.MT, RR.VR, RR.SN,
                                RR.MFS, RR.MFD, RR.VFS, RR.VFD,
                                Nodo, Trav, TelG.Nlat,
                                TelG.V, TelG.N)

            ProRet.OutputSquilRet(Txt, Info.SistInt, TelR.Wnkl, PI, NumImp, TelR.NP, RR.SqF, RR.SqTrav,
                                  Nodo, Trav, TelG.Nlat, TelG.V, TelG.N)

            If Info.CalcRig = True Then
                OutputRigidezze(Txt, TelG.Nlat, RG.ForPia, RG.R)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the whole report in TxtOut from TelS after EseguiCalcoloSpa: model data, per-frame
    ''' geometry and traverso-to-impalcato table, then for each case its loads and results. Static
    ''' cases (ICS or ICT equal to 1) print impalcato movements and every frame; spectrum cases
    ''' print each mode, the combination method, each frame per mode and the combined envelope.
    ''' </summary>
    Sub StampaSpa(ByRef TxtOut As Testo,
                  ByVal TelS As TelaioSpa)

        Dim tel As Short
        Dim scar As Short
        Dim TipoTel As String
        Dim CarS As CarSpa
        Dim RisS As RisultatiSpa
        Dim CarG As CarGen
        Dim CarR As CarRet
        Dim RisG As RisultatiGen
        Dim RisR As RisultatiRet
        Dim FMod As FormaModaleSpa
        Dim NumSez As Integer
        Dim NumMat As Integer
        Dim PSZ As Integer
        Dim TZ As Integer
        Dim NumImp As Integer
        Dim PI As Integer
        Dim Nodo As Integer
        Dim Asta As Integer
        Dim JZ As Integer
        Dim Trav As Integer
        Dim b As Short
        Dim modo As Short
        Dim ic As Short

        Dim Fsx() As Double
        Dim Fsy() As Double
        Dim Msz() As Double
        Dim Forze() As Double

        Dim Ty As Double
        Dim Beta As Double
        Dim Omega As Double

        Dim TelWnkl As Boolean
        Dim TelVced As Boolean
        Dim TelWnklMod As Boolean
        Dim TelVcedMod As Boolean

        Dim TrovatoRigaVin As Boolean
        Dim riga As Short
        Dim NumRigaCanc As Short

        InpOut.ResetTesto(TxtOut)

        NumSez = SezCorr.NumSez
        NumMat = MatCorr.NumMat
        PSZ = TelS.PSZ
        TZ = TelS.TZ

        ProCom.OutputIntestaz(TxtOut, "TELSPA 5.3.k", Info.FI, TelS.Intest)

        OutputPosTelai(TxtOut, TelS.TZ, TelS.TipoTel, TelS.X0, TelS.Y0, TelS.Alfa)

        InpOut.AggiungiRiga(TxtOut, "")

        ' The grillage line depends only on PilZ, the slot count read by InputIndSpa2.
        If TelS.PilZ > 0 Then
            InpOut.AggiungiRiga(TxtOut, "E' presente un graticcio di travi di fondazione che consta di" & TelS.PilZ & "nodi")
        Else
            InpOut.AggiungiRiga(TxtOut, "Non è presente il graticcio di travi di fondazione")
        End If

        ProCom.OutputTabSez(TxtOut, Info.DefTag, NumSez, SezCorr.FS,
                            SezCorr.B, SezCorr.H, SezCorr.A, SezCorr.AT, SezCorr.I,
                            SezCorr.Sigla, SezCorr.Mat)

        ' With no materials only the single modulus kept in slot 1 is printed.
        If NumMat = 0 Then
            ProCom.OutputModElast(TxtOut, Info.SistInt, Info.DefTag, MatCorr.E(1), MatCorr.G(1))
        Else

            ProCom.OutputMateriali(TxtOut, Info.SistInt,
                                   NumMat, MatCorr.E, MatCorr.G, MatCorr.Ni)
        End If

        For tel = 1 To TZ

            TelG = TelS.TelG(tel)

            InpOut.AggiungiRiga(TxtOut, "")
            InpOut.AggiungiRiga(TxtOut, "")
            InpOut.AggiungiRiga(TxtOut, "")
            InpOut.AggiungiRiga(TxtOut, "TELAIO N." & tel)
            InpOut.AggiungiRiga(TxtOut, "")

            JZ = TelG.Traversi

            TipoTel = TelS.TipoTel(tel)

            If TipoTel = "G" Then

                Nodo = TelG.Nodi
                Asta = TelG.Aste

                ProGen.OutputNodiGen(TxtOut, Nodo, TelG.X, TelG.Y, TelG.V, TelG.VCed,
                                     TelG.KV, TelG.Ntr, TelG.N, TelG.Carp, TelG.SN)

                ProGen.OutputAsteGen(TxtOut, Info.SistInt, Info.DefTag, TelG.Wnkl, TelG.TraRig, TelG.MolRot,
                                     Asta, TelG.NT, TelG.TipoAsta, TelG.Estr,
                                     SezCorr.FS, SezCorr.B, SezCorr.H,
                                     SezCorr.A, SezCorr.AT, SezCorr.I,
                                     SezCorr.Sigla, SezCorr.Mat,
                                     TelG.B, TelG.K, TelG.TrRig, TelG.KrMol,
                                     TelG.Carp, TelG.SA,
                                     DomRes.nDom, TelG.Dom)

            ElseIf TipoTel = "R" Then

                TelR = TelS.TelR(tel)

                PI = TelR.Pilastri
                NumImp = TelR.Piani

                ProRet.OutputPiani(TxtOut, TelR.AltVar, NumImp, PI, TelR.NP, TelR.HI, TelR.H)

                ProRet.OutputAsteRet(TxtOut, Info.SistInt, NumImp, PI, TelR.Wnkl, TelR.TraRig,
                                     TelR.NP, TelR.DL,
                                     TelR.NB, TelR.NR, TelR.NF,
                                     TelR.BF, TelR.KF,
                                     TelR.TrRigTra, TelR.TrRigPil, TelR.TrRigFon,
                                     SezCorr.FS, SezCorr.B, SezCorr.H,
                                     SezCorr.I)
            End If

            InpOut.AggiungiRiga(TxtOut, "")
            InpOut.AggiungiRiga(TxtOut, "")
            InpOut.AggiungiRiga(TxtOut, "")
            InpOut.AggiungiRiga(TxtOut, "CORRISPONDENZA TRA TRAVERSI ED IMPALCATI")
            InpOut.AggiungiRiga(TxtOut, "")
            InpOut.AggiungiRiga(TxtOut, "traverso       impalcato")

            ' Traversi are listed top down with their impalcato, 0 meaning untied.
            For b = JZ To 1 Step -1
                InpOut.AggiungiRiga(TxtOut, NumFormat("  ###            ", b) & NumFormat("###", TelG.PI(b)))
            Next

        Next

        For scar = 1 To TelS.nCar

            CarS = TelS.Car(scar)

            RisS = TelS.Ris(scar)

            InpOut.AggiungiRiga(TxtOut, "")
            InpOut.AggiungiRiga(TxtOut, "")
            InpOut.AggiungiRiga(TxtOut, "")
            InpOut.AggiungiRiga(TxtOut, "SCHEMA DI CARICO N. " & scar & "      " &
                                        TelS.IntestCar(scar))

            ' ICS = 1 prints static forces; any other non-zero value is a spectrum case, printed
            ' with masses, angle and spectrum.
            If CarS.ICS <> 0 Then

                If CarS.ICS = 1 Then

                    OutputForzeSpa(TxtOut, Info.SistInt, TelS.PSZ, CarS.Xm, CarS.Ym, CarS.Fsx, CarS.Fsy, CarS.Msz)

                Else

                    '--- dati per il calcolo sismico

                    InpOut.AggiungiRiga(TxtOut, "")
                    InpOut.AggiungiRiga(TxtOut, "ANALISI MODALE")
                    OutputMasseSpa(TxtOut, TelS.PSZ, CarS.Xm, CarS.Ym, CarS.Mas, CarS.Mro)
                    InpOut.AggiungiRiga(TxtOut, "")
                    InpOut.AggiungiRiga(TxtOut, "")
                    InpOut.AggiungiRiga(TxtOut, NumFormat("Angolo sisma =### gradi", CarS.AngSisma))
                    MoAna.OutputSpettro(TxtOut, CarS.Spettro)

                End If

            End If  '--- fine caricamento analisi statica o modale

            If CarS.ICT = 1 Then

                For tel = 1 To TZ

                    '--- dati dei telai -------------------

                    TelG = TelS.TelG(tel)
                    CarG = TelG.Car(scar)
                    RisG = TelG.Ris(scar)

                    Nodo = TelG.Nodi
                    Asta = TelG.Aste
                    Trav = TelG.Traversi

                    ' A frame's loads are printed only when QN + QA is positive.
                    If CarG.QN + CarG.QA > 0 Then

                        InpOut.AggiungiRiga(TxtOut, "")
                        InpOut.AggiungiRiga(TxtOut, "")
                        InpOut.AggiungiRiga(TxtOut, "")
                        InpOut.AggiungiRiga(TxtOut, "TELAIO N. " & tel &
                                                    " - schema di carico n. " & scar)

                        TipoTel = TelS.TipoTel(tel)

                        If TipoTel = "G" Then

                            InpOut.AggiungiRiga(TxtOut, "")
                            InpOut.AggiungiRiga(TxtOut, "")

                            ProGen.OutputCarGen(TxtOut, Info.SistInt, Nodo, Asta,
                                                CarG.QN, CarG.QAf, CarG.QA,
                                                CarG.F, CarG.Fast, CarG.P)

                        ElseIf TipoTel = "R" Then

                            TelR = TelS.TelR(tel)

                            CarR = TelR.Car(scar)

                            PI = TelR.Pilastri
                            NumImp = TelR.Piani

                            Trav = TelG.Traversi

                            ProRet.OutputCarRet(TxtOut, Info.SistInt, TelR.Wnkl, CarR.IVert,
                                                CarR.IMom, CarR.INod, CarR.IOriz, NumImp, PI,
                                                Trav, TelR.NP, TelG.V, TelR.NB, TelR.NF,
                                                SezCorr.A, SezCorr.I, CarR.Q, CarR.QF, CarR.MN,
                                                CarR.MNF, CarR.FYN, CarR.FYF, CarR.FX)

                        End If

                    End If

                Next tel

            End If

            '--- stampa risultati --------------------------------------------

            If (CarS.ICS = 1) Or (CarS.ICT = 1) Then

                InpOut.AggiungiRiga(TxtOut, "")
                InpOut.AggiungiRiga(TxtOut, "")
                InpOut.AggiungiRiga(TxtOut, "RISULTATI")

                OutputSpostSpa(TxtOut, TelS.PSZ, RisS.Rs)

                ' Flags restart at False for each static case and are set by the frame printers.
                TelWnkl = False
                TelVced = False

                For tel = 1 To TZ

                    TelG = TelS.TelG(tel)
                    TelR = TelS.TelR(tel)
                    RisG = TelG.Ris(scar)

                    InpOut.AggiungiRiga(TxtOut, "")
                    InpOut.AggiungiRiga(TxtOut, "")
                    InpOut.AggiungiRiga(TxtOut, "")
                    InpOut.AggiungiRiga(TxtOut, "TELAIO N. " & tel)

                    If TelS.TipoTel(tel) = "G" Then

                        StampaRisultTelG(TxtOut, TelS.TipoTel(tel), TelG, RisG, TelWnkl, TelVced, False)

                    ElseIf TelS.TipoTel(tel) = "R" Then

                        RisR = TelR.Ris(scar)

                        StampaRisultTelR(TxtOut, TelS.TipoTel(tel), TelG, RisG, TelR, RisR, TelWnkl, TelVced)

                    End If

                Next

                OutputIpotesi(TxtOut, TelS.ExistRet, Info.DefEst,
                              Info.DefTag, TelVced, TelWnkl,
                              Info.NoRotImp)

            ElseIf CarS.MoAn = True Then

                '--- stampa risultati con analisi sismica

                FMod = TelS.FMod(scar)

                CarS = TelS.Car(scar)

                ReDim Fsx(PSZ)
                ReDim Fsy(PSZ)
                ReDim Msz(PSZ)

                ReDim Forze(3 * PSZ)

                ' For each mode: mode data, the modal impalcato forces and the modal displacements
                ' stored in FMod.Rs.
                For modo = 1 To CarS.nMod

                    MoAna.OutputModi3D(TxtOut, Info.SistInt, PSZ, modo,
                                       FMod.EigVal, FMod.EigVet, FMod.T, FMod.Beta,
                                       FMod.Part, FMod.MasMod, Ty, Beta, Omega)

                    InpOut.AggiungiRiga(TxtOut, "")

                    For ic = 1 To PSZ

                        Fsx(ic) = FMod.Fsx(ic, modo)

                        Fsy(ic) = FMod.Fsy(ic, modo)

                        Msz(ic) = FMod.Msz(ic, modo)

                        Forze(ic) = FMod.Rs(ic, modo)

                        Forze(ic + PSZ) = FMod.Rs(ic + PSZ, modo)

                        Forze(ic + 2 * PSZ) = FMod.Rs(ic + 2 * PSZ, modo)

                    Next

                    OutputForzeSpa(TxtOut, Info.SistInt, PSZ,
                                   CarS.Xm, CarS.Ym, Fsx, Fsy, Msz)

                    OutputSpostSpa(TxtOut, PSZ, Forze)

                Next modo

                InpOut.AggiungiRiga(TxtOut, "")

                If Info.SovrCQC = False Then

                    InpOut.AggiungiRiga(TxtOut,
                                        "Sovrapposizione modale " &
                                        "effettuata col metodo SRSS")

                Else
                    OutputCoeffCQC(TxtOut, CarS.nMod,
                                   FMod.Omega, FMod.zita, FMod.Rgrec)

                End If

                '--- fase di sovrapposizione modale --------------

                For tel = 1 To TZ

                    TelG = TelS.TelG(tel)
                    TelR = TelS.TelR(tel)

                    For modo = 1 To CarS.nMod

                        RisG = TelG.FMod(scar).RMod(modo)

                        InpOut.AggiungiRiga(TxtOut, "")
                        InpOut.AggiungiRiga(TxtOut, "")
                        InpOut.AggiungiRiga(TxtOut, "")
                        InpOut.AggiungiRiga(TxtOut, "TELAIO N. " & tel &
                                                    " - modo n." & modo)

                        ' Modes whose MasMod falls below Info.OutMod * 100 still enter the
                        ' combination but are only noted here.
                        If TelS.FMod(scar).MasMod(modo) < Info.OutMod * 100 Then

                            InpOut.AggiungiRiga(TxtOut, "")
                            InpOut.AggiungiRiga(TxtOut, "Spostamenti e caratteristiche di sollecitazione " &
                                                        "presi in considerazione ma non stampati")

                        Else

                            If TelS.TipoTel(tel) = "G" Then

                                StampaRisultTelG(TxtOut, TelS.TipoTel(tel), TelG, RisG,
                                                 TelWnklMod, TelVcedMod, False)

                            ElseIf TelS.TipoTel(tel) = "R" Then

                                RisR = TelR.FMod(scar).Rmod(modo)

                                StampaRisultTelR(TxtOut, TelS.TipoTel(tel), TelG, RisG,
                                                 TelR, RisR, TelWnklMod, TelVcedMod)

                            End If

                        End If

                    Next modo

                    ' After the modes, the combined result stored in Ris prints as the envelope.
                    RisG = TelG.Ris(scar)
                    RisR = TelR.Ris(scar)

                    InpOut.AggiungiRiga(TxtOut, "")
                    InpOut.AggiungiRiga(TxtOut, "")
                    InpOut.AggiungiRiga(TxtOut, "")
                    InpOut.AggiungiRiga(TxtOut, "TELAIO N. " & tel & " - inviluppo dei modi")

                    If TelS.TipoTel(tel) = "G" Then

                        StampaRisultTelG(TxtOut, TelS.TipoTel(tel), TelG, RisG, TelWnklMod,
                                         TelVcedMod, True)

                        TrovatoRigaVin = False
                        For riga = TxtOut.NumRighe To 1 Step -1

                            If Left(TxtOut.a(riga), 24) = "AZIONI SUI VINCOLI MUTUI" Then

                                TrovatoRigaVin = True

                                NumRigaCanc = riga

                                Exit For

                            End If

                        Next

                        If TrovatoRigaVin = True Then

                            '--- se non lo trova non lo cancella per quei telai dove i
                            '--- vincoli mutui sono nulli; non esiste pertanto la valutazione
                            '--- dell'inviluppo dei modi

                            TxtOut.NumRighe = NumRigaCanc - 4

                            ' The line array shrinks with ReDim Preserve to match the new
                            ' NumRighe.
                            ReDim Preserve TxtOut.a(NumRigaCanc - 4)

                        End If

                    ElseIf TelS.TipoTel(tel) = "R" Then

                        StampaRisultTelR(TxtOut, TelS.TipoTel(tel), TelG, RisG, TelR,
                                         RisR, TelWnklMod, TelVcedMod)

                    End If
                Next

                ' The notes reflect the flags gathered over all modes and envelopes of the case.
                OutputIpotesi(TxtOut, TelS.ExistRet, Info.DefEst, Info.DefTag,
                              TelVcedMod, TelWnklMod, Info.NoRotImp)

            End If

        Next

    End Sub

End Module
