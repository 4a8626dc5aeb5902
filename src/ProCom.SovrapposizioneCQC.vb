' Combines the per-mode results of a modal analysis into one result record by the CQC rule. For
' each quantity r it adds Rgrec(a, b)·r_a·r_b over every pair of modes a, b. It then takes the
' square root and gives the result the sign that the principal mode ModPrinc has for that
' quantity. The same three steps run in turn for node quantities (1 to IZ), member values and
' their stations (1 to JZ), the NG-indexed pairs, the NZ reactions, the NL displacements and the
' scalar Vb. Each group's loop only reads RMod and Rgrec and writes RIS, so the groups are
' independent and their order does not change the returned values.
Partial Module ProCom

    ''' <summary>
    ''' RMod must hold one RisultatiGen per mode at indices 1 to nMod, Rgrec must be indexable 1 to
    ''' nMod in both dimensions, and ModPrinc must index an entry of RMod, because every sign step
    ''' reads RMod(ModPrinc). With nMod = 0 the pair loops do nothing and every magnitude comes out
    ''' as 0.
    ''' </summary>
    Function SovrapposizioneCQC(ByVal RMod() As RisultatiGen, ByVal IZ As Integer, ByVal JZ As Integer, ByVal NL As Integer, ByVal NG As Integer, ByVal NZ As Integer, ByVal nMod As Integer, ByVal ModPrinc As Integer, ByVal Rgrec(,) As Double) As RisultatiGen

        'Routine di sovrapposizione degli effetti secondo il metodo CQC.
        Dim RIS, RT As RisultatiGen
        With RIS
            ' Each array gets the group's upper bound, but the loops below start at 1. Element 0,
            ' and column 0 of the 3-column arrays, are never written and keep the zero that ReDim
            ' gives them.
            ReDim .vx(IZ) : ReDim .vy(IZ) : ReDim .rot(IZ) : ReDim .AzVel(IZ, 3) : ReDim .AzVfix(IZ, 3) : ReDim .AzSquil(IZ, 3)
            ReDim .ForPia(NG) : ReDim .TagPia(NG) : ReDim .M1(JZ) : ReDim .M2(JZ) : ReDim .V1(JZ) : ReDim .V2(JZ) : ReDim .N1(JZ) : ReDim .N2(JZ)
            ReDim .CarSoll(JZ) : ReDim .fi1(JZ) : ReDim .fi2(JZ) : ReDim .Delta(JZ) : ReDim .R(NZ) : ReDim .SpAs(NL) : ReDim .SpRe(NL)
        End With
        With RT
            ReDim .vx(IZ) : ReDim .vy(IZ) : ReDim .rot(IZ) : ReDim .AzSquil(IZ, 3) : ReDim .ForPia(NG) : ReDim .M1(JZ) : ReDim .M2(JZ) :
            ReDim .V1(JZ) : ReDim .V2(JZ) : ReDim .N1(JZ) : ReDim .N2(JZ) : ReDim .fi1(JZ) : ReDim .fi2(JZ) : ReDim .Delta(JZ) : ReDim .R(NZ) :
            ReDim .SpAs(NL) : ReDim .SpRe(NL)
        End With


        'Reinizializzazione dei parametri in RIS dove previsti
        '-----------------------------------------------------
        'Risultati per IZ
        For i As Short = 1 To IZ
            With RIS
                .vx(i) = 0 : .vy(i) = 0 : .rot(i) = 0 :
                .AzVel(i, 1) = 0 : .AzVel(i, 2) = 0 : .AzVel(i, 3) = 0
                .AzVfix(i, 1) = 0 : .AzVfix(i, 2) = 0 : .AzVfix(i, 3) = 0
                .AzSquil(i, 1) = 0 : .AzSquil(i, 2) = 0 : .AzSquil(i, 3) = 0
            End With
            'CQC per gli effetti degli spostamenti
            '-------------------------------------
            For a As Short = 1 To nMod
                ' Both (a, b) and (b, a) are visited, so every off-diagonal coefficient enters
                ' twice. Example with two modes, r1 = 3, r2 = -4, Rgrec(1,1) = Rgrec(2,2) = 1 and
                ' Rgrec(1,2) = Rgrec(2,1) = 0.1: the sum is 9 + 16 + 2·0.1·(3·-4) = 22.6. With
                ' Rgrec as the identity the sum would be 25, giving the plain square root of the
                ' sum of squares, 5.
                For b As Short = 1 To nMod
                    RIS.vx(i) = RIS.vx(i) + Rgrec(a, b) * RMod(a).vx(i) * RMod(b).vx(i)
                    RIS.vy(i) = RIS.vy(i) + Rgrec(a, b) * RMod(a).vy(i) * RMod(b).vy(i)
                    RIS.rot(i) = RIS.rot(i) + Rgrec(a, b) * RMod(a).rot(i) * RMod(b).rot(i)
                    RIS.AzVel(i, 1) = RIS.AzVel(i, 1) + Rgrec(a, b) * RMod(a).AzVel(i, 1) * RMod(b).AzVel(i, 1)
                    RIS.AzVel(i, 2) = RIS.AzVel(i, 2) + Rgrec(a, b) * RMod(a).AzVel(i, 2) * RMod(b).AzVel(i, 2)
                    RIS.AzVel(i, 3) = RIS.AzVel(i, 3) + Rgrec(a, b) * RMod(a).AzVel(i, 3) * RMod(b).AzVel(i, 3)
                    RIS.AzVfix(i, 1) = RIS.AzVfix(i, 1) + Rgrec(a, b) * RMod(a).AzVfix(i, 1) * RMod(b).AzVfix(i, 1)
                    RIS.AzVfix(i, 2) = RIS.AzVfix(i, 2) + Rgrec(a, b) * RMod(a).AzVfix(i, 2) * RMod(b).AzVfix(i, 2)
                    RIS.AzVfix(i, 3) = RIS.AzVfix(i, 3) + Rgrec(a, b) * RMod(a).AzVfix(i, 3) * RMod(b).AzVfix(i, 3)
                    RIS.AzSquil(i, 1) = RIS.AzSquil(i, 1) + Rgrec(a, b) * RMod(a).AzSquil(i, 1) * RMod(b).AzSquil(i, 1)
                    RIS.AzSquil(i, 2) = RIS.AzSquil(i, 2) + Rgrec(a, b) * RMod(a).AzSquil(i, 2) * RMod(b).AzSquil(i, 2)
                    RIS.AzSquil(i, 3) = RIS.AzSquil(i, 3) + Rgrec(a, b) * RMod(a).AzSquil(i, 3) * RMod(b).AzSquil(i, 3)
                Next b
            Next a
            'Estrazione della radice degli effetti valutati col metodo CQC
            '-------------------------------------------------------------
            RIS.vx(i) = Math.Sqrt(RIS.vx(i))
            RIS.vy(i) = Math.Sqrt(RIS.vy(i))
            RIS.rot(i) = Math.Sqrt(RIS.rot(i))
            RIS.AzVel(i, 1) = Math.Sqrt(RIS.AzVel(i, 1))
            RIS.AzVel(i, 2) = Math.Sqrt(RIS.AzVel(i, 2))
            RIS.AzVel(i, 3) = Math.Sqrt(RIS.AzVel(i, 3))
            RIS.AzVfix(i, 1) = Math.Sqrt(RIS.AzVfix(i, 1))
            RIS.AzVfix(i, 2) = Math.Sqrt(RIS.AzVfix(i, 2))
            RIS.AzVfix(i, 3) = Math.Sqrt(RIS.AzVfix(i, 3))
            RIS.AzSquil(i, 1) = Math.Sqrt(RIS.AzSquil(i, 1))
            RIS.AzSquil(i, 2) = Math.Sqrt(RIS.AzSquil(i, 2))
            RIS.AzSquil(i, 3) = Math.Sqrt(RIS.AzSquil(i, 3))
            'Attibuzione del segno degli effetti agli effetti col metodo CQC
            '---------------------------------------------------------------
            If Math.Sign(RMod(ModPrinc).vx(i)) <> 0 Then RIS.vx(i) = RIS.vx(i) * Math.Sign(RMod(ModPrinc).vx(i))
            If Math.Sign(RMod(ModPrinc).vy(i)) <> 0 Then RIS.vy(i) = RIS.vy(i) * Math.Sign(RMod(ModPrinc).vy(i))
            If Math.Sign(RMod(ModPrinc).rot(i)) <> 0 Then RIS.rot(i) = RIS.rot(i) * Math.Sign(RMod(ModPrinc).rot(i))
            If Math.Sign(RMod(ModPrinc).AzVel(i, 1)) <> 0 Then RIS.AzVel(i, 1) = RIS.AzVel(i, 1) * Math.Sign(RMod(ModPrinc).AzVel(i, 1))
            If Math.Sign(RMod(ModPrinc).AzVel(i, 2)) <> 0 Then RIS.AzVel(i, 2) = RIS.AzVel(i, 2) * Math.Sign(RMod(ModPrinc).AzVel(i, 2))
            If Math.Sign(RMod(ModPrinc).AzVel(i, 3)) <> 0 Then RIS.AzVel(i, 3) = RIS.AzVel(i, 3) * Math.Sign(RMod(ModPrinc).AzVel(i, 3))
            If Math.Sign(RMod(ModPrinc).AzVfix(i, 1)) <> 0 Then RIS.AzVfix(i, 1) = RIS.AzVfix(i, 1) * Math.Sign(RMod(ModPrinc).AzVfix(i, 1))
            If Math.Sign(RMod(ModPrinc).AzVfix(i, 2)) <> 0 Then RIS.AzVfix(i, 2) = RIS.AzVfix(i, 2) * Math.Sign(RMod(ModPrinc).AzVfix(i, 2))
            If Math.Sign(RMod(ModPrinc).AzVfix(i, 3)) <> 0 Then RIS.AzVfix(i, 3) = RIS.AzVfix(i, 3) * Math.Sign(RMod(ModPrinc).AzVfix(i, 3))
            If Math.Sign(RMod(ModPrinc).AzSquil(i, 1)) <> 0 Then RIS.AzSquil(i, 1) = RIS.AzSquil(i, 1) * Math.Sign(RMod(ModPrinc).AzSquil(i, 1))
            If Math.Sign(RMod(ModPrinc).AzSquil(i, 2)) <> 0 Then RIS.AzSquil(i, 2) = RIS.AzSquil(i, 2) * Math.Sign(RMod(ModPrinc).AzSquil(i, 2))
            If Math.Sign(RMod(ModPrinc).AzSquil(i, 3)) <> 0 Then RIS.AzSquil(i, 3) = RIS.AzSquil(i, 3) * Math.Sign(RMod(ModPrinc).AzSquil(i, 3))
        Next i
        'Risultati per JZ
        Dim nTratti As Short
        ' Each member j is combined on its own. The scalar values and the station arrays of
        ' CarSoll(j) are reset or rebuilt first, then accumulated, then rooted and signed, all
        ' within this one pass.
        For j As Short = 1 To JZ
            ' The sections and their abscissas x0 are those of the principal mode, which the
            ' diagrams read.
            RIS.CarSoll(j).nTratti = RMod(ModPrinc).CarSoll(j).nTratti : RIS.CarSoll(j).x0 = RMod(ModPrinc).CarSoll(j).x0
            nTratti = RIS.CarSoll(j).nTratti
            ' ReDim without Preserve makes new, zero-filled arrays for stations 0 to nTratti, so
            ' the station sums need no explicit reset. The scalar member values are reset on the
            ' next lines.
            ReDim RIS.CarSoll(j).M1(nTratti) : ReDim RIS.CarSoll(j).M2(nTratti) : ReDim RIS.CarSoll(j).V1(nTratti)
            ReDim RIS.CarSoll(j).V2(nTratti) : ReDim RIS.CarSoll(j).N1(nTratti) : ReDim RIS.CarSoll(j).N2(nTratti)
            RIS.M1(j) = 0 : RIS.M2(j) = 0 : RIS.V1(j) = 0 : RIS.V2(j) = 0 : RIS.N1(j) = 0 : RIS.N2(j) = 0 :
            RIS.fi1(j) = 0 : RIS.fi2(j) = 0 : RIS.Delta(j) = 0
            'CQC per gli effetti degli scarichi
            '----------------------------------
            For a As Short = 1 To nMod
                For b As Short = 1 To nMod
                    RIS.M1(j) = RIS.M1(j) + Rgrec(a, b) * RMod(a).M1(j) * RMod(b).M1(j)
                    RIS.M2(j) = RIS.M2(j) + Rgrec(a, b) * RMod(a).M2(j) * RMod(b).M2(j)
                    RIS.V1(j) = RIS.V1(j) + Rgrec(a, b) * RMod(a).V1(j) * RMod(b).V1(j)
                    RIS.V2(j) = RIS.V2(j) + Rgrec(a, b) * RMod(a).V2(j) * RMod(b).V2(j)
                    RIS.N1(j) = RIS.N1(j) + Rgrec(a, b) * RMod(a).N1(j) * RMod(b).N1(j)
                    RIS.N2(j) = RIS.N2(j) + Rgrec(a, b) * RMod(a).N2(j) * RMod(b).N2(j)
                    RIS.fi1(j) = RIS.fi1(j) + Rgrec(a, b) * RMod(a).fi1(j) * RMod(b).fi1(j)
                    RIS.fi2(j) = RIS.fi2(j) + Rgrec(a, b) * RMod(a).fi2(j) * RMod(b).fi2(j)
                    RIS.Delta(j) = RIS.Delta(j) + Rgrec(a, b) * RMod(a).Delta(j) * RMod(b).Delta(j)
                    ' The stations run from 0 to the principal mode's nTratti, so every mode's
                    ' CarSoll(j) arrays must be at least that long, or an IndexOutOfRangeException
                    ' is raised. The station sums sit inside the pair loop, so each mode pair is
                    ' visited once for all fields of member j.
                    For nt As Short = 0 To nTratti
                        RIS.CarSoll(j).M1(nt) = RIS.CarSoll(j).M1(nt) + Rgrec(a, b) * RMod(a).CarSoll(j).M1(nt) * RMod(b).CarSoll(j).M1(nt)
                        RIS.CarSoll(j).M2(nt) = RIS.CarSoll(j).M2(nt) + Rgrec(a, b) * RMod(a).CarSoll(j).M2(nt) * RMod(b).CarSoll(j).M2(nt)
                        RIS.CarSoll(j).V1(nt) = RIS.CarSoll(j).V1(nt) + Rgrec(a, b) * RMod(a).CarSoll(j).V1(nt) * RMod(b).CarSoll(j).V1(nt)
                        RIS.CarSoll(j).V2(nt) = RIS.CarSoll(j).V2(nt) + Rgrec(a, b) * RMod(a).CarSoll(j).V2(nt) * RMod(b).CarSoll(j).V2(nt)
                        RIS.CarSoll(j).N1(nt) = RIS.CarSoll(j).N1(nt) + Rgrec(a, b) * RMod(a).CarSoll(j).N1(nt) * RMod(b).CarSoll(j).N1(nt)
                        RIS.CarSoll(j).N2(nt) = RIS.CarSoll(j).N2(nt) + Rgrec(a, b) * RMod(a).CarSoll(j).N2(nt) * RMod(b).CarSoll(j).N2(nt)
                    Next nt
                Next b
            Next a
            'Estrazione della radice degli effetti valutati col metodo CQC
            '-------------------------------------------------------------
            RIS.M1(j) = Math.Sqrt(RIS.M1(j))
            RIS.M2(j) = Math.Sqrt(RIS.M2(j))
            RIS.V1(j) = Math.Sqrt(RIS.V1(j))
            RIS.V2(j) = Math.Sqrt(RIS.V2(j))
            RIS.N1(j) = Math.Sqrt(RIS.N1(j))
            RIS.N2(j) = Math.Sqrt(RIS.N2(j))
            RIS.fi1(j) = Math.Sqrt(RIS.fi1(j))
            RIS.fi2(j) = Math.Sqrt(RIS.fi2(j))
            RIS.Delta(j) = Math.Sqrt(RIS.Delta(j))
            ' Station values get their root only after all nMod² pair contributions have been
            ' added. Taking the root inside the pair loop would mix rooted and unrooted terms.
            For nt As Short = 0 To nTratti
                RIS.CarSoll(j).M1(nt) = Math.Sqrt(RIS.CarSoll(j).M1(nt))
                RIS.CarSoll(j).M2(nt) = Math.Sqrt(RIS.CarSoll(j).M2(nt))
                RIS.CarSoll(j).V1(nt) = Math.Sqrt(RIS.CarSoll(j).V1(nt))
                RIS.CarSoll(j).V2(nt) = Math.Sqrt(RIS.CarSoll(j).V2(nt))
                RIS.CarSoll(j).N1(nt) = Math.Sqrt(RIS.CarSoll(j).N1(nt))
                RIS.CarSoll(j).N2(nt) = Math.Sqrt(RIS.CarSoll(j).N2(nt))
            Next nt
            'Attibuzione del segno degli effetti agli effetti col metodo CQC
            '---------------------------------------------------------------
            If Math.Sign(RMod(ModPrinc).M1(j)) <> 0 Then RIS.M1(j) = RIS.M1(j) * Math.Sign(RMod(ModPrinc).M1(j))
            If Math.Sign(RMod(ModPrinc).M2(j)) <> 0 Then RIS.M2(j) = RIS.M2(j) * Math.Sign(RMod(ModPrinc).M2(j))
            If Math.Sign(RMod(ModPrinc).V1(j)) <> 0 Then RIS.V1(j) = RIS.V1(j) * Math.Sign(RMod(ModPrinc).V1(j))
            If Math.Sign(RMod(ModPrinc).V2(j)) <> 0 Then RIS.V2(j) = RIS.V2(j) * Math.Sign(RMod(ModPrinc).V2(j))
            If Math.Sign(RMod(ModPrinc).N1(j)) <> 0 Then RIS.N1(j) = RIS.N1(j) * Math.Sign(RMod(ModPrinc).N1(j))
            If Math.Sign(RMod(ModPrinc).N2(j)) <> 0 Then RIS.N2(j) = RIS.N2(j) * Math.Sign(RMod(ModPrinc).N2(j))
            If Math.Sign(RMod(ModPrinc).fi1(j)) <> 0 Then RIS.fi1(j) = RIS.fi1(j) * Math.Sign(RMod(ModPrinc).fi1(j))
            If Math.Sign(RMod(ModPrinc).fi2(j)) <> 0 Then RIS.fi2(j) = RIS.fi2(j) * Math.Sign(RMod(ModPrinc).fi2(j))
            If Math.Sign(RMod(ModPrinc).Delta(j)) <> 0 Then RIS.Delta(j) = RIS.Delta(j) * Math.Sign(RMod(ModPrinc).Delta(j))
            ' The sign is set station by station from the principal mode's own diagram, so a
            ' combined diagram can change sign along the member wherever that mode's diagram does.
            For nt As Short = 0 To nTratti
                If Math.Sign(RMod(ModPrinc).CarSoll(j).M1(nt)) <> 0 Then RIS.CarSoll(j).M1(nt) = RIS.CarSoll(j).M1(nt) * Math.Sign(RMod(ModPrinc).CarSoll(j).M1(nt))
                If Math.Sign(RMod(ModPrinc).CarSoll(j).M2(nt)) <> 0 Then RIS.CarSoll(j).M2(nt) = RIS.CarSoll(j).M2(nt) * Math.Sign(RMod(ModPrinc).CarSoll(j).M2(nt))
                If Math.Sign(RMod(ModPrinc).CarSoll(j).V1(nt)) <> 0 Then RIS.CarSoll(j).V1(nt) = RIS.CarSoll(j).V1(nt) * Math.Sign(RMod(ModPrinc).CarSoll(j).V1(nt))
                If Math.Sign(RMod(ModPrinc).CarSoll(j).V2(nt)) <> 0 Then RIS.CarSoll(j).V2(nt) = RIS.CarSoll(j).V2(nt) * Math.Sign(RMod(ModPrinc).CarSoll(j).V2(nt))
                If Math.Sign(RMod(ModPrinc).CarSoll(j).N1(nt)) <> 0 Then RIS.CarSoll(j).N1(nt) = RIS.CarSoll(j).N1(nt) * Math.Sign(RMod(ModPrinc).CarSoll(j).N1(nt))
                If Math.Sign(RMod(ModPrinc).CarSoll(j).N2(nt)) <> 0 Then RIS.CarSoll(j).N2(nt) = RIS.CarSoll(j).N2(nt) * Math.Sign(RMod(ModPrinc).CarSoll(j).N2(nt))
            Next
        Next j
        'Risultati per NG
        For k As Short = 1 To NG
            RIS.ForPia(k) = 0 : RIS.TagPia(k) = 0
            'CQC per gli effetti locali degli scarichi
            '----------------------------------------
            For a As Short = 1 To nMod
                For b As Short = 1 To nMod
                    RIS.ForPia(k) = RIS.ForPia(k) + Rgrec(a, b) * RMod(a).ForPia(k) * RMod(b).ForPia(k)
                    RIS.TagPia(k) = RIS.TagPia(k) + Rgrec(a, b) * RMod(a).TagPia(k) * RMod(b).TagPia(k)
                Next b
            Next a
            RIS.ForPia(k) = Math.Sqrt(RIS.ForPia(k))
            RIS.TagPia(k) = Math.Sqrt(RIS.TagPia(k))
            If Math.Sign(RMod(ModPrinc).ForPia(k)) <> 0 Then RIS.ForPia(k) = RIS.ForPia(k) * Math.Sign(RMod(ModPrinc).ForPia(k))
            If Math.Sign(RMod(ModPrinc).TagPia(k)) <> 0 Then RIS.TagPia(k) = RIS.TagPia(k) * Math.Sign(RMod(ModPrinc).TagPia(k))
        Next k
        'Reazioni
        '--------
        For k As Short = 1 To NZ
            RIS.R(k) = 0
            'CQC per gli effetti locali degli scarichi
            '----------------------------------------
            For a As Short = 1 To nMod
                For b As Short = 1 To nMod
                    RIS.R(k) = RIS.R(k) + Rgrec(a, b) * RMod(a).R(k) * RMod(b).R(k)
                Next b
            Next a
            RIS.R(k) = Math.Sqrt(RIS.R(k))
            If Math.Sign(RMod(ModPrinc).R(k)) <> 0 Then RIS.R(k) = RIS.R(k) * Math.Sign(RMod(ModPrinc).R(k))
        Next k
        'Spostamenti ai noti forzanti
        '----------------------------
        For k As Short = 1 To NL
            RIS.SpAs(k) = 0 : RIS.SpRe(k) = 0
            'CQC per gli effetti locali degli scarichi
            '----------------------------------------
            For a As Short = 1 To nMod
                For b As Short = 1 To nMod
                    RIS.SpAs(k) = RIS.SpAs(k) + Rgrec(a, b) * RMod(a).SpAs(k) * RMod(b).SpAs(k)
                    RIS.SpRe(k) = RIS.SpRe(k) + Rgrec(a, b) * RMod(a).SpRe(k) * RMod(b).SpRe(k)
                Next b
            Next a
            RIS.SpAs(k) = Math.Sqrt(RIS.SpAs(k))
            RIS.SpRe(k) = Math.Sqrt(RIS.SpRe(k))
            If Math.Sign(RMod(ModPrinc).SpAs(k)) <> 0 Then RIS.SpAs(k) = RIS.SpAs(k) * Math.Sign(RMod(ModPrinc).SpAs(k))
            If Math.Sign(RMod(ModPrinc).SpRe(k)) <> 0 Then RIS.SpRe(k) = RIS.SpRe(k) * Math.Sign(RMod(ModPrinc).SpRe(k))
        Next k
        'Azione di Base al piede
        '-----------------------
        RIS.Vb = 0
        'CQC per gli effetti locali degli scarichi
        '----------------------------------------
        For a As Short = 1 To nMod
            For b As Short = 1 To nMod
                RIS.Vb = RIS.Vb + Rgrec(a, b) * RMod(a).Vb * RMod(b).Vb
            Next b
        Next a
        RIS.Vb = Math.Sqrt(RIS.Vb)
        If Math.Sign(RMod(ModPrinc).Vb) <> 0 Then RIS.Vb = RIS.Vb * Math.Sign(RMod(ModPrinc).Vb)

        ' Assigning to the function name sets the return value, which is the fully combined RIS
        ' record.
        SovrapposizioneCQC = RIS

    End Function

End Module
