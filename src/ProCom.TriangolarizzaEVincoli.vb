' Prepares spring stiffness matrices for the analytic integration. Triangolarizza runs two
' TriangK2 passes and, between them, saves a symmetric copy of KTT in Klat. TrovaEAggiorna finds a
' node in NP2 and records a number on it. VincoliCed adds the stiffness of yielding supports on
' matrix diagonals.
Partial Module ProCom
    Public Sub Triangolarizza(ByVal NL As Integer, ByVal SB As Integer, ByRef KTT(,) As Double, ByRef KTA(,) As Double, ByRef KAA(,) As Double, ByRef Klat(,) As Double, ByRef ErCod As Integer)
        'TRIANGOLARIZA LA MATRICE DI RIGIDEZZA COSTITUITA DA SOLE MOLLE
        'PER L'INTEGRAZIONE ANALITICA
        'SB = SI BLOCCA (1=si; 2=no)
        Dim i As Integer, j As Integer

        SolSist.TriangK2(KTT, KTA, KAA, SB, 1, ErCod)

        If ErCod <> 0 Then Exit Sub
        If NL <= 0 Then Exit Sub

        'creazione matrice di rigidezza temporanea
        Klat(1, 1) = KTT(1, 1)
        ' Only the upper triangle (i < j) is read and mirrored into Klat; with NL = 2, KTT(1,2)
        ' fills both Klat(1,2) and Klat(2,1).
        For j = 2 To NL
            Klat(j, j) = KTT(j, j)
            For i = 1 To j - 1
                Klat(i, j) = KTT(i, j)
                Klat(j, i) = KTT(i, j)
            Next i
        Next j

        ' Runs after the copy, so Klat keeps KTT as left by the first pass.
        SolSist.TriangK2(KTT, KTA, KAA, SB, 2, ErCod)
        If ErCod <> 0 Then Exit Sub

    End Sub

    'trova e aggiorna il numero di elemento nella matrice NP2
    Public Function TrovaEAggiorna(ByRef NP2() As Definizioni.CorrispondenzaTelaio, ByRef I As Integer, ByRef M As Integer, ByRef Ki As Integer) As Boolean
        Dim i_tmp As Integer
        Dim Uscita As Boolean = False
        ' Index 0 is skipped and the first matching node wins; with no match nothing changes and
        ' False is returned.
        For i_tmp = 1 To UBound(NP2)
            If NP2(i_tmp).Nodo = I Then
                Uscita = True
                Exit For
            End If
        Next i_tmp
        If Uscita = True Then
            ' A Ki other than 2 or 3 changes nothing but still returns True.
            If Ki = 2 Then NP2(i_tmp).NumAbb = M Else _
            If Ki = 3 Then NP2(i_tmp).NumRot = M
        End If
        Return Uscita
    End Function


    Public Sub VincoliCed(ByVal IZ As Integer, ByRef N(,) As Integer, ByRef KV(,) As Double, ByVal NG As Integer, ByVal SB As Integer, ByRef KTT(,) As Double, ByRef KTA(,) As Double, ByRef KAA(,) As Double)
        Dim i As Integer, j As Integer, K As Integer

        'vincoli cedevoli relativi ai nodi
        For i = 1 To IZ
            For j = 1 To 3
                ' A zero entry means that degree of freedom has no yielding support; otherwise
                ' KV(i,j) goes on the diagonal at (K,K).
                If N(i, j) <> 0 Then
                    K = N(i, j)
                    Inserimento(K, K, KV(i, j), NG, SB, KTT, KTA, KAA)
                End If
            Next j
        Next i
    End Sub

End Module
