Option Explicit On
Imports System
Imports System.Math

Module SolSist


#Region "Soluzione di sistemi lineari simmetrici tipo K1 (con profilo a banda)"

''' <summary>
''' Risolve un sistema lineare Ax=B di qualsiasi ordine. 
''' Il valore della soluzione x_i viene restituito nell'array B[i].
''' </summary>
''' <param name="A">Matrice dei coefficienti quadrata, già fattorizzata da Triang.</param>
''' <param name="B">Vettore dei temini noti - al termine della procedura,<br/>
''' contiene i valori della soluzione</param>
''' <param name="IPVT">Vettore intero che contiene in IPVT[i] l'indice della riga scambiata<br/>
''' con quella i-esima durante la fattorizzazione.</param>
''' <param name="ErCod">Viene restituita una variabile di errore che vale 0 se la procedura è andata a buon fine.</param>
Public Sub Risolve(ByVal A(,) As Double, ByRef B() As Double, ByVal IPVT() As Integer, _
                   ByRef ErCod As Integer)
    ErCod = 0
    Dim i, j, L, K As Integer
    L = LBound(A, 1) : K = LBound(A, 2)
    Dim N, M, NB, NP As Integer
    N = UBound(A, 1) : NP = UBound(A, 2)
    M = LBound(B) : NB = UBound(B)
    Dim Pip, T As Integer
    Pip = LBound(IPVT) : T = UBound(IPVT)
    If L > 1 Or K > 1 Or M > 1 Or Pip > 1 Then
        MsgBox("ERRORE 1 in Risolve - limiti inferiori di A, B o IPVT maggiori di 1")
        ErCod = 1 : Exit Sub
    End If
    If N <> NP Then MsgBox("ERRORE 2 in Risolve - matrice dei coefficienti A non quadrata") : ErCod = 2 : Exit Sub
    ' B is used at 1..N and IPVT at 1..N-1.
    If NB < N Or T < N - 1 Then MsgBox("ERRORE 3 in Risolve - array B o IPVT insufficiente") : ErCod = 3 : Exit Sub
    '*** Triangolarizzazione della matrice:
    Dim P As Integer = N
    ' Follows Triang's step order: swap for step j first, then eliminate with column j's
    ' multipliers.
    For j = 1 To P - 1
        ' Sa1: scambia tra loro gli elementi B[i]
        Swap(B(j), B(IPVT(j)))
        For i = j + 1 To P
            ' Sa2: il coeff. di riga i della colonna j-esima  viene posto a 0 e il
            ' termine noto corrispondente viene modificato di conseguenza
            B(i) = B(i) - A(i, j) * B(j)
        Next i
    Next j
    ' *** Determinazione di B (soluzione del sistema dato)
    For j = P To 1 Step -1
        ' Back substitution by columns: once B(j) is final, its share is removed from every
        ' row above.
        B(j) = B(j) / A(j, j)
        For i = 1 To j - 1
            B(i) = B(i) - A(i, j) * B(j)
        Next i
    Next j

End Sub


