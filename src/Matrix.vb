Module Matrix
    '*=== DIM Matrix ===*
    Sub AzzeraMat(ByRef MatA(,) As Double)
        'azzera la matrice MatA
        Dim NR1, NC1, I, J As Integer
        ' Clears index 0 as well, unlike CostanteMat, DuplicaMat and the arithmetic routines,
        ' which start at 1.
        LimitiMat(MatA, NR1, NC1)
        For I = 0 To NR1
            For J = 0 To NC1
                MatA(I, J) = 0
            Next
        Next
    End Sub
    Sub AzzeraMat3(ByRef MatA(,,) As Double)
        'azzera la matrice MatA
        Dim NR1, NC1, NP1, I, J, K As Integer
        LimitiMat3(MatA, NR1, NC1, NP1)
        For I = 0 To NR1
            For J = 0 To NC1
                For K = 0 To NP1
                    MatA(I, J, K) = 0
                Next
            Next
        Next
    End Sub
    Sub AzzeraVet(ByRef VetA() As Double)
        'azzera il vettore VetA
        Dim NR1, I As Integer
        LimitiVet(VetA, NR1)
        For I = 0 To NR1
            VetA(I) = 0
        Next
    End Sub
    Sub CostanteMat(ByVal V As Double, ByRef MatA(,) As Double)
        'assegna la costante V alla matrice MatA
        Dim NR1, NC1, I, J As Integer
        LimitiMat(MatA, NR1, NC1)
        ' Starts at 1, so row 0 and column 0 keep whatever they held.
        For I = 1 To NR1
            For J = 1 To NC1
                MatA(I, J) = V
            Next
        Next
    End Sub
    Sub CostanteVet(ByVal V As Double, ByRef VetA() As Double)
        'assegna la costante V al vettore VetA
        Dim NR1, I As Integer
        LimitiVet(VetA, NR1)
        For I = 1 To NR1
            VetA(I) = V
        Next
    End Sub
    Sub DblToIntMat(ByVal MatDbl(,) As Double, ByRef MatInt(,) As Integer,
                                                        ByRef ErCod As Integer)
        'trasforma la variabile doppia MatDbl nella variabile intera MatInt
        Dim NR1, NR2, NC1, NC2, I, J As Integer

        'pone inizialmente il codice di errore a 0
        ErCod = 0
        'memorizza in NR1 e NC1 i numeri di elementi di MatInt e in NR2 e NC2
        'quelli di MatDbl; effettua la compatibilita' dimensionale
        'e trasferimento del contenuto di MatDbl in MatInt
        NR1 = UBound(MatInt, 1)
        NC1 = UBound(MatInt, 2)
        LimitiMat(MatDbl, NR2, NC2)
        'il test sulle colonne usa NC1 < NC2 in quanto deve essere possibile
        'trasferire in MatInt i dati riguardanti elementi di MatDbl
        'corrispondenti alle dimensioni di MatInt
        If (NR1 <> NR2) Or (NC1 < NC2) Then
            ' Here and throughout, an error shows a modal message box and is returned only through
            ' ErCod; nothing is thrown. On error the output array is left as it was.
            MsgBox("ERRORE in DblToIntMat - dimensioni non coerenti")
            ErCod = 1
        Else
            ' CInt rounds halves to the even integer (2.5 gives 2, 3.5 gives 4) and throws
            ' OverflowException for values outside the Integer range. Unlike most routines here,
            ' row 0 and column 0 are copied too.
            For I = 0 To NR1
                For J = 0 To NC2
                    'T. Egerton e A. Mulligan, op. cit.,p.14:
                    'Real types can be converted to integer types 
                    'by truncation or rounding. The default 
                    'conversion is to round.
                    MatInt(I, J) = CInt(MatDbl(I, J))
                Next
            Next
        End If
    End Sub
    Sub DblToIntVet(ByVal VetDbl() As Double, ByRef VetInt() As Integer, ByRef ErCod As Integer)
        'trasforma la variabile doppia VetDbl nella variabile intera VetInt
        Dim NR1, NR2, I As Integer

        'pone inizialmente il codice di errore a 0
        ErCod = 0
        'memorizza in NR1 il numero di elementi di VetInt e in NR2 quello di
        'VetDbl; effettua la compatibilita' dimensionale
        'e trasferimento del contenuto di VetDbl in VetInt
        NR1 = UBound(VetInt, 1)
        LimitiVet(VetDbl, NR2)
        If NR1 <> NR2 Then
            MsgBox("ERRORE in DblToIntVet - dimensioni non coerenti")
            ErCod = 1
        Else
            ' Same rounding and overflow rule as DblToIntMat, and element 0 is copied too.
            For I = 0 To NR1
                'T. Egerton e A. Mulligan, op. cit.,p.14:
                'Real types can be converted to integer types 
                'by truncation or rounding. The default 
                'conversion is to round.
                VetInt(I) = CInt(VetDbl(I))
            Next
        End If
    End Sub
    Sub DuplicaMat(ByVal MatA(,) As Double, ByRef MatB(,) As Double, ByRef ErCod As Integer)
        'duplica la matrice MatA su MatB
        Dim NR1, NC1, NR2, NC2, I, J As Integer

        'pone inizialmente il codice di errore a 0
        ErCod = 0
        'memorizza in NR1 e NC1 i numeri di righe e colonne di MatA e
        'in NR2 e NC2 quelli di MatB
        'effettua la compatibilita' dimensionale e la duplicazione
        LimitiMat(MatA, NR1, NC1)
        LimitiMat(MatB, NR2, NC2)
        ' Both arrays must have identical bounds; a larger MatB is rejected rather than partly
        ' filled.
        If (NR1 <> NR2) Or (NC1 <> NC2) Then
            MsgBox("ERRORE in DuplicaMat - numero di righe e colonne " _
            & "di MatA e MatB non compatibili tra loro")
            ErCod = 1
        Else
            For I = 1 To NR1
                For J = 1 To NC1
                    MatB(I, J) = MatA(I, J)
                Next
            Next
        End If
    End Sub
    Sub DuplicaVet(ByVal VetA() As Double, ByRef VetB() As Double, ByRef ErCod As Integer)
        'duplica il vettore VetA su VetB
        Dim NR1, NR2, I As Integer

        'pone inizialmente il codice di errore a 0     
        ErCod = 0
        'memorizza in NR1 il numero di elementi di VetA e in NR2 quello di VetB
        'effettua la compatibilita' dimensionale e la duplicazione
        LimitiVet(VetA, NR1)
        LimitiVet(VetB, NR2)
        If NR1 <> NR2 Then
            MsgBox("ERRORE in DuplicaVet - numero di elementi di VetA e " _
            & "VetB non compatibili tra loro")
            ErCod = 1
        Else
            For I = 1 To NR1
                VetB(I) = VetA(I)
            Next
        End If
    End Sub
    Sub EstraiMat(ByVal RI As Integer, ByVal CI As Integer,
                  ByVal MatA(,) As Double, ByRef MatB(,) As Double,
                  ByRef ErCod As Integer)
        'estrae dalla matrice MatA la sotto matrice MatB
        'iniziando dalla riga RI e colonna CI
        Dim NR1, NC1, NR2, NC2, I, J As Integer
        'pone inizialmente il codice di errore a 0
        ErCod = 0
        'memorizza in NR1 e NC1 i numeri di righe e colonne di MatA e
        'in NR2 e NC2 quelli di MatB
        'effettua la compatibilita' dimensionale e l'inserimento de sottoarray
        LimitiMat(MatA, NR1, NC1)
        LimitiMat(MatB, NR2, NC2)
        ' The submatrix must fit in what remains of MatA from (RI, CI). For a 5x5 MatA with RI = 2
        ' and CI = 3, 4 rows and 3 columns remain, so a 3x2 MatB fits and MatB(1,1) takes
        ' MatA(2,3).
        If (NR1 - RI + 1 < NR2) Or (NC1 - CI + 1 < NC2) Then
            MsgBox("ERRORE in EstraiMat - numero di righe e colonne " _
            & "di MatA e MatB e posizione inizio estrazione non " _
            & "compatibili tra loro")
            ErCod = 1
        Else
            For I = 1 To NR2
                For J = 1 To NC2
                    MatB(I, J) = MatA(I + RI - 1, J + CI - 1)
                Next
            Next
        End If
    End Sub
    Sub IdentitaMat(ByRef MatA(,) As Double, ByRef ErCod As Integer)
        'assegna alla matrice quadrata MatA quella unitaria
        Dim NR1, NC1, I, J As Integer

        'pone inizialmente il codice di errore a 0
        ErCod = 0
        'memorizza in NR1 il numero di righe e in NC1 quello di colonne di MatA
        'effettua la compatibilita' dimensionale e l'assegnazione
        LimitiMat(MatA, NR1, NC1)
        ' Only the square test is made; the diagonal is set from index 1 and row 0 and column 0
        ' are not touched.
        If NR1 <> NC1 Then
            MsgBox("ERRORE in IdentitaMat - matrice MatA non quadrata")
            ErCod = 1
        Else
            For I = 1 To NR1
                For J = 1 To NC1
                    If I = J Then
                        MatA(I, J) = 1
                    Else
                        MatA(I, J) = 0
                    End If
                Next
            Next
        End If
    End Sub
    ''' <summary>
    ''' MatA is passed ByVal, but an array variable holds a reference, so the values read land in
    ''' the caller's array. F must be a file number already opened for input.
    ''' </summary>
    Sub InputMat(ByVal MatA(,) As Double, ByVal F As Integer)
        'legge in ingresso la matrice MatA dalla unita' logica F 
        Dim NR1, NC1, I, J As Integer

        'memorizza in NR1 e NC1 i numeri di righe e colonne di MatA 
        LimitiMat(MatA, NR1, NC1)
        ' Values are read row by row, the order WriteMat writes them in, so a file written by
        ' WriteMat reads back into an array with the same bounds.
        For I = 1 To NR1
            For J = 1 To NC1
                Input(F, MatA(I, J))
            Next
        Next
    End Sub
    Sub InputVet(ByVal VetA() As Double, ByVal F As Integer)
        'legge in ingresso il vettore VetA dalla unita' logica F 
        Dim NR1, I As Integer

        'memorizza in NR1 il numero di elementi di VetA
        LimitiVet(VetA, NR1)
        For I = 1 To NR1
            Input(F, VetA(I))
        Next
    End Sub
    Sub InserMat(ByVal MatA(,) As Double, ByRef MatB(,) As Double, ByVal RI As Integer,
                                            ByVal CI As Integer, ByRef ErCod As Integer)
        'inserisce, a partire dalla posizione RI e CI della matrice MatB, MatA
        Dim NR1, NC1, NR2, NC2, I, J As Integer

        'pone inizialmente il codice di errore a 0
        ErCod = 0
        'memorizza in NR1 e NC1 i numeri di righe e colonne di MatA e
        'in NR2 e NC2 quelli di MatB
        'effettua la compatibilita' dimensionale e l'inserimento delle righe
        LimitiMat(MatA, NR1, NC1)
        LimitiMat(MatB, NR2, NC2)
        ' The size test comes before the test on RI and CI, so when both fail ErCod is 1. For a
        ' 2x2 MatA in a 4x4 MatB at RI = 3, CI = 3, the last cell is MatB(4,4); RI = 4 would need
        ' row 5.
        If (NR2 < NR1 + RI - 1) Or (NC2 < NC1 + CI - 1) Then
            MsgBox("ERRORE 1 in InserMat - sottoarray non inseribile")
            ErCod = 1
        ElseIf (RI < 1) Or (CI < 1) Then
            MsgBox("ERRORE 2 in InserMat - riga o colonna iniziale minore di 1")
            ErCod = 2
        Else
            For I = 1 To NR1
                For J = 1 To NC1
                    MatB(RI - 1 + I, CI - 1 + J) = MatA(I, J)
                Next
            Next
        End If
    End Sub
    Sub InserVet(ByVal VetA() As Double, ByRef VetB() As Double, ByVal RI As Integer,
                                                                ByRef ErCod As Integer)
        'inserisce, a partire dalla posizione RI di VetB, VetA
        Dim NR1, NR2, I As Integer

        'pone inizialmente il codice di errore a 0
        ErCod = 0
        'memorizza in NR1 il numero di elementi di VetA e in NR2 quello 
        'di VetB; effettua la compatibilita' dimensionale
        'e l'inserimento degli elementi
        LimitiVet(VetA, NR1)
        LimitiVet(VetB, NR2)
        ' For a 3-element VetA at RI = 2, VetB needs an upper bound of at least 4.
        If NR2 < NR1 + RI - 1 Then
            MsgBox("ERRORE 1 in InserVet - sottoarray non inseribile")
            ErCod = 1
        ElseIf RI < 1 Then
            MsgBox("ERRORE 2 in InserVet - elemento iniziale minore di 1")
            ErCod = 2
        Else
            For I = 1 To NR1
                VetB(RI - 1 + I) = VetA(I)
            Next
        End If
    End Sub
    Sub InserVetToMat(ByVal VetA() As Double, ByRef MatB(,) As Double, ByVal RI As Integer,
                      ByVal CI As Integer, ByRef ErCod As Integer)
        'inserisce, a partire dalla posizione RI della colonna CI di MatB, VetA
        Dim NR1, NC1, NR2, NC2, I As Integer

        'pone inizialmente il codice di errore a 0
        ErCod = 0
        'memorizza in NR1 il numero di elementi di VetA e in NR2 quello 
        'di righe e in NC2 quello di colonne della matrice MatB; effettua la 
        'compatibilita' dimensionale e l'inserimento degli elementi
        LimitiVet(VetA, NR1)
        LimitiMat(MatB, NR2, NC2)
        ' Only column CI is written, so MatB needs at least CI columns and NR1 + RI - 1 rows.
        If (NR2 < NR1 + RI - 1) Or (NC2 < CI) Then
            MsgBox("ERRORE 1 in InserVetToMat - sottoarray non inseribile")
            ErCod = 1
        ElseIf (RI < 1) Or (CI < 1) Then
            MsgBox("ERRORE 2 in InserVetToMat - riga o colonna iniziale minore di 1")
            ErCod = 2
        Else
            For I = 1 To NR1
                MatB(RI - 1 + I, CI) = VetA(I)
            Next
        End If
    End Sub
    Sub IntToDblMat(ByVal MatInt(,) As Integer, ByRef MatDbl(,) As Double,
                                                        ByRef ErCod As Integer)
        'trasforma la variabile intera MatInt nella variabile doppia MatDbl
        Dim NR1, NR2, NC1, NC2, I, J As Integer

        'pone inizialmente il codice di errore a 0
        ErCod = 0
        'memorizza in NR1 e NC1 i numeri di elementi di MatInt e in NR2 e NC2
        'quelli di MatDbl; effettua la compatibilita' dimensionale
        'e trasferimento del contenuto di MatInt in MatDbl
        NR1 = UBound(MatInt, 1)
        NC1 = UBound(MatInt, 2)
        LimitiMat(MatDbl, NR2, NC2)
        If (NR1 <> NR2) Or (NC1 < NC2) Then
            MsgBox("ERRORE in IntToDblMat - dimensioni non coerenti")
            ErCod = 1
        Else
            ' Every Integer fits exactly in a Double, so no value changes. Index 0 is copied as
            ' well.
            For I = 0 To NR1
                For J = 0 To NC2
                    MatDbl(I, J) = MatInt(I, J)
                Next
            Next
        End If
    End Sub
    Sub IntToDblVet(ByVal VetInt() As Integer, ByRef VetDbl() As Double,
                                                           ByRef ErCod As Integer)
        'trasforma la variabile intera VetInt nella variabile doppia VetDbl
        Dim NR1, NR2, I As Integer

        'pone inizialmente il codice di errore a 0
        ErCod = 0
        'memorizza in NR1 il numero di elementi di VetInt e in NR2 quello di
        'VetDbl; effettua la compatibilita' dimensionale
        'e trasferimento del contenuto di VetInt in VetDbl
        NR1 = UBound(VetInt, 1)
        LimitiVet(VetDbl, NR2)
        If NR1 <> NR2 Then
            MsgBox("ERRORE in IntToDblVet - dimensioni non coerenti")
            ErCod = 1
        Else
            For I = 0 To NR1
                VetDbl(I) = VetInt(I)
            Next
        End If
    End Sub
    Sub InversaMat(ByRef A(,) As Double, ByRef ErCod As Integer)
        'calcola l'inversa A della matrice A
        'tratto da "Basic Programs for Scientists and Engineers",
        'edito a cura di Alan R. Miller, edizioni Abacus e Granada,
        '1983, p. 264
        Dim Pivot As Double, I, IPIVK, J, K, KI, KJ As Integer
        Dim NR1, NC1 As Integer
        Dim IPVOT() As Integer, COL() As Double, LR As Integer

        'pone inizialmente il codice di errore a 0
        ErCod = 0
        'memorizza in NR1 e NC1 i numeri di righe e colonne di A
        'effettua il controllo di compatibilita' e l'inversione
        LimitiMat(A, NR1, NC1)
        If NR1 <> NC1 Then
            MsgBox("ERRORE 1 in InversaMat - matrice A non quadrata")
            ErCod = 1
            ' Leaves before any change, so A is untouched when it is not square.
            Exit Sub
        End If
        ' Only indices 1 to LR are used; row 0 and column 0 of A are neither read nor written.
        LR = NR1
        ReDim IPVOT(LR), COL(LR)
        For K = 1 To LR
            ' IPVOT keeps one mark per index. A negative value means that row and column have not
            ' yet held a pivot, so the search below looks only at entries whose row and column are
            ' both still negative.
            IPVOT(K) = -K
        Next
        For I = 1 To LR
            Pivot = 0
            'ricerca del pivot
            For K = 1 To LR
                If IPVOT(K) < 0 Then
                    For J = 1 To LR
                        If IPVOT(J) < 0 Then
                            If Math.Abs(Pivot) < Math.Abs(A(K, J)) Then
                                KI = K
                                KJ = J
                                Pivot = A(KI, KJ)
                            End If
                        End If
                    Next
                End If
            Next
            ' The threshold is absolute: it does not scale with the size of the entries, so a
            ' matrix whose entries are all smaller than 1E-30 is reported singular whatever its
            ' rows are.
            If Math.Abs(Pivot) < (10 ^ -30) Then
                MsgBox("ERRORE 2 in InversaMat - matrice singolare")
                ErCod = 2
                ' A has already been overwritten by the earlier pivot steps, so on ErCod 2 it
                ' holds neither the input nor its inverse. Callers who need the original must copy
                ' it first.
                Exit Sub
            End If
            ' Flipping the sign of IPVOT(KJ) marks it as used. The swap then carries that positive
            ' mark to KI, because the column swap below moves the pivot onto the diagonal at (KI,
            ' KI).
            IPVOT(KJ) = -IPVOT(KJ)
            Swap(IPVOT(KJ), IPVOT(KI))
            For K = 1 To LR
                ' COL saves the pivot column before column KI is rewritten. It supplies the
                ' elimination multipliers and the new pivot column further down.
                COL(K) = A(K, KJ)
                Swap(A(K, KJ), A(K, KI))
            Next
            For J = 1 To LR
                If J <> KI Then
                    ' The pivot row is divided by the pivot everywhere except the pivot column,
                    ' which is rebuilt from COL afterwards.
                    A(KI, J) = A(KI, J) / Pivot
                End If
            Next
            For K = 1 To LR
                If K <> KI Then
                    For J = 1 To LR
                        If J <> KI Then
                            ' The pivot row and pivot column are skipped because they are
                            ' rewritten separately. Every other entry is reduced with the already
                            ' normalised pivot row.
                            A(K, J) = A(K, J) - COL(K) * A(KI, J)
                        End If
                    Next
                End If
            Next
            ' With COL(KI) set to -1, the next loop stores 1/Pivot on the diagonal and
            ' -COL(K)/Pivot in the rest of the column. For a 1x1 A holding 4, the pivot is 4 and
            ' A(1,1) becomes 0.25.
            COL(KI) = -1
            For K = 1 To LR
                A(K, KI) = -COL(K) / Pivot
            Next
        Next
        ' Each pivot was brought to the diagonal by a column swap, and in the inverse these become
        ' row swaps. This loop exchanges rows following IPVOT so that the result is back in the
        ' original order.
        For I = 1 To LR
            For K = 1 To LR
                If IPVOT(K) = I Then
                    Swap(IPVOT(K), IPVOT(I))
                    For J = 1 To LR
                        Swap(A(K, J), A(I, J))
                    Next
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Returns upper bounds, not lengths. For an array dimensioned (3, 4) it gives 3 and 4, which
    ''' are the row and column counts under the 1-based use of most routines here, where index 0 is
    ''' left aside.
    ''' </summary>
    Sub LimitiMat(ByRef MatA(,) As Double, ByRef NR As Integer, ByRef NC As Integer)
        'restituisce gli estremi di dimensionamento della matrice MatA
        NR = UBound(MatA, 1)
        NC = UBound(MatA, 2)

    End Sub
    Sub LimitiMat3(ByRef MatA(,,) As Double, ByRef N1 As Integer,
                   ByRef N2 As Integer, ByRef N3 As Integer)
        'restituisce gli estremi di dimensionamento della matrice MatA
        N1 = UBound(MatA, 1)
        N2 = UBound(MatA, 2)
        N3 = UBound(MatA, 3)
    End Sub
    Sub LimitiVet(ByRef VetA() As Double, ByRef NR As Integer)
        'restituisce gli estremi di dimensionamento del vettore VetA
        NR = UBound(VetA, 1)
    End Sub
    Sub OutputMat(ByVal MatA(,) As Double, ByVal F As Integer, ByVal FString As String)
        'effettua l'output della matrice MatA sul canale logico F usando
        'la stringa di formato FString per formattare le stampe
        Dim NR1, NC1, I, J As Integer

        'memorizza in NR1 e NC1 i numeri di righe e colonne di MatA 
        LimitiMat(MatA, NR1, NC1)
        For I = 1 To NR1
            For J = 1 To NC1
                ' An empty FString prints the raw value; otherwise NumFormat supplies the text.
                ' TAB moves to the next print zone, and PrintLine ends each matrix row.
                If FString = "" Then
                    Print(F, MatA(I, J), TAB)
                Else
                    Print(F, NumFormat(FString, MatA(I, J)), TAB)
                End If
            Next
            PrintLine(F)
        Next
    End Sub
    Sub OutputVet(ByVal VetA() As Double, ByVal F As Integer, ByVal FString As String)
        'effettua l'output del vettore VetA sul canale logico F usando
        'la stringa di formato FString per formattare le stampe
        Dim NR1, I As Integer

        'memorizza in NR1 il numero di elementi di VetA
        LimitiVet(VetA, NR1)
        For I = 1 To NR1
            ' Each element goes on its own line, with or without NumFormat.
            If FString = "" Then
                PrintLine(F, VetA(I))
            Else
                PrintLine(F, NumFormat(FString, VetA(I)))
            End If
        Next
    End Sub
    Sub ProdottoCostMat(ByVal K As Double, ByVal MatA(,) As Double, ByRef MatB(,) As Double,
                        ByRef ErCod As Integer)
        'calcola il prodotto di una costante K per la matrice MatA e lo pone in MatB
        Dim NR1, NC1, NR2, NC2, I, J As Integer

        'pone inizialmente il codice di errore a 0
        ErCod = 0
        'memorizza in NR1 e NC1 i numeri di righe e colonne di MatA e
        'in NR2 e NC2 quelli di MatB
        'effettua la compatibilita' dimensionale e la moltiplicazione
        LimitiMat(MatA, NR1, NC1)
        LimitiMat(MatB, NR2, NC2)
        If (NR1 <> NR2) Or (NC1 <> NC2) Then
            MsgBox("ERRORE in ProdottoCostMat - numero di righe e colonne " _
            & "di MatA e MatB non compatibili tra loro")
            ErCod = 1
        Else
            For I = 1 To NR1
                For J = 1 To NC1
                    MatB(I, J) = K * MatA(I, J)
                Next
            Next
        End If
    End Sub
    Sub ProdottoCostVet(ByVal K As Double, ByVal VetA() As Double, ByRef VetB() As Double,
                        ByRef ErCod As Integer)
        'calcola il prodotto della costante K per il vettore VetA e lo pone in VetB
        Dim NR1, NR2, I As Integer

        'pone inizialmente il codice di errore a 0     
        ErCod = 0
        'memorizza in NR1 il numero di elementi di VetA e in NR2
        'quello di VetB
        'effettua la compatibilita' dimensionale e la moltiplicazione
        LimitiVet(VetA, NR1)
        LimitiVet(VetB, NR2)
        If NR1 <> NR2 Then
            MsgBox("ERRORE in ProdottoCostVet - numero di elementi di VetA e VetB non " _
            & "compatibili tra loro")
            ErCod = 1
        Else
            For I = 1 To NR1
                VetB(I) = K * VetA(I)
            Next
        End If
    End Sub
    Sub ProdottoMat(ByVal MatA(,) As Double, ByVal MatB(,) As Double, ByRef MatC(,) As Double,
                    ByRef ErCod As Integer)
        'calcola il prodotto della matrice MatA per la matrice MatB e lo assegna a MatC
        Dim NR1, NR2, NR3, NC1, NC2, NC3, I, J, K As Integer
        Dim MatD(,) As Double 'serve per il caso MatC e MatA (o MatB) la stessa matrice

        'pone inizialmente il codice di errore a 0
        ErCod = 0
        'memorizza in NR1, NR2 e NR3 il numero di righe e in NC1, NC2, NC3 quello delle
        'colonne delle matrici A, B, C 
        'effettua la compatibilita' dimensionale e il prodotto
        LimitiMat(MatA, NR1, NC1)
        LimitiMat(MatB, NR2, NC2)
        LimitiMat(MatC, NR3, NC3)
        ' The bounds must chain: MatA(2, 3) times MatB(3, 4) needs MatC dimensioned (2, 4).
        If (NC1 <> NR2) Or (NR1 <> NR3) Or (NC2 <> NC3) Then
            MsgBox("ERRORE in ProdottoMat - numero di righe e colonne " _
            & "di MatA, MatB e C non compatibili tra loro")
            ErCod = 1
        Else
            ' ReDim gives a fresh zero-filled array, so every sum starts from 0. Results never mix
            ' with partial values even when MatC is MatA or MatB.
            ReDim MatD(NR1, NC2)
            For I = 1 To NR1
                For J = 1 To NC2
                    For K = 1 To NC1
                        MatD(I, J) = MatD(I, J) + MatA(I, K) * MatB(K, J)
                    Next
                Next
            Next
            ' DuplicaMat resets ErCod. The bounds already agree here, so it stays 0.
            DuplicaMat(MatD, MatC, ErCod)
        End If
    End Sub
    Sub ProdottoMatVet(ByVal MatA(,) As Double, ByVal VetB() As Double, ByRef VetC() As Double,
                       ByRef ErCod As Integer)
        'calcola il prodotto della matrice MatA per il vettore VetB e lo assegna al
        'vettore VetC
        Dim NR1, NC1, NR2, NR3, I, J As Integer
        Dim VetD() As Double 'serve per il caso VetC e VetB la stessa variabile

        'pone inizialmente il codice di errore a 0
        ErCod = 0
        'memorizza in NR1 il numero di righe e in NC1 quello delle
        'colonne di MatA; memorizza in NR2 e NR3 il numero di elementi di VetB 
        'e VetC
        'effettua la compatibilita' dimensionale e il prodotto
        LimitiMat(MatA, NR1, NC1)
        LimitiVet(VetB, NR2)
        LimitiVet(VetC, NR3)
        If (NC1 <> NR2) Or (NR1 <> NR3) Then
            MsgBox("ERRORE in ProdottoMatVet - numero di righe e colonne " _
            & "di MatA, VetB e C non compatibili tra loro")
            ErCod = 1
        Else
            ' Like MatD in ProdottoMat, VetD starts zero-filled, and VetC is written only once the
            ' whole product is known.
            ReDim VetD(NR1)
            For I = 1 To NR1
                For J = 1 To NC1
                    VetD(I) = VetD(I) + MatA(I, J) * VetB(J)
                Next
            Next
            DuplicaVet(VetD, VetC, ErCod)
        End If
    End Sub
    Sub ProdottoVetVetT(ByVal VetA() As Double, ByVal VetB() As Double, ByRef MatC(,) As Double,
                    ByRef ErCod As Integer)
        'calcola il prodotto del vettore colonna VetA per il vettore riga
        'trasposto di VetB e lo assegna a MatC
        Dim NR1, NR2, NR3, NC1, NC2, NC3, I, J As Integer
        Dim MatD(,) As Double 'serve per il caso MatC e VetA e/o VetB la stessa variable

        'pone inizialmente il codice di errore a 0
        ErCod = 0
        'memorizza in NR1 il numero di elementi di VetA e in NC1 quelli di VetB
        'in NR2 e NC2 il numero di righe e colonne di MatC 
        'effettua la compatibilita' dimensionale e il prodotto
        LimitiVet(VetA, NR1)
        LimitiVet(VetB, NC1)
        LimitiMat(MatC, NR2, NC2)
        If (NR1 <> NR2) Or (NC1 <> NC2) Then
            MsgBox("ERRORE in ProdottoVetVetT - numero di righe e colonne di VetA, VetB e C " _
            & "non compatibili tra loro")
            ErCod = 1
        Else
            ReDim MatD(NR1, NC1)
            For I = 1 To NR1
                For J = 1 To NC1
                    MatD(I, J) = VetA(I) * VetB(J)
                Next
            Next
            DuplicaMat(MatD, MatC, ErCod)
        End If
    End Sub
    Sub ProdottoVetTVet(ByVal VetA() As Double, ByVal VetB() As Double, _
    ByRef ValC As Double, ByRef ErCod As Integer)
        'calcola il prodotto del vettore riga trasposto VetA per il vettore
        'colonna VetB e lo assegna a ValC
        Dim NR1, NR2 As Integer, V() As Double
        Dim I, J As Integer

        'pone inizialmente il codice di errore a 0
        ErCod = 0
        'memorizza in NR1 il numero di elementi di VetA e in NR2 quelli di VetB 
        'effettua la compatibilita' dimensionale e il prodotto
        LimitiVet(VetA, NR1)
        LimitiVet(VetB, NR2)
        If (NR1 <> NR2) Then
            MsgBox("ERRORE in ValC - numero di elementi di VetA e VetB non " _
            & "compatibili tra loro")
            ErCod = 1
        Else
            ' ValC is assigned only when the sizes agree; on a mismatch it keeps its previous
            ' value.
            ValC = 0
            For I = 1 To NR1
                ValC = ValC + VetA(I) * VetB(I)
            Next
        End If
    End Sub
    Sub SommaMat(ByVal MatA(,) As Double, ByVal MatB(,) As Double, ByRef MatC(,) As Double,
                              ByRef ErCod As Integer)
        'calcola la somma della matrice MatA con la matrice MatB e la pone in MatC
        Dim NR1, NR2, NR3, NC1, NC2, NC3, I, J As Integer

        'pone inizialmente il codice di errore a 0    
        ErCod = 0
        'memorizza in NR1, NR2, NR3 i numeri di righe e in NC1, NC2, NC3
        'quelli di colonne delle matrici MatA, MatB e MatC
        'effettua la compatibilita' dimensionale
        'e la somma degli elementi della matrice
        LimitiMat(MatA, NR1, NC1)
        LimitiMat(MatB, NR2, NC2)
        LimitiMat(MatC, NR3, NC3)
        If (NC1 <> NC2) Or (NC2 <> NC3) Or (NR1 <> NR2) Or (NR2 <> NR3) Then
            MsgBox("ERRORE in SommaMat - numero di righe e colonne di MatA, " _
            & "MatB e MatC non compatibili tra loro")
            ErCod = 1
        Else
            For I = 1 To NR1
                For J = 1 To NC1
                    ' Each element is read and written at the same index, so MatC may be the same
                    ' array as MatA or MatB.
                    MatC(I, J) = MatA(I, J) + MatB(I, J)
                Next
            Next
        End If
    End Sub
    Sub SommaVet(ByVal VetA() As Double, ByVal VetB() As Double, ByRef VetC() As Double,
                 ByRef ErCod As Integer)
        'calcola la somma del vettore VetA col vettore VetB e la pone nel vettore VetC
        Dim NR1, NR2, NR3, I As Integer

        'pone inizialmente il codice di errore a 0     
        ErCod = 0
        'memorizza in NR1, NR2, NR3 i numeri di elementi dei vettori VetA, VetB e VetC
        'effettua la compatibilita' dimensionale
        'e la somma degli elementi del vettore
        LimitiVet(VetA, NR1)
        LimitiVet(VetB, NR2)
        LimitiVet(VetC, NR3)
        If (NR1 <> NR2) Or (NR2 <> NR3) Then
            MsgBox("ERRORE in SommaVet - numero di elementi di VetA, VetB e VetC non " _
            & "compatibili tra loro")
            ErCod = 1
        Else
            For I = 1 To NR1
                VetC(I) = VetA(I) + VetB(I)
            Next
        End If
    End Sub
    Sub SottraeMat(ByVal MatA(,) As Double, ByVal MatB(,) As Double, ByRef MatC(,) As Double, _
    ByRef ErCod As Integer)
        'calcola la differenza tra le matrici A e B e la pone in MatC
        Dim NR1, NR2, NR3, NC1, NC2, NC3, I, J As Integer

        'pone inizialmente il codice di errore a 0    
        ErCod = 0
        'memorizza in NR1, NR2, NR3 i numeri di righe e in NC1, NC2, NC3
        'quelli di colonne delle matrici MatA, MatB e MatC
        'effettua la compatibilita' dimensionale
        'e la differenza degli elementi della matrice
        LimitiMat(MatA, NR1, NC1)
        LimitiMat(MatB, NR2, NC2)
        LimitiMat(MatC, NR3, NC3)
        If (NC1 <> NC2) Or (NC2 <> NC3) Or (NR1 <> NR2) Or (NR2 <> NR3) Then
            MsgBox("ERRORE in SottraeMat - numero di righe e colonne di MatA, " _
            & "MatB e C non compatibili tra loro")
            ErCod = 1
        Else
            For I = 1 To NR1
                For J = 1 To NC1
                    MatC(I, J) = MatA(I, J) - MatB(I, J)
                Next
            Next
        End If
    End Sub
    Sub SottraeVet(ByVal VetA() As Double, ByVal VetB() As Double, ByRef VetC() As Double,
                   ByRef ErCod As Integer)
        'calcola la differenza tra il vettore VetA e il vettore VetB e la pone nel 
        'vettore VetC
        Dim NR1, NR2, NR3, I As Integer

        'pone inizialmente il codice di errore a 0     
        ErCod = 0
        'memorizza in NR1, NR2 e NR3 i numeri di elementi dei vettori VetA, VetB e VetC
        'effettua la compatibilita' dimensionale
        'e la differenza degli elementi del vettore
        LimitiVet(VetA, NR1)
        LimitiVet(VetB, NR2)
        LimitiVet(VetC, NR3)
        If (NR1 <> NR2) Or (NR2 <> NR3) Then
            MsgBox("ERRORE in SottraeVet - numero di elementi di VetA, VetB e VetC non " _
            & "compatibili tra loro")
            ErCod = 1
        Else
            For I = 1 To NR1
                VetC(I) = VetA(I) - VetB(I)
            Next
        End If
    End Sub
    Sub TrasponeMat(ByVal MatA(,) As Double, ByRef MatB(,) As Double, ByRef ErCod As Integer)
        'calcola la trasposta MatB della matrice MatA
        Dim NR1, NC1, NR2, NC2, I, J As Integer, MatC(,) As Double

        'pone inizialmente il codice di errore a 0
        ErCod = 0
        'memorizza in NR1 e NC1 i numeri di righe e colonne di MatA e
        'in NR2 e NC2 quelli di MatB
        'effettua la compatibilita' dimensionale e l'assegnazione
        LimitiMat(MatA, NR1, NC1)
        LimitiMat(MatB, NR2, NC2)
        If (NC1 <> NR2) Or (NR1 <> NC2) Then
            MsgBox("ERRORE in TrasponeMat - numero di righe e colonne " _
            & "di MatA e MatB non compatibili tra loro")
            ErCod = 1
        Else
            ' MatC is a separate buffer so that MatB may be the same array as a square MatA.
            ' Writing in place would overwrite entries before they are read.
            ReDim MatC(NC1, NR1)
            For I = 1 To NR1
                For J = 1 To NC1
                    MatC(J, I) = MatA(I, J)
                Next
            Next
            DuplicaMat(MatC, MatB, ErCod)
        End If
    End Sub
    Sub TrasponeVet(ByVal VetA() As Double, ByRef MatB(,) As Double, ByRef ErCod As Integer)
        'calcola la trasposta MatB del vettore VetA
        Dim NR1, NR2, NC2, I As Integer

        'pone inizialmente il codice di errore a 0
        ErCod = 0
        'memorizza in NR1 il numero di elementi di VetA e in NR2 e NC2
        'numeri di righe e colonne di MatB
        'effettua la compatibilita' dimensionale e l'assegnazione
        LimitiVet(VetA, NR1)
        LimitiMat(MatB, NR2, NC2)
        ' MatB must have a row upper bound of exactly 1 (a single row) with NR1 columns. Row 0 is
        ' not written.
        If (NR2 <> 1) Or (NR1 <> NC2) Then
            MsgBox("ERRORE in TrasponeVet - numero di righe e colonne " _
            & "di VetA e MatB non compatibili tra loro")
            ErCod = 1
        Else
            For I = 1 To NR1
                MatB(1, I) = VetA(I)
            Next
        End If
    End Sub
    Sub WriteMat(ByVal MatA(,) As Double, ByVal F As Integer)
        'scrive la matrice MatA sul canale logico F
        Dim NR1, NC1, I, J As Integer

        'memorizza in NR1 e NC1 i numeri di righe e colonne di MatA 
        LimitiMat(MatA, NR1, NC1)
        ' One value per line in row order. The bounds are not written, so the reader must know
        ' them in advance.
        For I = 1 To NR1
            For J = 1 To NC1
                WriteLine(F, MatA(I, J))
            Next
        Next
    End Sub
    Sub WriteVet(ByVal VetA() As Double, ByVal F As Integer)
        'scrive il vettore VetA sul canale logico F
        Dim NR1, I As Integer

        'memorizza in NR1 il numero di elementi di VetA
        LimitiVet(VetA, NR1)
        For I = 1 To NR1
            WriteLine(F, VetA(I))
        Next
    End Sub

End Module
