''' <summary>
''' Reads, checks, converts and prints a plane multi-storey frame of RZ column lines and PZ floors,
''' which may rest on a foundation beam with soil stiffness (Wnkl) and may have rigid end zones
''' (TraRig). The Input routines take tokens in a fixed order from tInp and echo each value to tEco.
''' ConverteGeomRet then numbers the nodes: foundation level is 1..RZ+2, and column t on floor s is
''' RZ*s+2+t. It also builds the elements, the restraint codes V and the NI list of horizontal beam
''' chains, and ConverteCarRet turns the loads into nodal and member arrays for a solver.
''' ConverteRisRet maps the solver results back onto per-beam and per-column arrays, and the Output
''' routines format data and results as text. All conversion loops visit elements in the same order
''' (foundation pieces, beams floor by floor, columns floor by floor) and skip the same empty
''' sections through SezioneNulla, because element k in one routine must be element k in the others.
''' </summary>
Module ProRet

    ''' <summary>
    ''' Stops the run with a message and ER = 1 when a column segment of type 0 has something above
    ''' it that would need its support. That is either a non-empty segment higher up the same column
    ''' line, or a non-empty beam meeting that line at the segment's own floor or higher. Floors are
    ''' scanned bottom-up and columns left to right, and only the first offending segment is
    ''' reported. Example with RZ = 3, PZ = 2: NR(2,1) = 0 together with a non-empty beam NB(1,2) on
    ''' floor 2 between columns 1 and 2 gives the error.
    ''' </summary>
    Public Sub ContrRitti(ByRef PZ As Integer, ByRef RZ As Integer, ByRef NP() As Integer, ByRef NB(,) As Integer, ByRef NR(,) As Integer,
    ByRef ZA() As Double, ByRef ZI() As Double, ByRef ER As Integer)

        '--------------------------------------------------------------------------------------
        ' Controllo della continuita' verticale dei ritti (aste inestensibili)
        '--------------------------------------------------------------------------------------

        Dim e As Boolean
        Dim j, k, l, m As Integer

        For k = 1 To PZ
            For m = 1 To RZ
                e = False
                ' The missing segment is recognised by its raw type 0, not by SezioneNulla, while
                ' whatever sits above it is judged with SezioneNulla.
                If NR(m, k) = 0 Then
                    For l = k + 1 To PZ
                        j = NR(m, l)
                        If Not SezioneNulla(j, ZA, ZI) Then
                            e = True
                            Exit For
                        End If
                    Next l
                    ' The beam to the left of column m lies in span m-1; it is checked from floor
                    ' k upward, including floor k itself, because a beam at the top of the missing
                    ' segment would also rest on it.
                    If m > 1 And Not e Then
                        For l = k To PZ
                            j = NB(m - 1, l)
                            If Not SezioneNulla(j, ZA, ZI) Then
                                e = True
                                Exit For
                            End If
                        Next l
                    End If
                    ' The same test for the beam in span m to the right; the two end column lines
                    ' have a beam on one side only.
                    If m < RZ And Not e Then
                        For l = k To PZ
                            j = NB(m, l)
                            If Not SezioneNulla(j, ZA, ZI) Then
                                e = True
                                Exit For
                            End If
                        Next l
                    End If
                End If
                If e Then
                    ' NP(m) is the column's label from the drawings, so the message names the
                    ' column as the user numbered it, not by its index.
                    MsgBox("Esecuzione interrotta: ritto " & Str(NP(m)) & "piano " & Str(k) & " sezione tipo 0 non ammissibile perchè interrompe la continuità verticale ed è quindi incompatibile con l'ipotesi di indeformabilità estensionale dei ritti", vbExclamation, "Errore durante l'esecuzione del calcolo")
                    ER = 1
                    Exit Sub
                End If
            Next m
        Next k

    End Sub


    ''' <summary>
    ''' Fills F with nodal loads (column 1 horizontal, 2 vertical, 3 moment, by node number) and P
    ''' with member loads (column 2 vertical distributed load, by element number) from the input
    ''' arrays. It then sets TipoAna and counts loaded nodes QN and loaded elements QA. V, NI and KZ
    ''' must already have been built by ConverteGeomRet, since node codes and chains decide where
    ''' loads go.
    ''' </summary>
    Public Sub ConverteCarRet(ByRef RZ As Integer, ByRef PZ As Integer, ByRef Wnkl As Boolean, ByRef NB(,) As Integer, ByRef NF() As Integer,
    ByRef ZA() As Double, ByRef ZI() As Double, ByRef IVert As Integer, ByRef IMom As Integer, ByRef INod As Integer, ByRef IOriz As Integer,
    ByRef Q(,) As Double, ByRef QF() As Double, ByRef MN(,) As Double, ByRef MNF() As Double, ByRef FYN(,) As Double, ByRef FYF() As Double,
    ByRef FX() As Double, ByRef KZ As Integer, ByRef V() As String, ByRef NI() As Integer, ByRef QN As Integer, ByRef QA As Integer,
    ByRef P(,) As Double, ByRef F(,) As Double, ByRef TipoAna As Short)

        '--------------------------------------------------------------------------------------
        ' Disposizione dei carichi negli array delle forze nodali e dei carichi sulle aste
        '--------------------------------------------------------------------------------------

        Matrix.AzzeraMat(F)
        Matrix.AzzeraMat(P)

        Dim e, j, k, l, m, n, o As Integer

        ' Carichi verticali sulle travi
        '------------------------------
        If IVert = 1 Then
            ' k is the element number and must advance exactly like the element counter in
            ' ConverteGeomRet: foundation pieces first, then beams floor by floor from left to
            ' right. Columns come last and get no distributed load here.
            k = 0
            ' Foundation pieces are counted only with a foundation beam, so the numbers of all
            ' beams shift by the number of non-empty foundation pieces.
            If Wnkl Then
                For e = 0 To RZ
                    m = NF(e)
                    If Not SezioneNulla(m, ZA, ZI) Then
                        k = k + 1
                        P(k, 2) = QF(e)
                    End If
                Next e
            End If
            For n = 1 To PZ
                For o = 1 To RZ - 1
                    m = NB(o, n)
                    ' A beam with an empty section was never made into an element, so skipping it
                    ' keeps k aligned with the element list; its Q value is simply not used.
                    If Not SezioneNulla(m, ZA, ZI) Then
                        k = k + 1
                        P(k, 2) = Q(o, n)
                    End If
                Next o
            Next n
        End If

        ' Momenti nei nodi
        '-----------------
        If IMom = 1 Then
            ' Foundation positions e = 0..RZ+1 map to nodes 1..RZ+2: node 1 is the left end, nodes
            ' 2..RZ+1 are the column bases, node RZ+2 is the right end.
            If Wnkl Then
                For e = 0 To RZ + 1
                    j = e + 1
                    ' A node coded "111" gets no moment; InputCarRet reads no value for such nodes
                    ' either.
                    If V(j) <> "111" Then F(j, 3) = MNF(e)
                Next e
            End If
            For n = 1 To PZ
                For o = 1 To RZ
                    ' Node of column o on floor n. For RZ = 3, column 2 on floor 1 is node 3*1+2+2
                    ' = 7.
                    j = RZ * n + 2 + o
                    If V(j) <> "111" Then F(j, 3) = MN(o, n)
                Next o
            Next n
        End If

        ' Forze verticali nei nodi
        '-------------------------
        If INod = 1 Then
            ' Vertical forces use the same node mapping and the same "111" rule as the moments
            ' above.
            If Wnkl Then
                For e = 0 To RZ + 1
                    j = e + 1
                    If V(j) <> "111" Then F(j, 2) = FYF(e)
                Next e
            End If
            For n = 1 To PZ
                For o = 1 To RZ
                    j = RZ * n + 2 + o
                    If V(j) <> "111" Then F(j, 2) = FYN(o, n)
                Next o
            Next n
        End If

        ' Forze orizzontali nei traversi
        '-------------------------------
        If IOriz = 1 Then
            ' NI holds one run of node numbers per horizontal chain, each run closed by a 0. j
            ' steps to the first node of run l and FX(l) is placed there; the Do loop then moves j
            ' to that run's closing 0, so the next pass starts on the next run. Example: with NI =
            ' 9, 8, 0, 12, 11, 0 and KZ = 2, FX(1) goes to node 9 and FX(2) to node 12.
            j = 0
            For l = 1 To KZ
                j = j + 1
                F(NI(j), 1) = FX(l)
                Do
                    j = j + 1
                Loop While NI(j) <> 0
            Next l
        End If

        ' IOriz 0 or 1 is a static case; larger values come from a modal request read by
        ' InputIndCarRet and select TipoAna 2.
        If IOriz <= 1 Then TipoAna = 1 Else TipoAna = 2

        ' QN counts every row of F, up to its upper bound, that has at least one nonzero
        ' component.
        QN = 0
        For j = 1 To UBound(F, 1)
            If F(j, 1) <> 0 Or F(j, 2) <> 0 Or F(j, 3) <> 0 Then QN = QN + 1
        Next j
        QA = 0
        ' QA tests column 1 of P as well as the vertical load in column 2.
        For k = 1 To UBound(P, 1)
            If P(k, 1) <> 0 Or P(k, 2) <> 0 Then QA = QA + 1
        Next k

    End Sub


    ''' <summary>
    ''' Builds the solver model from the frame data. It produces node coordinates X, Y and elements
    ''' with end nodes Estr, section NT and kind TA: "W"/"WR" for foundation pieces and "T"/"TR" for
    ''' beams and columns. Each element also gets soil data B and K and rigid lengths TrRig. It then
    ''' sets the restraint codes V, the NI chain list and its chain count KZ; JZ ends as the element
    ''' count. IZ, the node count, comes from the caller.
    ''' </summary>
    Public Sub ConverteGeomRet(ByRef PZ As Integer, ByRef RZ As Integer, ByRef Wnkl As Boolean, ByRef TraRig As Integer, ByRef DefEst As Boolean,
    ByRef DL() As Double, ByRef H(,) As Double,
    ByRef NB(,) As Integer, ByRef NR(,) As Integer, ByRef NF() As Integer,
    ByRef BF() As Double, ByRef Kf() As Double, ByRef TrRigTra(,,) As Double, ByRef TrRigPil(,,) As Double, ByRef TrRigFon(,) As Double,
    ByRef ZA() As Double, ByRef ZI() As Double,
    ByRef IZ As Integer, ByRef JZ As Integer, ByRef KZ As Integer,
    ByRef X() As Double, ByRef Y() As Double, ByRef V() As String, ByRef NI() As Integer, ByRef TA() As String, ByRef Estr(,) As Integer, ByRef NT() As Integer, ByRef B() As Double, ByRef K() As Double, ByRef TrRig(,) As Double)

        '--------------------------------------------------------------------------------------------------------
        ' Calcolo delle quote dei nodi.
        ' Determinazione del numero di elementi di tipo trave.
        ' Disposizione negli array che individuano gli elementi delle sigle dei vincoli cinematici.
        ' Determinazione del numero di nodi di vincolo cinematico.
        ' Disposizione negli array che individuano i nodi di vincolo esterno delle sigle dei vincoli.
        '
        ' Modifiche apportate al programma: introduzione dei tratti rigidi e della trave di fondazione.
        '--------------------------------------------------------------------------------------------------------

        Dim e, j, ePrec, l, m, n, o, p, q, r, s, t As Integer

        ' Calcolo delle quote dei nodi
        '-----------------------------
        X(1) = 0
        ' Foundation row: X adds up the spans DL(0..RZ), where DL(0) and DL(RZ) are the overhangs,
        ' so node 2 (column 1 base) sits at DL(0). The left end node takes column 1's base level
        ' and the right end node column RZ's. Example RZ = 2 with DL = 1, 5, 1 gives X(1..4) = 0,
        ' 1, 6, 7.
        Y(1) = H(1, 0)
        For t = 1 To RZ + 1
            m = t + 1
            X(m) = X(m - 1) + DL(m - 2)
            ' For t = RZ+1 the node is the right end of the foundation, which has no column of its
            ' own, so it reuses column RZ's base level.
            If t <= RZ Then Y(m) = H(t, 0) Else Y(m) = H(RZ, 0)
        Next t
        For s = 1 To PZ
            For t = 1 To RZ
                m = RZ * s + 2 + t
                ' A floor-1 node stands on foundation node t+1 (m - RZ - 1), and a higher node on
                ' the same column one floor down (m - RZ). It copies that X and adds the segment
                ' height H(t,s). Example RZ = 3: column 2 on floor 1 is node 7, above node 3; on
                ' floor 2 it is node 10, above node 7.
                If s = 1 Then n = m - RZ - 1 Else n = m - RZ
                X(m) = X(n)
                Y(m) = Y(n) + H(t, s)
            Next t
        Next s

        ' Determinazione del numero di elementi trave e disposizione delle sigle dei vincoli
        '-----------------------------------------------------------------------------------
        o = 0

        'elementi trave di fondazione
        '............................
        If Wnkl Then
            ' Foundation piece l joins nodes l+1 and l+2; pieces 0 and RZ are the two overhangs.
            For l = 0 To RZ
                r = NF(l)
                If Not SezioneNulla(r, ZA, ZI) Then
                    o = o + 1
                    Estr(o, 1) = l + 1
                    Estr(o, 2) = l + 2
                    NT(o) = r
                    B(o) = BF(l)
                    K(o) = Kf(l)
                    ' Foundation rigid zones are used only with TraRig = 2, the only case in which
                    ' InputAsteRet reads TrRigFon; otherwise both lengths are set to 0.
                    If TraRig = 2 Then
                        TA(o) = "WR"
                        TrRig(o, 1) = TrRigFon(l, 1)
                        TrRig(o, 2) = TrRigFon(l, 2)
                    Else
                        TA(o) = "W"
                        TrRig(o, 1) = 0
                        TrRig(o, 2) = 0
                    End If
                End If
            Next l
        End If

        ' p records where the foundation elements end; the restraint loops below rely on
        ' foundation elements being numbered 1..p and all others above p.
        p = o

        ' elementi trave in elevazione
        '............................
        For s = 1 To PZ
            For t = 1 To RZ - 1
                r = NB(t, s)
                If Not SezioneNulla(r, ZA, ZI) Then
                    o = o + 1
                    ' A beam in span t on floor s runs from column t's node to column t+1's. End 1
                    ' is therefore the left end, which ConverteRisRet relies on when it files M1
                    ' and T1 as left-hand values.
                    Estr(o, 1) = RZ * s + 2 + t
                    Estr(o, 2) = Estr(o, 1) + 1
                    NT(o) = r
                    ' TraRig 1 and 2 both give rigid zones to beams and columns, carried by kind
                    ' "TR" with the lengths read for that span.
                    If TraRig = 0 Then
                        TA(o) = "T"
                        TrRig(o, 1) = 0
                        TrRig(o, 2) = 0
                    Else
                        TA(o) = "TR"
                        TrRig(o, 1) = TrRigTra(t, s, 1)
                        TrRig(o, 2) = TrRigTra(t, s, 2)
                    End If
                End If
            Next t
        Next s

        ' elementi pilastro
        '..................
        For s = 1 To PZ
            For t = 1 To RZ
                r = NR(t, s)
                If Not SezioneNulla(r, ZA, ZI) Then
                    o = o + 1
                    m = RZ * s + 2 + t
                    ' End 1 is the lower node and end 2 the upper one. For columns,
                    ' ConverteRisRet's M1/M2 are therefore bottom/top values, and OutputRisRet
                    ' prints M2 under "sup.".
                    If s = 1 Then n = m - RZ - 1 Else n = m - RZ
                    Estr(o, 1) = n
                    Estr(o, 2) = m
                    NT(o) = r
                    If TraRig = 0 Then
                        TA(o) = "T"
                        TrRig(o, 1) = 0
                        TrRig(o, 2) = 0
                    Else
                        TA(o) = "TR"
                        TrRig(o, 1) = TrRigPil(t, s, 1)
                        TrRig(o, 2) = TrRigPil(t, s, 2)
                    End If
                End If
            Next t
        Next s

        ' Numerazione dei vincoli cinematici esterni
        ' NOTA: con la possibilità di avere tratti rigidi all'estremità destra (o sinistra) della trave di fondazione
        ' è possibile che risulti JZ < IZ, cioè che il numero di gradi di vincolo nei nodi del piano di fondazione
        ' sia maggiore del numero dei vincoli che sono presenti IN FONDAZIONE (questa e' la ragione dell'introduzione della variabile KZ)
        '------------------------------------------------------------------------------------------------------------------------------

        JZ = o
        ' Nodes of every beam and column get "010" when column axial deformation is ignored
        ' (DefEst False) and "000" otherwise.
        For o = p + 1 To JZ
            If Not DefEst Then
                V(Estr(o, 1)) = "010"
                V(Estr(o, 2)) = "010"
            Else
                V(Estr(o, 1)) = "000"
                V(Estr(o, 2)) = "000"
            End If
        Next o

        ' This loop runs after the previous one because column base nodes belong to both a column
        ' and a foundation piece; running last, it gives them the foundation code "100".
        If Wnkl Then
            For o = 1 To p
                V(Estr(o, 1)) = "100"
                V(Estr(o, 2)) = "100"
            Next o
        End If

        ' A node that no element reached still has an empty code and becomes fully restrained, so
        ' no load is read or applied there.
        For m = 1 To IZ
            If V(m) = "" Then V(m) = "111"
        Next m
        ' Without a foundation beam every foundation-level node, column bases included, is fully
        ' restrained, overriding the codes the column loop gave them.
        If Not Wnkl Then
            For m = 1 To RZ + 2
                V(m) = "111"
            Next m
        End If

        ' Disposizione degli indici dei vincoli elastici esterni per tronchi di pilastro
        '-------------------------------------------------------------------------------
        ePrec = 0
        q = 0
        m = 0
        For s = 1 To PZ
            For t = RZ - 1 To 1 Step -1
                r = NB(t, s)
                ' This test uses the raw type, not SezioneNulla.
                If r <> 0 Then
                    e = RZ * s + 2 + t
                    j = e + 1
                    ' Example RZ = 4, floor 1, beams only in spans 3 and 1: span 3 opens chain 1
                    ' with nodes 10 and 9. Span 1's right node 8 is not 9, so chain 2 opens with 8
                    ' and 7, giving NI = 10, 9, 0, 8, 7, 0 and KZ = 2.
                    If j <> ePrec Then
                        If q > 0 Then
                            m = m + 1
                            NI(m) = 0
                        End If
                        q = q + 1
                        If V(j) <> "111" Then
                            m = m + 1
                            NI(m) = j
                        End If
                    End If
                    If V(e) <> "111" Then
                        m = m + 1
                        NI(m) = e
                    End If
                    ' ePrec keeps the left node of the last beam seen, even across floors. Nodes
                    ' of different floors never coincide, so the first beam on a new floor always
                    ' opens a new chain, and chain numbers rise with the floors.
                    ePrec = e
                End If
            Next t
        Next s
        ' The closing 0 ends the last run; ConverteCarRet and ConverteRisRet walk NI run by run
        ' and stop each run on a 0. With no beams at all NI holds only this 0 and KZ is 0.
        m = m + 1 : NI(m) = 0

        ' ARRIVEDERCI
        KZ = q

    End Sub


    ''' <summary>
    ''' Copies the solver results back onto the frame's own arrays. R holds solution values by
    ''' equation number, reached through N(node, component). F holds nodal forces by node, and M1,
    ''' M2, T1, T2, N1, N2 hold element end actions in the element numbering of ConverteGeomRet.
    ''' Every output array is re-dimensioned here without Preserve, so earlier contents are lost and
    ''' entries not written below are 0.
    ''' </summary>
    Public Sub ConverteRisRet(ByRef RZ As Integer, ByRef PZ As Integer, ByVal IZ As Integer, ByRef Wnkl As Boolean, ByRef DefEst As Boolean,
    ByRef NB(,) As Integer, ByRef NR(,) As Integer, ByRef NF() As Integer, ByRef ZA() As Double, ByRef ZI() As Double,
    ByRef SqF(,,) As Double, ByRef SqTrav() As Double, ByRef SpAs() As Double, ByRef SpRe() As Double,
    ByRef vy(,) As Double, ByRef rot(,) As Double,
    ByRef MS(,) As Double, ByRef MD(,) As Double, ByRef TS(,) As Double, ByRef TD(,) As Double,
    ByRef MP(,) As Double, ByRef MT(,) As Double, ByRef TR(,) As Double, ByRef Sn(,) As Double,
    ByRef MFS() As Double, ByRef MFD() As Double, ByRef TFS() As Double, ByRef TFD() As Double,
    ByRef KZ As Integer, ByRef NI() As Integer, ByRef PI() As Integer, ByRef N(,) As Integer, ByRef R() As Double, ByRef SpReG() As Double,
    ByRef F(,) As Double, ByRef M1() As Double, ByRef M2() As Double, ByRef T1() As Double, ByRef T2() As Double,
    ByRef N1() As Double, ByRef N2() As Double)

        '--------------------------------------------------------------------------------------
        ' Disposizione dei risultati del calcolo negli array delle travi e dei pilastri
        '--------------------------------------------------------------------------------------

        Dim e, j, k, m, o, t, sz As Integer
        Dim l As Short
        Dim RI, RF, R3 As Integer
        Dim Rit() As Short
        Dim Pia() As Short

        ' Chain arrays are sized by KZ, beam arrays by spans RZ-1 and floors PZ, and column arrays
        ' by RZ and PZ; foundation arrays are sized only with a foundation beam.
        ReDim SpAs(KZ)
        ReDim SpRe(KZ)
        ReDim MD(RZ - 1, PZ)
        ReDim MS(RZ - 1, PZ)
        ReDim TD(RZ - 1, PZ)
        ReDim TS(RZ - 1, PZ)
        ReDim MP(RZ, PZ)
        ReDim MT(RZ, PZ)
        ReDim TR(RZ, PZ)
        ReDim Sn(RZ, PZ)
        If Wnkl Then
            ReDim MFD(RZ)
            ReDim MFS(RZ)
            ReDim TFD(RZ)
            ReDim TFS(RZ)
        End If
        ReDim SqF(RZ + 1, PZ, 3)
        ReDim SqTrav(KZ)
        ReDim vy(RZ + 1, PZ)
        ReDim rot(RZ + 1, PZ)

        ' Spostamenti dei traversi
        '-------------------------
        j = 0
        k = 0
        ' For chain m, SpAs takes the solution value of the horizontal equation of the chain's
        ' first node, or 0 when that node has equation number 0. SpReG is read in order only for
        ' chains with PI(m) > 0, so it must be packed in chain order; other chains keep SpRe = 0.
        For m = 1 To KZ
            j = j + 1
            If N(NI(j), 1) = 0 Then SpAs(m) = 0 Else SpAs(m) = R(N(NI(j), 1))
            If PI(m) > 0 Then
                k = k + 1
                SpRe(m) = SpReG(k)
            End If
            ' Same walk to the run's closing 0 as in ConverteCarRet, so j lands on the next
            ' chain's first node.
            Do
                j = j + 1
            Loop While NI(j) <> 0
        Next m

        ' Spostamenti verticali, rotazioni e squilibri nei nodi
        '------------------------------------------------------
        If Wnkl Then
            ' With a foundation beam the foundation row o = 0 covers t = 0..RZ+1, both end nodes
            ' included; without it only floors 1..PZ are read.
            RI = 0 : RF = RZ + 1 : R3 = 0
        Else
            RI = 1 : RF = RZ : R3 = 1
        End If
        For t = RI To RF
            For o = PZ To R3 Step -1
                ' Floor rows skip t = 0 and RZ+1, which exist only at foundation level.
                If o = 0 Or t >= 1 And t <= RZ Then
                    ' j follows the node numbering of ConverteGeomRet.
                    If o = 0 Then j = t + 1 Else j = RZ * o + 2 + t
                    vy(t, o) = R(N(j, 2))
                    rot(t, o) = R(N(j, 3))
                    For m = 1 To 3
                        SqF(t, o, m) = F(j, m)
                    Next m
                End If
            Next o
        Next t

        ' Squilibri sui traversi
        '-----------------------
        For m = 1 To KZ
            ' SqTrav(m) adds F(j,1) of every node whose horizontal equation number equals m, i.e.
            ' all nodes sharing chain m's horizontal unknown.
            SqTrav(m) = 0
            For j = 1 To IZ
                If N(j, 1) = m Then SqTrav(m) = SqTrav(m) + F(j, 1)
            Next j
        Next m

        ' Sollecitazioni nella trave di fondazione
        '-----------------------------------------
        k = 0
        If Wnkl Then
            For e = 0 To RZ
                sz = NF(e)
                If Not SezioneNulla(sz, ZA, ZI) Then
                    k = k + 1
                    MFS(e) = M1(k)
                    TFS(e) = T1(k)
                    MFD(e) = M2(k)
                    TFD(e) = T2(k)
                End If
            Next e
        End If

        ' Sollecitazioni nelle travi in elevazione
        '-----------------------------------------
        For o = 1 To PZ
            For t = 1 To RZ - 1
                sz = NB(t, o)
                If Not SezioneNulla(sz, ZA, ZI) Then
                    k = k + 1
                    MS(t, o) = M1(k)
                    TS(t, o) = T1(k)
                    MD(t, o) = M2(k)
                    TD(t, o) = T2(k)
                End If
            Next t
        Next o

        ' Sollecitazioni nei pilastri
        '----------------------------
        l = CShort(UBound(N1, 1))
        ReDim Rit(l)
        ReDim Pia(l)
        For o = 1 To PZ
            For t = 1 To RZ
                sz = NR(t, o)
                If Not SezioneNulla(sz, ZA, ZI) Then
                    k = k + 1
                    MP(t, o) = M1(k)
                    MT(t, o) = M2(k)
                    TR(t, o) = T1(k)
                    ' With axial deformation included the axial force is taken from N1; otherwise
                    ' it is rebuilt from the vertical nodal forces.
                    If DefEst Then
                        Sn(t, o) = N1(k)
                    Else
                        ' j is the segment's top node; F(j,2) is its vertical force component as
                        ' passed in.
                        j = RZ * o + 2 + t
                        Sn(t, o) = F(j, 2)
                        Rit(k) = CShort(t)
                        Pia(k) = CShort(o)
                    End If
                End If
            Next t
        Next o

        ' Adds from the top floor down, so each segment ends with its own top value plus those of
        ' all segments above. Example PZ = 3 with top values 10, 20, 30 on floors 3, 2, 1: Sn
        ' becomes 10, 30, 60.
        If Not DefEst Then
            For t = 1 To RZ
                For o = PZ - 1 To 1 Step -1
                    Sn(t, o) = Sn(t, o) + Sn(t, o + 1)
                Next o
            Next t
        End If

        ' Writes the rebuilt axial force to both ends of each column element. When DefEst is True,
        ' Rit and Pia stay 0 and N1, N2 keep the solver's values.
        For k = 1 To l
            If Rit(k) <> 0 And Pia(k) <> 0 Then
                N1(k) = Sn(Rit(k), Pia(k))
                N2(k) = N1(k)
            End If
        Next k

    End Sub


    ''' <summary>
    ''' Reads floor heights in a fixed token order. First come PZ floor codes from the top floor
    ''' down. Next, for each floor with a code &lt;= 0, again top down, come RZ per-column heights.
    ''' Last, only if HI(1) &lt; 0, come RZ base levels H(j,0). Example PZ = 2, RZ = 2, tokens 3,
    ''' -1, 2.8, 3.1, 0.5, 0: floor 2 is 3 for both columns, floor 1 is 2.8 and 3.1, and the bases
    ''' are 0.5 and 0.
    ''' </summary>
    Public Sub InputAltezze(ByRef tInp As Testo, ByRef tEco As Testo, ByVal PZ As Integer, ByVal RZ As Integer, ByRef AltVar As Integer,
    ByRef HI() As Double, ByRef H(,) As Double, ByRef ER As Integer)

        ' Input delle altezze dei piani
        '==============================

        Dim e, j As Integer

        ' AltVar ends at 1 if any floor has per-column heights; OutputPiani uses it to decide
        ' whether to print them.
        AltVar = 0
        For e = PZ To 1 Step -1
            HI(e) = Val(InpOut.PrelevaStringa(tInp, ER))
            If HI(e) > 0 Then
                EcoDati(tEco, "'--- piano " & (e) & "   altezza " & (HI(e)), ER)
            Else
                EcoDati(tEco, "'--- piano " & (e) & "   altezza variabile", ER)
                AltVar = 1
            End If
        Next e

        For e = PZ To 1 Step -1
            If HI(e) > 0 Then
                For j = 1 To RZ
                    H(j, e) = HI(e)
                Next j
            Else
                For j = 1 To RZ
                    H(j, e) = Val(InpOut.PrelevaStringa(tInp, ER))
                    EcoDati(tEco, "'--- piano " & (e) & "   ritto " & (j) & "   altezza " & (H(j, e)), ER)
                Next j
            End If
        Next e

        ' A code of exactly 0 still gives per-column heights on floor 1 but puts every base at 0;
        ' only a negative code asks for base levels.
        If HI(1) >= 0 Then
            For j = 1 To RZ
                H(j, 0) = 0
            Next j
        Else
            For j = 1 To RZ
                H(j, 0) = Val(InpOut.PrelevaStringa(tInp, ER))
                EcoDati(tEco, "'--- piano  1   ritto " & (j) & "   quota di base " & (H(j, 0)), ER)
            Next j
        End If

    End Sub


    Public Sub InputAsteRet(ByRef tInp As Testo, ByRef tEco As Testo, ByVal Wnkl As Integer, ByVal TraRig As Integer,
    ByVal PZ As Integer, ByVal RZ As Integer, ByVal LZ As Integer, ByRef NP() As Integer,
    ByRef NB(,) As Integer, ByRef NR(,) As Integer, ByRef NF() As Integer,
    ByRef BF() As Double, ByRef Kf() As Double, ByRef TrRigTra(,,) As Double, ByRef TrRigPil(,,) As Double, ByRef TrRigFon(,) As Double,
    ByRef ER As Integer)

        '--------------------------------------------------------------------
        ' Push operativo per l'input delle sezioni delle travi e dei pilastri
        '--------------------------------------------------------------------

        Dim j, k, r As Integer

        For j = PZ To 1 Step -1
            For k = 1 To RZ - 1
                ' Val turns the token into a number; a token that does not start with digits gives
                ' 0, i.e. an empty beam.
                NB(k, j) = Val(InpOut.PrelevaStringa(tInp, ER))
                EcoDati(tEco, "'--- campata " & (NP(k)) & " - " & (NP(k + 1)) & "   piano " & (j) & "   sezione tipo " & (NB(k, j)), ER)
                If TraRig <> 0 And NB(k, j) <> 0 Then
                    TrRigTra(k, j, 1) = Val(InpOut.PrelevaStringa(tInp, ER))
                    TrRigTra(k, j, 2) = Val(InpOut.PrelevaStringa(tInp, ER))
                    EcoDati(tEco, "'--- tratti rigidi:  " & (TrRigTra(k, j, 1)) & "   " & (TrRigTra(k, j, 2)), ER)
                End If
                ' The range check runs after the echo and after the rigid lengths are taken, so a
                ' rejected value still shows in the echo and its two lengths have been consumed.
                If NB(k, j) < 0 Or NB(k, j) > LZ Then
                    MsgBox("Esecuzione interrotta: campata" & (Str(NP(k))) & "-" & (Str(NP(k + 1))) & "piano" & (Str(j)) & "sezione tipo" + (Str(NB(k, j))) & "  non accettabile", vbExclamation, "Errore durante l'esecuzione del calcolo")
                    ER = 1
                    Exit Sub
                End If
            Next k
        Next j

        For j = PZ To 1 Step -1
            For k = 1 To RZ
                NR(k, j) = Val(InpOut.PrelevaStringa(tInp, ER))
                EcoDati(tEco, "'--- ritto " & (NP(k)) & "   piano " & (j) & "   sezione tipo " & (NR(k, j)), ER)
                If TraRig <> 0 And NR(k, j) <> 0 Then
                    TrRigPil(k, j, 1) = Val(InpOut.PrelevaStringa(tInp, ER))
                    TrRigPil(k, j, 2) = Val(InpOut.PrelevaStringa(tInp, ER))
                    EcoDati(tEco, "'--- tratti rigidi:  " & (TrRigPil(k, j, 1)) & "   " & (TrRigPil(k, j, 2)), ER)
                End If
                If NR(k, j) < 0 Or NR(k, j) > LZ Then
                    MsgBox("Esecuzione interrotta: ritto" & (Str(NP(k))) & "piano" & (Str(j)) & "sezione tipo" + (Str(NR(k, j))) & "  non accettabile", vbExclamation, "Errore durante l'esecuzione del calcolo")
                    ER = 1
                    Exit Sub
                End If
            Next k
        Next j

        ' Wnkl is Integer here, so any nonzero value means the foundation data follow.
        If Wnkl Then
            For r = 0 To RZ
                NF(r) = Val(InpOut.PrelevaStringa(tInp, ER))
                BF(r) = Val(InpOut.PrelevaStringa(tInp, ER))
                Kf(r) = Val(InpOut.PrelevaStringa(tInp, ER))
                EcoDati(tEco, "'--- trave di fondazione - tronco " & (r) & "   sezione tipo " & (NF(r)) & "   B = " & (BF(r)) & "   K = " & (Kf(r)), ER)
                If TraRig = 2 And NF(r) <> 0 Then
                    TrRigFon(r, 1) = Val(InpOut.PrelevaStringa(tInp, ER))
                    TrRigFon(r, 2) = Val(InpOut.PrelevaStringa(tInp, ER))
                    EcoDati(tEco, "'--- tratti rigidi:  " & (TrRigFon(r, 1)) & "   " & (TrRigFon(r, 2)), ER)
                End If
                If NF(r) < 0 Or NF(r) > LZ Then
                    MsgBox("Esecuzione interrotta: trave di fondazione - tronco" & (Str(r)) & "sezione tipo" + (Str(NF(r))) & "  non accettabile", vbExclamation, "Errore durante l'esecuzione del calcolo")
                    ER = 1
                    Exit Sub
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Reads the loads switched on by the flags from InputIndCarRet. A value is read only where
    ''' ConverteCarRet will use it: beams and foundation pieces with a non-empty section, and nodes
    ''' whose code is not "111". V and KZ must therefore already come from ConverteGeomRet. Every
    ''' group is read from the top floor down.
    ''' </summary>
    Public Sub InputCarRet(ByRef tInp As Testo, ByRef tEco As Testo, ByVal SistInt As Boolean, ByVal Wnkl As Boolean, ByVal IVert As Integer, ByVal IMom As Integer,
    ByVal INod As Integer, ByVal IOriz As Integer, ByVal MoAn As Boolean, ByVal PZ As Integer, ByVal RZ As Integer, ByVal KZ As Integer, ByRef NP() As Integer,
    ByRef V() As String, ByRef NB(,) As Integer, ByRef NF() As Integer, ByRef ZA() As Double, ByRef ZI() As Double,
    ByRef Q(,) As Double, ByRef QF() As Double, ByRef MN(,) As Double, ByRef MNF() As Double,
    ByRef FYN(,) As Double, ByRef FYF() As Double, ByRef FX() As Double, ByRef Mas() As Double, ByRef Spettro As DatiSpettro, ByRef ER As Integer)

        ' Lettura delle forze
        '====================

        Dim i, j, k, l, m As Integer

        ' Carichi verticali nelle travi
        '------------------------------
        If IVert = 1 Then
            ' Beams come before foundation pieces here, while ConverteCarRet puts foundation
            ' pieces first. The values are stored by position, so the reading order does not
            ' affect the conversion.
            EcoDati(tEco, "'--- carichi verticali sulle travi:", ER)
            For m = PZ To 1 Step -1
                For i = 1 To RZ - 1
                    l = NB(i, m)
                    If Not SezioneNulla(l, ZA, ZI) Then
                        Q(i, m) = Val(InpOut.PrelevaStringa(tInp, ER))
                        EcoDati(tEco, "campata " & (NP(i)) & " - " & (NP(i + 1)) & "   piano " & (m) & "   py = " & (Q(i, m)), ER)
                    End If
                Next i
            Next m
            If Wnkl Then
                For j = 0 To RZ
                    l = NF(j)
                    If Not SezioneNulla(l, ZA, ZI) Then
                        QF(j) = Val(InpOut.PrelevaStringa(tInp, ER))
                        EcoDati(tEco, "trave di fondazione, tratto " & (j) & "   py = " & (QF(j)), ER)
                    End If
                Next j
            End If
        End If


        ' Momenti nei nodi
        '-----------------
        If IMom = 1 Then
            EcoDati(tEco, "'--- momenti concentrati nei nodi:", ER)
            For m = PZ To 1 Step -1
                For j = 1 To RZ
                    k = RZ * m + 2 + j
                    ' Node RZ*m+2+j is column j on floor m; a fully restrained node gets no token.
                    If V(k) <> "111" Then
                        MN(j, m) = Val(InpOut.PrelevaStringa(tInp, ER))
                        EcoDati(tEco, "pilastro " & (NP(j)) & "   piano " & (m) & "   M = " & (MN(j, m)), ER)
                    End If
                Next j
            Next m
            If Wnkl Then
                ' Foundation positions j = 0..RZ+1 are nodes j+1; only j = 1..RZ have a column
                ' label NP(j), which is why the ends get their own echo text.
                For j = 0 To RZ + 1
                    k = j + 1
                    If V(k) <> "111" Then
                        MNF(j) = Val(InpOut.PrelevaStringa(tInp, ER))
                        Select Case j
                            Case 0
                                EcoDati(tEco, "trave di fondazione, nodo estr.sin M = " & (MNF(j)), ER)
                            Case 1 To RZ
                                EcoDati(tEco, "trave di fondazione, nodo " & (NumFormat(" ####   ", NP(j))) & "M = " & (MNF(j)), ER)
                            Case RZ + 1
                                EcoDati(tEco, "trave di fondazione, nodo estr.des M = " & (MNF(j)), ER)
                        End Select
                    End If
                Next j
            End If
        End If


        ' Forze nei nodi
        '---------------
        If INod = 1 Then
            EcoDati(tEco, "'--- forze concentrate nei nodi:", ER)
            For m = PZ To 1 Step -1
                For j = 1 To RZ
                    k = RZ * m + 2 + j
                    If V(k) <> "111" Then
                        FYN(j, m) = Val(InpOut.PrelevaStringa(tInp, ER))
                        EcoDati(tEco, "pilastro " & (NP(j)) & "   piano " & (m) & "   Fy = " & (FYN(j, m)), ER)
                    End If
                Next j
            Next m
            If Wnkl Then
                For j = 0 To RZ + 1
                    k = j + 1
                    If V(k) <> "111" Then
                        FYF(j) = Val(InpOut.PrelevaStringa(tInp, ER))
                        Select Case j
                            Case 0
                                EcoDati(tEco, "trave di fondazione, nodo estr.sin Fy = " & (FYF(j)), ER)
                            Case 1 To RZ
                                EcoDati(tEco, "trave di fondazione, nodo " & (NumFormat(" ####   ", NP(j))) & "Fy = " & (FYF(j)), ER)
                            Case RZ + 1
                                EcoDati(tEco, "trave di fondazione, nodo estr.des Fy = " & (FYF(j)), ER)
                        End Select
                    End If
                Next j
            End If
        End If


        ' Forze orizzontali
        '------------------
        If IOriz = 1 Then
            EcoDati(tEco, "'--- forze orizzontali nei traversi:", ER)
            ' Chain numbers rise with the floors, so reading from KZ down keeps the input top-down
            ' like every other group.
            For k = KZ To 1 Step -1
                FX(k) = Val(InpOut.PrelevaStringa(tInp, ER))
                EcoDati(tEco, "traverso " & (k) & "   F = " & (FX(k)), ER)
            Next k
        Else
            ' When IOriz is not 1 and a modal analysis was asked for, chain masses and the
            ' spectrum are read instead; ER = -1 from either call stops the reading.
            If MoAn Then
                EcoDati(tEco, "'--- dati per analisi modale:", ER)
                InputMasseRet(tInp, tEco, KZ, Mas, ER)
                If ER = -1 Then Exit Sub
                InputSpettro(tInp, tEco, False, Spettro, ER)
                If ER = -1 Then Exit Sub
            End If
        End If

    End Sub

    ''' <summary>
    ''' Reads the 0/1 flags for beam loads, nodal moments and nodal vertical forces, then one token
    ''' for the horizontal action. The flags are echoed before they are checked. Through the ElseIf
    ''' chain only the first flag outside 0/1 is reported, and the horizontal token is then left
    ''' unread.
    ''' </summary>
    Public Sub InputIndCarRet(ByRef tInp As Testo, ByRef tEco As Testo, ByRef IVert As Integer, ByRef IMom As Integer, ByRef INod As Integer, ByRef IOriz As Integer,
    ByRef MoAn As Boolean, ByRef nMod As Integer, ByRef ER As Integer)
        Dim S As String
        Dim j As Integer

        ' Indicatori di esistenza dei carichi - Anno duemilasei
        '------------------------------------------------------
        IVert = Val(InpOut.PrelevaStringa(tInp, ER))
        IMom = Val(InpOut.PrelevaStringa(tInp, ER))
        INod = Val(InpOut.PrelevaStringa(tInp, ER))
        If IVert = 1 Then EcoDati(tEco, "'--- sono presenti carichi verticali sulle travi", ER)
        If IMom = 1 Then EcoDati(tEco, "'--- sono presenti momenti concentrati nei nodi", ER)
        If INod = 1 Then EcoDati(tEco, "'--- sono presenti forze verticali concentrate nei nodi", ER)
        If IVert <> 0 And IVert <> 1 Then
            MsgBox("Esecuzione interrotta: indicatore di esistenza carichi verticali non accettabile", vbExclamation, "Errore durante l'esecuzione del calcolo")
            ER = 1
        ElseIf IMom <> 0 And IMom <> 1 Then
            MsgBox("Esecuzione interrotta: indicatore di esistenza momenti nodali non accettabile", vbExclamation, "Errore durante l'esecuzione del calcolo")
            ER = 1
        ElseIf INod <> 0 And INod <> 1 Then
            MsgBox("Esecuzione interrotta: indicatore di esistenza forze nodali non accettabile", vbExclamation, "Errore durante l'esecuzione del calcolo")
            ER = 1
        Else
            ' Two forms are accepted. A token starting with M asks for a modal analysis with the
            ' mode count after "=": "M=3" gives j = 2 and nMod = 3. Otherwise the number itself is
            ' IOriz.
            S = UCase$(InpOut.PrelevaStringa(tInp, ER))
            If Left$(S, 1) = "M" Then
                MoAn = True
                EcoDati(tEco, "'--- richiesta di analisi modale: " & Chr(34) & S & Chr(34), ER)
                ' Without "=", InStr gives 0 and Right$ returns the whole token; its Val is 0
                ' because it starts with a letter, so the check below rejects it.
                j = InStr(S, "=")
                nMod = Val(Right$(S, Len(S) - j))
                ' As in the numeric form, IOriz above 1 asks ConverteCarRet for a modal analysis
                ' with no horizontal forces.
                IOriz = 2
                EcoDati(tEco, "'---    richiesti " & (nMod) & " modi", ER)
                If nMod < 1 Then
                    MsgBox("Esecuzione interrotta: analisi modale richiesta con " + Str(nMod) + " modi  (non accettabile)", vbExclamation, "Errore durante l'esecuzione del calcolo")
                    ER = 1
                End If
            Else
                ' IOriz 0 means no horizontal action and passes without an echo; 1 means forces on
                ' the chains; above 1 it is a mode count.
                IOriz = Val(S)
                If IOriz > 1 Then
                    MoAn = True
                    nMod = IOriz
                    EcoDati(tEco, "'--- è richiesta analisi modale, considerando " & (IOriz) & " modi", ER)
                ElseIf IOriz = 1 Then
                    MoAn = False
                    EcoDati(tEco, "'--- sono presenti forze orizzontali nei traversi", ER)
                ElseIf IOriz < 0 Then
                    MsgBox("Esecuzione interrotta: indicatore di esistenza forze orizzontali non accettabile", vbExclamation, "Errore durante l'esecuzione del calcolo")
                    ER = 1
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Reads the column count RZ and then the floor count PZ, with no range check here.
    ''' </summary>
    Public Sub InputIndRet1(ByRef tInp As Testo, ByRef tEco As Testo, ByRef RZ As Integer, ByRef PZ As Integer, ByRef ER As Integer)
        ' INPUT DEL NUMERO DEI RITTI E DEI PIANI
        '=======================================

        RZ = Val(InpOut.PrelevaStringa(tInp, ER))
        PZ = Val(InpOut.PrelevaStringa(tInp, ER))
        EcoDati(tEco, "'--- numero di pilastri: " & (RZ), ER)
        EcoDati(tEco, "'--- numero di piani: " & (PZ), ER)
    End Sub


    ''' <summary>
    ''' One code sets both switches: the tens digit gives TraRig (0, 1 or 2) and the units digit the
    ''' foundation beam. Only 0, 1, 10, 11 and 21 are recognised; any other value leaves TraRig and
    ''' Wnkl as they were passed in. A foundation beam is refused with ER = 1 unless DefEst is set.
    ''' </summary>
    Public Sub InputIndRet2(ByRef tInp As Testo, ByRef tEco As Testo, ByVal DefEst As Boolean, ByRef Wnkl As Boolean, ByRef TraRig As Integer, ByRef ER As Integer)
        ' Indicazione della presenza della trave di fondazione
        ' Indicazione della presenza di tratti rigidi
        '---------------------------------------------------

        Select Case Val(InpOut.PrelevaStringa(tInp, ER))
            Case 0
                TraRig = 0 : Wnkl = False
            Case 1
                TraRig = 0 : Wnkl = True
            Case 10
                TraRig = 1 : Wnkl = False
            Case 11
                TraRig = 1 : Wnkl = True
            Case 21
                TraRig = 2 : Wnkl = True
        End Select

        If Wnkl Then EcoDati(tEco, "'--- è presente la trave di fondazione", ER)
        If TraRig = 1 Then EcoDati(tEco, "'--- sono presenti tratti rigidi in elevazione e in fondazione", ER)
        If TraRig = 2 Then EcoDati(tEco, "'--- sono presenti tratti rigidi in elevazione", ER)

        If Not DefEst And Wnkl Then
            MsgBox("Esecuzione interrotta:  il programma non consente l'ipotesi di aste inestensibili quando esiste una trave di fondazione", vbExclamation, "Errore durante l'esecuzione del calcolo")
            ER = 1
        End If
    End Sub


    ''' <summary>
    ''' NP(e) is the label of column line e. Messages and every printout use it in place of the
    ''' index.
    ''' </summary>
    Public Sub InputNumRitti(ByRef tInp As Testo, ByRef tEco As Testo, ByVal RZ As Integer, ByRef NP() As Integer, ByRef ER As Integer)
        ' Input della numerazione dei ritti in carpenteria
        '=================================================
        Dim e As Integer

        For e = 1 To RZ
            NP(e) = Val(InpOut.PrelevaStringa(tInp, ER))
            EcoDati(tEco, "'--- ritto " & (e) & "   numerazione in carpenteria " & (NP(e)), ER)
        Next e
    End Sub


    ''' <summary>
    ''' One mass per chain, read from chain KZ down so the top floor comes first.
    ''' </summary>
    Public Sub InputMasseRet(ByRef tInp As Testo, ByRef tEco As Testo, ByVal KZ As Integer, ByRef Mas() As Double, ByRef ER As Integer)
        ' Input delle masse di piano
        '===========================
        Dim e As Integer

        For e = KZ To 1 Step -1
            Mas(e) = Val(InpOut.PrelevaStringa(tInp, ER))
            EcoDati(tEco, "'--- traverso " & (e) & "   m = " & (Mas(e)), ER)
        Next e
    End Sub


    ''' <summary>
    ''' With a foundation beam, DL(0) and DL(RZ) are the left and right overhangs and are read as
    ''' well; otherwise only spans 1..RZ-1 are read. ConverteGeomRet adds DL(0..RZ) into the X
    ''' coordinates either way.
    ''' </summary>
    Public Sub InputLuci(ByRef tInp As Testo, ByRef tEco As Testo, ByVal Wnkl As Boolean, ByVal RZ As Integer, ByRef DL() As Double, ByRef ER As Integer)
        ' Input delle luci delle travi
        '=============================
        Dim j, k, l, m As Integer

        ' Single-line If: both assignments after Then form the true branch and both after Else the
        ' false one.
        If Wnkl Then k = 0 : l = RZ Else k = 1 : l = RZ - 1
        For j = k To l
            DL(j) = Val(InpOut.PrelevaStringa(tInp, ER))
            m = j
            Select Case m
                Case 0
                    EcoDati(tEco, "'--- sbalzo sinistro trave fondazione   luce " & (DL(j)), ER)
                Case 1 To RZ - 1
                    EcoDati(tEco, "'--- campata " & (j) & "   luce " & (DL(j)), ER)
                Case RZ
                    EcoDati(tEco, "'--- sbalzo destro trave fondazione    luce " & (DL(j)), ER)
            End Select
        Next j

    End Sub


    ''' <summary>
    ''' Prints beam spans and sections, column sections and, with a foundation beam, the foundation
    ''' pieces with B and K. Section columns come from PrintSez. Without rigid zones two floors
    ''' share a line when PZ &gt; 1; with rigid zones each floor gets its own line so the two
    ''' lengths fit.
    ''' </summary>
    Public Sub OutputAsteRet(ByRef Txt As Testo, ByRef SistInt As Boolean, ByRef PZ As Integer, ByRef RZ As Integer, ByRef Wnkl As Integer,
    ByRef TraRig As Integer, ByRef NP() As Integer, ByRef DL() As Double,
    ByRef NB(,) As Integer, ByRef NR(,) As Integer, ByRef NF() As Integer, ByRef BF() As Double, ByRef Kf() As Double,
    ByRef TrRigTra(,,) As Double, ByRef TrRigPil(,,) As Double, ByRef TrRigFon(,) As Double,
    ByRef FS() As String, ByRef ZB() As Double, ByRef ZH() As Double, ByRef ZI() As Double)

        '------------------------------------------------------------------------
        ' Stampa delle sezioni passate al programma, utilizzando subroutine PRINT
        '------------------------------------------------------------------------

        Dim L, r, k, j, s As Integer
        Dim S1, S2 As String
        Dim TrSin, TrDes, TrSup, TrInf As Double

        AggiungiRiga(Txt, "") : AggiungiRiga(Txt, "") : AggiungiRiga(Txt, "")

        AggiungiRiga(Txt, "LUCI E SEZIONI DELLE TRAVI")
        AggiungiRiga(Txt, "")
        S1 = " campata   luce  piano sez.  b     h    inerzia"
        ' The header adds either the rigid-length titles or a second floor block, matching the row
        ' layout chosen below.
        If TraRig <> 0 Then S1 = S1 + "    tratto rigido" Else If PZ > 1 Then S1 = S1 + "  piano sez.  b     h    inerzia"
        AggiungiRiga(Txt, S1)
        S1 = "             m               m     m       m4  "
        If TraRig <> 0 Then S1 = S1 + "  sin.(m)   des.(m)" Else If PZ > 1 Then S1 = S1 + "              m     m       m4  "
        AggiungiRiga(Txt, S1)
        AggiungiRiga(Txt, "")

        For k = 1 To RZ - 1
            S2 = NumFormat("### -", NP(k))
            S1 = S2 + NumFormat("###", NP(k + 1))
            S2 = S1 + NumFormat("  ##.##", DL(k))
            For s = PZ To 1 Step -1
                L = NB(k, s)
                ' And binds tighter than Or. With rigid zones every floor below the top starts a
                ' new line; otherwise only floors an even number below the top do. Example PZ = 4
                ' without rigid zones: floors 4 and 3 share a line, then floors 2 and 1.
                If TraRig <> 0 And s < PZ Or ((PZ - s) Mod 2) = 0 And s < PZ Then
                    AggiungiRiga(Txt, S2)
                    ' Continuation lines are padded to the width of the span label and length.
                    S2 = "               "
                End If
                S1 = S2 + NumFormat("   ##  ", s)
                ' Without rigid zones TrSin and TrDes keep earlier values, which PrintSez ignores
                ' when TraRig is 0.
                If TraRig <> 0 Then TrSin = TrRigTra(k, s, 1) : TrDes = TrRigTra(k, s, 2)
                S2 = S1 + PrintSez(L, FS, ZB, ZH, ZI, TraRig, TrSin, TrDes)
            Next s
            AggiungiRiga(Txt, S2)
            AggiungiRiga(Txt, "")
        Next k

        AggiungiRiga(Txt, "") : AggiungiRiga(Txt, "") : AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "SEZIONI DEI PILASTRI")
        AggiungiRiga(Txt, "")
        S1 = "pilastro         piano sez.  b     h    inerzia"
        If TraRig <> 0 Then S1 = S1 + "    tratto rigido" Else If PZ > 1 Then S1 = S1 + "  piano sez.  b     h    inerzia"
        AggiungiRiga(Txt, S1)
        S1 = "                             m     m       m4  "
        If TraRig <> 0 Then S1 = S1 + "  inf.(m)   sup.(m)" Else If PZ > 1 Then S1 = S1 + "              m     m       m4  "
        AggiungiRiga(Txt, S1)
        AggiungiRiga(Txt, "")
        For r = 1 To RZ
            S2 = NumFormat("  ###          ", NP(r))
            For s = PZ To 1 Step -1
                L = NR(r, s)
                If TraRig <> 0 And s < PZ Or ((PZ - s) Mod 2) = 0 And s < PZ Then
                    AggiungiRiga(Txt, S2)
                    S2 = "               "
                End If
                S1 = S2 + NumFormat("   ##  ", s)
                If TraRig <> 0 Then TrSup = TrRigPil(r, s, 1) : TrInf = TrRigPil(r, s, 2)
                S2 = S1 + PrintSez(L, FS, ZB, ZH, ZI, TraRig, TrSup, TrInf)
            Next s
            AggiungiRiga(Txt, S2)
            AggiungiRiga(Txt, "")
        Next r

        ' Caratteristiche delle sezioni dei tronchi di trave di fondazione
        '-----------------------------------------------------------------
        If Wnkl Then
            AggiungiRiga(Txt, "") : AggiungiRiga(Txt, "") : AggiungiRiga(Txt, "")
            AggiungiRiga(Txt, "CARATTERISTICHE DELLA TRAVE DI FONDAZIONE")
            AggiungiRiga(Txt, "")
            S1 = " campata   luce        sez.  b     h    inerzia    B     K   "
            If TraRig = 2 Then S1 = S1 + "    tratto rigido"
            AggiungiRiga(Txt, S1)
            ' The SI layout labels soil stiffness in N/cm3, the other one in kg/cm3; the formats
            ' below also differ in decimals.
            If SistInt Then
                S2 = "             m               m     m       m4      m   N/cm3 "
            Else
                S2 = "             m               m     m       m4      m   kg/cm3"
            End If
            If TraRig = 2 Then S2 = S2 + "  inf.(m)   sup.(m)"
            AggiungiRiga(Txt, S2)
            AggiungiRiga(Txt, "")
            For j = 0 To RZ
                L = NF(j)
                S1 = PrintCampata(j, RZ, NP)
                S2 = S1 + NumFormat("  ##.##       ", DL(j))
                ' The section goes through PrintSez with TraRig 0 so no rigid lengths are added
                ' there; the foundation's own lengths are appended just below, only for TraRig =
                ' 2.
                S1 = S2 + PrintSez(L, FS, ZB, ZH, ZI, 0, 0, 0)
                If SistInt Then
                    S2 = S1 + NumFormat(" ##.## ", BF(j)) + NumFormat("####.#", Kf(j))
                Else
                    S2 = S1 + NumFormat(" ##.## ", BF(j)) + NumFormat("###.##", Kf(j))
                End If
                If TraRig = 2 Then
                    TrSin = TrRigFon(j, 1) : TrDes = TrRigFon(j, 2)
                    If TrSin = 0 Then S2 = S2 + "    ----  " Else S2 = S2 + NumFormat("   ##.##  ", TrSin)
                    If TrDes = 0 Then S2 = S2 + "    ----  " Else S2 = S2 + NumFormat("   ##.##  ", TrDes)
                End If
                AggiungiRiga(Txt, S2)
            Next j
        End If

    End Sub


    ''' <summary>
    ''' Prints each active load group as a table. Rows are spans for beam loads or column positions
    ''' for nodal loads, and columns are floors from the top down, ending with the foundation when
    ''' present. At most four floors fit on one line and further floors wrap. "----" marks a span
    ''' with an empty section or a fully restrained node, where no value was read.
    ''' </summary>
    Public Sub OutputCarRet(ByRef Txt As Testo, ByRef SistInt As Boolean, ByRef Wnkl As Boolean, ByRef IVert As Integer, ByRef IMom As Integer,
    ByRef INod As Integer, ByRef IOriz As Integer, ByRef PZ As Integer, ByRef RZ As Integer, ByRef KZ As Integer,
    ByRef NP() As Integer, ByRef V() As String, ByRef NB(,) As Integer, ByRef NF() As Integer, ByRef ZA() As Double, ByRef ZI() As Double,
    ByRef Q(,) As Double, ByRef QF() As Double, ByRef MN(,) As Double, ByRef MNF() As Double, ByRef FYN(,) As Double, ByRef FYF() As Double,
    ByRef FX() As Double)

        '------------------------------------------------------------------------------------
        ' Stampa dei carichi aventi per argomento le forze agenti sulla struttura.
        '------------------------------------------------------------------------------------

        Dim K, L As Integer
        Dim P As Double
        Dim RI, RF, R3, S, S2, PZ3 As Integer
        Dim S1 As String

        ' With a foundation beam the rows run from the left end 0 to the right end RZ+1 and the
        ' foundation adds one floor column.
        If Wnkl Then
            PZ3 = PZ + 1 : RI = 0 : RF = RZ + 1 : R3 = 0
        Else
            PZ3 = PZ : RI = 1 : RF = RZ : R3 = 1
        End If
        ' PZ3 only sizes the header; rows wrap on their own below.
        If PZ3 > 4 Then PZ3 = 4

        ' Stampa dei carichi verticali sulle travi
        '-----------------------------------------
        If IVert = 1 Then
            AggiungiRiga(Txt, "") : AggiungiRiga(Txt, "") : AggiungiRiga(Txt, "")
            AggiungiRiga(Txt, "CARICHI VERTICALI")
            AggiungiRiga(Txt, "")
            S1 = " campata"
            For S = 1 To PZ3
                S1 = S1 + "   piano  carico"
            Next S
            AggiungiRiga(Txt, S1)
            S1 = "        "
            For S = 1 To PZ3
                If SistInt Then S1 = S1 + "           kN/m " Else S1 = S1 + "            t/m "
            Next S
            AggiungiRiga(Txt, S1)
            AggiungiRiga(Txt, "")

            ' With a foundation beam S runs over spans 0..RZ; the overhangs 0 and RZ have only a
            ' foundation entry.
            For S = RI To RF - 1
                S1 = PrintCampata(S, RZ, NP)
                For S2 = PZ To R3 Step -1
                    If S2 = 0 Or S >= 1 And S <= RZ - 1 Then
                        ' A row wraps before floors PZ-4, PZ-8 and so on; overhang rows hold a
                        ' single entry and never wrap. Example PZ = 6: floors 6 to 3 on the first
                        ' line, then floors 2, 1 and the foundation.
                        If (PZ - S2) Mod 4 = 0 And S2 < PZ And S <> 0 And S <> RZ Then
                            AggiungiRiga(Txt, S1)
                            S1 = "        "
                        End If
                        ' Single-line If: the foundation piece and its load, or the beam and its
                        ' load, are taken together.
                        If S2 = 0 Then L = NF(S) : P = QF(S) Else L = NB(S, S2) : P = Q(S, S2)
                        S1 = S1 & "  " & PrintPiano(S2) & " "
                        If SezioneNulla(L, ZA, ZI) Then
                            S1 = S1 + "   ---- "
                        ElseIf SistInt Then
                            S1 = S1 + NumFormat("#####.# ", P)
                        Else
                            S1 = S1 + NumFormat("####.## ", P)
                        End If
                    End If
                Next S2
                AggiungiRiga(Txt, S1)
                ' A blank line separates rows once a row can span more than one line.
                If (PZ + 1 - R3) > 4 Then AggiungiRiga(Txt, "")
            Next S

        End If

        ' Stampa dei momenti nei nodi
        '----------------------------
        If IMom = 1 Then
            AggiungiRiga(Txt, "") : AggiungiRiga(Txt, "") : AggiungiRiga(Txt, "")
            AggiungiRiga(Txt, "MOMENTI NEI NODI ")
            AggiungiRiga(Txt, "")
            S1 = "pilastro"
            For S = 1 To PZ3
                S1 = S1 + "   piano momento"
            Next S
            AggiungiRiga(Txt, S1)
            S1 = "        "
            For S = 1 To PZ3
                If SistInt Then S1 = S1 + "           kNm  " Else S1 = S1 + "            tm  "
            Next S
            AggiungiRiga(Txt, S1)
            AggiungiRiga(Txt, "")
            For S = RI To RF
                S1 = PrintPilastro(S, RZ, NP)
                For S2 = PZ To R3 Step -1
                    If S2 = 0 Or S >= 1 And S <= RZ Then
                        If (PZ - S2) Mod 4 = 0 And S2 < PZ And S <> 0 And S <> RZ + 1 Then
                            AggiungiRiga(Txt, S1)
                            S1 = "        "
                        End If
                        ' Foundation entries use node S+1 and floor entries node RZ*S2+2+S, as in
                        ' ConverteCarRet.
                        If S2 = 0 Then K = S + 1 : P = MNF(S) Else K = RZ * S2 + 2 + S : P = MN(S, S2)
                        S1 = S1 & "   " & PrintPiano(S2)
                        ' "111" nodes had no value read, so they print dashes.
                        If V(K) = "111" Then
                            S1 = S1 + "   ---- "
                        ElseIf SistInt Then
                            S1 = S1 + NumFormat("#####.# ", P)
                        Else
                            S1 = S1 + NumFormat("####.## ", P)
                        End If
                    End If
                Next S2
                AggiungiRiga(Txt, S1)
                If (PZ + 1 - R3) > 4 Then AggiungiRiga(Txt, "")
            Next S
        End If


        ' Stampa delle forze nei nodi
        '----------------------------
        If INod = 1 Then
            AggiungiRiga(Txt, "") : AggiungiRiga(Txt, "") : AggiungiRiga(Txt, "")
            AggiungiRiga(Txt, "FORZE VERTICALI NEI NODI ")
            AggiungiRiga(Txt, "")
            S1 = "pilastro"
            For S = 1 To PZ3
                S1 = S1 + "   piano  forza "
            Next S
            AggiungiRiga(Txt, S1)
            S1 = "        "
            For S = 1 To PZ3
                If SistInt Then S1 = S1 + "            kN  " Else S1 = S1 + "             t  "
            Next S
            AggiungiRiga(Txt, S1)
            AggiungiRiga(Txt, "")
            For S = RI To RF
                S1 = PrintPilastro(S, RZ, NP)
                For S2 = PZ To R3 Step -1
                    If S2 = 0 Or S >= 1 And S <= RZ Then
                        If (PZ - S2) Mod 4 = 0 And S2 < PZ And S <> 0 And S <> RZ + 1 Then
                            AggiungiRiga(Txt, S1)
                            S1 = "        "
                        End If
                        If S2 = 0 Then K = S + 1 : P = FYF(S) Else K = RZ * S2 + 2 + S : P = FYN(S, S2)
                        S1 = S1 & "   " & PrintPiano(S2)
                        If V(K) = "111" Then
                            S1 = S1 + "   ---- "
                        ElseIf SistInt Then
                            S1 = S1 + NumFormat("#####.# ", P)
                        Else
                            S1 = S1 + NumFormat("####.## ", P)
                        End If
                    End If
                Next S2
                AggiungiRiga(Txt, S1)
                If (PZ + 1 - R3) > 4 Then AggiungiRiga(Txt, "")
            Next S
        End If

        ' Stampa delle azioni orizzontali esterne
        '----------------------------------------
        If IOriz = 1 Then
            AggiungiRiga(Txt, "") : AggiungiRiga(Txt, "") : AggiungiRiga(Txt, "") : AggiungiRiga(Txt, "FORZE ORIZZONTALI") : AggiungiRiga(Txt, "")
            AggiungiRiga(Txt, "  traverso    forza")
            If SistInt Then
                AggiungiRiga(Txt, "                kN") : AggiungiRiga(Txt, "")
            Else
                AggiungiRiga(Txt, "                 t") : AggiungiRiga(Txt, "")
            End If
            ' From the top chain down, in reading order.
            For S = KZ To 1 Step -1
                If SistInt Then
                    AggiungiRiga(Txt, NumFormat("     ##    ", S) + NumFormat("######.#", FX(S)))
                Else
                    AggiungiRiga(Txt, NumFormat("     ##    ", S) + NumFormat("#####.##", FX(S)))
                End If
            Next S

        End If

    End Sub


    ''' <summary>
    ''' Lists the assumptions used: column axial deformation per DefEst, and shear deformation per
    ''' DefTag. When shear deformation is included and a foundation beam exists, it notes that the
    ''' foundation beam's shear deformation is still ignored.
    ''' </summary>
    Public Sub OutputIpotesiRet(ByRef Txt As Testo, ByVal DefEst As Boolean, ByVal DefTag As Boolean, ByVal Wnkl As Boolean)
        '--------------------------------------------------------------------
        ' Scrittura nel file di output delle opzioni scelte per il calcolo
        '--------------------------------------------------------------------

        AggiungiRiga(Txt, "") : AggiungiRiga(Txt, "") : AggiungiRiga(Txt, "Il calcolo e' stato eseguito :")
        If DefEst Then
            AggiungiRiga(Txt, "- tenendo conto della deformazione estensionale dei pilastri")
        Else
            AggiungiRiga(Txt, "- trascurando la deformazione estensionale dei pilastri")
        End If
        If DefTag Then
            AggiungiRiga(Txt, "- tenendo conto della deformazione a taglio di travi e pilastri")
            If Wnkl Then AggiungiRiga(Txt, "- trascurando la deformazione a taglio della trave di fondazione")
        Else
            AggiungiRiga(Txt, "- trascurando la deformazione a taglio delle aste")
        End If
        AggiungiRiga(Txt, "") : AggiungiRiga(Txt, "")

    End Sub


    ''' <summary>
    ''' Prints chain masses from KZ down; the unit label stays tonnes whatever the unit system.
    ''' </summary>
    Public Sub OutputMasseRet(ByRef Txt As Testo, ByRef KZ As Integer, ByRef Mas() As Double)
        '--------------------------------------------------------------------
        ' Stampa delle masse di piano
        '--------------------------------------------------------------------
        Dim e As Integer

        AggiungiRiga(Txt, "") : AggiungiRiga(Txt, "") : AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "MASSE DI PIANO   ")
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "  traverso    massa (t)")
        AggiungiRiga(Txt, "")
        For e = KZ To 1 Step -1
            AggiungiRiga(Txt, NumFormat("     ##    ", e) + NumFormat("######.###", Mas(e)))
        Next e

    End Sub


    ''' <summary>
    ''' Prints floor heights top-down, with "variabile" for codes &lt;= 0. When some floor has
    ''' per-column heights, it then prints those heights, four columns to a line.
    ''' </summary>
    Public Sub OutputPiani(ByRef Txt As Testo, ByRef AltVar As Integer, ByRef PZ As Integer, ByRef RZ As Integer, ByRef NP() As Integer,
    ByRef HI() As Double, ByRef H(,) As Double)
        '--------------------------------------------------------------------
        ' Stampa delle altezze dei piani
        '--------------------------------------------------------------------
        Dim S1 As String
        Dim j, k, l As Integer
        Dim Hp As Double

        AggiungiRiga(Txt, "ALTEZZA DEI PIANI")
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "piano     altezza (m)")
        AggiungiRiga(Txt, "")
        For j = PZ To 1 Step -1
            S1 = NumFormat("###     ", j)
            If HI(j) > 0 Then
                AggiungiRiga(Txt, S1 + NumFormat("#####.##", HI(j)))
            Else
                AggiungiRiga(Txt, S1 + "  variabile")
            End If
        Next j

        If AltVar = 1 Then
            ' The header shows at most four column/height pairs, the same width at which the rows
            ' below wrap.
            If RZ > 4 Then l = 4 Else l = RZ
            AggiungiRiga(Txt, "") : AggiungiRiga(Txt, "")
            S1 = "piano   "
            For k = 1 To l
                S1 = S1 + "    pil.  altezza"
            Next k
            AggiungiRiga(Txt, S1)
            S1 = "        "
            For k = 1 To l
                S1 = S1 + "             m   "
            Next k
            AggiungiRiga(Txt, S1)
            AggiungiRiga(Txt, "")
            ' Level 0 lists the base levels, printed only when HI(1) < 0, the case in which
            ' InputAltezze read them; Hp = 1 just skips it. A floor whose code is 0 or negative
            ' has per-column heights, as InputAltezze reads them.
            For j = PZ To 0 Step -1
                If j > 0 Then
                    Hp = HI(j)
                ElseIf HI(1) < 0 Then
                    Hp = 0
                Else
                    Hp = 1
                End If
                If Hp <= 0 Then
                    S1 = NumFormat(" ##     ", j)
                    For k = 1 To RZ
                        ' A new line starts before columns 5, 9 and so on.
                        If k Mod 4 = 1 And k > 1 Then
                            AggiungiRiga(Txt, S1)
                            S1 = "        "
                        End If
                        S1 = S1 + NumFormat("    ###   ", NP(k))
                        S1 = S1 + NumFormat("###.## ", H(k, j))
                    Next k
                    AggiungiRiga(Txt, S1)
                    AggiungiRiga(Txt, "")
                End If
            Next j
        End If

    End Sub


    ''' <summary>
    ''' Prints node vertical displacements and rotations scaled by 1000 when Outp &gt;= 0. It then
    ''' prints end moments and shears of beams, and moments, shear and axial force of columns; with
    ''' a foundation beam, its pieces follow. Empty sections print dashes. The arrays are the ones
    ''' filled by ConverteRisRet.
    ''' </summary>
    Public Sub OutputRisRet(ByRef Txt As Testo, ByRef SistInt As Boolean, ByRef Outp As Integer,
    ByRef RZ As Integer, ByRef PZ As Integer,
    ByRef Wnkl As Boolean, ByRef NP() As Integer,
    ByRef NB(,) As Integer, ByRef NR(,) As Integer, ByRef NF() As Integer,
    ByRef ZA() As Double, ByRef ZI() As Double,
    ByRef vy(,) As Double, ByRef rot(,) As Double,
    ByRef MS(,) As Double, ByRef MD(,) As Double, ByRef TS(,) As Double, ByRef TD(,) As Double,
    ByRef MP(,) As Double, ByRef MT(,) As Double, ByRef TR(,) As Double, ByRef Sn(,) As Double,
    ByRef MFS() As Double, ByRef MFD() As Double, ByRef TFS() As Double, ByRef TFD() As Double,
    ByRef IZ As Integer, ByRef KZ As Integer, ByRef NL As Integer, ByRef V() As String, ByRef N(,) As Integer)

        Dim k, m, r, s, t As Integer
        Dim PZ2, R2, R4, R3 As Integer
        Dim S1 As String
        Dim S2 As String = ""

        ' A negative Outp skips only the displacement table; member forces are always printed.
        If Outp >= 0 Then
            '--------------------------------------------------------------------------------------
            ' Stampa degli spostamenti verticali e delle rotazioni dei nodi nei tronchi di pilastro
            '--------------------------------------------------------------------------------------

            AggiungiRiga(Txt, "") : AggiungiRiga(Txt, "") : AggiungiRiga(Txt, "")
            AggiungiRiga(Txt, "SPOSTAMENTO VERTICALE E ROTAZIONE DEI NODI")
            AggiungiRiga(Txt, "")
            S2 = "pilastro    piano    vy (mm)   rotaz.x1000"
            If PZ > 1 Then S2 = S2 & "    piano    vy (mm)   rotaz.x1000"
            AggiungiRiga(Txt, S2)
            AggiungiRiga(Txt, "")
            If Wnkl Then
                PZ2 = PZ + 1 : R2 = 0 : R4 = RZ + 1 : R3 = 0
            Else
                PZ2 = PZ : R2 = 1 : R4 = RZ : R3 = 1
            End If
            If PZ2 > 2 Then PZ2 = 2

            For t = R2 To R4
                S2 = PrintPilastro(t, RZ, NP)
                For r = PZ To R3 Step -1
                    If r = 0 Or t >= 1 And t <= RZ Then
                        If r = 0 Then k = t + 1 Else k = RZ * r + 2 + t
                        ' Two floors per line: a new line starts before floors PZ-2, PZ-4 and so
                        ' on. The foundation end nodes 0 and RZ+1 have a single entry and never
                        ' wrap.
                        If ((PZ - r) Mod 2) = 0 And r < PZ And t <> 0 And t <> RZ + 1 Then
                            AggiungiRiga(Txt, S2) : S2 = "        "
                        End If
                        S2 = S2 & "    " & PrintPiano(r)
                        ' Values are multiplied by 1000 for display, as the mm and x1000 headers
                        ' say.
                        S2 = S2 + NumFormat("   ####.###    ", vy(t, r) * 1000)
                        S2 = S2 + NumFormat("####.###   ", rot(t, r) * 1000)
                    End If
                Next
                AggiungiRiga(Txt, S2) : AggiungiRiga(Txt, "")
            Next
        End If


        ' Stampa delle sollecitazioni nei tronchi di trave in elevazione
        '--------------------------------------------------------------
        AggiungiRiga(Txt, "") : AggiungiRiga(Txt, "") : AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "CARATTERISTICHE DI SOLLECITAZIONE NELLE TRAVI")
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, " campata  piano    momento a     momento a     taglio a      taglio a")
        If SistInt Then
            AggiungiRiga(Txt, "                 sinistra (kNm) destra (kNm) sinistra (kN)  destra (kN)")
        Else
            AggiungiRiga(Txt, "                 sinistra (tm)  destra (tm)  sinistra (t)   destra (t)")
        End If

        For k = 1 To RZ - 1
            AggiungiRiga(Txt, "")
            For s = PZ To 1 Step -1
                S1 = NumFormat("### -", NP(k)) + NumFormat("###   ", NP(k + 1)) + NumFormat("##", s)
                m = NB(k, s)
                If Not SezioneNulla(m, ZA, ZI) Then
                    If SistInt Then
                        S1 = S1 + NumFormat("   #######.## ", MS(k, s))
                        S1 = S1 + NumFormat("   #######.## ", MD(k, s))
                        S1 = S1 + NumFormat("   #######.## ", TS(k, s))
                        AggiungiRiga(Txt, S1 + NumFormat("   #######.## ", TD(k, s)))
                    Else
                        S1 = S1 + NumFormat("   ######.### ", MS(k, s))
                        S1 = S1 + NumFormat("   ######.### ", MD(k, s))
                        S1 = S1 + NumFormat("   ######.### ", TS(k, s))
                        AggiungiRiga(Txt, S1 + NumFormat("   ######.### ", TD(k, s)))
                    End If
                Else
                    S1 = S1 + "        ----- "
                    S1 = S1 + "        ----- "
                    S1 = S1 + "        ----- "
                    AggiungiRiga(Txt, S1 + "        ----- ")
                End If
            Next s
        Next k

        ' Stampa delle sollecitazioni nei pilastri
        '-----------------------------------------
        AggiungiRiga(Txt, "") : AggiungiRiga(Txt, "") : AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "CARATTERISTICHE DI SOLLECITAZIONE NEI PILASTRI")
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, " pilastro piano    momento       momento        taglio       sforzo")
        If SistInt Then
            AggiungiRiga(Txt, "                  sup. (kNm)    inf. (kNm)       (kN)     normale (kN)")
        Else
            AggiungiRiga(Txt, "                  sup. (tm)     inf. (tm)        (t)      normale (t)")
        End If

        For k = 1 To RZ
            AggiungiRiga(Txt, "")
            For s = PZ To 1 Step -1
                S1 = NumFormat("   ###     ", NP(k)) + NumFormat("##", s)
                m = NR(k, s)
                If Not SezioneNulla(m, ZA, ZI) Then
                    If SistInt Then
                        ' MT is the column's end-2 moment, at its upper node, printed under
                        ' "sup."; MP is end 1, the lower node.
                        S1 = S1 + NumFormat("   #######.## ", MT(k, s))
                        S1 = S1 + NumFormat("   #######.## ", MP(k, s))
                        S1 = S1 + NumFormat("   #######.## ", TR(k, s))
                        AggiungiRiga(Txt, S1 + NumFormat("   #######.## ", Sn(k, s)))
                    Else
                        S1 = S1 + NumFormat("   ######.### ", MT(k, s))
                        S1 = S1 + NumFormat("   ######.### ", MP(k, s))
                        S1 = S1 + NumFormat("   ######.### ", TR(k, s))
                        AggiungiRiga(Txt, S1 + NumFormat("   ######.### ", Sn(k, s)))
                    End If
                Else
                    S1 = S1 + "        ----- "
                    S1 = S1 + "        ----- "
                    S1 = S1 + "        ----- "
                    AggiungiRiga(Txt, S1 + "        ----- ")
                End If
            Next s
        Next k

        '          Stampa delle sollecitazioni nei tronchi di trave di fondazione
        '--------------------------------------------------------------------------

        If Wnkl Then
            AggiungiRiga(Txt, "") : AggiungiRiga(Txt, "") : AggiungiRiga(Txt, "")
            AggiungiRiga(Txt, "CARATTERISTICHE DI SOLLECITAZIONE NELLA TRAVE DI FONDAZIONE")
            AggiungiRiga(Txt, "")
            AggiungiRiga(Txt, " campata           momento a     momento a     taglio a      taglio a")
            If SistInt Then
                AggiungiRiga(Txt, "                 sinistra (kNm) destra (kNm) sinistra (kN)  destra (kN)")
            Else
                AggiungiRiga(Txt, "                 sinistra (tm)  destra (tm)  sinistra (t)   destra (t)")
            End If
            ' Pieces 0 and RZ are the overhangs and get fixed labels instead of column pairs.
            For k = 0 To RZ
                Select Case k
                    Case 0
                        S1 = " sb.sin      "
                    Case 1 To RZ - 1
                        S1 = NumFormat("### -", NP(k)) + NumFormat("###     ", NP(k + 1))
                    Case RZ
                        S1 = " sb.des      "
                End Select
                m = NF(k)
                If Not SezioneNulla(m, ZA, ZI) Then
                    If SistInt Then
                        S1 = S1 + NumFormat("   #######.## ", MFS(k))
                        S1 = S1 + NumFormat("   #######.## ", MFD(k))
                        S1 = S1 + NumFormat("   #######.## ", TFS(k))
                        AggiungiRiga(Txt, S1 + NumFormat("   #######.## ", TFD(k)))
                    Else
                        S1 = S1 + NumFormat("   ######.### ", MFS(k))
                        S1 = S1 + NumFormat("   ######.### ", MFD(k))
                        S1 = S1 + NumFormat("   ######.### ", TFS(k))
                        AggiungiRiga(Txt, S1 + NumFormat("   ######.### ", TFD(k)))
                    End If
                Else
                    S1 = S1 + "        ----- "
                    S1 = S1 + "        ----- "
                    S1 = S1 + "        ----- "
                    AggiungiRiga(Txt, S1 + "        ----- ")
                End If
            Next k
        End If

    End Sub


    ''' <summary>
    ''' Reports residual imbalances. A first scan over the same nodes as ConverteRisRet looks for
    ''' any component whose equation number N(j,k) exceeds NL and whose |SqF| is above 0.01. Only if
    ''' one exists is the node table printed, listing each such node with dashes for components that
    ''' fail the test. The chain table follows, printed only when some SqTrav is above 0.01.
    ''' </summary>
    Public Sub OutputSquilRet(ByRef Txt As Testo, ByVal SistInt As Boolean, ByVal Wnkl As Boolean, ByVal RZ As Integer, ByVal PZ As Integer, ByVal NP() As Integer,
    ByVal SqF(,,) As Double, ByVal SqTrav() As Double, ByVal IZ As Integer, ByVal KZ As Integer, ByVal NL As Integer, ByVal V() As String, ByVal N(,) As Integer)

        '------------------------------------------------------------------------------
        ' Output degli squilibri in direzione assiale e verticale e dei momenti nodali.
        '------------------------------------------------------------------------------
        Dim Star(3) As Boolean
        Dim ls, S1 As String
        Dim RI, r3, RF As Short
        Dim j, k, s, r As Integer
        Dim FinitoCiclo As Boolean

        ls = ""

        If Wnkl Then
            RI = 0 : RF = RZ + 1 : r3 = 0
        Else
            RI = 1 : RF = RZ : r3 = 1
        End If

        For t As Integer = RI To RF
            For s = PZ To r3 Step -1
                If s = 0 Or t >= 1 And t <= RZ Then
                    If s = 0 Then j = t + 1 Else j = RZ * s + 2 + t
                    For k = 1 To 3
                        ' Exit For leaves only the k loop. The test after it leaves the s loop,
                        ' and every later t pass leaves s after its first step, so the scan ends
                        ' at the first hit.
                        If N(j, k) > NL And Math.Abs(SqF(t, s, k)) > 0.01 Then
                            FinitoCiclo = True
                            Exit For
                        End If
                    Next k
                End If
                If FinitoCiclo Then Exit For
            Next s
        Next t
        If FinitoCiclo Then

            ' Stampa delle forze di rottura nei nodi se esistono squilibri in direzione verticale o assiale
            ' o componenti non nulle di forze nodali nella direzione dei gradi di vincolo esterno attivi
            '------------------------------------------------------------------------------------------
            AggiungiRiga(Txt, "") : AggiungiRiga(Txt, "") : AggiungiRiga(Txt, "SQUILIBRIO NEI NODI")
            AggiungiRiga(Txt, "")
            If SistInt Then
                AggiungiRiga(Txt, "pilastro  piano        Fx (KN)      Fy (kN)      M (kNm)")
            Else
                AggiungiRiga(Txt, "pilastro  piano        Fx (t)       Fy (t)       M (tm)")
            End If
            AggiungiRiga(Txt, "")

            For j = 1 To IZ
                ' Recovers floor s and position r from node number j = RZ*s+2+r. Example RZ = 3, j
                ' = 8: Int(5/3) = 1 and r = 8-3-2 = 3. Foundation nodes 1..RZ+2 give s of 0 or -1
                ' (Int rounds a negative fraction down), clamped to 0, with r = j-1 from 0 to
                ' RZ+1.
                s = Int((j - 3) / RZ)
                If s < 0 Then s = 0
                If s = 0 Then r = j - 1 Else r = j - RZ * s - 2
                ' FinitoCiclo is reused as the per-node flag, and Star marks which components pass
                ' the test.
                FinitoCiclo = False
                For k = 1 To 3
                    If N(j, k) > NL And Math.Abs(SqF(r, s, k)) > 0.01 Then
                        FinitoCiclo = True : Star(k) = True
                    Else
                        Star(k) = False
                    End If
                Next k
                If FinitoCiclo Then
                    ls = PrintPilastro(r, RZ, NP) & PrintPiano(s)
                    For k = 1 To 3
                        If Not Star(k) Then
                            ls = ls + "         ----"
                        ElseIf SistInt Then
                            ls = ls + NumFormat("    ######.##", SqF(r, s, k))
                        Else
                            ls = ls + NumFormat("    #####.###", SqF(r, s, k))
                        End If
                    Next k
                    AggiungiRiga(Txt, ls)
                End If
            Next j
        End If

        ' Stampa degli squilibri sui traversi orizzontali
        ' nella direzione   delle forze applicate
        '  (se esiste uno squilibrio in tale direzione)
        '-----------------------------------------------
        FinitoCiclo = False
        For k = 1 To KZ
            ' The test is on the signed value, so only imbalances above +0.01 count, here and in
            ' the printing loop.
            If SqTrav(k) > 0.01 Then
                FinitoCiclo = True : Exit For
            End If
        Next k
        If FinitoCiclo Then
            AggiungiRiga(Txt, "") : AggiungiRiga(Txt, "") : AggiungiRiga(Txt, "SQUILIBRIO NEI TRAVERSI ORIZZONTALI")
            AggiungiRiga(Txt, "")
            If SistInt Then
                AggiungiRiga(Txt, "traverso    squilibrio (kN)")
            Else
                AggiungiRiga(Txt, "traverso    squilibrio (t)")
            End If
            AggiungiRiga(Txt, "")
            ' From the top chain down.
            For k = KZ To 1 Step -1
                If SqTrav(k) > 0.01 Then
                    If SistInt Then
                        S1 = NumFormat("  ###       ", k)
                        AggiungiRiga(Txt, S1 + NumFormat("######.##", SqTrav(k)))
                    Else
                        S1 = NumFormat("  ###       ", k)
                        AggiungiRiga(Txt, S1 + NumFormat("#####.###", SqTrav(k)))
                    End If
                End If
            Next k
        End If

    End Sub


    ''' <summary>
    ''' Label for span F: "sb.sin" for 0, the two column labels for 1..RZ-1, "sb.des" for RZ, and an
    ''' empty string for any other value.
    ''' </summary>
    Public Function PrintCampata(ByVal F As Integer, ByVal RZ As Integer, ByVal NP() As Integer) As String
        ' Sigla della campata
        Dim S1 As String = ""

        Select Case F
            Case 0
                S1 = "  sb.sin"
            Case 1 To RZ - 1
                S1 = NumFormat("### -", NP(F))
                S1 = S1 + NumFormat("###", NP(F + 1))
            Case RZ
                S1 = "  sb.des"
        End Select
        Return S1
    End Function


    ''' <summary>
    ''' "fond." for level 0, otherwise the floor number; the result is an Object that callers join
    ''' with &amp;.
    ''' </summary>
    Public Function PrintPiano(ByRef P As Integer) As Object
        ' Sigla del piano
        Dim S1 As Object = ""

        If P = 0 Then
            S1 = "fond."
        Else
            S1 = NumFormat(" ##  ", P)
        End If
        Return S1
    End Function


    ''' <summary>
    ''' Label for position R on a row: "estr.sin" for the left foundation end 0, the column label
    ''' for 1..RZ, "estr.des" for RZ+1, empty otherwise.
    ''' </summary>
    Public Function PrintPilastro(ByRef R As Integer, ByRef RZ As Integer, ByRef NP() As Integer) As Object
        ' Sigla del pilastro
        Dim S1 As Object = ""

        Select Case R
            Case 0
                S1 = "estr.sin"
            Case 1 To RZ
                S1 = NumFormat(" ####   ", NP(R))
            Case RZ + 1
                S1 = "estr.des"
        End Select
        Return S1
    End Function


    ''' <summary>
    ''' Builds the section columns. Type 0 prints the type followed by dashes. Kind "R" prints type,
    ''' ZB, ZH and ZI; kind "G" prints type and ZI only; any other kind gives an empty string. With
    ''' TraRig &lt;&gt; 0 two rigid lengths follow, a 0 printed as "----".
    ''' </summary>
    Public Function PrintSez(ByVal L As Integer, ByVal FS() As String, ByVal ZB() As Double, ByVal ZH() As Double, ByVal ZI() As Double,
    ByVal TraRig As Integer, ByVal TrRigSin As Double, ByVal TrRigDes As Double) As String
        ' Caratteristiche della sezione e dei tratti rigidi
        Dim S1 As String = ""

        If L = 0 Then
            S1 = NumFormat("###  ----  ----  --------", L)
        ElseIf FS(L) = "R" Then
            S1 = NumFormat("### ", L)
            S1 = S1 + NumFormat("##.## ", ZB(L))
            S1 = S1 + NumFormat("##.## ", ZH(L))
            S1 = S1 + NumFormat("##.######", ZI(L))
        ElseIf FS(L) = "G" Then
            S1 = NumFormat("###  ----  ---- ", L)
            S1 = S1 + NumFormat("##.######", ZI(L))
        End If

        If TraRig <> 0 Then
            If TrRigSin = 0 Then S1 = S1 + "    ----  " Else S1 = S1 + NumFormat("   ##.##  ", TrRigSin)
            If TrRigDes = 0 Then S1 = S1 + "    ----  " Else S1 = S1 + NumFormat("   ##.##  ", TrRigDes)
        End If
        Return S1
    End Function


    ''' <summary>
    ''' True for type 0 or for a type whose ZA and ZI are both 0. Every routine that builds,
    ''' numbers, loads or prints elements uses it to decide whether an element exists, which keeps
    ''' their element counts in step. A nonzero L must be a valid index into ZA and ZI.
    ''' </summary>
    Public Function SezioneNulla(ByVal L As Integer, ByVal ZA() As Double, ByVal ZI() As Double) As Boolean
        ' Sezione assente o con caratteristiche nulle
        If L = 0 Then
            Return True
        ElseIf ZA(L) = 0 And ZI(L) = 0 Then
            Return True
        Else
            Return False
        End If
    End Function


End Module