''' <summary>
''' Risolve un sistema simmetrico KTT·B = KTA della forma 12 )(2.7.10) con le tecniche del "profilo a banda.</summary>
''' <param name="KTT">Matrice profilo a banda KTT, già triangolarizzata.</param>
''' <param name="KTA">Matrice profilo KTA (NT X NA).<br/> 
''' NT è l'ordine della matrice KTT, NA è il numero dei vettori-spostamento fra loro indipendenti.</param>
''' <param name="KAA">Vettore di dimensione uguale al numero degli elementi della matrice KAA.</param>
''' <param name="SB">Indica la semiampiezza di banda.</param>
''' <param name="RID">Parametro che indica l'operazione richiesta: <br/>
''' Se RID=0 vengono eseguite la riduzione del termine noto, la soluzione con KTT e il calcolo finale;<br/> 
''' Se RID=1, viene eseguita solo la riduzione del termine noto;<br/> 
''' Se RID=2 viene eseguito solo il calcolo finale.</param>
''' <param name="B">Vettore che, al momento dell'ingresso nella procedura, contiene<br/>
''' il termine noto del sistema sopraindicato, costituito dal vettore delle azioni perturbanti KTB;  <br/>
''' al termine della procedura, esso contiene la soluzione x del precedente sistema.</param>
''' <param name="ErCod">Numero intero, restituito da questa procedura, <br/>
''' indicante il verificarsi di un eventuale errore. <br/> 
''' ErCod=0 indica che non sono stati riscontrati errori, <br/>
''' mentre ErCod=n (con n=1,2,...) indica che l' n-mo errore.</param>
Public Sub RisolveK1(ByVal KTT(,) As Double, ByVal KTA(,) As Double, ByVal KAA() As Double, _
                 ByVal SB As Integer, ByVal RID As Integer, ByRef B() As Double, ByRef ErCod As Integer)
    ErCod = 0
    Dim J, K, L, M, N, I, h, NBA As Integer
    Dim Coeff As Double
    Dim KBB, KLL, KMM, KPP, KQQ, KUU, KVV, KYY As Integer
    Dim NA, NT As Integer
    ' VERIFICA SULLE DIMENSIONI DEGLI ARRAY
    KBB = LBound(KTT, 1) : KMM = LBound(KTT, 2)
    NT = UBound(KTT, 1) : NA = UBound(KTT, 2)
    KLL = LBound(KTA, 1) : KPP = LBound(KTA, 2)
    KVV = UBound(KTA, 1) : KYY = UBound(KTA, 2)
    KUU = LBound(KAA, 1)
    KQQ = UBound(KAA, 1)
    Dim KBB1, KQQ1 As Integer
    KBB1 = LBound(B) : KQQ1 = UBound(B)
    ' A lower bound of 0 passes, and element 0 is never read or written because every loop
    ' starts at 1.
    If KBB > 1 Or KMM > 1 Or KLL > 1 Or KPP > 1 Or KUU > 1 Then
        MsgBox("ERRORE 1 in RisolveK1 - limiti inferiori di KTT, KTA o KAA maggiori di 1")
        ErCod = 1
        Exit Sub
    End If
    If NT <> NA Then MsgBox("ERRORE 2 in RisolveK1 - matrice KTT non quadrata") : ErCod = 2 : Exit Sub
    ' B holds the NT T components at 1..NT, followed by the K A components at NT+1..NT+K.
    L = NT : K = KYY : M = L + K
    ' KAA must hold exactly the SB packed diagonals: K + (K-1) + ... + (K-SB+1) = K*SB -
    ' SB*(SB-1)/2 entries, which is 12 for K = 5 and SB = 3. SB*(SB-1) is always even, so the
    ' division is exact.
    If KQQ <> K * SB - SB * (SB - 1) / 2 Then MsgBox("ERRORE 3 in RisolveK1 - dimensioni di KAA non corrette") : ErCod = 3 : Exit Sub
    If KVV <> L Then MsgBox("ERRORE 4 in RisolveK1 - dimensioni di KTA non corrette") : ErCod = 4 : Exit Sub
    If KBB1 > 1 Then MsgBox("ERRORE 5 in RisolveK1 - limiti inferiori di B maggiori di 1") : ErCod = 5 : Exit Sub
    If KQQ1 < M Then MsgBox("ERRORE 6 in RisolveK1 - array B insufficiente") : ErCod = 6 : Exit Sub

    ' FATTORIZZAZIONE DEL SISTEMA
    Select Case RID
        ' The order matters. TriangBaK1 reduces the A part of B and moves its effect into
        ' B(1..NT). The KTT solve needs that reduced B, and DeterminaBaK1 needs the T
        ' solution.
        Case 0 ' FATTORIZZAZIONE DEL SISTEMA E CALCOLO DI  KTAB CON MEMORIZZAZIONE DELLE MATRICI FATTORIZZATE
            TriangBaK1(K, L, SB, B, KAA, KTA)


            ' SOLUZIONE DEL SISTEMA PER B (ovvero per KTAB)
            ' Sa1: calcolo della soluzione B dalla base alla sommita'
            For J = L To 1 Step -1
                ' The unscaled value is kept because the multipliers KTT(I,J) were already
                ' divided by KTT(J,J).
                Coeff = B(J)
                B(J) = B(J) / KTT(J, J)
                For I = 1 To J - 1
                    B(I) = B(I) - KTT(I, J) * Coeff
                Next I
            Next J

            ' Sa2: calcolo della soluzione B dalla risalita
            For J = 1 To L
                ' This top-down pass uses the transposed multipliers KTT(J,I) and may start
                ' only after the first pass is complete.
                For I = J + 1 To L
                    B(I) = B(I) - KTT(J, I) * B(J)
                Next I
            Next J
            ' CALCOLO DI   A(transp)B
            DeterminaBaK1(K, L, SB, B, KAA, KTA)

        ' RID = 1 leaves B(1..NT) reduced but not solved for KTT.
        Case 1 ' FATTORIZZAZIONE DEL SISTEMA E CALCOLO DI  KTAB CON MEMORIZZAZIONE DELLE MATRICI FATTORIZZATE
            TriangBaK1(K, L, SB, B, KAA, KTA)

        ' RID = 2 reads B(1..NT) as the T solution. Any RID other than 0, 1 or 2 changes
        ' nothing and leaves ErCod at 0.
        Case 2 ' SOLUZIONI APPROSSIMATE 0 USATE PER IL CALCOLO DI KTAB MEDIANTE FATTORIZZAZIONE DI KTT E PRODOTTO DI MATRICI
            DeterminaBaK1(K, L, SB, B, KAA, KTA)

    End Select

End Sub

#Region "Sottoprogrammi chiamati da RisolveK1"

