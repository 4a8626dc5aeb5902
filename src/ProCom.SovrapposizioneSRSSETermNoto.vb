' Combines per-mode structural results with the square root of the sum of squares, and assembles
' the load vector for a frame solve. SovrapposizioneSRSS walks every result family in turn (node
' values, member-end values, member sections, plates, reactions, the NL-sized pairs and Vb). For
' each one it accumulates squares over modes 1 to nMod, takes the root and copies the sign of mode
' ModPrinc. SpostamentoRelativo turns a cumulative array into per-step differences. TermNoto fills
' R in place: nodal loads first, then member loads and imposed effects converted to global
' components and scattered to the free degrees of freedom given by N.
Imports System.Math

Partial Module ProCom
    ''' <summary>
    ''' RMod must hold entries 1 to nMod, and ModPrinc must fall in that range. Every mode's arrays
    ''' must be at least as long as IZ, JZ, NG, NZ and NL. The loop counters are Short, so those
    ''' counts and nMod must stay within the Short range.
    ''' </summary>
    Public Function SovrapposizioneSRSS(RMod() As RisultatiGen, ByVal IZ As Integer, ByVal JZ As Integer, ByVal NL As Integer, ByVal NG As Integer, ByVal NZ As Integer, ByVal nMod As Integer, ByVal ModPrinc As Integer) As RisultatiGen
        ' The arrays are sized to their upper bounds, and the loops below start at 1. Index 0 of
        ' the flat arrays is never filled, while section arrays inside CarSoll are used from 0.
        ReDim SovrapposizioneSRSS.vx(IZ), SovrapposizioneSRSS.vy(IZ), SovrapposizioneSRSS.rot(IZ), SovrapposizioneSRSS.AzVel(IZ, 3), SovrapposizioneSRSS.AzVfix(IZ, 3), SovrapposizioneSRSS.AzSquil(IZ, 3), SovrapposizioneSRSS.ForPia(NG), SovrapposizioneSRSS.TagPia(NG), SovrapposizioneSRSS.M1(JZ), SovrapposizioneSRSS.M2(JZ), SovrapposizioneSRSS.V1(JZ), SovrapposizioneSRSS.V2(JZ), SovrapposizioneSRSS.N1(JZ), SovrapposizioneSRSS.N2(JZ), SovrapposizioneSRSS.CarSoll(JZ), SovrapposizioneSRSS.fi1(JZ), SovrapposizioneSRSS.fi2(JZ), SovrapposizioneSRSS.Delta(JZ), SovrapposizioneSRSS.R(NZ), SovrapposizioneSRSS.SpAs(NL), SovrapposizioneSRSS.SpRe(NL)
        Dim RRes As New RisultatiGen
        ReDim RRes.vx(IZ), RRes.vy(IZ), RRes.rot(IZ), RRes.AzSquil(IZ, 3), RRes.ForPia(NG), RRes.M1(JZ), RRes.M2(JZ), RRes.V1(JZ), RRes.V2(JZ), RRes.N1(JZ), RRes.N2(JZ), RRes.fi1(JZ), RRes.fi2(JZ), RRes.Delta(JZ), RRes.R(NZ), RRes.SpAs(NL), RRes.SpRe(NL)
        'spostamenti
        For i As Short = 1 To IZ
            ' The accumulators are set to zero before each node's sum. Each component of node i is
            ' then combined independently of the others.
            SovrapposizioneSRSS.vx(i) = 0.0# : SovrapposizioneSRSS.vy(i) = 0.0# : SovrapposizioneSRSS.rot(i) = 0.0#
            SovrapposizioneSRSS.AzVel(i, 1) = 0.0# : SovrapposizioneSRSS.AzVel(i, 2) = 0.0# : SovrapposizioneSRSS.AzVel(i, 3) = 0.0#
            SovrapposizioneSRSS.AzVfix(i, 1) = 0.0# : SovrapposizioneSRSS.AzVfix(i, 2) = 0.0# : SovrapposizioneSRSS.AzVfix(i, 3) = 0.0#
            SovrapposizioneSRSS.AzSquil(i, 1) = 0.0# : SovrapposizioneSRSS.AzSquil(i, 2) = 0.0# : SovrapposizioneSRSS.AzSquil(i, 3) = 0.0#
            ' Each mode contributes the square of its own value, so the sign of a modal value has
            ' no effect on the magnitude.
            For K As Short = 1 To nMod
                SovrapposizioneSRSS.vx(i) += RMod(K).vx(i) ^ 2.0#
                SovrapposizioneSRSS.vy(i) += RMod(K).vy(i) ^ 2.0#
                SovrapposizioneSRSS.rot(i) += RMod(K).rot(i) ^ 2.0#
                SovrapposizioneSRSS.AzVel(i, 1) += RMod(K).AzVel(i, 1) ^ 2.0#
                SovrapposizioneSRSS.AzVel(i, 2) += RMod(K).AzVel(i, 2) ^ 2.0#
                SovrapposizioneSRSS.AzVel(i, 3) += RMod(K).AzVel(i, 3) ^ 2.0#
                SovrapposizioneSRSS.AzVfix(i, 1) += RMod(K).AzVfix(i, 1) ^ 2.0#
                SovrapposizioneSRSS.AzVfix(i, 2) += RMod(K).AzVfix(i, 2) ^ 2.0#
                SovrapposizioneSRSS.AzVfix(i, 3) += RMod(K).AzVfix(i, 3) ^ 2.0#
                SovrapposizioneSRSS.AzSquil(i, 1) += RMod(K).AzSquil(i, 1) ^ 2.0#
                SovrapposizioneSRSS.AzSquil(i, 2) += RMod(K).AzSquil(i, 2) ^ 2.0#
                SovrapposizioneSRSS.AzSquil(i, 3) += RMod(K).AzSquil(i, 3) ^ 2.0#
            Next K
            ' The root of the summed squares is always zero or positive. For two modes with vx
            ' values 3 and -4, the sum is 25 and the root is 5.
            SovrapposizioneSRSS.vx(i) = Sqrt(SovrapposizioneSRSS.vx(i))
            SovrapposizioneSRSS.vy(i) = Sqrt(SovrapposizioneSRSS.vy(i))
            SovrapposizioneSRSS.rot(i) = Sqrt(SovrapposizioneSRSS.rot(i))
            SovrapposizioneSRSS.AzVel(i, 1) = Sqrt(SovrapposizioneSRSS.AzVel(i, 1))
            SovrapposizioneSRSS.AzVel(i, 2) = Sqrt(SovrapposizioneSRSS.AzVel(i, 2))
            SovrapposizioneSRSS.AzVel(i, 3) = Sqrt(SovrapposizioneSRSS.AzVel(i, 3))
            SovrapposizioneSRSS.AzVfix(i, 1) = Sqrt(SovrapposizioneSRSS.AzVfix(i, 1))
            SovrapposizioneSRSS.AzVfix(i, 2) = Sqrt(SovrapposizioneSRSS.AzVfix(i, 2))
            SovrapposizioneSRSS.AzVfix(i, 3) = Sqrt(SovrapposizioneSRSS.AzVfix(i, 3))
            SovrapposizioneSRSS.AzSquil(i, 1) = Sqrt(SovrapposizioneSRSS.AzSquil(i, 1))
            SovrapposizioneSRSS.AzSquil(i, 2) = Sqrt(SovrapposizioneSRSS.AzSquil(i, 2))
            SovrapposizioneSRSS.AzSquil(i, 3) = Sqrt(SovrapposizioneSRSS.AzSquil(i, 3))
            ' The magnitude takes the sign of the principal mode's value. In the example, if
            ' ModPrinc's vx is -4, the result becomes -5. If the principal value is exactly zero,
            ' Sign returns 0 and the positive magnitude is kept rather than zeroed.
            If Sign(RMod(ModPrinc).vx(i)) <> 0 Then SovrapposizioneSRSS.vx(i) *= Sign(RMod(ModPrinc).vx(i))
            If Sign(RMod(ModPrinc).vy(i)) <> 0 Then SovrapposizioneSRSS.vy(i) *= Sign(RMod(ModPrinc).vy(i))
            If Sign(RMod(ModPrinc).rot(i)) <> 0 Then SovrapposizioneSRSS.rot(i) *= Sign(RMod(ModPrinc).rot(i))
            If Sign(RMod(ModPrinc).AzVel(i, 1)) <> 0 Then SovrapposizioneSRSS.AzVel(i, 1) *= Sign(RMod(ModPrinc).AzVel(i, 1))
            If Sign(RMod(ModPrinc).AzVel(i, 2)) <> 0 Then SovrapposizioneSRSS.AzVel(i, 2) *= Sign(RMod(ModPrinc).AzVel(i, 2))
            If Sign(RMod(ModPrinc).AzVel(i, 3)) <> 0 Then SovrapposizioneSRSS.AzVel(i, 3) *= Sign(RMod(ModPrinc).AzVel(i, 3))
            If Sign(RMod(ModPrinc).AzVfix(i, 1)) <> 0 Then SovrapposizioneSRSS.AzVfix(i, 1) *= Sign(RMod(ModPrinc).AzVfix(i, 1))
            If Sign(RMod(ModPrinc).AzVfix(i, 2)) <> 0 Then SovrapposizioneSRSS.AzVfix(i, 2) *= Sign(RMod(ModPrinc).AzVfix(i, 2))
            If Sign(RMod(ModPrinc).AzVfix(i, 3)) <> 0 Then SovrapposizioneSRSS.AzVfix(i, 3) *= Sign(RMod(ModPrinc).AzVfix(i, 3))
            If Sign(RMod(ModPrinc).AzSquil(i, 1)) <> 0 Then SovrapposizioneSRSS.AzSquil(i, 1) *= Sign(RMod(ModPrinc).AzSquil(i, 1))
            If Sign(RMod(ModPrinc).AzSquil(i, 2)) <> 0 Then SovrapposizioneSRSS.AzSquil(i, 2) *= Sign(RMod(ModPrinc).AzSquil(i, 2))
            If Sign(RMod(ModPrinc).AzSquil(i, 3)) <> 0 Then SovrapposizioneSRSS.AzSquil(i, 3) *= Sign(RMod(ModPrinc).AzSquil(i, 3))
        Next i
        'risultati sulle aste
        Dim nt As Short
        ' Each member combines its end values, its chord quantities fi1, fi2 and Delta, and its
        ' section diagram values.
        For j As Short = 1 To JZ
            ' The sections and their abscissas x0 are those of the principal mode, which the
            ' diagrams read.
            SovrapposizioneSRSS.CarSoll(j).nTratti = RMod(ModPrinc).CarSoll(j).nTratti : SovrapposizioneSRSS.CarSoll(j).x0 = RMod(ModPrinc).CarSoll(j).x0
            ' nt comes from the principal mode alone. Every other mode must therefore have at
            ' least nt+1 section values, or the inner loops index past its arrays.
            nt = SovrapposizioneSRSS.CarSoll(j).nTratti
            ' ReDim creates fresh section arrays filled with zeros, so the section sums below can
            ' start with += and need no explicit reset.
            ReDim SovrapposizioneSRSS.CarSoll(j).M1(nt), SovrapposizioneSRSS.CarSoll(j).M2(nt), SovrapposizioneSRSS.CarSoll(j).V1(nt), SovrapposizioneSRSS.CarSoll(j).V2(nt), SovrapposizioneSRSS.CarSoll(j).N1(nt), SovrapposizioneSRSS.CarSoll(j).N2(nt)
            SovrapposizioneSRSS.M1(j) = 0.0# : SovrapposizioneSRSS.M2(j) = 0.0# : SovrapposizioneSRSS.V1(j) = 0.0#
            SovrapposizioneSRSS.V2(j) = 0.0# : SovrapposizioneSRSS.N1(j) = 0.0# : SovrapposizioneSRSS.N2(j) = 0.0#
            SovrapposizioneSRSS.fi1(j) = 0.0# : SovrapposizioneSRSS.fi2(j) = 0.0# : SovrapposizioneSRSS.Delta(j) = 0.0#
            For k As Short = 1 To nMod
                SovrapposizioneSRSS.M1(j) += RMod(k).M1(j) ^ 2.0#
                SovrapposizioneSRSS.M2(j) += RMod(k).M2(j) ^ 2.0#
                SovrapposizioneSRSS.V1(j) += RMod(k).V1(j) ^ 2.0#
                SovrapposizioneSRSS.V2(j) += RMod(k).V2(j) ^ 2.0#
                SovrapposizioneSRSS.N1(j) += RMod(k).N1(j) ^ 2.0#
                SovrapposizioneSRSS.N2(j) += RMod(k).N2(j) ^ 2.0#
                SovrapposizioneSRSS.fi1(j) += RMod(k).fi1(j) ^ 2.0#
                SovrapposizioneSRSS.fi2(j) += RMod(k).fi2(j) ^ 2.0#
                SovrapposizioneSRSS.Delta(j) += RMod(k).Delta(j) ^ 2.0#
                ' Sections run from 0 to nt inclusive, which gives nt+1 points. Index 0 is
                ' included here, unlike the 1-based flat arrays.
                For i As Short = 0 To nt
                    SovrapposizioneSRSS.CarSoll(j).M1(i) += RMod(k).CarSoll(j).M1(i) ^ 2.0#
                    SovrapposizioneSRSS.CarSoll(j).M2(i) += RMod(k).CarSoll(j).M2(i) ^ 2.0#
                    SovrapposizioneSRSS.CarSoll(j).V1(i) += RMod(k).CarSoll(j).V1(i) ^ 2.0#
                    SovrapposizioneSRSS.CarSoll(j).V2(i) += RMod(k).CarSoll(j).V2(i) ^ 2.0#
                    SovrapposizioneSRSS.CarSoll(j).N1(i) += RMod(k).CarSoll(j).N1(i) ^ 2.0#
                    SovrapposizioneSRSS.CarSoll(j).N2(i) += RMod(k).CarSoll(j).N2(i) ^ 2.0#
                Next i
            Next k
            ' The end-value roots are taken only after every mode has been summed. Taking a root
            ' inside the mode loop would mix roots and squares.
            SovrapposizioneSRSS.M1(j) = Sqrt(SovrapposizioneSRSS.M1(j))
            SovrapposizioneSRSS.M2(j) = Sqrt(SovrapposizioneSRSS.M2(j))
            SovrapposizioneSRSS.V1(j) = Sqrt(SovrapposizioneSRSS.V1(j))
            SovrapposizioneSRSS.V2(j) = Sqrt(SovrapposizioneSRSS.V2(j))
            SovrapposizioneSRSS.N1(j) = Sqrt(SovrapposizioneSRSS.N1(j))
            SovrapposizioneSRSS.N2(j) = Sqrt(SovrapposizioneSRSS.N2(j))
            SovrapposizioneSRSS.fi1(j) = Sqrt(SovrapposizioneSRSS.fi1(j))
            SovrapposizioneSRSS.fi2(j) = Sqrt(SovrapposizioneSRSS.fi2(j))
            SovrapposizioneSRSS.Delta(j) = Sqrt(SovrapposizioneSRSS.Delta(j))
            For i As Short = 0 To nt
                SovrapposizioneSRSS.CarSoll(j).M1(i) = Sqrt(SovrapposizioneSRSS.CarSoll(j).M1(i))
                SovrapposizioneSRSS.CarSoll(j).M2(i) = Sqrt(SovrapposizioneSRSS.CarSoll(j).M2(i))
                SovrapposizioneSRSS.CarSoll(j).V1(i) = Sqrt(SovrapposizioneSRSS.CarSoll(j).V1(i))
                SovrapposizioneSRSS.CarSoll(j).V2(i) = Sqrt(SovrapposizioneSRSS.CarSoll(j).V2(i))
                SovrapposizioneSRSS.CarSoll(j).N1(i) = Sqrt(SovrapposizioneSRSS.CarSoll(j).N1(i))
                SovrapposizioneSRSS.CarSoll(j).N2(i) = Sqrt(SovrapposizioneSRSS.CarSoll(j).N2(i))
            Next i
            ' The member-end signs follow the same rule as the node values: the principal mode's
            ' sign is applied, and a zero principal value leaves the positive magnitude.
            If Sign(RMod(ModPrinc).M1(j)) <> 0 Then SovrapposizioneSRSS.M1(j) *= Sign(RMod(ModPrinc).M1(j))
            If Sign(RMod(ModPrinc).M2(j)) <> 0 Then SovrapposizioneSRSS.M2(j) *= Sign(RMod(ModPrinc).M2(j))
            If Sign(RMod(ModPrinc).V1(j)) <> 0 Then SovrapposizioneSRSS.V1(j) *= Sign(RMod(ModPrinc).V1(j))
            If Sign(RMod(ModPrinc).V2(j)) <> 0 Then SovrapposizioneSRSS.V2(j) *= Sign(RMod(ModPrinc).V2(j))
            If Sign(RMod(ModPrinc).N1(j)) <> 0 Then SovrapposizioneSRSS.N1(j) *= Sign(RMod(ModPrinc).N1(j))
            If Sign(RMod(ModPrinc).N2(j)) <> 0 Then SovrapposizioneSRSS.N2(j) *= Sign(RMod(ModPrinc).N2(j))
            If Sign(RMod(ModPrinc).fi1(j)) <> 0 Then SovrapposizioneSRSS.fi1(j) *= Sign(RMod(ModPrinc).fi1(j))
            If Sign(RMod(ModPrinc).fi2(j)) <> 0 Then SovrapposizioneSRSS.fi2(j) *= Sign(RMod(ModPrinc).fi2(j))
            If Sign(RMod(ModPrinc).Delta(j)) <> 0 Then SovrapposizioneSRSS.Delta(j) *= Sign(RMod(ModPrinc).Delta(j))
            ' The sign is applied section by section. A diagram can therefore change sign along
            ' the member exactly where the principal mode's diagram does.
            For i As Short = 0 To nt
                If Sign(RMod(ModPrinc).CarSoll(j).M1(i)) <> 0 Then SovrapposizioneSRSS.CarSoll(j).M1(i) *= Sign(RMod(ModPrinc).CarSoll(j).M1(i))
                If Sign(RMod(ModPrinc).CarSoll(j).M2(i)) <> 0 Then SovrapposizioneSRSS.CarSoll(j).M2(i) *= Sign(RMod(ModPrinc).CarSoll(j).M2(i))
                If Sign(RMod(ModPrinc).CarSoll(j).V1(i)) <> 0 Then SovrapposizioneSRSS.CarSoll(j).V1(i) *= Sign(RMod(ModPrinc).CarSoll(j).V1(i))
                If Sign(RMod(ModPrinc).CarSoll(j).V2(i)) <> 0 Then SovrapposizioneSRSS.CarSoll(j).V2(i) *= Sign(RMod(ModPrinc).CarSoll(j).V2(i))
                If Sign(RMod(ModPrinc).CarSoll(j).N1(i)) <> 0 Then SovrapposizioneSRSS.CarSoll(j).N1(i) *= Sign(RMod(ModPrinc).CarSoll(j).N1(i))
                If Sign(RMod(ModPrinc).CarSoll(j).N2(i)) <> 0 Then SovrapposizioneSRSS.CarSoll(j).N2(i) *= Sign(RMod(ModPrinc).CarSoll(j).N2(i))
            Next i
        Next j
        'piastre
        For i As Short = 1 To NG
            ' ForPia and TagPia are combined in the same way for each plate.
            SovrapposizioneSRSS.ForPia(i) = 0.0#
            SovrapposizioneSRSS.TagPia(i) = 0.0#
            For j As Short = 1 To nMod
                SovrapposizioneSRSS.ForPia(i) += RMod(j).ForPia(i) ^ 2.0#
                SovrapposizioneSRSS.TagPia(i) += RMod(j).TagPia(i) ^ 2.0#
            Next j
            SovrapposizioneSRSS.ForPia(i) = Sqrt(SovrapposizioneSRSS.ForPia(i))
            SovrapposizioneSRSS.TagPia(i) = Sqrt(SovrapposizioneSRSS.TagPia(i))
            If Sign(RMod(ModPrinc).ForPia(i)) <> 0 Then SovrapposizioneSRSS.ForPia(i) *= Sign(RMod(ModPrinc).ForPia(i))
            If Sign(RMod(ModPrinc).TagPia(i)) <> 0 Then SovrapposizioneSRSS.TagPia(i) *= Sign(RMod(ModPrinc).TagPia(i))
        Next i
        'reazioni vincolari
        For i As Short = 1 To NZ
            ' Each reaction is reset, summed over the modes, rooted and signed like the other
            ' families.
            SovrapposizioneSRSS.R(i) = 0.0#
            For j As Short = 1 To nMod
                SovrapposizioneSRSS.R(i) += RMod(j).R(i) ^ 2.0#
            Next j
            SovrapposizioneSRSS.R(i) = Sqrt(SovrapposizioneSRSS.R(i))
            If Sign(RMod(ModPrinc).R(i)) <> 0 Then SovrapposizioneSRSS.R(i) *= Sign(RMod(ModPrinc).R(i))
        Next i
        For i As Short = 1 To NL
            ' SpAs and SpRe share one loop because they have the same length NL. Their values are
            ' still combined independently.
            SovrapposizioneSRSS.SpAs(i) = 0.0#
            SovrapposizioneSRSS.SpRe(i) = 0.0#
            For j As Short = 1 To nMod
                SovrapposizioneSRSS.SpAs(i) += RMod(j).SpAs(i) ^ 2.0#
                SovrapposizioneSRSS.SpRe(i) += RMod(j).SpRe(i) ^ 2.0#
            Next j
            SovrapposizioneSRSS.SpAs(i) = Sqrt(SovrapposizioneSRSS.SpAs(i))
            SovrapposizioneSRSS.SpRe(i) = Sqrt(SovrapposizioneSRSS.SpRe(i))
            If Sign(RMod(ModPrinc).SpAs(i)) <> 0 Then SovrapposizioneSRSS.SpAs(i) *= Sign(RMod(ModPrinc).SpAs(i))
            If Sign(RMod(ModPrinc).SpRe(i)) <> 0 Then SovrapposizioneSRSS.SpRe(i) *= Sign(RMod(ModPrinc).SpRe(i))
        Next i
        'taglio totale alla base (analisi sismica)
        SovrapposizioneSRSS.Vb = 0.0#
        For j As Short = 1 To nMod
            SovrapposizioneSRSS.Vb += RMod(j).Vb ^ 2.0#
        Next j
        SovrapposizioneSRSS.Vb = Sqrt(SovrapposizioneSRSS.Vb)
        If Sign(RMod(ModPrinc).Vb) <> 0 Then SovrapposizioneSRSS.Vb *= Sign(RMod(ModPrinc).Vb)
        Return SovrapposizioneSRSS
    End Function

    ''' <summary>
    ''' K=1 returns D(1) unchanged, which measures it from zero. Any other K returns the step from
    ''' the previous entry. For example, with D(1)=2 and D(2)=5, K=2 gives 3. K must be at least 1,
    ''' and D must reach index K.
    ''' </summary>
    Public Function SpostamentoRelativo(ByVal K As Integer, ByVal D As Double()) As Double
        If K = 1 Then
            Return D(1)
        Else
            Return D(K) - D(K - 1)
        End If
    End Function

    ''' <summary>
    ''' R is indexed by global degree-of-freedom number. Entries of N equal to 0 mark components
    ''' with no free degree of freedom, and every scatter below skips them. Member loads are
    ''' converted through the matrix a produced by Geometria before they are scattered.
    ''' </summary>
    Public Sub TermNoto(ByVal TraRig As Integer, ByVal IZ As Integer, ByVal JZ As Integer, ByRef X As Double(), ByRef Y As Double(), ByRef ZA As Double(), ByRef ZI As Double(), ByVal Easta As Double(), ByRef TA As String(), ByRef Estr As Integer(,), ByRef NT As Integer(), ByRef K As Double(), ByRef B As Double(), ByRef TrRig As Double(,), ByRef KrMol As Double(,), ByRef N As Integer(,), ByRef P As Double(,), ByRef F As Double(,), ByRef Fast As Double(,,), ByRef R As Double())
        Dim Fi As New Double, w As Integer, x1 As Double, y1 As Double, L As Double
        Dim cs As New Double, sn As New Double, sn2 As Double
        Dim a(6, 6) As Double, at(6, 6) As Double, Anod(6, 6) As Double
        Dim u, v As Integer, f1, f2 As Double
        Dim FSist(6, 1) As Double, FLoc(6, 1) As Double
        Dim TrNod1, TrNod2 As Double
        Dim gl As Integer
        'SCARICHI DI TIPO NODALE
        AzzeraVet(R)
        ' R is passed to AzzeraVet before any accumulation, because every later step only adds to
        ' or subtracts from the existing entries.
        For i As Integer = 1 To IZ
            For j As Integer = 1 To 3
                gl = N(i, j)
                ' Nodal loads are added directly in global components, matched by node and
                ' direction through N(i, j).
                If gl <> 0 Then R(gl) += F(i, j)
            Next j
        Next i
        'SCARICHI SULLE ASTE
        For j As Integer = 1 To JZ
            ' A member is processed only if its type is not "Q8", at least one of P(j, 1) and P(j,
            ' 2) is nonzero, and NT(j) is positive. NT(j) is then used as an index into ZA and ZI.
            If TA(j) <> "Q8" And (P(j, 1) <> 0.0# Or P(j, 2) <> 0.0#) And NT(j) > 0 Then
                ' u and v are the member's end nodes. Geometria is given their coordinates and
                ' returns L, sn, Fi and the matrix a used by the calls that follow.
                u = Estr(j, 1) : v = Estr(j, 2) : Geometria(X(u), X(v), Y(u), Y(v), L, sn, Fi, a)
                'Assemblaggio del vettore del carico distribuito
                If Left(TA(j), 1) = "W" Then
                    ' Only types whose first letter is "W" take this branch, and only "W" and "WR"
                    ' call a routine. For "WR", cs and sn2 are TrRig(j, 1) and TrRig(j, 2) divided
                    ' by L. Both routines receive K(j) multiplied by 1000.
                    If TA(j) = "W" Then KgWnk(K(j) * 1000.0#, B(j), Easta(j), ZA(NT(j)), ZI(NT(j)), L, a, Anod) Else If TA(j) = "WR" Then cs = TrRig(j, 1) / L : sn2 = TrRig(j, 2) / L : KgWnkRig(K(j) * 1000.0#, B(j), Easta(j), ZA(NT(j)), ZI(NT(j)), L, cs, sn2, a, Anod)
                    ' at is the transpose of a, which TrasponeMat forms only for the "W" types.
                    ' AzIncLocale receives both a and at.
                    TrasponeMat(a, at, w)
                End If
                'Assemblaggio del vettore del carico di TRAVE RIGIDA
                If TraRig <> 0 Then TrNod1 = TrRig(j, 1) : TrNod2 = TrRig(j, 2)
                'Assemblaggio del vettore del coeff rotazionale
                If TA(j) = "M1" Or TA(j) = "M" Then f1 = Easta(j) * ZI(NT(j)) / L / KrMol(j, 1) Else f1 = 0.0#
                If TA(j) = "M2" Or TA(j) = "M" Then f2 = Easta(j) * ZI(NT(j)) / L / KrMol(j, 2) Else f2 = 0.0#
                ' AzIncLocale computes the member's end-load vector FSist from the two load
                ' values, the type, the spring data, TrNod1 and TrNod2, the KrMol values, the
                ' product of Easta and ZI, and the geometry.
                AzIncLocale(P(j, 1), P(j, 2), TA(j), B(j), K(j) * 1000.0#, TrNod1, TrNod2, KrMol(j, 1), KrMol(j, 2), Easta(j) * ZI(NT(j)), L, sn, Fi, a, at, Anod, FSist)
                ' ProdottoMat multiplies a by FSist to give FLoc, the six end components that are
                ' scattered into R below.
                ProdottoMat(a, FSist, FLoc, w)
                For ip As Integer = 1 To 6
                    ' Components 1 to 3 belong to end node u and components 4 to 6 to end node v.
                    ' For example, ip=5 maps to N(v, 2).
                    If ip <= 3 Then gl = N(u, ip) Else gl = N(v, ip - 3)
                    ' The end components are subtracted, so they enter R with the opposite sign of
                    ' FLoc. They add to the nodal loads already present.
                    If gl <> 0 Then R(gl) -= FLoc(ip, 1)
                Next ip
            End If
            'Assemblaggio del vettore dello spostamento impresso in x
            If (TA(j) = "T" Or TA(j) = "C1" Or TA(j) = "C2" Or TA(j) = "P") And Fast(j, 0, 0) > 0.0# And NT(j) > 0 Then
                ' The geometry is recomputed here, so this block does not depend on the
                ' distributed-load block having run for the same member.
                u = Estr(j, 1) : v = Estr(j, 2) : Geometria(X(u), X(v), Y(u), Y(v), L, sn, Fi, a)
                'ciclo su z misure
                For nm As Integer = 1 To CInt(Fast(j, 0, 0))
                    ' Each row produces its own FSist, which is converted and scattered before the
                    ' next row. The contributions therefore add up in R.
                    AzIncLocaleF(Fast(j, nm, 1), Fast(j, nm, 2), Fast(j, nm, 3), Fast(j, nm, 4), TA(j), L, sn, Fi, a, at, Anod, FSist)
                    ProdottoMat(a, FSist, FLoc, w)
                    For ip As Integer = 1 To 6
                        If ip <= 3 Then gl = N(u, ip) Else gl = N(v, ip - 3)
                        ' The same end-node mapping and sign convention as the distributed-load
                        ' scatter are used here.
                        If gl <> 0 Then R(gl) -= FLoc(ip, 1)
                    Next ip
                Next nm
            End If
        Next j
    End Sub

End Module
