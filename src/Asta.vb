Module Asta 'in comune col Tel2010
    'definizione di subroutine e function per analisi di strutture di aste piane
    '5.1) subroutine per il calcolo della matrice di rigidezza in coordinate globali, della lunghezza e dei seni e coseni
    Sub AstaInc(ByVal X1 As Double, ByVal X2 As Double, ByVal Y1 As Double, ByVal Y2 As Double, ByVal E As Double, ByVal A As Double, ByVal I As Double, ByRef L As Double, ByRef SnAl As Double, ByRef CsAl As Double, ByRef Ld(,) As Double, ByRef Kg(,) As Double)
        'Dati Input
        'X1, X2, Y1, Y2 : coordinate estremi dell'asta
        'E, A, I : modulo elast., area sez. e momento d'inerzia
        'Dati Output
        'L : lunghezza asta
        'SnAl, CsAl : seno e coseno dell'angolo alfa == > matrice ld
        'Kg : matrice di rigidezza dell'asta in coordinate globali

        'Costante moltiplicative
        Dim K As Double, C As Double, M As Double, J As Double
        'Coefficienti della matrice di rigidezza
        Dim R1 As Double, R2 As Double, P1 As Double, P2 As Double, Q1 As Double, Q2 As Double, Q3 As Double

        ' Calcola lunghezza, seno e coseno
        Geometria(X1, X2, Y1, Y2, L, SnAl, CsAl, Ld)
        'Calcolo costanti moltiplicative
        K = E * I / L
        ' K = EI/L, C = EI/L^2, M = EI/L^3 and J = EA/L. Geometria has already ended the program
        ' if L = 0.
        C = K / L
        M = C / L
        J = E * A / L
        'Calcolo coefficienti
        R1 = J * CsAl ^ 2 + 12 * M * SnAl ^ 2
        R2 = J * SnAl ^ 2 + 12 * M * CsAl ^ 2
        P1 = 6 * C * SnAl
        P2 = 6 * C * CsAl
        Q1 = 4 * K
        Q2 = 2 * K
        Q3 = (J - 12 * M) * SnAl * CsAl
        'Relazione forze spostamenti
        Kg(1, 1) = R1
        ' Kg is symmetric, with indices 1 to 6 as u1, v1, θ1, u2, v2, θ2 in global axes. For a
        ' horizontal member (CsAl = 1, SnAl = 0): R1 = EA/L, R2 = 12EI/L^3, Q3 = 0, P1 = 0 and P2
        ' = 6EI/L^2.
        Kg(1, 2) = Q3
        Kg(1, 3) = -P1
        Kg(1, 4) = -R1
        Kg(1, 5) = -Q3
        Kg(1, 6) = -P1
        Kg(2, 1) = Q3
        Kg(2, 2) = R2
        Kg(2, 3) = P2
        Kg(2, 4) = -Q3
        Kg(2, 5) = -R2
        Kg(2, 6) = P2
        Kg(3, 1) = -P1
        Kg(3, 2) = P2
        Kg(3, 3) = Q1
        Kg(3, 4) = P1
        Kg(3, 5) = -P2
        Kg(3, 6) = Q2
        Kg(4, 1) = -R1
        Kg(4, 2) = -Q3
        Kg(4, 3) = P1
        Kg(4, 4) = R1
        Kg(4, 5) = Q3
        Kg(4, 6) = P1
        Kg(5, 1) = -Q3
        Kg(5, 2) = -R2
        Kg(5, 3) = -P2
        Kg(5, 4) = Q3
        Kg(5, 5) = R2
        Kg(5, 6) = -P2
        Kg(6, 1) = -P1
        Kg(6, 2) = P2
        Kg(6, 3) = Q2
        Kg(6, 4) = P1
        Kg(6, 5) = -P2
        Kg(6, 6) = Q1

    End Sub
    ' 5.2 CONTRIBUTI SEMPLICI PER AGGIORNARE sl.
    'CarSolAzEstr : azioni applicate all'estremo iniziale
    Sub CarSolAzEstr(ByVal FX As Double, ByVal Fy As Double, ByVal Mz As Double, ByVal X As Double, ByVal L As Double, ByRef Sn As Double, ByRef Mf As Double, ByRef Ta As Double)
        'DATI INPUT :
        'FX,Fy,Mz = azioni concentrate all'estremo
        'X: ascissa del punto in cui si vuole conoscere la risposta del sistema
        'L : lunghezza asta
        'DATI OUTPUT :
        'Sn,Mf,Ta: sforzo normale , momento flettente e taglio ,nel punto di ascissa X
        If X < 0 Or X > L Then
            ' Any abscissa outside 0 to L shows a message and End terminates the application. The
            ' same rule applies in every routine below that checks abscissae.
            MsgBox("ERRORE 1 in CarSolAzEstr - valori dell'ascissa non accettabili")
            End
        End If
        ' The actions at the start are the only forces to the left of X. With Fy = 2, Mz = 3 and X
        ' = 4: Mf = 5 and Ta = 2.
        Sn = -FX
        Mf = Fy * X - Mz
        Ta = Fy
    End Sub
    'Stato della sollecitazione : contributi semplici (o esatti). "equilibrio esatto in coordinate locali" vedere testi del tel2010
    ' VER CarSol : carichi verticali
    'FM : forze applicate e momento
    Sub CarSolFM(ByVal FX As Double, ByVal Fy As Double, ByVal Mz As Double, ByVal X0 As Double, ByVal X As Double, ByVal L As Double, ByRef Sn As Double, ByRef Mf As Double, ByRef Ta As Double)
        'DATI INPUT :
        'FX,Fy,Mz =CARICHI CONCENTRATI (fz verticale)
        'XO:ascissa dell'applicazione del carico
        'X: ascissa del punto in cui si vuole conoscere la risposta del sistema
        'L : lunghezza asta
        'DATI OUTPUT :
        'Sn,Mf,Ta: sforzo normale , momento flettente e taglio ,nel punto di ascissa X
        If X0 < 0 Or X0 > L Or X < 0 Or X > L Then
            MsgBox("ERRORE 1 in CarSolFM - valori delle ascisse non accettabili")
            End
        End If
        ' A section at or before X0 receives nothing. The jump appears only for X > X0, so at X =
        ' X0 the value from the left is returned.
        If X <= X0 Then
            Sn = 0
            Mf = 0
            Ta = 0
        Else
            Sn = -FX
            Mf = Fy * (X - X0) - Mz
            Ta = Fy
        End If
    End Sub
    'CarSolQunif : carichi uniformemente distribuiti (all'interno del carico è codificato omaggiando il verso positivo)
    Sub CarSolQunif(ByVal Q As Double, ByVal N As Double, ByVal X As Double, ByVal L As Double, ByRef Sn As Double, ByRef Mf As Double, ByRef Ta As Double)
        ' Dati Input
        'Q, N :carichi uniformemente distribuiti ,rispettivamente ,ortogonale e tangenziale all'asta
        'X : ascissa
        'L : lunghezza asta
        ' Dati Output
        'Sn,Mf,Ta: sforzo normale , momento flettente e taglio
        If X < 0 Or X > L Then
            MsgBox("ERRORE 1 in CarSolQunif - valori dell'ascissa non accettabili")
            End
        End If
        ' With Q = 2, N = 1 and X = 3: Sn = -3, Mf = 9 and Ta = 6.
        Sn = -N * X
        Mf = Q * X ^ 2 / 2
        Ta = Q * X
    End Sub
    'CarSolQvar: carichi uniformemente variabili
    Sub CarSolQvar(ByVal Q1 As Double, ByVal Q2 As Double, ByVal X1 As Double, ByVal X2 As Double, ByVal X As Double, ByVal L As Double, ByRef Mf As Double, ByRef Ta As Double)
        'DATI IMPUT
        'Q1,Q2 VALORI DEL CARICO NEI PUNTI DI ASCISSA X1,X2 ORTOGNALE ALL'ASTA ;NELL'IPOTESI CHE IL CARICO ASSIALE SIA NULLO ,NON VI SONO INFLUENZE SULLA SN E GLI SFORZOI DI TAGLIO E MOMENTO SI CALCOLANO CON LE 2 RELAZIONI
        'X1,X2 :ASCISSE DEL PUNTO DI INIZIO E DI FINE DEL QVAR
        'X,L : ASCISSE DEL CARICO IN CUI SI VUOLEVA ESSERE QUANTIFICATE (0<=X<=L) E LUNGHEZZA DELL'ASTA
        'DATI OUTPUT
        'Mf,Ta : MOMENTO DI TAGLIO NELL'ASCISSE X
        'VARIABILI LOCALI
        'E : LUNGHEZZA DEL TRATTO DI CARICO
        'J : ASCISSA DEL PUNTO GENERICO DISTANTO DAL PUNTO INIZIALE
        'K : ASCISSA DEL PUNTO GENERICO DISTANTE DAL PUNTO X2
        'Z : VARIAZIONE LINEARE DEL CARICO
        'M,N: SISTEMI RISULTANTI STATICAMENTE EQUIVALENTE DEL CARICO NEL PUNTO X2

        Dim j As Double, k As Double, E As Double, l1 As Double, m As Double, n As Double
        If (X1 < 0) Or (X1 > L) Or (X2 < 0) Or (X2 > L) Or (X < 0) Or (X > L) Then
            MsgBox("ERRORE 1 in CarSolQvar - valori delle ascisse non accettabili")
            End
        End If
        ' X1 > X2 also terminates the application.
        If (X1 > X2) Then
            MsgBox("ERRORE 2 in CarSolQvar - ordine delle ascisse non accettabile")
            End
        End If
        ' In the middle branch X1 < X < X2, so E > 0. With X1 = X2 the last branch runs with E =
        ' 0, giving l1 = m = 0 and no division.
        If (X <= X1) Then
            Mf = 0
            Ta = 0
        ElseIf (X < X2) Then
            j = X - X1
            k = X - X2
            E = X2 - X1
            ' n is the fraction of the loaded segment lying left of X. With Q1 = Q2 = q this
            ' reduces to Mf = q*j^2/2 and Ta = q*j.
            n = j / E
            Mf = ((1 - (n / 3)) * Q1 + n / 3 * Q2) * j ^ 2 / 2
            Ta = ((1 - (n / 2)) * Q1 + n / 2 * Q2) * j
        Else
            k = X - X2
            E = X2 - X1
            ' l1 is the trapezoid's resultant and m its moment about X2: a rectangle Q1*E*E/2 plus
            ' a triangle (Q2-Q1)*E/2*E/3. With Q1 = 3, Q2 = 6 and E = 2: l1 = 9 and m = 8.
            l1 = (Q1 + Q2) / 2 * E
            m = (2 / 3 * Q1 + 1 / 3 * Q2) * E ^ 2 / 2
            Mf = l1 * k + m
            Ta = l1
        End If
    End Sub
    ' 5.2  Aggiornamento delladelle porprieta geometriche e della matrice di rotazione
    'Geometria : lunghezza, seni e coseni directors, matrice ld (coordinate locali ==> globali)
    Sub Geometria(ByVal X1 As Double, ByVal X2 As Double, ByVal Y1 As Double, ByVal Y2 As Double, ByRef L As Double, ByRef SnAl As Double, ByRef CsAl As Double, ByRef Ld(,) As Double)
        'Input
        'X1,X2,Y1,Y2 : coordinate estremi dell'asta => Output : L; SnAl, CsAl e Ld
        L = Math.Sqrt((X2 - X1) ^ 2 + (Y2 - Y1) ^ 2)
        ' A zero length shows a message, and End stops the whole application without raising an
        ' exception. Every routine that divides by this L relies on the check.
        If (L = 0) Then
            MsgBox("ERRORE 1 in Geometria - asta di lunghezza nulla")
            End
        End If
        ' These are the direction cosines from node 1 to node 2. For (0,0) to (3,4): L = 5, SnAl =
        ' 0.8 and CsAl = 0.6.
        SnAl = (Y2 - Y1) / L
        CsAl = (X2 - X1) / L
        ' Clearing Ld leaves zeros outside the two 2x2 rotation blocks and the two unit rotation
        ' entries. Ld must accept index 6.
        AzzeraMat(Ld)
        Ld(1, 1) = CsAl
        Ld(1, 2) = -SnAl
        Ld(2, 1) = SnAl
        Ld(2, 2) = CsAl
        Ld(3, 3) = 1
        Ld(4, 4) = CsAl
        Ld(4, 5) = -SnAl
        Ld(5, 4) = SnAl
        Ld(5, 5) = CsAl
        Ld(6, 6) = 1
    End Sub
    'matrici di rigidezza in coordinate locali
    '5.3) matrici di rigidezza in coordinate locali
    'KfCer : matrice di rigidezza per comportamento cercera
    Sub KfCer(ByVal ES As Short, ByVal E As Double, ByVal A As Double, ByVal I As Double, ByVal L As Double, ByRef Kf(,) As Double)
        'Dati Input
        'ES :primo estremo , tipo di vincolo
        '=1 semplice appoggio
        '=2 incastro
        '=3 estremo libero
        'E : modulo elastico dell'acciaio
        'A : orizzontale del singolo elemento strutturale
        'I : momento d'inerzia della sess. trasversale
        'L = lunghezza dell'asta
        'Dati Output
        'Kf: matrice di rigidezza

        'azzeramento della martice kf
        AzzeraMat(Kf)
        ' ES 1 or 2 gives a 2x2 matrix: the rotation of the end not hinged (3EI/L) and axial. ES 3
        ' gives a 1x1 matrix holding only EA/L. Any other ES leaves Kf all zero. The size must
        ' match the one KgCer allocates.
        Select Case ES
            Case 1, 2
                Kf(1, 1) = 3 * E * I / L
                Kf(2, 2) = E * A / L
            Case 3
                Kf(1, 1) = E * A / L
        End Select
    End Sub
    'KfCerTag : matrice di rigidezza per comportamento cercera tagliante
    Sub KfCerTag(ByVal ES As Short, ByVal E As Double, ByVal G As Double, ByVal CHI As Double, ByVal A As Double, ByVal I As Double, ByVal L As Double, ByRef Kf(,) As Double)
        'Dati Input
        'ES :primo estremo , tipo di vincolo
        '=1 semplice appoggio
        '=2 incastro
        '=3 estremo libero
        'E : modulo elastico dell'acciaio
        'A : orizzontale del singolo elemento strutturale
        'I : momento d'inerzia della sess. trasversale
        'L = lunghezza dell'asta
        'Dati Output
        'Kf: matrice di rigidezza
        'Variabili Locali
        'PHI: parametro di taglio
        Dim FI As Double
        ' kf segue
        FI = 3 * E * I * CHI / (G * A * L ^ 2)
        'azzeramento della martice kf
        AzzeraMat(Kf)
        ' The propped-end stiffness 3EI/L is reduced by (1+FI). FI = 0 gives KfCer.
        Select Case ES
            Case 1, 2
                Kf(1, 1) = 3 * E * I / L / (1 + FI)
                Kf(2, 2) = E * A / L
            Case 3
                Kf(1, 1) = E * A / L
        End Select
    End Sub

    'KfInc : matrice di rigidezza per comportamento incastro
    Sub KfInc(ByVal E As Double, ByVal A As Double, ByVal I As Double, ByVal L As Double, ByRef Kf(,) As Double)
        'Dati Input
        'E : modulo elastico dell'acciaio
        'A : orizzontale del singolo elemento strutturale
        'I : momento d'inerzia della sess. trasversale
        'L = lunghezza dell'asta
        'Dati Output
        'Kf: matrice di rigidezza
        '
        AzzeraMat(Kf)
        ' Positions 1 and 2 are the end rotations (4EI/L on the diagonal, 2EI/L coupling) and 3 is
        ' axial, the column order used by TInc.
        Dim CO As Double
        CO = 2 * E * I / L
        Kf(1, 1) = 2 * CO
        Kf(1, 2) = CO
        Kf(2, 1) = CO
        Kf(2, 2) = Kf(1, 1)
        Kf(3, 3) = E * A / L
    End Sub

    'KfIncTag : matrice di rigidezza per comportamento incastro tagliante
    Sub KfIncTag(ByVal E As Double, ByVal G As Double, ByVal CHI As Double, ByVal A As Double, ByVal I As Double, ByVal L As Double, ByRef Kf(,) As Double)
        'Dati Input
        'E : modulo elastico dell'acciaio
        'A : orizzontale del singolo elemento strutturale
        'I : momento d'inerzia della sess. trasversale
        'L = lunghezza dell'asta
        'Dati Output
        'Kf: matrice di rigidezza
        'Dati Locali
        'FI : parametro di taglio
        Dim FI As Double, CO As Double
        ' kf segue
        FI = 3 * E * I * CHI / (G * A * L ^ 2)
        ' FI = 3*E*I*CHI/(G*A*L^2), a quarter of the usual shear parameter, and G, A and L must be
        ' non-zero. FI = 0 reduces this to KfInc. With FI = 0.25: Kf(1,1) = 2.5*EI/L and Kf(1,2) =
        ' 0.5*EI/L.
        AzzeraMat(Kf)
        CO = 2 * E * I / L
        Kf(1, 1) = 2 * CO * (1 + FI) / (1 + 4 * FI)
        Kf(1, 2) = CO * (1 - 2 * FI) / (1 + 4 * FI)
        Kf(2, 1) = Kf(1, 2)
        Kf(2, 2) = Kf(1, 1)
        Kf(3, 3) = E * A / L
    End Sub

    'KfMol : matrice di rigidezza  per comportamento molle
    Sub KfMol(ByVal ES As Short, ByVal E As Double, ByVal A As Double, ByVal I As Double, ByVal L As Double, ByVal Kr1 As Double, ByVal Kr2 As Double, ByRef Kf(,) As Double)
        'Dati Input
        'ES  estremo, tipo di vincolo
        '=1 semiinc
        '=2 cerniera
        '=3 estremo libero
        'E : modulo elastico dell'acciaio
        'A : orizzontale del singolo elemento strutturale
        'I : momento d'inerzia della sess. trasversale
        'L = lunghezza dell'asta
        'Kr1,Kr2 : rigidezza della molla ai due estremi
        'Dati Output
        'Kf: matrice di rigidezza
        'Variabili Locali
        'P1,P2,C1,C2: variabili ausiliarie

        Dim P1 As Double, P2 As Double, C1 As Double, C2 As Double, K As Double
        ' Entries 1 and 2 are the end rotations and 3 is axial. This is the layout of KfInc, so
        ' KgMol pairs this matrix with TInc.
        K = E * I / L
        AzzeraMat(Kf)
        ' Individua questa tipologia
        Select Case ES
            ' Case 1 reads only Kr1, case 2 only Kr2, and case 3 both. An ES outside 1 to 3 leaves
            ' P1, P2 and C2 at 0, so only the axial stiffness remains. A very large Kr1 in case 1
            ' drives P1, P2 and C2 toward 1, which is KfInc. Kr1 = 0 gives Kf(1,1) = 0, Kf(2,2) =
            ' 3EI/L and Kf(1,2) = 0, a hinge at end 1.
            Case 1
                P1 = (Kr1 + 3 * K) / (Kr1 + 4 * K)
                P2 = Kr1 / (Kr1 + 4 * K)
                C2 = P2
            Case 2
                P1 = Kr2 / (Kr2 + 4 * K)
                P2 = (Kr2 + 3 * K) / (Kr2 + 4 * K)
                C2 = P1
            Case 3
                P1 = Kr2 * (Kr1 + 3 * K) / _
                     (Kr1 * Kr2 + 4 * K * (Kr1 + Kr2) + 12 * K ^ 2)
                P2 = Kr1 * (Kr2 + 3 * K) / _
                     (Kr1 * Kr2 + 4 * K * (Kr1 + Kr2) + 12 * K ^ 2)
                ' The shared denominator contains 12*K^2, so it is non-zero when K ≠ 0 and both
                ' springs are non-negative. With both springs 0 every bending term vanishes.
                C2 = Kr1 * Kr2 / _
                     (Kr1 * Kr2 + 4 * K * (Kr1 + Kr2) + 12 * K ^ 2)
        End Select
        Kf(1, 1) = 4 * K * P2
        Kf(2, 2) = 4 * K * P1
        Kf(1, 2) = 2 * K * C2
        Kf(2, 1) = Kf(1, 2)
        Kf(3, 3) = E * A / L
    End Sub

    'stato della solecitazione : contributi igrostatici
    Sub SlIncDTmatr(ByVal DTu As Double, ByVal DTf As Double, ByVal E As Double, ByVal A As Double, ByVal I As Double, ByVal H As Double, ByVal At As Double, ByRef Sl(,) As Double)
        'DTu : variazione termica uniforme
        'DTf : variazione termica a farfalla
        'H : altezza della sezione
        'At : coefficiente di dilatazione termica
        Sl(1, 1) = E * A * At * DTu
        ' These are fixed-fixed restraint forces. A uniform change gives axial E*A*At*DTu, and a
        ' gradient gives end moments E*I*At*DTf/H, so H must be non-zero. Neither produces shear.
        ' With E = 200000, A = 1000, At = 1.2E-5 and DTu = 10: Sl(1,1) = 24000.
        Sl(2, 1) = 0
        Sl(3, 1) = -E * I * At / H * DTf
        Sl(4, 1) = -Sl(1, 1)
        Sl(5, 1) = 0
        Sl(6, 1) = -Sl(3, 1)
    End Sub
    'stato della soll.: contributi semplici : agg sl per carichi q uniformemente distribuiti
    'SlIncFM  : caso di forze concentrate o momento
    Sub SlIncFM(ByVal FX As Double, ByVal Fy As Double, ByVal Mz As Double, ByVal X0 As Double, ByVal L As Double, ByRef Sl(,) As Double)
        'DATI iNPUT
        'FX,FY,Mz= forze concentrate e momento "parallele al sistema di riferimento" (verticale Fz)
        'X0 : ascissa dell'applicazione del carico (0<= X0 <=L)
        'L : lunghezza dell'asta
        'DATI IN OUTPUT
        'dimensione : Sl matrice [1:6,1:1]"stato di sollecitazione EL.senza prestare attenzione agli effetti euristici"
        'VARIABILI LOCALI
        'E,J : smezzano la lunghezza dell'asta (E=X/L, J=1-E)
        If X0 < 0 Or X0 > L Then
            MsgBox("ERRORE 1 in SlIncFM - valori dell'ascissa non accettabili")
            End
        End If
        Dim E As Double, J As Double
        ' E and J are the fractions of L from each end to the load, so L must be non-zero. At
        ' midspan with Mz = 0: Sl(2) = Sl(5) = -Fy/2, Sl(3) = -Fy*L/8 and Sl(6) = Fy*L/8. For any
        ' X0, Sl(2)+Sl(5) = -Fy and Sl(1)+Sl(4) = -FX.
        E = X0 / L
        J = 1 - E
        ' agg sIncFM
        Sl(1, 1) = -J * FX
        Sl(2, 1) = -J ^ 2 * (1 + 2 * E) * Fy + 6 * E * J / L * Mz
        Sl(3, 1) = -E * J ^ 2 * L * Fy + J * (2 * E - J) * Mz
        Sl(4, 1) = -E * FX
        Sl(5, 1) = -E ^ 2 * (1 + 2 * J) * Fy - 6 * E * J / L * Mz
        Sl(6, 1) = E ^ 2 * J * L * Fy + E * (2 * J - E) * Mz
    End Sub
    ' SlQunif : caso delle forze distribuite
    Sub SlIncQunif(ByVal Q As Double, ByVal N As Double, ByVal L As Double, ByRef Sl(,) As Double)
        ' DATI iNPUT
        'Q,N= carichi rispettivamente normale e tanziali all'asse X ! - piu tarzili (parallelo)
        'L= lunghezza dell'asta
        'DATI IN OUTPUT
        'dimensione : Sl matrice [1:6,1:1]"stato di sollecitazione EL.senza prestare attenzione agli effetti euristici"
        Sl(1, 1) = -N * L / 2
        ' With Q = 10 and L = 6: Sl(2) = Sl(5) = -30, Sl(3) = -30 and Sl(6) = 30.
        Sl(2, 1) = -Q * L / 2
        Sl(3, 1) = -Q * L ^ 2 / 12
        Sl(4, 1) = Sl(1, 1)
        Sl(5, 1) = Sl(2, 1)
        Sl(6, 1) = -Sl(3, 1)
    End Sub
    ' Function per il calcolo dei coefficienti ausiliari per il caso di cerchi e svincoli verticali
    'N.B. si sovrappone ad alcune area di codice quindi bisogna fare attenzione
    Private Function CalcolaF(ByVal R As Double, ByVal S As Double, ByVal T As Double) As Double
        ' These helpers serve SlIncQvar. Every term carries the factor T, so a load of zero length
        ' yields 0.
        CalcolaF = (T / 27) * (40 * R ^ 2 * S + T ^ 2 * (2 * T - 30 * R + 15))
    End Function
    Private Function CalcolaG(ByVal R As Double, ByVal S As Double, ByVal T As Double) As Double
        CalcolaG = T / 18 * (20 * R * S ^ 2 - T ^ 2 * (2 * T - 30 * R + 30))
    End Function
    Private Function CalcolaH(ByVal F As Double, ByVal G As Double) As Double
        CalcolaH = 3 * F - 2 * G
    End Function

    'SlCerQunif : caso di forze uniformemente distribuite
    Sub SlCerQunif(ByVal ES As Short, ByVal Q As Double, ByVal N As Double, ByVal L As Double, ByRef Sl(,) As Double)
        'DATI iNPUT
        'ES : estremo vincolo
        '1=appoggio
        '2=incasto
        '3= estremo libero
        'Q,N= carichi rispettivamente normale e tanziali all'asse X ! - piu tarzili (parallelo)
        'L= lunghezza dell'asta
        'DATI IN OUTPUT
        'dimensione : Sl matrice [1:6,1:1]"stato di sollecitazione EL.senza prestare attenzione agli effetti euristici"
        'VARIABILI LOCALI
        'NESSUNA
        AzzeraMat(Sl)
        ' The clearing is needed because each case leaves one or both end moments unset. An ES
        ' outside 1 to 3 gets only the axial entries.
        Sl(1, 1) = -N * L / 2
        Sl(4, 1) = Sl(1, 1)
        Select Case ES
            Case 1
                ' ES 1 has no moment at end 1 and is clamped at end 2. With Q = 8 and L = 4: Sl(2)
                ' = -12, Sl(5) = -20 and Sl(6) = 16. ES 2 is the mirror case, and ES 3 leaves both
                ' moments zero.
                Sl(2, 1) = -3 / 8 * L * Q
                Sl(5, 1) = -5 / 8 * L * Q
                Sl(6, 1) = 1 / 8 * L ^ 2 * Q
            Case 2
                Sl(2, 1) = -5 / 8 * L * Q
                Sl(3, 1) = -1 / 8 * L ^ 2 * Q
                Sl(5, 1) = -3 / 8 * L * Q
            Case 3
                Sl(2, 1) = -Q * L / 2
                Sl(5, 1) = Sl(2, 1)
        End Select
    End Sub
    'SlCerFM : caso di forze concentrate o momenti paralleli al serema di riferimento
    Sub SlCerFM(ByVal ES As Short, ByVal Fx As Double, ByVal Fy As Double, ByVal Mz As Double, ByVal X0 As Double, ByVal L As Double, ByRef Sl(,) As Double)
        'Dati Input
        'ES estremo vincolo
        '1=appoggio
        '2=incasto
        '3= estremo libero
        'Fx,Fy,Mz= forze concentrate e momento "parallele al sistema di riferimento" (verticale =Fy)
        'X0 : ascissa dell'applicazione del carico (0<=X0<=L)
        'L : Lunghezza dell'asta
        'Dati Output
        'Sl : stato di sollecitazione elem. senza prestare attenzione relativamente agli effetti euristici [1:6 , 1:1]
        'Varaibili Locali
        'E : rapporto adimensionalizzato della lunghezza dell'asta (E:=X0/L)
        'F : parametro ausiliario (sl in coordinate locali) : F=1-E
        If X0 < 0 Or X0 > L Then
            MsgBox("ERRORE 1 in SlCerFM - valori dell'ascissa non accettabili")
            End
        End If
        Dim E As Double, F As Double
        E = X0 / L
        F = 1 - E
        'agg sl
        Sl(1, 1) = -F * Fx
        Sl(4, 1) = -E * Fx
        ' ES must be 1, 2 or 3, since entries 2, 3, 5 and 6 are written only by these cases. For
        ' ES 1 at midspan: Sl(2) = -5/16*Fy, Sl(5) = -11/16*Fy and Sl(6) = 3/16*Fy*L.
        Select Case ES
            Case 1
                Sl(2, 1) = (-F + E / 2 * (1 - E ^ 2)) * Fy + 1.5 / L * (1 - E ^ 2) * Mz
                Sl(3, 1) = 0
                Sl(5, 1) = -E / 2 * (3 - E ^ 2) * Fy - 1.5 / L * (1 - E ^ 2) * Mz
                Sl(6, 1) = L / 2 * E * (1 - E ^ 2) * Fy + 1 / 2 * (1 - 3 * E ^ 2) * Mz
            Case 2
                Sl(2, 1) = -F / 2 * (3 - F ^ 2) * Fy + 1.5 / L * (1 - F ^ 2) * Mz
                Sl(3, 1) = -L / 2 * F * (1 - F ^ 2) * Fy + 1 / 2 * (1 - 3 * F ^ 2) * Mz
                Sl(5, 1) = (-E + F / 2 * (1 - F ^ 2)) * Fy - 1.5 / L * (1 - F ^ 2) * Mz
                Sl(6, 1) = 0
            Case 3
                Sl(2, 1) = -F * Fy + 1 / L * Mz
                Sl(3, 1) = 0
                Sl(5, 1) = -E * Fy - 1 / L * Mz
                Sl(6, 1) = 0
        End Select

    End Sub
    ' Stato della sollecitazione : contributi semplici per aggiornare sl
    'Matrice di rigidezza : carichi verticali
    'Kfrig : matrice di rigidezza di trave rigida
    Sub KfRig(ByVal E As Double, ByVal A As Double, ByVal I As Double, ByVal L As Double, ByVal S As Double, ByVal T As Double, ByRef Kf(,) As Double)
        'Dati Input
        'E  : modulo elastico
        'A : area della asta
        'I : momento di inerzia della dezione trasversale
        'L : lunghezza dell'asta
        'PHI SGHIAMATO S,T : coefficiente carraterizzante la rigidezza della trave rigida
        'Dati Output 
        'Kf : matrice di rigidezza
        'Variabli Locali
        'F,G,H: parametri ausiliari che intervengono in modo diverso a esiste una propria ciennlazione in kf
        Dim F As Double, J As Double, G As Double, H As Double, CO As Double
        ' S and T are the rigid fractions of L at the two ends, and S+T = 1 divides by zero. S = T
        ' = 0 gives J = F = G = H = 1, which is KfInc. For S = 0.1 and T = 0: J ≈ 1.111, F ≈ 1.52,
        ' G ≈ 1.11, H ≈ 1.48.
        J = 1 / (1 - S - T)
        F = J * (1 + 3 * J * S + 3 * J ^ 2 * S ^ 2)
        G = J * (1 + 3 * J * T + 3 * J ^ 2 * T ^ 2)
        H = J * (1 + 3 * J * S + 3 * J * T + 6 * J ^ 2 * S * T)
        AzzeraMat(Kf)
        CO = 2 * E * I / L
        Kf(1, 1) = 2 * CO * F
        Kf(1, 2) = CO * H
        Kf(2, 1) = Kf(1, 2)
        Kf(2, 2) = 2 * CO * G
        ' Only the flexible part stretches, so the axial stiffness is EA/(L*(1-S-T)).
        Kf(3, 3) = E * A / L * J
    End Sub
    'KfRigTag : matrice di rigidezza tagliante della trave rigida
    Sub KfRigTag(ByVal E As Double, ByVal G As Double, ByVal CHI As Double, ByVal A As Double, ByVal I As Double, ByVal L As Double, ByVal S As Double, ByVal T As Double, ByRef Kf(,) As Double)
        'Dati Input
        'E : modulo elast . dell'acciaio
        'G : modulo di elasticità tangenziale dell'acciaio
        'CHI : coeff. di taglio della sess. trasversale
        'A : area della sezione
        'I  :momento d'inerzia della sez. trasversale
        'L : lunghezza dell'asta
        'S , T: parametri di trave rigida
        'Dati Output
        Dim J As Double
        Dim TS(,) As Double
        ReDim TS(0 To 3, 0 To 3)
        'Kf: matrice di rigidezza
        'Variabili locali
        'J: coefficiente delle trasformatine dove L1=(1-S-T)*L
        'TS: Matrice antidistorsione
        J = 1 / (1 - S - T)
        ' matrice di antidistorsione
        TS(1, 1) = 1 + J * S
        TS(1, 2) = J * S
        TS(2, 1) = J * T
        TS(2, 2) = 1 + J * T
        TS(3, 3) = 1
        'Matrice di rig. in coordinate globali
        KfIncTag(E, G, CHI, A, I, L * (1 - S - T), Kf)
        Dim HHH As Integer
        ' The result is TS*Kf*TS transposed. TS is replaced by its own transpose at 540 before the
        ' right-hand product, so these three calls must keep this order.
        ProdottoMat(TS, Kf, Kf, HHH)
        TrasponeMat(TS, TS, HHH)
        ProdottoMat(Kf, TS, Kf, HHH)
    End Sub

    'KfNodRig : matrice di rigidezza in coordinate locali, elemento con estremi connessi da nodi rigidi
    Sub KfNodRig(ByVal E As Double, ByVal A As Double, ByVal I As Double, ByVal L As Double, ByVal Sx As Double, ByVal Sy As Double, ByVal Tx As Double, ByVal Ty As Double, ByRef Kf(,) As Double)
        'Dati Input
        'E  : modulo elastico
        'A : area della asta
        'I : momento di inerzia della dezione trasversale
        'L : lunghezza dell'asta
        'SX,SY,TX,TY: offsett degli estremi
        'Dati Output 
        'Kf : matrice di rigidezza
        Dim LA As Double, c3 As Double, s3 As Double, Kfi As Double, Ts(,) As Double, S1 As Double, ii As Integer
        ' Sx, Sy, Tx and Ty are offsets in units of L. LA is the inverse of the flexible segment's
        ' length in those units, so Kfi = L/LA is its real length. s3 and S1 are that segment's
        ' sine and cosine relative to the member axis.
        LA = 1 / Math.Sqrt((1 + Tx - Sx) ^ 2 + (Ty - Sy) ^ 2)
        ReDim Ts(0 To 3, 0 To 3)
        Kfi = L / LA
        s3 = (Ty - Sy) * LA
        S1 = (1 - Sx + Tx) * LA
        ' With all offsets zero, LA = 1, Kfi = L, s3 = 0 and S1 = 1, so Ts is the identity and the
        ' result equals KfInc on L.
        Ts(1, 1) = 1 + LA * (Sy * s3 + Sx * S1)
        Ts(2, 1) = -LA * (Ty * s3 + Tx * S1)
        Ts(3, 1) = LA * s3 / L
        Ts(1, 2) = LA * (Sy * s3 + Sx * S1)
        Ts(2, 2) = 1 - LA * (Ty * s3 + Tx * S1)
        Ts(3, 2) = LA * s3 / L
        Ts(1, 3) = (Sy * S1 - Sx * s3) * L
        Ts(2, 3) = -(Ty * S1 - Tx * s3) * L
        Ts(3, 3) = S1
        KfInc(E, A, I, Kfi, Kf)
        ' The result is Ts*Kf*Ts transposed. Ts is transposed in place at 571 between the two
        ' products, so the order of these calls matters.
        ProdottoMat(Ts, Kf, Kf, ii)
        TrasponeMat(Ts, Ts, ii)
        ProdottoMat(Kf, Ts, Kf, ii)
    End Sub
    ',suolo elastico alla Winkler
    'KfWnk : matrice di rigidezza dell'elemento vincolato da suolo elastico alla Winkler
    Sub KfWnk(ByVal K As Double, ByVal B As Double, ByVal E As Double, ByVal A As Double, ByVal I As Double, ByVal L As Double, ByRef Kf(,) As Double)
        'Dati Input 
        'K,B : parametri caratterizzanti il suolo elastico
        'E  : modulo elastico
        'A : area della asta
        'I : momento di inerzia della dezione trasversale
        'L : lunghezza dell'asta
        'Dati Output
        'Kf : matrice di rigidezza (subroutine)
        Dim q As Double, EE As Double, JJJ As Double, ES As Double, EJ As Double, ESN As Double, EJN As Double, M(,) As Double, H(,) As Double, ii As Integer
        'Variabili Locali
        'Q = parametro lunghezza caratteristica
        'ES,EJ,E*N,E-N, di cui EJ e ES sono universalmente compatibili il rapporto con EJd/df/dx
        q = (K * B / (4 * E * I)) ^ 0.25 * L
        JJJ = Math.E ^ q
        ES = JJJ * Math.Sin(q)
        EE = JJJ * Math.Cos(q)
        EJ = Math.E ^ -q * Math.Sin(q)
        JJJ = Math.E ^ -q * Math.Cos(q)
        ESN = Math.E ^ q
        EJN = Math.E ^ -q
        ' Each column of M is one of the four free Winkler solutions e^(λx)sin, e^(λx)cos,
        ' e^(-λx)sin and e^(-λx)cos. The rows give deflection at 0, rotation at 0, deflection at L
        ' and rotation at L. JJJ holds e^q at 591 but e^-q*cos q from 594 on, and M and H use that
        ' later value.
        ReDim M(0 To 4, 0 To 4)
        M(1, 1) = 0
        M(1, 2) = 1
        M(1, 3) = 0
        M(1, 4) = 1
        M(2, 1) = (K * B / (4 * E * I)) ^ 0.25
        M(2, 2) = (K * B / (4 * E * I)) ^ 0.25
        M(2, 3) = (K * B / (4 * E * I)) ^ 0.25
        M(2, 4) = -(K * B / (4 * E * I)) ^ 0.25
        M(3, 1) = ES
        M(3, 2) = EE
        M(3, 3) = EJ
        M(3, 4) = JJJ
        M(4, 1) = (K * B / (4 * E * I)) ^ 0.25 * (ES + EE)
        M(4, 2) = (K * B / (4 * E * I)) ^ 0.25 * (-ES + EE)
        M(4, 3) = (K * B / (4 * E * I)) ^ 0.25 * (-EJ + JJJ)
        M(4, 4) = (K * B / (4 * E * I)) ^ 0.25 * (-EJ - JJJ)
        ' H gives the end shears and moments of the same four solutions. The common factor
        ' 2*E*I*λ^2 is left out here and applied at 631.
        ReDim H(0 To 4, 0 To 4)
        H(1, 1) = (K * B / (4 * E * I)) ^ 0.25
        H(1, 2) = -(K * B / (4 * E * I)) ^ 0.25
        H(1, 3) = (K * B / (4 * E * I)) ^ 0.25
        H(1, 4) = (K * B / (4 * E * I)) ^ 0.25
        H(2, 1) = -1
        H(2, 2) = 0
        H(2, 3) = 1
        H(2, 4) = 0
        H(3, 1) = (K * B / (4 * E * I)) ^ 0.25 * (ES - EE)
        H(3, 2) = (K * B / (4 * E * I)) ^ 0.25 * (ES + EE)
        H(3, 3) = (K * B / (4 * E * I)) ^ 0.25 * (-EJ - JJJ)
        H(3, 4) = (K * B / (4 * E * I)) ^ 0.25 * (EJ - JJJ)
        H(4, 1) = EE
        H(4, 2) = -ES
        H(4, 3) = -JJJ
        H(4, 4) = EJ
        ProdottoCostMat(2 * E * I * ((K * B / (4 * E * I)) ^ 0.25) ^ 2, H, H, ii)
        ' M is inverted in place, so after this call it no longer holds the solution values.
        ' H*M^-1 then gives end forces per unit end displacement.
        InversaMat(M, ii)
        ProdottoMat(H, M, H, ii)
        AzzeraMat(Kf)
        ' The bending block occupies positions 1 to 4 in the order v1, θ1, v2, θ2, matching TWnk
        ' columns 1 to 4. The axial stiffness goes in 5, so Kf must accept index 5.
        InserMat(H, Kf, 1, 1, ii)
        Kf(5, 5) = E * A / L
    End Sub
    'KfWnkRig : matrice di rigidezza in coordinate locali, elemento vincolato da suolo elastico alla nodo rigido
    Sub KfWnkRig(ByVal K As Double, ByVal B As Double, ByVal E As Double, ByVal A As Double, ByVal I As Double, ByVal L As Double, ByVal S As Double, ByVal T As Double, ByRef Kf(,) As Double)
        'Dati Input 
        'k,B : parametri caratterizzanti il suolo elastico

        'E  : modulo elastico
        'A : area della asta
        'I : momento di inerzia della dezione trasversale
        'L : lunghezza dell'asta
        'S,T : caratteristiche del nodo rigido
        'Dati Output
        'Kf : matrice di rigidezza (subroutine)
        'Variabili Locali
        'KS :matrice di rigidezza in coordinate loali : KS=KS(winkler) * trasformazione rigido

        Dim KS(,) As Double, TS(,) As Double, TST(,) As Double, KTMP(,) As Double, ii As Integer
        ReDim KS(0 To 5, 0 To 5)
        ReDim TS(0 To 5, 0 To 5)
        ReDim TST(0 To 5, 0 To 5)
        ReDim KTMP(0 To 5, 0 To 5)
        ' TS is the identity plus the rigid arms. Row 2 adds S*L times the shear of the flexible
        ' end to the moment at node 1, and row 4 subtracts T*L times the shear at end 2.
        TS(1, 1) = 1
        TS(2, 2) = 1
        TS(3, 3) = 1
        TS(4, 4) = 1
        TS(5, 5) = 1
        TS(2, 1) = S * L
        TS(4, 3) = -T * L

        TrasponeMat(TS, TST, ii)
        ' Only the flexible length L*(1-S-T) rests on the Winkler formulation, so S+T must stay
        ' below 1.
        KfWnk(K, B, E, A, I, L * (1 - S - T), Kf)
        ProdottoMat(TS, Kf, KS, ii)
        ProdottoMat(KS, TST, Kf, ii)
        ' This adds the soil under the rigid arms. For an arm of length a, the integrals of K*B
        ' times 1, x and x^2 give K*B*a, K*B*a^2/2 and K*B*a^3/3. With a = 2 and K*B = 3 the
        ' entries are 6, 6 and 8. The coupling at end 2 is negative because that arm lies on the
        ' other side of the node.
        KTMP(1, 1) = K * B * S * L
        KTMP(2, 1) = K * B * (S * L) ^ 2 / 2
        KTMP(1, 2) = KTMP(2, 1)
        KTMP(2, 2) = K * B * (S * L) ^ 3 / 3
        KTMP(3, 3) = K * B * T * L
        KTMP(4, 3) = -K * B * (T * L) ^ 2 / 2
        KTMP(3, 4) = KTMP(4, 3)
        KTMP(4, 4) = K * B * (T * L) ^ 3 / 3
        SommaMat(Kf, KTMP, Kf, ii)
    End Sub
    ' 5.4) Matrici di rigidezza in coordinate globali
    'KgNodRig : matrice di rigidezza in coordinate globali di nodo rigido
    Sub KgNodRig(ByVal E As Double, ByVal A As Double, ByVal I As Double, ByVal L As Double, ByVal Sx As Double, ByVal Sy As Double, ByVal Tx As Double, ByVal Ty As Double, ByVal Ld(,) As Double, ByRef Kg(,) As Double)
        'Dati Input
        'E,A,I: medulo elastico, ardte della sezione trasversale e coeff d'inerzia della stessa
        'SG, TY,L : offset dei pozzetti connessi da nodo rigido
        'Ld : matrice di trasformazione delle coordinate locali in globali
        'Dati Output
        'kg : matrice di rigidezza in coordinate globali
        'Variabili Locali
        'KF : matrice di rigidezza in coordinate locali
        'TF : matrice di trasformazione da coordinate locali a globali

        Dim Kf(,) As Double, Tf(,) As Double, Kfi(,) As Double
        ReDim Kf(0 To 3, 0 To 3)
        ReDim Tf(0 To 6, 0 To 3)
        ReDim Kfi(0 To 6, 0 To 6)
        KfNodRig(E, A, I, L, Sx, Sy, Tx, Ty, Kf)
        TInc(L, Tf)
        Kgf(Ld, Tf, Kf, Kg)
    End Sub
    ' 5.5   matrici di rigidezza in coordinate globali
    'KgCer: matrice di rigidezza in coordinate globali, per comportamento cercera
    Sub KgCer(ByVal ES As Short, ByVal E As Double, ByVal A As Double, ByVal I As Double, ByVal L As Double, ByVal Ld(,) As Double, ByRef Kg(,) As Double)
        'Dati Input
        'ES: primo estremo tipo di vincolo
        '=1 semplice appoggio
        '=2 incastro
        '=3 estremo libero
        'E,A,I: medulo elastico, ardte della sezione trasversale e coeff d'inerzia della stessa
        'l : lunghezza dal comportamento gerarte
        'Ld : matrice di trasformazione delle coordinate locali in globali
        'Dati Output
        'kg : matrice di rigidezza in coordinate globali
        'Variabili Locali
        'KF : matrice di rigidezza in coordinate locali
        'TF : matrice di trasformazione da coordinate locali a globali
        Dim Kf(,) As Double, Tf(,) As Double, A1 As Short
        'definizione
        Select Case ES
            ' A1 sizes Kf and Tf to the columns TCer fills: 2 for ES 1 and 2 (rotation and axial),
            ' 1 for ES 3 (axial only).
            Case 1, 2
                A1 = 2
            Case 3
                A1 = 1
        End Select
        ReDim Kf(0 To A1, 0 To A1)
        ReDim Tf(0 To 6, 0 To A1)

        KfCer(ES, E, A, I, L, Kf)
        TCer(ES, L, Tf)
        Kgf(Ld, Tf, Kf, Kg)
    End Sub
    'KgCerTag: matrice di rigidezza in coordinate globali, per comportamento cercera tagliante
    Sub KgCerTag(ByVal ES As Short, ByVal E As Double, ByVal G As Double, ByVal CHI As Double, ByVal A As Double, ByVal I As Double, ByVal L As Double, ByVal Ld(,) As Double, ByRef Kg(,) As Double)
        'Dati Input
        'ES: primo estremo tipo di vincolo
        '=1 semplice appoggio
        '=2 incastro
        '=3 estremo libero
        'E  : modulo elast dell'acciaio
        'G : modulo di elasticità tangenziale dell'acciaio
        'CHI : Coeff di taglio della sezione
        'A : Area della sezione trasversa
        'I : Momento d'inerzia della sezione trasversale
        'L ; Lunghezza dell'asta
        'Ld Matrice ld di trasformazaione da coordinate locali a globali : relazoine Tl=Ld*Tg - Tg=Ld*Tl
        'Dati Output
        'Kg : matrice d rigidezza in coordinate globali
        'Variabili Locali
        'Kf  : matrice di rigidezza in coordinate locali
        ' relazion kg= ld * kf * ldt
        '                            TF : Matrice di Trasformazione da Coordinare Locali a Globali: Tl=Tg*TF
        '                          TFT : Trasposta di TF
        ' relazione kg= tfst *kf *tf ~ kg=tfst * (kf)
        Dim A1 As Short, Kf(,) As Double, Kfi(,) As Double, Tf(,) As Double
        'Definizione delle matrici
        Select Case ES
            Case 1, 2
                A1 = 2
            Case 3
                A1 = 1
        End Select
        ReDim Kf(0 To A1, 0 To A1)
        ReDim Tf(0 To 6, 0 To A1)
        'Questa è la reale matrice di flessratteristica (TFT traposta di Tf)
        ReDim Kfi(0 To 6, 0 To 6)
        KfCerTag(ES, E, G, CHI, A, I, L, Kf)
        TCer(ES, L, Tf)
        Kgf(Ld, Tf, Kf, Kg)


    End Sub
    'KgInc: matrice di rigidezza in coordinate globali, per comportamento incastro
    Sub KgInc(ByVal E As Double, ByVal A As Double, ByVal I As Double, ByVal L As Double, ByVal Ld(,) As Double, ByRef Kg(,) As Double)
        'Dati Input
        'E  : modulo elast dell'acciaio
        'A : Area della sezione trasversa
        'I : Momento d'inerzia della sezione trasversale
        'L ; Lunghezza dell'asta
        'Ld Matrice ld di trasformazaione da coordinate locali a globali
        'Dati Output
        'Kg : matrice d rigidezza in coordinate globali
        Dim Tf(,) As Double, Kf(,) As Double, Kfi(,) As Double
        ReDim Kf(0 To 3, 0 To 3)
        ReDim Tf(0 To 6, 0 To 3)
        ReDim Kfi(0 To 6, 0 To 6)
        KfInc(E, A, I, L, Kf)
        TInc(L, Tf)
        Kgf(Ld, Tf, Kf, Kg)
    End Sub
    'KgIncTag: matrico d rigidezza in coordinate globali, per comportmenteo incastro tagliante
    Sub KgIncTag(ByVal E As Double, ByVal G As Double, ByVal CHI As Double, ByVal A As Double, ByVal I As Double, ByVal L As Double, ByVal Ld(,) As Double, ByRef Kg(,) As Double)
        'Dati Input
        'E  : modulo elast dell'acciaio
        'G : modulo di elasticità tangenziale dell'acciaio
        'CHI : Coeff di taglio della sezione
        'A : Area della sezione trasversa
        'I : Momento d'inerzia della sezione trasversale
        'L ; Lunghezza dell'asta
        'Ld Matrice ld di trasformazaione da coordinate locali a globali : relazoine Tl=Ld*Tg - Tg=Ld*Tl
        'Dati Output
        'Kg : matrice d rigidezza in coordinate globali
        'Variabili Locali
        'Kf  : matrice di rigidezza in coordinate locali
        ' relazion kg= ld * kf * ldt
        '                            TF : Matrice di Trasformazione da Coordinare Locali a Globali: Tl=Tg*TF
        '                          TFT : Trasposta di TF
        ' relazione kg= tfst *kf *tf ~ kg=tfst * (kf)
        'Definizione delle matrici
        Dim Tf(,) As Double, Kf(,) As Double, Kfi(,) As Double
        ReDim Kf(0 To 3, 0 To 3)
        ReDim Tf(0 To 6, 0 To 3)
        'Questa è la reale matrice di flessratteristica (TFT traposta di Tf)
        ReDim Kfi(0 To 6, 0 To 6)


        KfIncTag(E, G, CHI, A, I, L, Kf)
        TInc(L, Tf)
        Kgf(Ld, Tf, Kf, Kg)

    End Sub
    ' Kgmol: matrice di rigidezza in coordinate globali: comportamento molle
    Sub KgMol(ByVal ES As Short, ByVal E As Double, ByVal A As Double, ByVal I As Double, ByVal L As Double, ByVal Kr1 As Double, ByVal Kr2 As Double, ByVal Ld(,) As Double, ByRef Kg(,) As Double)
        'Dati Input
        'ES : primo estremo, tipo di vincolo
        '=1 semiinc
        '=2 cerniera
        '=3 estremo libero
        'E  : modulo elastico dell'acciaio
        'A : orizzontale del singolo elemento strutturale
        'I : momento d'inerzia della sess. trasversale
        'L = lunghezza dell'asta
        'Kr1,Kr2 : rigidezza della molla ai due estremi
        'Dati Output
        'Kg: matrice di rigidezza in coordinate globali

        Dim Kf(,) As Double, Kfi(,) As Double, Tf(,) As Double
        'Definizione delle matrici
        ReDim Kf(0 To 3, 0 To 3)
        ReDim Tf(0 To 6, 0 To 3)
        ReDim Kfi(0 To 6, 0 To 6)

        KfMol(ES, E, A, I, L, Kr1, Kr2, Kf)
        TInc(L, Tf)
        Kgf(Ld, Tf, Kf, Kg)
    End Sub
    ' Kglrig : matrice di rigidezza in coordinate globali di trave rigida
    Sub KgRig(ByVal E As Double, ByVal A As Double, ByVal I As Double, ByVal L As Double, ByVal S As Double, ByVal T As Double, ByVal Ld(,) As Double, ByRef Kg(,) As Double)
        'Dati Input
        'E  : modulo elast dell'acciaio
        'A : Area della sezione trasversa
        'I : Momento d'inerzia della sezione trasversale
        'L ; Lunghezza dell'asta
        'S,T : parametri di trave rigida
        'Ld Matrice ld di trasformazaione da coordinate locali a globali : relazoine Tl=Ld*Tg - Tg=Ld*Tl
        'Dati Output
        'Kg : matrice d rigidezza in coordinate globali
        'Variabili Locali
        'Kf  : matrice di rigidezza in coordinate locali
        ' relazion kg= ld * kf * ldt
        '                            TF : Matrice di Trasformazione da Coordinare Locali a Globali: Tl=Tg*TF
        '                          TFT : Trasposta di TF
        ' relazione kg= tfst *kf *tf ~ kg=tfst * (kf)
        Dim Tf(,) As Double, Kf(,) As Double, Kfi(,) As Double
        ' definizione
        ReDim Kf(0 To 3, 0 To 3)
        ReDim Tf(0 To 6, 0 To 3)
        ReDim Kfi(0 To 6, 0 To 6)
        KfRig(E, A, I, L, S, T, Kf)
        TInc(L, Tf)
        Kgf(Ld, Tf, Kf, Kg)

    End Sub
    'KgRigTag : matrice di rigidezza in coordinate globali, per trave rigida tagliante
    Sub KgRigTag(ByVal E As Double, ByVal G As Double, ByVal CHI As Double, ByVal A As Double, ByVal I As Double, ByVal L As Double, ByVal S As Double, ByVal T As Double, ByVal Ld(,) As Double, ByRef Kg(,) As Double)
        'Dati Input
        'E  : modulo elast dell'acciaio
        'G : modulo di elasticità tangenziale dell'acciaio
        'CHI : Coeff di taglio della sezione
        'A : Area della sezione trasversa
        'I : Momento d'inerzia della sezione trasversale
        'L ; Lunghezza dell'asta
        'Ld Matrice ld di trasformazaione da coordinate locali a globali : relazoine Tl=Ld*Tg - Tg=Ld*Tl
        'Dati Output
        'Kg : matrice d rigidezza in coordinate globali
        'Variabili Locali
        'Kf  : matrice di rigidezza in coordinate locali
        ' relazion kg= ld * kf * ldt
        '                            TF : Matrice di Trasformazione da Coordinare Locali a Globali: Tl=Tg*TF
        '                          TFT : Trasposta di TF
        ' relazione kg= tfst *kf *tf ~ kg=tfst * (kf)

        Dim Tf(,) As Double, Kf(,) As Double
        ReDim Kf(0 To 3, 0 To 3)
        ReDim Tf(0 To 6, 0 To 3)
        KfRigTag(E, G, CHI, A, I, L, S, T, Kf)

        ' termini CFP
        TInc(L, Tf)
        Kgf(Ld, Tf, Kf, Kg)
    End Sub
    Sub KgWnk(ByVal K As Double, ByVal B As Double, ByVal E As Double, ByVal A As Double, ByVal I As Double, ByVal L As Double, ByVal Ld(,) As Double, ByRef Kg(,) As Double)
        'Dati Input
        '1) K, B: parametri caratterizzanti il semispazzio elastico alla winkler
        '2) E  : modulo elastico dell'acciaio
        'A : orizzontale del singolo elemento strutturale
        'I : momento d'inerzia della sess. trasversale
        'L = lunghezza dell'asta
        'Dati Output
        'Kg: matrice di rigidezza in coordinate globali
        'Variabili Locali
        '1) Kf:matrice di rigidezza in coordinate locali
        '2) Tf: trasformazione da coordinate locali a globali Tl=Tg*TF
        Dim Kf(,) As Double, Tf(,) As Double, Kfi(,) As Double
        ' The Winkler matrix is 5x5 (four bending terms and axial), and TWnk fills five columns.
        ReDim Kf(0 To 5, 0 To 5)
        ReDim Tf(0 To 6, 0 To 5)
        ReDim Kfi(0 To 6, 0 To 6)
        'definiozioni
        KfWnk(K, B, E, A, I, L, Kf)
        TWnk(Tf)
        Kgf(Ld, Tf, Kf, Kg)
    End Sub
    'KgWnkRig : matrice di rigidezza in coordinate globali, elemento vincolato da suolo elastico da Winwkler connesso a nodo rigido
    Sub KgWnkRig(ByVal K As Double, ByVal B As Double, ByVal E As Double, ByVal A As Double, ByVal I As Double, ByVal L As Double, ByVal S As Double, ByVal T As Double, ByVal Ld(,) As Double, ByRef Kg(,) As Double)
        'Dati Input
        '1) K, B: parametri caratterizzanti il semispazzio elastico alla winkler
        '2) E  : modulo elastico dell'acciaio
        'A : orizzontale del singolo elemento strutturale
        'I : momento d'inerzia della sess. trasversale
        'L = lunghezza dell'asta
        'SG,T : caratteristiche del noto rigido
        'Dati Output
        'Kg: matrice di rigidezza in coordinate globali
        'Variabili Locali
        '1) Kf:matrice di rigidezza in coordinate locali
        '2) Tf: trasformazione da coordinate locali a globali Tl=Tg*TF
        Dim Kf(,) As Double, Tf(,) As Double, Kfi(,) As Double
        ReDim Kf(0 To 5, 0 To 5)
        ReDim Tf(0 To 6, 0 To 5)
        ReDim Kfi(0 To 6, 0 To 6)
        'definiozioni
        KfWnkRig(K, B, E, A, I, L, S, T, Kf)
        TWnk(Tf)
        Kgf(Ld, Tf, Kf, Kg)
    End Sub
    'Applicazione : slQunif
    'Caso di forze uniformemente distribuita
    Sub SlWnkQunif(ByVal Q As Double, ByVal N As Double, ByVal L As Double, ByVal K As Double, ByVal B As Double, ByVal Kloc(,) As Double, ByRef Sl(,) As Double)
        'Dati Input
        'Q,N: forze uniformente distribuite verticali e tangenziale all'asta
        'L : Lunghezza
        'K,B : parametri caratterizzanti il semispazzio elastico
        'Kloc :matrice di rigidezza dell'asta vincolata elasticamente (isolato e appoggiato agli estremi)
        'Dati Output
        'Sl : stato della sollecitazione
        'Variabili Locali
        'Nessuna
        'Determinazione dello Stato di Spostamento
        'vediamo prima del carico verticale
        AzzeraMat(Sl)


        ' Under uniform Q on the foundation, the constant deflection -Q/(K*B) with no rotation
        ' solves the Winkler equation, so K*B must be non-zero. Setting that value at both
        ' transverse end displacements and multiplying by Kloc gives the end forces.
        Sl(2, 1) = -1 / (K * B) * Q
        Sl(5, 1) = Sl(2, 1)
        Dim ii As Integer
        ' Sl holds displacements before this product and forces after it. The clearing above keeps
        ' the axial and rotation displacements at zero, and Kloc must be the 6x6 local matrix.
        ProdottoMat(Kloc, Sl, Sl, ii)
        ' The axial half-loads are added after the product so that they are not multiplied by
        ' Kloc.
        Sl(1, 1) = Sl(1, 1) - N * L / 2
        Sl(4, 1) = Sl(4, 1) - N * L / 2

    End Sub
    ' Kgf : calcolo di kg a partire  da  Kf e TF

    Sub Kgf(ByVal Ld(,) As Double, ByVal Tmatr(,) As Double, ByVal Kf(,) As Double, ByRef Kg(,) As Double)
        'Dati Input
        'Ld : matrice di passagio da coordinate locali a gloabali Tl=Ld*Tg
        'TF : Matrice di Trasformazione Tl=Tf*Td
        'KF : matrice de rigidezza in coordinate locali
        'Dati Output 
        'KG : matrice di rigidezza in coorinate globali
        ' Variabili Locali
        'TFT: matrice Tf Trasposta

        Dim i As Integer, Kcti(,) As Double, TFT(,) As Double, Kcti02(,) As Double, n As Short, n1 As Short
        Dim n2 As Integer, n3 As Integer
        ' definizione delle matrici
        LimitiMat(Kf, n2, n3)
        n = n3
        n1 = n2
        ReDim Kcti(0 To 6, 0 To n1)
        ReDim TFT(0 To n1, 0 To 6)
        ReDim Kcti02(0 To 6, 0 To n1)
        ProdottoMat(Ld, Tmatr, Kcti, i)
        TrasponeMat(Kcti, TFT, i)
        ProdottoMat(Kcti, Kf, Kcti02, i)
        ProdottoMat(Kcti02, TFT, Kg, i)
    End Sub
    ' Kgl: matrice di rigidezza in coordinate globali da quella in coordinate vlocali
    Sub Kgl(ByVal Ld(,) As Double, ByVal Kloc(,) As Double, ByRef Kg(,) As Double)
        Dim LDT(,) As Double, Ii As Integer
        ReDim LDT(0 To 6, 0 To 6)
        ' Kg = Ld*Kloc*Ld transposed, with Kloc already 6x6 in local coordinates.
        ProdottoMat(Ld, Kloc, Kg, Ii)
        TrasponeMat(Ld, LDT, Ii)
        ProdottoMat(Kg, LDT, Kg, Ii)
    End Sub
    'KL, calcolo di kloc in funzione del kf ( tf)
    Sub Kl(ByVal Tmatr(,) As Double, ByVal Kf(,) As Double, ByRef Kloc(,) As Double)
        Dim KCTI(,) As Double, TFT(,) As Double
        Dim Ii As Integer, N As Short, N1 As Short, N2 As Integer, N3 As Integer
        LimitiMat(Kf, N2, N3)
        N = N3
        N1 = N2
        ReDim TFT(0 To 6, 0 To N1)
        ReDim KCTI(0 To N1, 0 To 6)
        ' Kloc = Tmatr*Kf*Tmatr transposed. Here TFT holds Tmatr*Kf and KCTI holds the transpose
        ' of Tmatr.
        ProdottoMat(Tmatr, Kf, TFT, Ii)
        TrasponeMat(Tmatr, KCTI, Ii)
        ProdottoMat(TFT, KCTI, Kloc, Ii)

    End Sub
    'sfQunif : spostamenti di estremo per carichi uniformemente distribuiti
    Sub sfQunif(ByVal Q As Double, ByVal N As Double, ByVal L As Double, ByVal E As Double, ByVal Area As Double, ByVal I As Double, ByRef sf(,) As Double)
        'EI, EA : rigidezza flessionale e assiale
        Dim EI As Double, EA As Double
        EI = E * I
        EA = E * Area
        ' The simply supported end rotations are ±Q*L^3/(24*EI). With Q = 1, L = 2 and EI = 1:
        ' sf(1,1) = 1/3.
        sf(1, 1) = Q * L ^ 3 / 24 / EI
        sf(2, 1) = -sf(1, 1)
        sf(3, 1) = N * L ^ 2 / 2 / EA
    End Sub
    'sfFM : spostamenti di estremo per forze concentrate o momento
    Sub sfFM(ByVal Fx As Double, ByVal Fy As Double, ByVal Mz As Double, ByVal X0 As Double, ByVal L As Double, ByVal E As Double, ByVal Area As Double, ByVal Iner As Double, ByRef sf(,) As Double)
        'EI, EA : rigidezza flessionale e assiale
        'R,S : ascisse adimensionali (R=X0/L, S=1-R)
        Dim EI As Double, EA As Double, R As Double, S As Double
        EI = E * Iner
        EA = E * Area
        R = X0 / L
        S = 1 - R
        ' With R = S = 0.5 and Mz = 0: sf(1,1) = Fy*L^2/(16*EI). sf(3,1) is the axial change of
        ' the segment up to X0.
        sf(1, 1) = (R * S * L ^ 2 / 2 * (R - 2 / 3 * R ^ 2 + 2 / 3 * S ^ 2) * Fy - L / 2 * (R ^ 2 - 2 / 3 * R ^ 3 - 2 / 3 * S ^ 3) * Mz) / EI
        sf(2, 1) = (-R * S * L ^ 2 / 2 * (S - 2 / 3 * S ^ 2 + 2 / 3 * R ^ 2) * Fy - L / 2 * (S ^ 2 - 2 / 3 * S ^ 3 - 2 / 3 * R ^ 3) * Mz) / EI
        sf(3, 1) = Fx * R * L / EA
    End Sub
    'sfMN : spostamenti di estremo per momenti di estremo e sforzo normale
    Sub sfMN(ByVal M1 As Double, ByVal M2 As Double, ByVal N2 As Double, ByVal L As Double, ByVal E As Double, ByVal Area As Double, ByVal I As Double, ByRef sf(,) As Double)
        'EI, EA : rigidezza flessionale e assiale
        Dim EI As Double, EA As Double
        EI = E * I
        EA = E * Area
        ' With M1 = M2 = M: sf(1,1) = -M*L/(2*EI) and sf(2,1) = M*L/(2*EI).
        sf(1, 1) = -(M1 / 3 + M2 / 6) * L / EI
        sf(2, 1) = (M1 / 6 + M2 / 3) * L / EI
        sf(3, 1) = N2 * L / EA
    End Sub

    '6.8) stato della sollecitazione : contributi semplici: 
    Sub TCer(ByVal ES As Short, ByVal L As Double, ByRef Tmatr(,) As Double)
        'Dati Input 
        'ES : estremo di vincolo 1=semiinc ; 2= cerniera ;3 estremo libero
        'L = lunghezza dell'asta
        'Dati Output
        'Tmatr : matrice di trassormazione in coordinate locali
        'forze-spostamenti Tl=Tf * Td ; Tl=Tg* TF ; (relazione statiche)
        ' Spostamenti=forze Td=TDT*tf e Tg=TF*Tl (relazione cinematica)
        AzzeraMat(Tmatr)
        ' Columns match KfCer. For ES 1, column 1 is the rotation at end 2 (row 6) with its ±1/L
        ' shear terms, and column 2 is axial. ES 2 uses the rotation at end 1 (row 3). ES 3 has
        ' only the axial column.
        Select Case ES
            Case 1
                Tmatr(1, 2) = -1
                Tmatr(2, 1) = 1 / L
                Tmatr(4, 2) = 1
                Tmatr(5, 1) = -1 / L
                Tmatr(6, 1) = 1
            Case 2
                Tmatr(1, 2) = -1
                Tmatr(2, 1) = 1 / L
                Tmatr(3, 1) = 1
                Tmatr(4, 2) = 1
                Tmatr(5, 1) = -1 / L
            Case 3
                Tmatr(1, 1) = -1
                Tmatr(4, 1) = 1
        End Select
    End Sub
    ' per 3 colonne (incastro2-2)
    Sub TInc(ByVal L As Double, ByRef Tmatr(,) As Double)
        'Dati Input
        'L =lunghezza dell'asta
        'Dati Output
        'Tmatr : Matrice di trasformazione in coordinate locali Tl=Tg *TF
        Call AzzeraMat(Tmatr)
        ' Columns 1 and 2 are the rotations at ends 1 and 2, each with ±1/L at the transverse rows
        ' because end moments need the shear couple (M1+M2)/L. For example, M1 = M2 = 5 with L = 2
        ' gives end shears of ±5. Column 3 is the axial force, -1 at end 1 and +1 at end 2.
        Tmatr(1, 3) = -1
        Tmatr(2, 1) = 1 / L
        Tmatr(2, 2) = 1 / L
        Tmatr(3, 1) = 1
        Tmatr(4, 3) = 1
        Tmatr(5, 1) = -1 / L
        Tmatr(5, 2) = -1 / L
        Tmatr(6, 2) = 1
    End Sub
    ' calcolo della matrice di trarffomazione Tmatr in cordinate gloabali
    Sub TWnk(ByRef Tmatr(,) As Double)
        'Dati INput (nessuno)
        'DATI Output (Tmatr)
        Call AzzeraMat(Tmatr)
        ' The Winkler Kf carries the transverse end displacements itself, so columns 1 to 4 map
        ' straight to v1, θ1, v2, θ2 with no 1/L terms. Column 5 is axial.
        Tmatr(1, 5) = -1
        Tmatr(2, 1) = 1
        Tmatr(3, 2) = 1
        Tmatr(4, 5) = 1
        Tmatr(5, 3) = 1
        Tmatr(6, 4) = 1
    End Sub

    'Stato di aollecitazione : contributi semplici : caso di forze uniformenti distribuite
    Sub SlRigQunif(ByVal Q As Double, ByVal N As Double, ByVal L As Double, ByVal S As Double, ByVal T As Double, ByRef Sl(,) As Double)
        Dim FGS As Double, FRG As Double
        ' S = T = 0 gives FGS = FRG = 1 and the same result as SlIncQunif. For any S and T,
        ' Sl(2)+Sl(5) = -Q*L.
        FGS = (1 - S - T) ^ 2 + 6 * S * (1 - S - T) + 6 * S ^ 2
        FRG = (1 - S - T) ^ 2 + 6 * T * (1 - S - T) + 6 * T ^ 2
        Sl(1, 1) = -N * L / 2
        Sl(2, 1) = -(1 + S - T) / 2 * L * Q
        Sl(3, 1) = -FGS * L ^ 2 / 12 * Q
        Sl(4, 1) = Sl(1, 1)
        Sl(5, 1) = -(1 - S + T) / 2 * L * Q
        Sl(6, 1) = FRG * L ^ 2 / 12 * Q
    End Sub

    ' Sottoprogramma per il calcolo delle strutture a TELAIO
    'Stato di sollecitazione : contributi semplici
    'SlMolQunif : caso di molle
    Sub SlMolQunif(ByVal ES As Short, ByVal Q As Double, ByVal N As Double, ByVal L As Double, ByVal KrMol1 As Double, ByVal KrMol2 As Double, ByVal EI As Double, ByRef Sl(,) As Double)
        'PARAMETRI 
        'es=1: Molla-cerniera
        'es=2: cerniera-molla
        'es=3: molla-molla
        'Variabili locali
        'B1,B2: coefficienti parametrici 1-b=rapporto di rigidezza molla/asta
        'C1-2 : coefficienti di assorbimento per effetto della molla
        'CK : COEFFICIENTE AUSILIARIO
        'M1: MOMENTO ASSORBITO DALLA MOLLA1, A SINISTRA
        'M2 : MOMENTO A DESTRA
        Dim B1 As Double, B2 As Double, C1 As Double, C2 As Double, CK As Double
        Dim M1 As Double, M2 As Double
        B1 = 0
        B2 = 0
        C1 = 0
        C2 = 0
        ' contributo della molla alla rigidezza
        If KrMol1 <> 0 Then
            ' B is the ratio of member to spring rotational stiffness, EI/L/Kr. A spring of 0 is
            ' skipped, so B stays 0 instead of dividing by zero.
            B1 = EI / L / KrMol1
        End If
        If KrMol2 <> 0 Then
            B2 = EI / L / KrMol2
        End If
        ' C = 1+3*B at each spring end. C = 1 (B = 0) acts as a clamp, and C left at 0 (spring 0)
        ' acts as a hinge. ES 1 uses only spring 1 and takes end 2 as C2 = 1. ES 2 is the mirror
        ' case. ES 3 uses both springs. Any other ES leaves both C at 0.
        Select Case ES
            Case 1
                If KrMol1 <> 0 Then
                    C1 = 1 + 3 * B1
                End If
                C2 = 1
            Case 2
                C1 = 1
                If KrMol2 <> 0 Then
                    C2 = 1 + 3 * B2
                End If
            Case 3
                If KrMol1 <> 0 Then
                    C1 = 1 + 3 * B1
                End If
                If KrMol2 <> 0 Then
                    C2 = 1 + 3 * B2
                End If
        End Select
        'calcolo momenti
        CK = (4 * C1 * C2 - 1) / 3
        ' Hinged ends need their own branches, because the general formula does not give a zero
        ' moment there. With C1 = 0 and C2 = 1 it would give M1 = Q*L^2/4. With C1 = C2 = 1: CK =
        ' 1, M1 = -Q*L^2/12 and M2 = Q*L^2/12. With C1 = 0 and C2 = 1: M2 = Q*L^2/8.
        If C1 = 0 And C2 = 0 Then
            M1 = 0
            M2 = 0
        ElseIf C1 = 0 Then
            M1 = 0
            M2 = Q * L ^ 2 / 8 / C2
        ElseIf C2 = 0 Then
            M1 = -Q * L ^ 2 / 8 / C1
            M2 = 0
        Else
            M1 = -Q * L ^ 2 / 12 * (2 * C2 - 1) / CK
            M2 = Q * L ^ 2 / 12 * (2 * C1 - 1) / CK
        End If
        Sl(1, 1) = -N * L / 2
        ' Each end shear is the simple-beam value Q*L/2 corrected by the end-moment couple
        ' (M1+M2)/L.
        Sl(2, 1) = -Q * L / 2 + (M1 + M2) / L
        Sl(3, 1) = M1
        Sl(4, 1) = Sl(1, 1)
        Sl(5, 1) = -Q * L / 2 - (M1 + M2) / L
        Sl(6, 1) = M2
    End Sub

    ' SiIncQvar : caso du forze uniformemente variabili
    Sub SlIncQvar(ByVal Q1 As Double, ByVal Q2 As Double, ByVal L As Double, ByVal X1 As Double, ByVal X2 As Double, ByRef Sl(,) As Double)
        'Dati Input
        '1) carichi ortogonali
        'Q1,Q2 : carichi ortogonali Q1(X1) e Q2(X2) immediatamente sinistra ed a destra nonchè ortogonali all'asta oppure qù , qÚ
        'L :  lunghezza dell'asta
        '2) carichi tangenziali
        'N1,N2 : carichi tangenziali N1 (X1) ed N2 (X2) immediatamente sinistra ed a destra
        'dimensione : Sl matrice [1:6,1:1]"stato di sollecitazione EL.senza prestare attenzione agli effetti euristici"
        If (X1 < 0) Or (X1 > L) Or (X2 < 0) Or (X2 > L) Then
            MsgBox("ERRORE 1 in SlIncQvar - valori delle ascisse non accettabili")
            End
        End If
        If (X1 > X2) Then
            MsgBox("ERRORE 2 in SlIncQvar - ordine delle ascisse non accettabile")
            End
        End If
        'Ipotizzando nullo il carico assiale tangenziale
        ' Caso incastro-incastro
        '1) sl


        'Variabili Locali
        'GI,J,K,L,M,N : parametri ausiliari (vedi sottoprogramma )
        Dim K As Double, GI As Double, J As Double, M As Double, _
        LA As Double, N As Double, D As Double, E As Double, F As Double, _
        R As Double, S As Double, T As Double
        ' 5.1) sl
        'R,S :  "coordinate ridotte " del punto iniziale e finale de l carico
        'T: Lunghezza "ridotta" del carico
        'D,E : parametri intermedi trasformabili linearmente i valori del carico in corrispondenza delle ascisse iniziali e finali "ridotte"
        R = 3 / 2 - (X1 + X2 / 2) / L
        ' R, S, E, F and T are reduced coordinates of the load ends, with T the loaded fraction of
        ' L. For a full-length load (X1 = 0, X2 = L): R = S = E = F = T = 1, and CalcolaF,
        ' CalcolaG and CalcolaH each return 1.
        S = 3 - 2 * R
        E = (X2 + X1 / 2) / L
        F = 3 - 2 * E
        T = (X2 - X1) / L
        D = CalcolaF(R, S, T)
        GI = CalcolaG(R, S, T)
        M = CalcolaH(D, GI)
        J = CalcolaF(E, F, T)
        K = CalcolaG(E, F, T)
        N = CalcolaH(J, K)

        'agg sl
        Sl(1, 1) = 0
        ' For a full-length load this gives -21/60*L*Q1 - 9/60*L*Q2.
        Sl(2, 1) = -(20 * R * T + M) / 60 * L * Q1 - (10 * F * T - N) / 60 * L * Q2
        ' For a full-length load this gives -L^2/20*Q1 - L^2/30*Q2. Sl(6,1) below mirrors it as
        ' L^2/30*Q1 + L^2/20*Q2.
        Sl(3, 1) = -D * L ^ 2 / 20 * Q1 - K * L ^ 2 / 30 * Q2
        Sl(4, 1) = 0
        Sl(5, 1) = -(10 * S * T - M) / 60 * L * Q1 - (20 * E * T + N) / 60 * L * Q2
        Sl(6, 1) = GI * L ^ 2 / 30 * Q1 + J * L ^ 2 / 20 * Q2
    End Sub

End Module