Private Sub DeterminaBaK1(ByVal NA As Integer, ByVal NT As Integer, ByVal SB As Integer, ByRef B() As Double, _
                          ByVal KAA() As Double, ByVal KTA(,) As Double)
    ' in BA va il vettore Spostamenti incognita
    ' in B va il valore TB, in seguito diventa  TB-(TA * Ba)

    ' CALCOLO DEL PRODOTTO (A(trasp) * Ba) che viene sottratto dal termine TB
    Dim S, IJ, I, J, K, Ni, Nk As Integer
    ' Every A component depends on all T components through KTA, so those are subtracted
    ' before the band coupling among A components is applied.
    For I = 1 To NT
        For J = 1 To NA
            Ni = NT + J : B(Ni) = B(Ni) - KTA(I, J) * B(I)
        Next
    Next
    ' J ascends so that B(NT+J) is final before it is propagated to components NT+J+1 ..
    ' NT+J+S-1.
    For J = 1 To NA
        Ni = NT + J
        ' S is clipped so K never passes NA; NA = 5, SB = 3 and J = 4 give S = 2, so only
        ' component 5 is updated.
        If NA - J + 1 < SB Then S = NA - J + 1 Else S = SB
        IJ = NA : I = J
        For K = J + 1 To J + S - 1
            Nk = NT + K : I = I + IJ : IJ = IJ - 1
            B(Nk) = B(Nk) - KAA(I) * B(Ni)
        Next

    Next

End Sub

Private Sub TriangBaK1(ByVal NA As Integer, ByVal NT As Integer, ByVal SB As Integer, ByRef B() As Double, _
                     ByVal KAA() As Double, ByVal KTA(,) As Double)
    ' TRIANGOLARIZZAZIONE DI KAA con memorizzazione delle matrici fattorizzate.
    ' Nel vettore B (che contiene il termine TB), in corrispondenza delle componenti
    ' di spostamento da eliminare, vengono modificate le componenti di forza.
    ' In BA, alla fine, ci saranno le componenti di spostamento
    Dim T, S, P, I, J, JJ, Ni As Integer
    Dim Coeff As Double
    ' Runs in the same order as the reduction in TriangK1, so each B(NT+J) is final when it is
    ' divided and propagated.
    For J = NA To 1 Step -1
        ' The stored multipliers apply to the value before division, since they were already
        ' divided by KAA(J).
        Coeff = B(NT + J)
        B(NT + J) = B(NT + J) / KAA(J)
        If J < SB Then S = J Else S = SB
        P = J - S + 1 : JJ = NA : T = J
        For I = J - 1 To P Step -1
            Ni = NT + I : JJ = JJ - 1 : T = T + JJ : B(Ni) = B(Ni) - KAA(T) * Coeff
        Next I
        ' The eliminated component's load is also removed from the T part through the KTA
        ' multipliers.
        For I = 1 To NT
            ' eliminazione degli spostamenti (dipendenti)
            ' questa istruzione viene eseguita per J = 1 possono anche mancare degli elementi
            B(I) = B(I) - KTA(I, J) * Coeff
        Next I
    Next J
    ' NEL VETTORE B SONO MEMORIZZATE LE COMPONENTI DI SPOSTAMENTO
End Sub

#End Region

