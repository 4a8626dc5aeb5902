' Numbers the structure's displacement unknowns, scatters element stiffness into the global
' matrices, and reads several sections of the input text. Incognite fills N with one global number
' per node and direction, using 0 where the V flag fixes a direction, and returns the counts Ntr,
' Nlat and NZ and the band width SB. FormaMat then reads N to pass each entry of an element matrix
' Kg, together with SB, to Inserimento. The Input routines pull strings in sequence from tInp with
' PrelevaStringa and echo them to tEco with EcoDati. On bad data they show a message box, set ER
' to 1 and return; when a string read ahead is not the one expected, InputIndMatSez, InputIntestaz
' and InputIntestCar call DecrementaRiga with 1.
Option Explicit On

Partial Module ProCom
    '
    '--------------------------------------------------------------------------------
    '
    ' Assembla nelle matrici di rigidezza globali la matrice Kg secondo la numerazione dei GDL
    '
    Sub FormaMat(ByVal NumNodi As Integer, ByRef NumEstr() As Integer, ByRef N(,) As Integer,
                 ByRef Kg(,) As Double, ByVal NL As Integer, ByVal SB As Integer,
                 ByRef KTT(,) As Double, ByRef KTA(,) As Double, ByRef KAA(,) As Double)
        '
        Dim I, J, K, L, NP As Integer, NodMat As Integer
        '
        Dim JN(3 * NumNodi) As Integer
        '
        ' porta nell'array JN i GDL nell'ordine in cui verra' fatta la numerazione
        For I = 1 To NumNodi
            ' JN maps the element's local degrees of freedom to global numbers. Local node I,
            ' direction J sits at slot 3*(I-1)+J, so node 2, direction 1 is slot 4, and NumEstr(I)
            ' picks the structure node whose row of N is read. Slot 0 of JN is never used.
            For J = 1 To 3
                'I è il nodo della struttura
                'J è il gdl del nodo: in NumEstr(I) si legge il numero del gdl
                JN(3 * (I - 1) + J) = N(NumEstr(I), J)
            Next J
        Next I
        '
        NP = 3 * NumNodi
        ' Each pair of local row K and column J whose global numbers are both non-zero passes
        ' Kg(K, J) to Inserimento with those two numbers. A zero marks a fixed direction, so its
        ' whole row and column of Kg are dropped. Example: JN(1..6) = 0, 4, 5, 0, 6, 7 keeps local
        ' rows and columns 2, 3, 5 and 6, sending Kg(2, 5) to global position (4, 6).
        For K = 1 To NP
            'iL K-esimo gdl della struttura
            NodMat = JN(K)
            If NodMat <> 0 Then
                ' va A vedere le letture della matrice N correlate dalla sua numerazione (varia J e non K)
                For J = 1 To NP
                    'Sono le colonne del gdl NodMat esimo, fissata la riga col valore del gdl non nullo
                    L = JN(J)
                    ' PORTA A INSERIMENTI VERI E PROPRI
                    If L <> 0 Then Inserimento(NodMat, L, Kg(K, J), NL, SB, KTT, KTA, KAA)
                Next J
            End If
        Next K
        '
    End Sub
    '
    '--------------------------------------------------------------------------------
    '
    ' Ottiene (e scrive in N) le incognite di spostamento divise in nodali ed aggiuntive;
    '
    Sub Incognite(ByVal IZ As Integer, ByVal JZ As Integer, ByVal KZ As Integer, ByVal TA() As String,
                  ByVal Estr(,) As Integer, ByVal V() As String, ByVal NI() As Integer, ByVal PI() As Integer,
                  ByVal NodFond As Integer, ByRef F_nodo() As Integer, ByRef N(,) As Integer,
                  ByVal F_spo() As Integer, ByRef Ntr As Integer, ByRef Nlat As Integer,
                  ByRef NZ As Integer, ByRef SB As Integer)
        '
        'Numera nella matrice N le incognite di spostamento di ciascun nodo; non tiene conto delle cerniere e degli eventuali
        'svincoli elastici concentrati
        '
        Dim I, J As Short, Inizio As Integer, Asta As Integer
        ' Numbers are handed out in a fixed order, so each class fills a contiguous range.
        ' First-direction unknowns of groups with non-zero PI get 1 to Ntr, and foundation
        ' second-direction unknowns get Ntr+1 to Nlat. Then come first-direction unknowns of
        ' groups with zero PI, and finally every remaining free direction, node by node, up to NZ.
        ' NI lists the KZ groups' indices into N one after another, each list ended by a 0.
        ' Character J of V(node) is "1" when direction J is fixed.
        Dim K As Integer, NF As Integer, NInc As Integer, SemiB As Integer, Lung As Integer
        Dim AssBlocco As Short, Incogn As Short
        Dim SBe As Short
        '
        ' POSIZIONA A -1 I COMPONENTI DELLA MATRICE DEI GDL
        For I = 1 To CShort(IZ)
            For J = 1 To 3
                ' -1 marks a direction not yet numbered, while 0 means fixed and positive values
                ' are unknowns, so the last pass can tell which entries earlier passes left
                ' untouched.
                N(CShort(I), CShort(J)) = -1
            Next J
        Next I

        Incogn = 0
        If Not KZ = 0 Then
            'riempimento della prima colonna della matrice N per i gruppi con PI diverso da zero
            Inizio = 1
            For J = 1 To CShort(KZ)
                If Not PI(J) = 0 Then
                    ' The whole group shares one number, tentatively the next free one. If any
                    ' member has its first direction fixed, the group gets 0 instead: with V(3) =
                    ' "000" and V(5) = "100", nodes 3 and 5 both get 0 in column 1.
                    AssBlocco = Incogn + 1
                    '
                    I = Inizio
                    Do While Not NI(I) = 0
                        If Mid(V(NI(I)), 1, 1) = "1" Then AssBlocco = 0
                        I = I + 1
                    Loop
                    '
                    I = Inizio
                    Do While Not NI(I) = 0
                        'assegna a tutte le aste del gruppo lo stesso valore di AssBlocco (solo per i gdl alla prima colonna)
                        N(NI(I), 1) = AssBlocco
                        I = I + 1
                    Loop
                    ' Incogn advances only for a non-zero group number, so a fully fixed group
                    ' uses up no number.
                    If Not AssBlocco = 0 Then
                        Incogn = Incogn + 1
                    End If
                    '
                    Inizio = I + 1
                Else
                    I = Inizio
                    Do While Not NI(I) = 0
                        I = I + 1
                    Loop
                    Inizio = I + 1
                End If
                '
            Next J

        End If
        ' The grouped unknowns numbered so far are exactly 1 to Ntr.
        Ntr = Incogn
        ' INTRODUCE LE EVENTUALI INCOGNITE VINCOLATE ( RAGGRUPPATE)
        If NodFond > 0 Then
            For NF = 1 To NodFond
                I = F_nodo(NF)
                ' Foundation nodes listed in F_nodo get their second-direction number right after
                ' the grouped ones, overwriting the -1, and get 0 if that direction is fixed.
                ' F_spo(NF) keeps the same value in the order of F_nodo.
                If CStr(Mid(V(I), 2, 1)) = "1" Then
                    N(I, 2) = 0
                Else
                    Incogn = Incogn + 1
                    N(I, 2) = Incogn
                End If
                F_spo(NF) = N(I, 2)
            Next NF
        End If
        ' Queste righe fin qui servono per determinare Ntr e Nlat
        '
        SemiB = Incogn - Ntr
        ' Nlat closes the two leading classes, and the band width computed below counts only
        ' numbers above it.
        Nlat = Incogn
        '
        ' INTRODUCE LE EVENTUALI INCOGNITE NODALI
        '
        If Not KZ = 0 Then
            ' This second walk over the same NI lists numbers, in the same way, only groups with
            ' PI equal to 0, so their numbers follow the foundation unknowns.
            Inizio = 1
            For J = 1 To CShort(KZ)    ' assegna a tutte le aste con gli stessi estremi lo stesso valore
                If PI(J) = 0 Then
                    AssBlocco = Incogn + 1
                    I = Inizio
                    Do While Not NI(I) = 0
                        If Mid(V(NI(I)), 1, 1) = "1" Then AssBlocco = 0
                        I = I + 1
                    Loop
                    I = Inizio
                    Do While Not NI(I) = 0
                        N(NI(I), 1) = AssBlocco
                        I = I + 1
                    Loop
                    If Not AssBlocco = 0 Then
                        Incogn = Incogn + 1
                    End If
                    Inizio = I + 1
                Else
                    ' Groups with non-zero PI were numbered in the first walk; here their list is
                    ' only skipped to advance Inizio.
                    I = Inizio
                    Do While Not NI(I) = 0
                        I = I + 1
                    Loop
                    Inizio = I + 1
                End If
            Next J

        End If
        '
        ' REIMMISSIONE PER OGNI NODO DELLE INCOGNITE SEMPLICI, INIZIALMENTE NON COMPARSE IN N
        '
        For I = 1 To CInt(IZ)
            For J = 1 To 3
                ' Only entries still at -1 are numbered, so directions already set by a group or
                ' foundation pass are never numbered twice. Example: after Incogn = 10, a node
                ' with all three entries at -1 and V = "000" gets 11, 12 and 13.
                If N(I, J) = -1 Then
                    If Mid(V(I), J, 1) = "1" Then
                        N(I, J) = 0
                    Else
                        Incogn = Incogn + 1
                        N(I, J) = Incogn
                    End If
                End If
            Next J
        Next I
        '
        ' CALCOLO DI NSP ( NUMERO TOTALE DEGLI SPOSTAMENTI )
        NZ = Incogn    'Numero totale di incognite rimaste
        SB = 0
        ' SB becomes the largest spread, over the JZ members, of the unknown numbers above Nlat
        ' found at end nodes Estr(Asta, 1) and Estr(Asta, 2); zeros and numbers up to Nlat are
        ' ignored. Lung starts at NZ and NInc at Nlat, so a member with no such number adds
        ' nothing. Example: end numbers 12, 15 and 20 above Nlat give Lung 12, NInc 20 and a
        ' spread of 8.
        For Asta = 1 To JZ
            Lung = NZ
            NInc = Nlat
            For J = 1 To 3
                For K = 1 To 2
                    SBe = N(Estr(Asta, K), J)
                    If SBe > Nlat Then
                        If Lung > SBe Then Lung = SBe
                        If NInc < SBe Then NInc = SBe
                    End If
                Next K
            Next J
            If NInc > Lung And SB < NInc - Lung Then SB = NInc - Lung 'Cerca semiB
        Next Asta

        ' Adding 1 counts the diagonal, so the spread of 8 yields SB = 9, and a structure with no
        ' number above Nlat ends with SB = 1.
        SB = SB + 1
    End Sub
    '
    '--------------------------------------------------------------------------------
    '
    ' Legge i dati dei domini di resistenza
    '
    Sub InputDatiDomini(ByRef tInp As Testo, ByRef tEco As Testo, ByRef nDom As Short,
                        ByRef DatiR() As DatiResistenza, ByRef ER As Integer)
        '
        Dim I, J, K, L As Short
        '
        If nDom = 0 Then Exit Sub
        '
        For I = 1 To nDom
            ' DatiR must already hold entries 1 to nDom, and each case sizes Dati to its own
            ' layout with ReDim. A rejected value sets ER to 1 and returns at once, leaving
            ' earlier domains filled and later ones untouched.
            DatiR(I).TipoDom = UCase(PrelevaStringa(tInp, ER))
            EcoDati(tEco, "'--- dominio: " & I & "    tipo di dominio: " &
                    DatiR(I).TipoDom, ER <> 0)
            '
            Select Case DatiR(I).TipoDom
                '
                Case "MV"
                    '
                    ReDim DatiR(I).Dati(2)
                    '
                    DatiR(I).Dati(0) = Val(PrelevaStringa(tInp, ER))
                    EcoDati(tEco, "--- MRd- = " & DatiR(I).Dati(0), ER <> 0)
                    '
                    DatiR(I).Dati(1) = Val(PrelevaStringa(tInp, ER))
                    EcoDati(tEco, "--- MRd+ = " & DatiR(I).Dati(1), ER <> 0)
                    '
                    DatiR(I).Dati(2) = Val(PrelevaStringa(tInp, ER))
                    EcoDati(tEco, "--- VRd = " & DatiR(I).Dati(2), ER <> 0)
                    '
                    If DatiR(I).Dati(0) < 0.0 Or DatiR(I).Dati(1) < 0.0 Or DatiR(I).Dati(2) < 0.0 Then
                        ' All three MV resistances must be non-negative; zero is accepted.
                        MsgBox("Esecuzione interrotta: i valori resistenti non possono essere negativi",
                               vbExclamation, "Errore nel file dati")
                        ER = 1
                        Exit Sub
                    End If
                    '
                Case "MNV1"
                    '
                    K = CShort(Val(PrelevaStringa(tInp, ER)))
                    EcoDati(tEco, "--- numero di coppie MN = " & CStr(K), ER <> 0)
                    '
                    If K < 2 Then
                        ' K below 2 is rejected, so K = 2 is the smallest count this test lets
                        ' through.
                        MsgBox("Esecuzione interrotta: il numero di coppie deve essere maggiore di 2",
                           vbExclamation, "Errore nel file dati")
                        ER = 1
                        Exit Sub
                    End If
                    '
                    ReDim DatiR(I).Dati(2 * K + 1)
                    ' For K pairs, Dati(0) holds K, pair J holds N at Dati(2J-1) and MRd at
                    ' Dati(2J), and the shear value closes at Dati(2K+1). With K = 3, N sits at 1,
                    ' 3 and 5, MRd at 2, 4 and 6, and VRd at 7.
                    DatiR(I).Dati(0) = K
                    '
                    For J = 1 To K
                        DatiR(I).Dati(2 * J - 1) = Val(PrelevaStringa(tInp, ER))
                        EcoDati(tEco, "--- N = " & DatiR(I).Dati(2 * J - 1), ER <> 0)
                        '
                        If J > 1 Then
                            ' Each N must not exceed the previous one, so the list runs from
                            ' positive to negative, and equal neighbours pass. Example: 500, 0,
                            ' -800 is accepted, while 0, 500 stops the read.
                            If DatiR(I).Dati(2 * J - 1) > DatiR(I).Dati(2 * J - 3) Then
                                MsgBox("Esecuzione interrotta: gli sforzi normali devono essere ordinati " &
                                       "(da trazione + a compressione -)",
                                       vbExclamation, "Errore nel file dati")
                                ER = 1
                                Exit Sub
                            End If
                        End If
                        '
                        DatiR(I).Dati(2 * J) = Val(PrelevaStringa(tInp, ER))
                        EcoDati(tEco, "--- MRd = " & DatiR(I).Dati(2 * J), ER <> 0)
                        '
                        If DatiR(I).Dati(2 * J) < 0.0 Then
                            MsgBox("Esecuzione interrotta: i valori resistenti del momento non possono essere negativi",
                                   vbExclamation, "Errore nel file dati")
                            ER = 1
                            Exit Sub
                        End If
                    Next J
                    '
                    DatiR(I).Dati(2 * K + 1) = Val(PrelevaStringa(tInp, ER))
                    EcoDati(tEco, "--- VRd = " & DatiR(I).Dati(2 * K + 1), ER <> 0)
                    '
                    If DatiR(I).Dati(2 * K + 1) < 0.0 Then
                        MsgBox("Esecuzione interrotta: il valore resistente del taglio non può essere negativo",
                               vbExclamation, "Errore nel file dati")
                        ER = 1
                        Exit Sub
                    End If
                    '
                Case "N1"
                    '
                    ReDim DatiR(I).Dati(1)
                    '
                    DatiR(I).Dati(0) = Val(PrelevaStringa(tInp, ER))
                    ' N1 takes two values, the tension one at index 0 and the compression one at
                    ' index 1. Both must be non-negative, so compression is given as a magnitude.
                    EcoDati(tEco, "--- NRd+(traz) = " & DatiR(I).Dati(0), ER <> 0)
                    '
                    DatiR(I).Dati(1) = Val(PrelevaStringa(tInp, ER))
                    EcoDati(tEco, "--- NRd-(compr) = " & DatiR(I).Dati(1), ER <> 0)
                    '
                    If DatiR(I).Dati(0) < 0.0 Or DatiR(I).Dati(1) < 0.0 Then
                        MsgBox("Esecuzione interrotta: i valori resistenti non possono essere negativi",
                               vbExclamation, "Errore nel file dati")
                        ER = 1
                        Exit Sub
                    End If
                    '
                Case "N2"
                    '
                    ReDim DatiR(I).Dati(3)
                    '
                    DatiR(I).Dati(0) = Val(PrelevaStringa(tInp, ER))
                    ' N2 takes four values at indices 0 to 3, in the order echoed, NRd+, Nu+, NRd-
                    ' and Nu-, all required non-negative.
                    EcoDati(tEco, "--- NRd+(traz) = " & DatiR(I).Dati(0), ER <> 0)
                    '
                    DatiR(I).Dati(1) = Val(PrelevaStringa(tInp, ER))
                    EcoDati(tEco, "--- Nu+(traz) = " & DatiR(I).Dati(1), ER <> 0)
                    '
                    DatiR(I).Dati(2) = Val(PrelevaStringa(tInp, ER))
                    EcoDati(tEco, "--- NRd-(compr) = " & DatiR(I).Dati(2), ER <> 0)
                    '
                    DatiR(I).Dati(3) = Val(PrelevaStringa(tInp, ER))
                    EcoDati(tEco, "--- Nu-(compr) = " & DatiR(I).Dati(3), ER <> 0)
                    '
                    If DatiR(I).Dati(0) < 0.0 Or DatiR(I).Dati(1) < 0.0 Or
                       DatiR(I).Dati(2) < 0.0 Or DatiR(I).Dati(3) < 0.0 Then
                        MsgBox("Esecuzione interrotta: i valori resistenti non possono essere negativi",
                               vbExclamation, "Errore nel file dati")
                        ER = 1
                        Exit Sub
                    End If
                    '
                Case Else
                    ' Any type code other than MV, MNV1, N1 or N2 ends the read with ER = 1.
                    MsgBox("Esecuzione interrotta: tipo di dominio non previsto",
                           vbExclamation, "Errore nel file dati")
                    ER = 1
                    Exit Sub
                    '
            End Select
            '
        Next I
        '
    End Sub
    '
    '--------------------------------------------------------------------------------
    '
    ' - Legge dati sul numero di materiali e di tipi vari di sezione;
    ' - Legge il numero di domini di resistenza.
    '
    Sub InputIndMatSez(ByRef tInp As Testo, ByRef tEco As Testo, ByVal Vers As String,
                       ByRef MatZ As Integer, ByRef LZ As Integer, ByRef nDom As Short, ByRef ER As Integer)
        '
        If Val(Vers) >= 4.1 Then
            ' Only version 4.1 or later carries a material count. Val reads the leading number of
            ' Vers, so "4.0" leaves MatZ at 0 without reading, while "4.1" requires a count above
            ' 0.
            MatZ = CInt(Val(PrelevaStringa(tInp, ER)))
            EcoDati(tEco, "'--- numero di tipi di materiali: " & CStr(MatZ), ER <> 0)
            If MatZ <= 0 Then
                MsgBox("Esecuzione interrotta: numero di materiali non ammissibile",
                       vbExclamation, "Errore nel file dati")
                ER = 1
                Exit Sub
            End If
        Else
            MatZ = 0
        End If
        '
        LZ = CInt(Val(PrelevaStringa(tInp, ER)))
        EcoDati(tEco, "'--- numero di tipi di sezione: " & CStr(LZ), ER <> 0)
        If LZ <= 0 Then
            MsgBox("Esecuzione interrotta: numero di tipi di sezione non ammissibile",
                   vbExclamation, "Errore nel file dati")
            ER = 1
            Exit Sub
        End If
        '
        If UCase(PrelevaStringa(tInp, ER)) = "NRES" Then
            ' The domain count is optional and announced by the keyword NRES, matched in any case;
            ' when it is present, the count must be above 0.
            nDom = CShort(Val(PrelevaStringa(tInp, ER)))
            EcoDati(tEco, "'--- numero di domini di resistenza: " & CStr(nDom), ER <> 0)
            If nDom <= 0 Then
                MsgBox("Esecuzione interrotta: numero di domini di resistenza non ammissibile",
                       vbExclamation, "Errore nel file dati")
                ER = 1
                Exit Sub
            End If
        Else
            nDom = 0
            ' Without the keyword, nDom is 0 and DecrementaRiga is called with 1 on the string
            ' just compared.
            DecrementaRiga(tInp, 1, ER)
        End If
        '
    End Sub
    '
    '--------------------------------------------------------------------------------
    '
    ' Legge l'intestazione del lavoro
    '
    Sub InputIntestaz(ByRef tInp As Testo, ByRef tEco As Testo, ByVal Prog As String,
                      ByVal Vers As String, ByRef Intest As String, ByRef ER As Integer)
        '
        Dim T As String
        '
        ' Primo tentativo di lettura intestazione
        '
        T = UCase(PrelevaStringa(tInp, ER))
        '
        If InStr(T, "TELGEN") > 0 Or
           InStr(T, "TELRET") > 0 Or InStr(T, "TELSPA") > 0 Then
            ' The first string counts as a program tag only when, upper-cased, it contains TELGEN,
            ' TELRET or TELSPA; the heading is then the following string.
            EcoDati(tEco, "'--- programma: """ & Prog & " " & Vers & """", ER <> 0)
        Else
            DecrementaRiga(tInp, 1, ER)
        End If
        '
        Intest = PrelevaStringa(tInp, ER)
        EcoDati(tEco, "'--- intestazione: """ & Intest & """", ER <> 0)
        '
    End Sub
    '
    '--------------------------------------------------------------------------------
    '
    Sub InputIntestCar(ByRef tInp As Testo, ByRef tEco As Testo, ByRef IntestCar As String,
                       ByVal Vers As String, ByRef ER As Integer)
        '
        Dim T As String
        '
        If Val(Vers) < 5.1 Then
            ' Versions below 5.1 carry no load heading.
            IntestCar = ""
        Else
            ' Only Vers exactly "5.1" inspects the next string. "5.10" passes the Val test above
            ' but takes the branch that always reads a heading.
            If Vers = "5.1" Then
                'serve a capire se la linea successiva presenta una M=? oppure meno
                T = PrelevaStringa(TxtInp, ER)
                ' A string starting with M=, in any case, is not a heading.
                If Left(UCase(T), 2) = "M=" Then
                    ' caso in cui non c'è intestazione
                    IntestCar = ""
                    DecrementaRiga(tInp, 1, ER)
                Else
                    ' A numeric string is not a heading: Val above 0, such as "12 kN" giving 12,
                    ' or the literal "0". Strings such as "-3" or text without leading digits are
                    ' kept as the heading.
                    If Val(T) > 0 Or (Val(T) = 0 And T = "0") Then
                        ' caso in cui non c'è intestazione
                        IntestCar = ""
                        DecrementaRiga(tInp, 1, ER)
                    Else
                        ' caso in cui c'è intestazione
                        IntestCar = T
                        EcoDati(tEco, "'--- intestazione carico: " & IntestCar, ER <> 0)
                    End If
                End If
            Else
                IntestCar = PrelevaStringa(TxtInp, ER)
                EcoDati(tEco, "'--- intestazione carico: " & IntestCar, ER <> 0)
            End If
        End If
        '
    End Sub
    '
    '--------------------------------------------------------------------------------
    '
    '    Legge modulo di Young e coefficiente di Poisson dei materiali
    '
    Sub InputMateriali(ByRef tInp As Testo, ByRef tEco As Testo, ByVal SistInt As Boolean,
                       ByVal MatZ As Integer, ByRef Emat() As Double, ByRef Gmat() As Double,
                       ByRef NiMat() As Double, ByRef ER As Integer)
        '
        Dim I As Short, G As Double, Poa As Double, Ea As Double
        '
        For I = 1 To CShort(MatZ)
            ' Each material takes two strings, E then Poisson's ratio, stored from index 1; MatZ 0
            ' reads nothing.
            Ea = Val(PrelevaStringa(tInp, ER))
            Poa = Val(PrelevaStringa(tInp, ER))
            EcoDati(tEco, "'--- modulo elastico E = " & Ea, ER <> 0)
            EcoDati(tEco, "'--- modulo di Poisson = " & Poa, ER <> 0)
            ' G = E / (2 (1 + nu)), so E = 210 with nu = 0.25 gives G = 84 before scaling.
            G = 0.5 / (1.0 + Poa) * Ea
            ' E and G are multiplied by 1000 when SistInt is True and by 10 otherwise, while NiMat
            ' keeps the ratio unscaled.
            If SistInt = True Then
                Emat(I) = Ea * 1000.0
                Gmat(I) = G * 1000.0
            Else
                Emat(I) = Ea * 10.0
                Gmat(I) = G * 10.0
            End If
            NiMat(I) = Poa
        Next I
        '
    End Sub
    '
    Sub InputModElast(ByRef tInp As Testo, ByRef tEco As Testo, ByVal SistInt As Boolean,
                      ByRef EL As Double, ByRef GL As Double, ByRef E As Double, ByRef G As Double, ByRef ER As Integer)
        ' Only E is read, and GL is fixed at 0.45 E, the value the formula of InputMateriali gives
        ' for a Poisson's ratio of about 0.111. Both use the same scaling, so EL = 30 with SistInt
        ' True gives E = 30000 and G = 13500.
        EL = Val(PrelevaStringa(tInp, ER))
        '
        EcoDati(tEco, "'--- modulo elastico E = " & EL, ER <> 0)
        '
        GL = 0.45 * EL
        If SistInt = True Then
            E = EL * 1000.0
            G = GL * 1000.0
        Else
            E = EL * 10.0
            G = GL * 10.0
        End If
    End Sub
    '
    '--------------------------------------------------------------------------------
    '
End Module
