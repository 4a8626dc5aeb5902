' Builds fixed-width text rows of frame analysis results for spreadsheet export, appending each
' row to a Testo buffer through AggiungiRiga. Every routine follows the same pattern: an optional
' header row when Intest is set, then one row per quantity for each member, column, node or
' storey, with one 12-character column per load condition (or per step, starting at step 0, in the
' PO variants). A 12-character prefix holds the frame number Tel, or blanks when Tel is 0, so rows
' from several frames can share one table. Members and columns whose section SezioneNulla reports
' as null are left out, while the PO variants write each PO case into its own Txt(PO) buffer.
Partial Module ProCom


    ''' <summary>
    ''' Writes six rows per member (end moments M1/M2, shears V1/V2, axial forces N1/N2) with one
    ''' column per load condition from TelG.Ris(1..nCar).
    ''' </summary>
    Sub OutputExcel_Aste(ByRef Txt As Testo, ByVal Intest As Boolean, ByVal Tel As Short,
                        ByVal TelG As TelaioGen, ByVal SezCorr As Sezioni)
        Dim Riga1, Riga2, Riga3, Riga4, Riga5, Riga6, Stringa As String
        Dim NumSez, Car As Short
        Dim N1, N2 As Short
        ' Both counts are read once, so every row gets exactly NumStr value columns after the
        ' fixed label columns.
        Dim NumAst As Short = TelG.Aste
        Dim NumStr As Short = TelG.nCar
        ' The header is written only when Intest is set, so a caller can write it once and then
        ' call again per frame with Intest off to stack rows under it.
        If Intest Then
            If Tel = 0 Then
                Riga1 = "            "
            Else
                Riga1 = "      Telaio"
            End If
            ' The label text lines up with the three 12-character number fields and the
            ' 12-character quantity tag that each data row carries before its values.
            Riga1 += "        Asta      Estr.1      Estr.2            "
            For Car = 1 To NumStr
                Riga1 += NumFormat("  CondCar ##", Car)
            Next
            AggiungiRiga(Txt, Riga1)
        End If
        For A As Short = 1 To NumAst
            N1 = TelG.Estr(A, 1)
            N2 = TelG.Estr(A, 2)
            NumSez = TelG.NT(A)
            ' A member with a null section produces no rows at all, not even blank ones.
            If SezioneNulla(NumSez, SezCorr.A, SezCorr.I) Then Continue For
            ' With Tel = 0 the prefix is 12 blanks, which keeps the columns aligned with the blank
            ' header cell above.
            If Tel = 0 Then
                Stringa = "            "
            Else
                Stringa = NumFormat("         ###", Tel)
            End If
            ' The format strings carry the quantity tag after the end-node field, so each of the
            ' six rows repeats member and end nodes and differs only in its tag.
            Riga1 = Stringa + NumFormat("         ###", A) + NumFormat("         ###", N1) + NumFormat("         ###          M1", N2)
            Riga2 = Stringa + NumFormat("         ###", A) + NumFormat("         ###", N1) + NumFormat("         ###          M2", N2)
            Riga3 = Stringa + NumFormat("         ###", A) + NumFormat("         ###", N1) + NumFormat("         ###          V1", N2)
            Riga4 = Stringa + NumFormat("         ###", A) + NumFormat("         ###", N1) + NumFormat("         ###          V2", N2)
            Riga5 = Stringa + NumFormat("         ###", A) + NumFormat("         ###", N1) + NumFormat("         ###          N1", N2)
            Riga6 = Stringa + NumFormat("         ###", A) + NumFormat("         ###", N1) + NumFormat("         ###          N2", N2)
            ' Load conditions are indexed from 1 here, unlike the PO routines, which start at step
            ' 0.
            For Car = 1 To NumStr
                Riga1 += NumFormat("  ######.###", TelG.Ris(Car).M1(A))
                Riga2 += NumFormat("  ######.###", TelG.Ris(Car).M2(A))
                Riga3 += NumFormat("  ######.###", TelG.Ris(Car).V1(A))
                Riga4 += NumFormat("  ######.###", TelG.Ris(Car).V2(A))
                Riga5 += NumFormat("  ######.###", TelG.Ris(Car).N1(A))
                Riga6 += NumFormat("  ######.###", TelG.Ris(Car).N2(A))
            Next
            AggiungiRiga(Txt, Riga1)
            AggiungiRiga(Txt, Riga2)
            AggiungiRiga(Txt, Riga3)
            AggiungiRiga(Txt, Riga4)
            AggiungiRiga(Txt, Riga5)
            AggiungiRiga(Txt, Riga6)
        Next
    End Sub

    ''' <summary>
    ''' Writes nine rows per member for each PO case into its own buffer Txt(PO), with one column
    ''' per step from step 0 up.
    ''' </summary>
    Sub OutputExcel_AstePO(ByRef Txt() As Testo, ByVal Intest As Boolean, ByVal Tel As Short,
                       ByVal TelG As TelaioGen, ByVal SezCorr As Sezioni)
        Dim Riga1, Riga2, Riga3, Riga4, Riga5, Riga6, Riga7, Riga8, Riga9, Stringa As String
        Dim NumSez, Car As Short
        Dim N1, N2 As Short
        Dim NumAst As Short = TelG.Aste
        Dim NumPO As Short = TelG.nPO
        Dim NumStr As Short
        For PO As Short = 1 To NumPO
            ' NumStr gets its value only through this call on the PO case's Dt array and then
            ' serves as the last step index, so the column count can differ between PO cases.
            LimitiVet(TelG.PO(PO).Dt, NumStr)
            If Intest Then
                If Tel = 0 Then
                    Riga1 = "            "
                Else
                    Riga1 = "      Telaio"
                End If
                Riga1 += "        Asta      Estr.1      Estr.2            "
                ' Steps run from 0, so there are NumStr + 1 step columns; for example NumStr = 4
                ' gives Passo 0 to Passo 4.
                For Car = 0 To NumStr
                    Riga1 += NumFormat("   Passo ###", Car)
                Next
                AggiungiRiga(Txt(PO), Riga1)
            End If
            For A As Short = 1 To NumAst
                N1 = TelG.Estr(A, 1)
                N2 = TelG.Estr(A, 2)
                NumSez = TelG.NT(A)
                If SezioneNulla(NumSez, SezCorr.A, SezCorr.I) Then Continue For
                If Tel = 0 Then
                    Stringa = "            "
                Else
                    Stringa = NumFormat("         ###", Tel)
                End If
                Riga1 = Stringa + NumFormat("         ###", A) + NumFormat("         ###", N1) + NumFormat("         ###          M1", N2)
                Riga2 = Stringa + NumFormat("         ###", A) + NumFormat("         ###", N1) + NumFormat("         ###          M2", N2)
                Riga3 = Stringa + NumFormat("         ###", A) + NumFormat("         ###", N1) + NumFormat("         ###          V1", N2)
                Riga4 = Stringa + NumFormat("         ###", A) + NumFormat("         ###", N1) + NumFormat("         ###          V2", N2)
                Riga5 = Stringa + NumFormat("         ###", A) + NumFormat("         ###", N1) + NumFormat("         ###          N1", N2)
                Riga6 = Stringa + NumFormat("         ###", A) + NumFormat("         ###", N1) + NumFormat("         ###          N2", N2)
                ' The fpl1, fpl2 and dpl rows follow the six force rows in that fixed order within
                ' each member's block.
                Riga7 = Stringa + NumFormat("         ###", A) + NumFormat("         ###", N1) + NumFormat("         ###        fpl1", N2)
                Riga8 = Stringa + NumFormat("         ###", A) + NumFormat("         ###", N1) + NumFormat("         ###        fpl2", N2)
                Riga9 = Stringa + NumFormat("         ###", A) + NumFormat("         ###", N1) + NumFormat("         ###         dpl", N2)
                For Car = 0 To NumStr
                    Riga1 += NumFormat("  ######.###", TelG.PO(PO).Ris(Car).M1(A))
                    Riga2 += NumFormat("  ######.###", TelG.PO(PO).Ris(Car).M2(A))
                    Riga3 += NumFormat("  ######.###", TelG.PO(PO).Ris(Car).V1(A))
                    Riga4 += NumFormat("  ######.###", TelG.PO(PO).Ris(Car).V2(A))
                    Riga5 += NumFormat("  ######.###", TelG.PO(PO).Ris(Car).N1(A))
                    Riga6 += NumFormat("  ######.###", TelG.PO(PO).Ris(Car).N2(A))
                    ' Each fpl value is the member end rotation fi1 minus the rotation of the node
                    ' at that end, taken from the same step's results, printed with four decimals
                    ' instead of three.
                    Riga7 += NumFormat("  #####.####", (TelG.PO(PO).Ris(Car).fi1(A) - TelG.PO(PO).Ris(Car).rot(TelG.Estr(A, 1))))
                    Riga8 += NumFormat("  #####.####", (TelG.PO(PO).Ris(Car).fi2(A) - TelG.PO(PO).Ris(Car).rot(TelG.Estr(A, 2))))
                    ' The dpl row holds a fixed "---" placeholder in every step column, so the
                    ' block keeps nine rows.
                    Riga9 += "         ---"
                Next
                AggiungiRiga(Txt(PO), Riga1)
                AggiungiRiga(Txt(PO), Riga2)
                AggiungiRiga(Txt(PO), Riga3)
                AggiungiRiga(Txt(PO), Riga4)
                AggiungiRiga(Txt(PO), Riga5)
                AggiungiRiga(Txt(PO), Riga6)
                AggiungiRiga(Txt(PO), Riga7)
                AggiungiRiga(Txt(PO), Riga8)
                AggiungiRiga(Txt(PO), Riga9)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Writes four rows (Msup, Minf, V, N) for each column on each storey, with one column per load
    ''' condition from TelR.Ris.
    ''' </summary>
    Sub OutputExcel_Pilastri(ByRef Txt As Testo, ByVal Intest As Boolean, ByVal Tel As Short,
                              ByVal TelR As TelaioRet, ByVal SezCorr As Sezioni)
        Dim Riga1, Riga2, Riga3, Riga4, Stringa As String
        Dim NumSez, Car As Short
        ' Pilastri and Piani are converted with CShort because they bound Short loop counters and
        ' array indices below.
        Dim NumPil As Short = CShort(TelR.Pilastri)
        Dim NumPia As Short = CShort(TelR.Piani)
        Dim NumStr As Short = TelR.nCar
        Dim P, S, FSup As Short
        If Intest Then
            If Tel = 0 Then
                Riga1 = "            "
            Else
                Riga1 = "      Telaio"
            End If
            Riga1 += "    Pilastro                   Piano            "
            For Car = 1 To NumStr
                Riga1 += NumFormat("  CondCar ##", Car)
            Next
            AggiungiRiga(Txt, Riga1)
        End If

        For P = 1 To NumPil
            ' The printed column number is TelR.NP(P), not the loop index P; results are still
            ' read by P.
            FSup = TelR.NP(P)
            ' Storeys are listed from the top down, so the top storey comes first within each
            ' column, matching the other storey listings in this module.
            For S = NumPia To 1 Step -1
                NumSez = TelR.NR(P, S)
                ' Only the single column segment on this storey is skipped when its section is
                ' null; the other storeys of the column are still written.
                If SezioneNulla(NumSez, SezCorr.A, SezCorr.I) Then Continue For
                If Tel = 0 Then
                    Stringa = "            "
                Else
                    Stringa = NumFormat("         ###", Tel)
                End If
                Riga1 = Stringa + NumFormat("         ###", FSup) + NumFormat("                     ###        Msup", S)
                Riga2 = Stringa + NumFormat("         ###", FSup) + NumFormat("                     ###        Minf", S)
                Riga3 = Stringa + NumFormat("         ###", FSup) + NumFormat("                     ###           V", S)
                Riga4 = Stringa + NumFormat("         ###", FSup) + NumFormat("                     ###           N", S)
                For Car = 1 To NumStr
                    ' The top moment comes from MT and the bottom one from MP, with VR as shear
                    ' and SN as axial force.
                    Riga1 += NumFormat("  ######.###", TelR.Ris(Car).MT(P, S))
                    Riga2 += NumFormat("  ######.###", TelR.Ris(Car).MP(P, S))
                    Riga3 += NumFormat("  ######.###", TelR.Ris(Car).VR(P, S))
                    Riga4 += NumFormat("  ######.###", TelR.Ris(Car).SN(P, S))
                Next
                AggiungiRiga(Txt, Riga1)
                AggiungiRiga(Txt, Riga2)
                AggiungiRiga(Txt, Riga3)
                AggiungiRiga(Txt, Riga4)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Writes storey displacements in two blocks: first the static results for non-modal load
    ''' conditions, then one block per mode shape for the modal ones.
    ''' </summary>
    Sub OutputExcel_SpoImp(ByRef Txt As Testo, ByVal TelS As TelaioSpa)
        Dim Riga1, Riga2, Riga3, Stringa As String
        Dim NumMod As Short = 0
        Dim CondMod As Short = 0
        Dim CondModX As Short = 0
        Dim CondModY As Short = 0
        Dim ModX As Short = 0
        Dim ModY As Short = 0
        Dim NumPiani As Short = CShort(TelS.PSZ)
        Dim NumStr As Short = TelG.nCar
        Dim M, C, Pia As Short
        ' Only conditions flagged MoAn take part in the scan; the rest are printed in the first
        ' block.
        For C = 1 To NumStr
            If Not TelS.Car(C).MoAn Then Continue For
            ' The strict comparison keeps the first condition with the highest mode count, and
            ' that condition alone supplies the periods printed in the T column.
            If TelS.Car(C).nMod > NumMod Then
                NumMod = TelS.Car(C).nMod
                CondMod = C
            End If
            ' If several modal conditions share an angle of 0 (or 90 below), the last one wins; if
            ' none does, ModX or ModY stays 0 and no mode is ever tagged, since M starts at 1.
            If TelS.Car(C).AngSisma = 0 Then
                CondModX = C
                ModX = TelS.FMod(CondModX).ModPrinc
            End If
            If TelS.Car(C).AngSisma = 90 Then
                CondModY = C
                ModY = TelS.FMod(CondModY).ModPrinc
            End If
        Next
        Riga1 = "      Telaio"
        ' With no modal conditions the mode and period header cells are left blank and the loop
        ' over modes below does not run.
        If NumMod = 0 Then
            Riga1 += "                        "
        Else
            Riga1 += "        Modo           T"
        End If
        Riga1 += "       Piano            "
        For C = 1 To NumStr
            Riga1 += NumFormat("  CondCar ##", C)
        Next
        AggiungiRiga(Txt, Riga1)

        ' One Vx, Vy and Rot row per storey, top storey first.
        For Pia = NumPiani To 1 Step -1
            Riga1 = "         Spa"
            Riga1 += NumFormat("                                 ###          Vx", Pia)
            Riga2 = "         Spa"
            Riga2 += NumFormat("                                 ###          Vy", Pia)
            Riga3 = "         Spa"
            Riga3 += NumFormat("                                 ###         Rot", Pia)
            For C = 1 To NumStr
                ' Modal conditions leave blank cells here because their values appear in the
                ' per-mode block.
                If TelS.Car(C).MoAn Then
                    Riga1 += "            "
                    Riga2 += "            "
                    Riga3 += "            "
                Else
                    ' Rs packs three storey vectors end to end: x from 1 to NumPiani, y next,
                    ' rotation last. With NumPiani = 3 and storey 2 the rows read Rs(2), Rs(5) and
                    ' Rs(8); every value is scaled by 1000.
                    Riga1 += NumFormat("  ######.###", TelS.Ris(C).Rs(Pia) * 1000)
                    Riga2 += NumFormat("  ######.###", TelS.Ris(C).Rs(Pia + NumPiani) * 1000)
                    Riga3 += NumFormat("  ######.###", TelS.Ris(C).Rs(Pia + 2 * NumPiani) * 1000)
                End If
            Next
            AggiungiRiga(Txt, Riga1)
            AggiungiRiga(Txt, Riga2)
            AggiungiRiga(Txt, Riga3)
        Next

        ' Each mode gets its own block of three rows per storey, with the mode number in the
        ' prefix of every row.
        For M = 1 To NumMod
            For Pia = NumPiani To 1 Step -1
                Stringa = NumFormat("         Spa         ###", M)
                ' The period and the principal-mode tags appear only on the top storey's rows,
                ' which open each mode block, and the rows below get blanks.
                If Pia = NumPiani Then
                    Riga1 = Stringa + NumFormat("     ###.###", TelS.FMod(CondMod).T(M))
                    ' The principal-direction tags reuse the T cell of the Vy and Rot rows, so
                    ' "princ x" sits on the Vy row and "princ y" on the Rot row.
                    If M = ModX Then Riga2 = Stringa + "     princ x" Else Riga2 = Stringa + "            "
                    If M = ModY Then Riga3 = Stringa + "     princ y" Else Riga3 = Stringa + "            "
                Else
                    Riga1 = Stringa + "            "
                    Riga2 = Stringa + "            "
                    Riga3 = Stringa + "            "
                End If
                Riga1 += NumFormat("         ###          Vx", Pia)
                Riga2 += NumFormat("         ###          Vy", Pia)
                Riga3 += NumFormat("         ###         Rot", Pia)
                For C = 1 To NumStr
                    ' A modal condition with fewer modes than M leaves a blank cell; FMod(C).Rs
                    ' uses the same packed storey layout as above, with the mode as second index.
                    If TelS.Car(C).MoAn And TelS.Car(C).nMod >= M Then
                        Riga1 += NumFormat("  ######.###", TelS.FMod(C).Rs(Pia, M) * 1000)
                        Riga2 += NumFormat("  ######.###", TelS.FMod(C).Rs(Pia + NumPiani, M) * 1000)
                        Riga3 += NumFormat("  ######.###", TelS.FMod(C).Rs(Pia + 2 * NumPiani, M) * 1000)
                    Else
                        Riga1 += "            "
                        Riga2 += "            "
                        Riga3 += "            "
                    End If
                Next
                AggiungiRiga(Txt, Riga1)
                AggiungiRiga(Txt, Riga2)
                AggiungiRiga(Txt, Riga3)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Writes vx, vy and rot rows for every node, with one column per load condition; there is no
    ''' section filter, so every node gets rows.
    ''' </summary>
    Sub OutputExcel_SpoNod(ByRef Txt As Testo, ByVal Intest As Boolean, ByVal Tel As Short,
                            ByVal TelG As TelaioGen)
        Dim Riga1, Riga2, Riga3, Stringa As String
        Dim NumNod As Short = TelG.Nodi
        Dim NumStr As Short = TelG.nCar
        Dim C, P As Short
        If Intest Then
            If Tel = 0 Then
                Riga1 = "            "
            Else
                Riga1 = "      Telaio"
            End If
            Riga1 += "                                Nodo            "
            For C = 1 To NumStr
                Riga1 += NumFormat("  CondCar ##", C)
            Next
            AggiungiRiga(Txt, Riga1)
        End If

        For P = 1 To NumNod
            If Tel = 0 Then
                Stringa = "            "
            Else
                Stringa = NumFormat("         ###", Tel)
            End If
            ' The node number sits in the same field as the storey number in the other tables, and
            ' the lowercase tags come after it.
            Riga1 = Stringa + NumFormat("                                 ###          vx", P)
            Riga2 = Stringa + NumFormat("                                 ###          vy", P)
            Riga3 = Stringa + NumFormat("                                 ###         rot", P)
            For C = 1 To NumStr
                Riga1 += NumFormat("  ######.###", TelG.Ris(C).vx(P))
                Riga2 += NumFormat("  ######.###", TelG.Ris(C).vy(P))
                Riga3 += NumFormat("  ######.###", TelG.Ris(C).rot(P))
            Next
            AggiungiRiga(Txt, Riga1)
            AggiungiRiga(Txt, Riga2)
            AggiungiRiga(Txt, Riga3)
        Next
    End Sub

    ''' <summary>
    ''' Writes node vx, vy and rot rows for each PO case into Txt(PO), with one column per step from
    ''' step 0 to N and four decimals.
    ''' </summary>
    Sub OutputExcel_SpoNodPO(ByRef Txt() As Testo, ByVal Intest As Boolean, ByVal Tel As Short,
                           ByVal TelG As TelaioGen)
        Dim Riga1, Riga2, Riga3, Stringa As String
        Dim NumNod As Short = TelG.Nodi
        Dim N As Short
        Dim NumPO As Short = TelG.nPO
        Dim PO, P, C As Short
        For PO = 1 To NumPO
            ' N gets its value only through this call and is used as the last step index, so each
            ' PO case may have its own column count.
            LimitiVet(TelG.PO(PO).Dt, N)
            If Intest Then
                If Tel = 0 Then
                    Riga1 = "            "
                Else
                    Riga1 = "      Telaio"
                End If
                Riga1 += "                                Nodo            "
                For C = 0 To N
                    Riga1 += NumFormat("   Passo ###", C)
                Next
                AggiungiRiga(Txt(PO), Riga1)
            End If
            For P = 1 To NumNod
                If Tel = 0 Then
                    Stringa = "            "
                Else
                    Stringa = NumFormat("         ###", Tel)
                End If
                Riga1 = Stringa + NumFormat("                                 ###          vx", P)
                Riga2 = Stringa + NumFormat("                                 ###          vy", P)
                Riga3 = Stringa + NumFormat("                                 ###         rot", P)
                ' Ris is indexed from 0 here because step 0 is a column of its own.
                For C = 0 To N
                    Riga1 += NumFormat("  #####.####", TelG.PO(PO).Ris(C).vx(P))
                    Riga2 += NumFormat("  #####.####", TelG.PO(PO).Ris(C).vy(P))
                    Riga3 += NumFormat("  #####.####", TelG.PO(PO).Ris(C).rot(P))
                Next
                AggiungiRiga(Txt(PO), Riga1)
                AggiungiRiga(Txt(PO), Riga2)
                AggiungiRiga(Txt(PO), Riga3)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Writes one row per storey level with the SpAs value from each load condition, scaled by
    ''' 1000.
    ''' </summary>
    Sub OutputExcel_SpoTrav(ByRef Txt As Testo, ByVal Intest As Boolean, ByVal Tel As Short,
                            ByVal TelG As TelaioGen)
        Dim Riga1 As String
        Dim NumTr As Short = CShort(TelG.Ntr)
        Dim NumStr As Short = TelG.nCar
        Dim T, C As Short

        If Intest Then
            If Tel = 0 Then
                Riga1 = "            "
            Else
                Riga1 = "      Telaio"
            End If
            Riga1 += "                            Traverso            "
            For C = 1 To NumStr
                Riga1 += NumFormat("  CondCar ##", C)
            Next
            AggiungiRiga(Txt, Riga1)
        End If
        ' Levels are listed from the top down, matching the storey order of the other tables.
        For T = NumTr To 1 Step -1
            If Tel = 0 Then
                Riga1 = "            "
            Else
                Riga1 = NumFormat("         ###", Tel)
            End If
            Riga1 += NumFormat("                                 ###            ", T)
            For C = 1 To NumStr
                ' The same factor of 1000 used for storey displacements in the modal table is
                ' applied here.
                Riga1 += NumFormat("  ######.###", TelG.Ris(C).SpAs(T) * 1000)
            Next
            AggiungiRiga(Txt, Riga1)
        Next
    End Sub

End Module