''' <summary>
''' Risolve un sistema simmetrico KTT·B = KTA della forma 12 )(2.7.10) con le tecniche del "profilo a banda.</summary>
''' <param name="KTT">Matrice profilo a banda KTT, già triangolarizzata.</param>
''' <param name="KTA">Matrice profilo KTA (NT X NA).<br/> 
''' NT è l'ordine della matrice KTT, NA è il numero dei vettori-spostamento fra loro indipendenti.</param>
''' <param name="KAA">Matrice KAA (NA X SB).</param>
''' <param name="SB">Indica la semiampiezza di banda.</param>
''' <param name="RID">Parametro che indica l'operazione richiesta: <br/>
''' Se RID=0 vengono eseguite la riduzione del termine noto, la soluzione con KTT e il calcolo finale;<br/> 
''' Se RID=1, viene eseguita solo la riduzione del termine noto;<br/> 
''' Se RID=2 viene eseguito solo il calcolo finale.</param>
''' <param name="B">Vettore che, al momento dell'ingresso nella procedura, contiene<br/>
''' il termine noto del sistema sopraindicato, costituito dal vettore delle azioni perturbanti KTB;  <br/>
''' al termine della procedura, esso contiene la soluzione x del precedente sistema.</param>
''' <param name="ErCod">Numero intero, restituito da questa procedura, <br/>
''' indicante il verificarsi di un eventuale errore. <br/> 
''' ErCod=0 indica che non sono stati riscontrati errori, <br/>
''' mentre ErCod=n (con n=1,2,...) indica che l' n-mo errore.</param>
Public Sub RisolveK2(ByVal KTT(,) As Double, ByVal KTA(,) As Double, ByVal KAA(,) As Double, _
                     ByVal SB As Integer, ByVal RID As Integer, ByRef B() As Double, _
                     ByVal MostraEr As Boolean, ByRef ErCod As Integer)
    ErCod = 0
    Dim J, K, L, M, N, I, h As Integer
    Dim Coeff As Double
    Dim KBB, KLL, KMM, KPP, KQQ, KQR, KVV, KYY As Integer
    Dim NA, NT As Integer
    ' VERIFICA SULLE DIMENSIONI DEGLI ARRAY
    KBB = LBound(KTT, 1) : KMM = LBound(KTT, 2)
    NT = UBound(KTT, 1) : NA = UBound(KTT, 2)
    KLL = LBound(KTA, 1) : KPP = LBound(KTA, 2)
    KVV = UBound(KTA, 1) : KYY = UBound(KTA, 2)
    KQQ = LBound(KAA, 1) : KQR = LBound(KAA, 2)
    Dim KBB1, KQQ1, KUU1, KUR1 As Integer
    KUU1 = UBound(KAA, 1) : KUR1 = UBound(KAA, 2)
    KBB1 = LBound(B) : KQQ1 = UBound(B)
    ' MostraEr only controls the message boxes; ErCod is set in every case.
    If KBB > 1 Or KMM > 1 Or KLL > 1 Or KPP > 1 Or KQQ > 1 Or KQR > 1 Then
        If MostraEr Then MsgBox("ERRORE 1 in RisolveK2 - limiti inferiori di KTT, KTA o KAA maggiori di 1")
        ErCod = 1
        Exit Sub
    End If
    If NT <> NA Then
        If MostraEr Then MsgBox("ERRORE 2 in RisolveK2 - matrice KTT non quadrata")
        ErCod = 2
        Exit Sub
    End If
    L = NT : K = KYY : M = L + K
    ' KAA is NA x SB: KAA(I, d+1) holds entry (I, I+d), with column 1 as the diagonal.
    If KUU1 <> K Or KUR1 <> SB Then
        If MostraEr Then MsgBox("ERRORE 3 in RisolveK2 - dimensioni di KAA non corrette")
        ErCod = 3
        Exit Sub
    End If
    If KVV <> L Then
        If MostraEr Then MsgBox("ERRORE 4 in RisolveK2 - dimensioni di KTA non corrette")
        ErCod = 4
        Exit Sub
    End If
    If KBB1 > 1 Then
        If MostraEr Then MsgBox("ERRORE 5 in RisolveK2 - limiti inferiori di B maggiori di 1")
        ErCod = 5
        Exit Sub
    End If
    If KQQ1 < M Then
        If MostraEr Then MsgBox("ERRORE 6 in RisolveK2 - array B insufficiente")
        ErCod = 6
        Exit Sub
    End If
    ' FATTORIZZAZIONE DEL SISTEMA
    Select Case RID
        ' Same sequence and reasons as in RisolveK1, using the two-dimensional KAA.
        Case 0 ' FATTORIZZAZIONE DEL SISTEMA E CALCOLO DI  KTAB CON MEMORIZZAZIONE DELLE MATRICI FATTORIZZATE
            TriangBaK2(K, L, SB, B, KAA, KTA)
            ' SOLUZIONE DEL SISTEMA PER B (ovvero per KTAB)
            ' Sa1: calcolo della soluzione B dalla base alla sommita'
            For J = L To 1 Step -1
                Coeff = B(J)
                B(J) = B(J) / KTT(J, J)
                For I = 1 To J - 1
                    B(I) = B(I) - KTT(I, J) * Coeff
                Next I
            Next J
            ' Sa2: calcolo della soluzione B dalla risalita
            For J = 1 To L
                For I = J + 1 To L
                    B(I) = B(I) - KTT(J, I) * B(J)
                Next I
            Next J
            ' CALCOLO DI   A(transp)B
            DeterminaBaK2(K, L, SB, B, KAA, KTA)
        Case 1 ' FATTORIZZAZIONE DEL SISTEMA E CALCOLO DI  KTAB CON MEMORIZZAZIONE DELLE MATRICI FATTORIZZATE
            TriangBaK2(K, L, SB, B, KAA, KTA)
        Case 2 ' SOLUZIONI APPROSSIMATE 0 USATE PER IL CALCOLO DI KTAB MEDIANTE FATTORIZZAZIONE DI KTT E PRODOTTO DI MATRICI
            DeterminaBaK2(K, L, SB, B, KAA, KTA)
    End Select

End Sub

#Region "Sottoprogrammi chiamati da RisolveK2"

Private Sub DeterminaBaK2(ByVal NA As Integer, ByVal NT As Integer, ByVal SB As Integer, ByRef B() As Double, _
                          ByVal KAA(,) As Double, ByVal KTA(,) As Double)
    ' in BA va il vettore Spostamenti incognita
    ' in B va il valore TB, in seguito diventa  TB-(TA * Ba)
    ' CALCOLO DEL PRODOTTO (A(trasp) * Ba) che viene sottratto dal termine TB
    Dim S, IJ, I, J, K, Ni, Nk As Integer
    For I = 1 To NT
        For J = 1 To NA
            Ni = NT + J : B(Ni) = B(Ni) - KTA(I, J) * B(I)
        Next
    Next
    For J = 1 To NA
        Ni = NT + J
        If NA - J + 1 < SB Then S = NA - J + 1 Else S = SB
        For K = J + 1 To J + S - 1
            IJ = J - K : Nk = NT + K
            ' IJ = J - K is negative, so KAA(J, K-J+1) is entry (J,K).
            B(Nk) = B(Nk) - KAA(J, 1 - IJ) * B(Ni)
        Next
    Next
End Sub

Private Sub TriangBaK2(ByVal NA As Integer, ByVal NT As Integer, ByVal SB As Integer, ByRef B() As Double, _
                       ByVal KAA(,) As Double, ByVal KTA(,) As Double)
    ' TRIANGOLARIZZAZIONE DI KAA con memorizzazione delle matrici fattorizzate.
    ' Nel vettore B (che contiene il termine TB), in corrispondenza delle componenti
    ' di spostamento da eliminare, vengono modificate le componenti di forza.
    ' In BA, alla fine, ci saranno le componenti di spostamento
    Dim T, S, P, I, J, Ni As Integer
    Dim Coeff As Double
    For J = NA To 1 Step -1
        Ni = NT + J
        Coeff = B(Ni)
        B(Ni) = B(Ni) / KAA(J, 1)
        If J < SB Then S = J Else S = SB
        P = J - S + 1
        For I = J - 1 To P Step -1
            ' KAA(I, J-I+1) is entry (I,J) of the band.
            T = J - I : Ni = NT + I : B(Ni) = B(Ni) - KAA(I, T + 1) * Coeff
        Next I
        For I = 1 To NT
            ' questa istruzione viene eseguita per J = 1 possono anche mancare degli elementi
            B(I) = B(I) - KTA(I, J) * Coeff
        Next I
    Next J
    ' NEL VETTORE B SONO MEMORIZZATE LE COMPONENTI DI SPOSTAMENTO
End Sub

#End Region


#End Region

#Region "Triangolarizzazione di un sistema lineare"

''' <summary>
''' Factorizes A in place with partial pivoting, choosing the largest magnitude in each column.
''' A and IPVT are the input of Risolve.
''' </summary>
Public Sub Triang(ByRef A(,) As Double, ByRef IPVT() As Integer, ByRef ErCod As Integer)
    ErCod = 0
    Dim i, j, L, K As Integer
    L = LBound(A, 1) : K = LBound(A, 2)
    Dim N, M, NIP As Integer
    N = UBound(A, 1) : M = UBound(A, 2)
    Dim Pip, T As Integer
    Pip = LBound(IPVT) : T = UBound(IPVT)
    If L > 1 Or K > 1 Or Pip > 1 Then
        MsgBox("ERRORE 1 in Triang - limiti inferiori di A o IPVT maggiori di 1")
        ErCod = 1 : Exit Sub
    End If
    If N <> M Then MsgBox("ERRORE 2 in Triang - matrice dei coefficienti A non quadrata") : ErCod = 2 : Exit Sub
    ' IPVT is written only for steps 1..N-1, since the last row has no pivot search.
    If T < N - 1 Then MsgBox("ERRORE 3 in Triang - array IPVT insufficiente") : ErCod = 3 : Exit Sub
    '*** Triangolarizzazione della matrice:
    Dim h As Integer
    Dim P As Integer = N
    For j = 1 To P - 1
        '   ricerca elemento massimo in colonna A(i,j)
        NIP = j
        For i = j + 1 To P
            ' The strict > keeps the first of equal magnitudes. If the column is zero from row
            ' j down, NIP stays j and the check below reports a singular matrix.
            If Abs(A(i, j)) > Abs(A(NIP, j)) Then NIP = i
        Next
        IPVT(j) = NIP
        ' Sa1: scambia tra loro gli elementi A(NIP,j) e A(j,j)
        Swap(A(NIP, j), A(j, j))
        ' Exiting here leaves A and IPVT processed only up to column j-1.
        If A(j, j) = 0 Then MsgBox("ERRORE 4 in Triang - matrice dei coefficienti A singolare") : ErCod = 4 : Exit Sub
        ' fine ricerca
        For i = j + 1 To P
            ' Multipliers overwrite the entries they zero, so A ends with the multipliers
            ' below the diagonal and the upper factor on and above it.
            A(i, j) = A(i, j) / A(j, j) ' fattore per A(i1,i1)
        Next
        ' Rows are swapped one column at a time from column j on, and the multipliers in
        ' earlier columns stay in their rows. Risolve therefore applies swap j to B right
        ' before eliminating with column j, instead of permuting B once up front.
        For h = j + 1 To P
            ' Sa1: scambia tra loro gli elementi A(NIP,h) e A(j,h)
            Swap(A(NIP, h), A(j, h))
            ' Sa2: il coeff. di riga i della colonna j-esima  viene posto a 0 e il
            'coefficiente della riga i della colonna h-esima viene modificato di conseguenza
            If A(j, h) <> 0 Then
                For i = j + 1 To P
                    A(i, h) = A(i, h) - A(i, j) * A(j, h)
                Next
            End If
        Next
    Next
    ' The last pivot takes no search, but a zero there is a singular matrix too.
    If A(P, P) = 0 Then MsgBox("ERRORE 4 in Triang - matrice dei coefficienti A singolare") : ErCod = 4 : Exit Sub

End Sub

#End Region

#Region "Triangolarizzazione di sistemi simmetrici tipo K1"

''' <summary>
''' Triangolarizza un sistema simmetrico della forma 12 )(2.7.10), avente profilo a banda
''' senza immagazzinamento dell'inversa della matrice K -1.<br/>
''' Il parametro RID determina il tipo di triangolarizzazione richiesta.<br/>
''' Per la procedura che ne effettua la soluzione, vedere la sezione precedente.
''' <cite>par. 11.5.2</cite>
''' </summary>
''' <param name="KTT">Matrice profilo a banda <cite>11 )(2.7.1</cite><br/> 
''' Al termine della procedura KTT viene sostituita dalla decomposizione triangolare 
''' <cite>)(2.7.4'</cite> 
''' </param>
''' <param name="KTA">Matrice profilo KTA (NT X NA).<br/> 
''' NT è l'ordine della matrice KTT, NA è il numero dei vettori-spostamento fra loro indipendenti.<br/> 
''' Dopo la chiamata KTA contiene la matrice delle componenti dei vettori spostamento KTAB <cite>12 )(2.7.7</cite>.
''' </param>
''' <param name="KAA">Vettore di dimensione uguale al numero degli elementi della matrice KAA, da fattorizzare. <br/>
''' Al termine della fattorizzazione contiene la matrice decomposta KAA. <br/>
''' Il profilo di KAA deve, in ogni caso, essere memorizzato per colonne secondo lo schema 12 )(2.7.6.
''' </param>
''' <param name="SB">Indica la semiampiezza di banda.</param>
''' <param name="RID">Parametro che indica l'operazione richiesta: <br/>
''' Se RID=1, viene omessa la triangolarizzazione della matrice KTT;<br/> 
''' negli altri casi viene eseguita.
''' </param>
''' <param name="ErCod">Numero intero, restituito da questa procedura, indicante il verificarsi di un eventuale errore.<br/>
''' ErCod=0 indica che non sono stati riscontrati errori, <br/>
''' mentre ErCod=n (con n=1,2,...) indica che l' n-mo errore.
''' </param>
Public Sub TriangK1(ByRef KTT(,) As Double, ByRef KTA(,) As Double, ByRef KAA() As Double, _
                   ByVal SB As Integer, ByVal RID As Integer, ByRef ErCod As Integer)
    ErCod = 0
    Dim J, K, L, M, N, I, H As Integer
    Dim Coeff As Double
    Dim KBB, KLL, KMM, KPP, KQQ, KUU, KVV, KYY As Integer
    Dim NA, NT As Integer
    ' VERIFICA SULLE DIMENSIONI DEGLI ARRAY
    KBB = LBound(KTT, 1) : KMM = LBound(KTT, 2)
    NT = UBound(KTT, 1) : NA = UBound(KTT, 2)
    KLL = LBound(KTA, 1) : KPP = LBound(KTA, 2)
    KVV = UBound(KTA, 1) : KYY = UBound(KTA, 2)
    KUU = LBound(KAA, 1)
    KQQ = UBound(KAA, 1)
    If KBB > 1 Or KMM > 1 Or KLL > 1 Or KPP > 1 Or KUU > 1 Then
        MsgBox("ERRORE 1 in TriangK1 - limiti inferiori di KTT, KTA o KAA maggiori di 1")
        ErCod = 1
        Exit Sub
    End If
    If NT <> NA Then MsgBox("ERRORE 2 in TriangK1 - matrice KTT non quadrata") : ErCod = 2 : Exit Sub
    L = NT : K = KYY
    If KQQ <> K * SB - SB * (SB - 1) / 2 Then MsgBox("ERRORE 3 in TriangK1 - dimensioni di KAA non corrette") : ErCod = 3 : Exit Sub
    If KVV <> L Then MsgBox("ERRORE 4 in TriangK1 - dimensioni di KTA non corrette") : ErCod = 4 : Exit Sub
    ' TRIANGOLARIZZAZIONE DEL SISTEMA
    ' Sb2: ad ogni passaggio vengono annullati i coefficienti della riga J-ma, e
    ' la matrice del sistema viene normalizzata in modo che la diagonale principale sia costituita esclusivamente
    For J = K To 1 Step -1
        ' Components are eliminated from the last to the first. Each one is removed from the
        ' band rows above it and from every KTT row coupled to it through KTA. A zero diagonal
        ' exits with the arrays already reduced for the later components.
        If KAA(J) = 0 Then
            MsgBox("ERRORE 5 in TriangK1 - valore 0 nella diagonale principale di KAA")
            ErCod = 5 : Exit Sub
        End If
        Dim S, JJ As Integer
        ' S = min(J, SB) clips the band at row 1; for J = 2 and SB = 3, only row 1 is
        ' eliminated.
        If J < SB Then S = J Else S = SB
        Dim TAB, TBA, PA, W, IJ, Pip As Integer
        ' KAA is read diagonal by diagonal: the K main-diagonal entries first, then each
        ' further diagonal one entry shorter, so entry (I, I+d) sits at K + (K-1) + ... +
        ' (K-d+1) + I. Starting from PA = J with JJ = K, each step up adds the length of the
        ' next diagonal. For K = 5 and J = 4, entry (3,4) is at 4 + 4 = 8 and entry (2,4) is
        ' at 8 + 3 = 11.
        TAB = J - S + 1 : JJ = K : PA = J
        ' Column J of KTA is read here while still unscaled, since the loop at the end of this
        ' J step overwrites it with multipliers. The KAA band reduction must therefore come
        ' first.
        For I = J - 1 To TAB Step -1
            JJ = JJ - 1 : PA = PA + JJ
            If KAA(PA) <> 0 Then
                Coeff = KAA(PA) / KAA(J)
                For H = 1 To L
                    KTA(H, I) = KTA(H, I) - KTA(H, J) * Coeff
                Next
                TBA = K : W = I : IJ = JJ : Pip = PA
                For H = I To TAB Step -1
                    KAA(W) = KAA(W) - KAA(Pip) * Coeff
                    TBA = TBA - 1 : W = W + TBA : IJ = IJ - 1 : Pip = Pip + IJ
                Next
                ' The multiplier is stored only after the loop, because the loop's first pass
                ' (H = I) updates the diagonal KAA(I) using the original KAA(PA).
                KAA(PA) = Coeff
            End If
        Next
        For I = L To 1 Step -1
            If KTA(I, J) <> 0 Then
                Coeff = KTA(I, J) / KAA(J)
                For H = 1 To I
                    KTT(H, I) = KTT(H, I) - KTA(H, J) * Coeff
                Next
                KTA(I, J) = Coeff
            End If
        Next
    Next
    ' Sb3 TRIANGOLARIZZAZIONE DELLA MATRICE KTT (solo se RID=0 o RID=2)
    If RID <> 1 Then
        ' KTT is factorized without pivoting, from the last row upward. Entries above the
        ' diagonal become multipliers KTT(I,J)/KTT(J,J) and the diagonal keeps the pivots.
        ' RisolveK1 and RisolveK2 rely on this exact layout.
        For J = L To 1 Step -1
            If KTT(J, J) = 0 Then
                MsgBox("ERRORE 6 in TriangK1 - valore 0 nella diagonale principale di KTT (lo schema è labile)")
                ErCod = 6
                Exit Sub
            End If
            For I = J - 1 To 1 Step -1
                ' Skipping a zero entry changes nothing but the amount of work.
                If KTT(I, J) <> 0 Then
                    Coeff = KTT(I, J) / KTT(J, J)
                    For H = 1 To I
                        KTT(H, I) = KTT(H, I) - KTT(H, J) * Coeff
                    Next
                    KTT(I, J) = Coeff
                End If
            Next
        Next
    End If
End Sub

''' <summary>
''' Triangolarizza un sistema simmetrico della forma 12 )(2.7.11), avente profilo a banda
''' senza immagazzinamento dell'inversa della matrice K -1.<br/>
''' Il parametro RID determina il tipo di triangolarizzazione richiesta.<br/>
''' Per la procedura che ne effettua la soluzione, vedere la sezione precedente.
''' <cite>par. 11.5.2</cite>
''' </summary>
''' <param name="KTT">Matrice profilo a banda <cite>11 )(2.7.1</cite><br/> 
''' Al termine della procedura KTT viene sostituita dalla decomposizione triangolare 
''' <cite>)(2.7.4'</cite> 
''' </param>
''' <param name="KTA">Matrice profilo KTA (NT X NA).<br/> 
''' NT è l'ordine della matrice KTT, NA è il numero dei vettori-spostamento fra loro indipendenti.<br/> 
''' Dopo la chiamata KTA contiene la matrice delle componenti dei vettori spostamento KTAB <cite>12 )(2.7.7</cite>, 
''' se RID=0 o RID=1 e rimane invariata se RID=2.</param>
''' <param name="KAA"> Matrice di decomposizione <cite>11 )(2.7.6</cite> da fattorizzare. <br/>
''' Se RID=0 o RID=1, essa contiene al termine della fattorizzazione la matrice decomposta KAA. <br/>
''' Se RID=2, essa non viene modificata. <br/>
''' </param>
''' <param name="SB">Indica la semiampiezza di banda</param>
''' <param name="RID">Parametro che indica l'operazione richiesta: <br/>
''' Se RID=2, viene omessa la riduzione di KAA e KTA;<br/> 
''' Se RID=1, viene omessa la triangolarizzazione della matrice KTT.
''' </param>
''' <param name="ErCod">Numero intero, restituito da questa procedura, indicante il verificarsi di un eventuale errore.<br/>
''' ErCod=0 indica che non sono stati riscontrati errori, <br/>
''' mentre ErCod=n (con n=1,2,...) indica che l' n-mo errore.
''' </param>
Public Sub TriangK2(ByRef KTT(,) As Double, ByRef KTA(,) As Double, ByRef KAA(,) As Double, _
                   ByVal SB As Integer, ByVal RID As Integer, ByRef ErCod As Integer)
    ErCod = 0
    Dim J, K, L, M, N, I, H As Integer
    Dim Coeff As Double
    Dim KBB, KLL, KMM, KPP, KQQ, KQR, KVV, KYY As Integer
    Dim NA, NT As Integer
    ' VERIFICA SULLE DIMENSIONI DEGLI ARRAY
    KBB = LBound(KTT, 1) : KMM = LBound(KTT, 2)
    NT = UBound(KTT, 1) : NA = UBound(KTT, 2)
    KLL = LBound(KTA, 1) : KPP = LBound(KTA, 2)
    KVV = UBound(KTA, 1) : KYY = UBound(KTA, 2)
    KQQ = LBound(KAA, 1) : KQR = LBound(KAA, 2)
    Dim KUU1, KUR1 As Integer
    KUU1 = UBound(KAA, 1) : KUR1 = UBound(KAA, 2)
    If KBB > 1 Or KMM > 1 Or KLL > 1 Or KPP > 1 Or KQQ > 1 Or KQR > 1 Then
        MsgBox("ERRORE 1 in TriangK2 - limiti inferiori di KTT, KTA o KAA maggiori di 1")
        ErCod = 1
        Exit Sub
    End If
    If NT <> NA Then MsgBox("ERRORE 2 in TriangK2 - matrice KTT non quadrata") : ErCod = 2 : Exit Sub
    L = NT : K = KYY
    If KUU1 <> K Or KUR1 <> SB Then MsgBox("ERRORE 3 in TriangK2 - dimensioni di KAA non corrette") : ErCod = 3 : Exit Sub
    If KVV <> L Then MsgBox("ERRORE 4 in TriangK2 - dimensioni di KTA non corrette") : ErCod = 4 : Exit Sub
    ' TRIANGOLARIZZAZIONE DEL SISTEMA
    '   - NORMALIZZAZIONE E ASSEMBLAGGIO DELLA MATRICE KTT:
    ' Sb2: ad ogni passaggio vengono annullati i coefficienti della riga J-ma, e
    ' la matrice del sistema viene normalizzata in modo che la diagonale principale sia costituita esclusivamente
    ' di elementi unitari
    If RID <> 2 Then
        ' With RID = 2 KTT is factorized as passed. A RID = 1 call followed by a RID = 2 call
        ' performs the same steps as RID = 0.
        For J = K To 1 Step -1
            If KAA(J, 1) = 0 Then
                ErCod = 5 : Exit Sub
            End If
            Dim S, TAB, I1 As Integer
            If J < SB Then S = J Else S = SB
            TAB = J - S + 1
            For I = J - 1 To TAB Step -1
                I1 = J - I
                If KAA(I, I1 + 1) <> 0 Then
                    Coeff = KAA(I, I1 + 1) / KAA(J, 1)
                    For H = 1 To L
                        KTA(H, I) = KTA(H, I) - KTA(H, J) * Coeff
                    Next
                    For H = TAB To I
                        ' N = I - H + 1 makes KAA(H,N) entry (H,I) and KAA(H,N+I1) entry
                        ' (H,J).
                        N = I - H + 1 : KAA(H, N) = KAA(H, N) - KAA(H, N + I1) * Coeff
                    Next
                    KAA(I, I1 + 1) = Coeff
                End If
            Next
            For I = L To 1 Step -1
                If KTA(I, J) <> 0 Then
                    Coeff = KTA(I, J) / KAA(J, 1)
                    For H = 1 To I
                        KTT(H, I) = KTT(H, I) - KTA(H, J) * Coeff
                    Next
                    KTA(I, J) = Coeff
                End If
            Next
        Next
    End If
    ' Sb3 TRIANGOLARIZZAZIONE DELLA MATRICE KTT (solo se RID=0 o RID=2)
    If RID <> 1 Then
        For J = L To 1 Step -1
            If KTT(J, J) = 0 Then MsgBox("ERRORE 6 in TriangK2 - valore 0 nella diagonale principale di KTT (lo schema è labile)") : ErCod = 6 : Exit Sub
            For I = J - 1 To 1 Step -1
                If KTT(I, J) <> 0 Then
                    Coeff = KTT(I, J) / KTT(J, J)
                    For H = 1 To I
                        KTT(H, I) = KTT(H, I) - KTT(H, J) * Coeff
                    Next
                    KTT(I, J) = Coeff
                End If
            Next
        Next
    End If
End Sub

#End Region

End Module
