' Builds the plain-text output of a frame analysis by handing fixed-width lines to AggiungiRiga on
' the Testo passed by reference, with numbers filled into '#' masks through NumFormat. The
' routines share no state, so the caller's order of calls is the order of sections in the report.
' There is a header block, elastic moduli, a material table, a section table and floor
' displacements. Three Excel-oriented routines write one row per quantity and one column per load
' condition or step. Moduli are divided by 1000 or 10 depending on the unit system, and
' displacements are multiplied by 1000 to print millimetres.
Partial Module ProCom


    Public Sub OutputIntestaz(ByRef Txt As Testo, ByVal NomeProg As String, ByVal FI As String, ByVal Intest As String)

        Dim xNP As String

        xNP = "Programma: " & NomeProg

        ' DateString has month-day-year order, so characters 4-5 (day) come first, then 1-2
        ' (month) and the last four (year), giving day/month/year; Left(TimeString, 5) keeps hours
        ' and minutes only.
        AggiungiRiga(Txt, xNP & "         data: " & Mid(DateString, 4, 2) & "/" & Mid(DateString, 1, 2) & "/" & Right(DateString, 4) & "     ora: " & Left(TimeString, 5))
        AggiungiRiga(Txt, "File dati: " & FI)
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "")

        AggiungiRiga(Txt, Intest)
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "")

    End Sub

    Public Sub OutputModElast(ByRef Txt As Testo, ByVal SistInt As Boolean, ByVal DefTag As Boolean, ByVal E As Double, ByVal G As Double)

        Dim xE, xG As Double

        ' The scale factor follows SistInt: with E = 30000000 the line shows 30000 N/mm2 when
        ' SistInt is True and 3000000 kg/cm2 otherwise; the same factor is applied to G.
        If SistInt Then
            xE = E / 1000
            xG = G / 1000
        Else
            xE = E / 10
            xG = G / 10
        End If

        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "")

        If SistInt Then
            AggiungiRiga(Txt, "Modulo di elasticita' normale =     " & xE & " N/mm2")
        Else
            AggiungiRiga(Txt, "Modulo di elasticita' normale =     " & xE & " kg/cm2")
        End If

        ' xG is always computed, but the tangential modulus line appears only when DefTag is set.
        If DefTag Then
            If SistInt Then
                AggiungiRiga(Txt, "Modulo di elasticita' tangenziale = " & xG & " N/mm2")
            Else
                AggiungiRiga(Txt, "Modulo di elasticita' tangenziale = " & xG & " kg/cm2")
            End If
        End If

    End Sub

    Public Sub OutputMateriali(ByRef Txt As Testo, ByVal SistInt As Boolean, ByVal MatZ As Int32, ByRef Emat() As Double, ByRef Gmat() As Double, ByRef NiMat() As Double)

        Dim xEel, xGtg As Double
        Dim xMt, xEl, xNi As String
        Dim i As Int16

        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "")

        If SistInt Then
            AggiungiRiga(Txt, "Materiale      Modulo E [N/mm2]    Modulo G [N/mm2]    Coeff. di Poisson ni")
        Else
            AggiungiRiga(Txt, "Materiale      Modulo E [kg/cm2]   Modulo G [kg/cm2]   Coeff. di Poisson ni")
        End If

        xMt = "   ##          "
        xEl = "   ########         "
        xNi = "      ######.##     "

        ' Emat, Gmat and NiMat are read at indices 1 to MatZ, so each must be dimensioned to at
        ' least MatZ; index 0 is never printed, and MatZ of 0 gives the header with no rows.
        For i = 1 To MatZ

            If SistInt Then
                xEel = Emat(i) / 1000
                xGtg = Gmat(i) / 1000
            Else
                xEel = Emat(i) / 10
                xGtg = Gmat(i) / 10
            End If

            ' E and G share the same mask, so the two modulus columns line up under their
            ' headings, while Poisson's ratio keeps two decimals unscaled.
            AggiungiRiga(Txt, NumFormat(xMt, i) & NumFormat(xEl, xEel) & NumFormat(xEl, xGtg) & NumFormat(xNi, NiMat(i)))

        Next i

    End Sub

    Public Sub OutputTabSez(ByRef Txt As Testo, ByRef DefTag As Boolean, ByRef LZ As Int32, ByRef FS() As String, ByRef ZB() As Double, ByRef ZH() As Double, ByRef ZA() As Double, ByRef ZAT() As Double, ByRef ZI() As Double, ByRef Zsigla() As String, ByRef Zmat() As Int32)

        Dim i As Int32
        Dim xMaxZi As Double
        Dim xB, xA, Str As String

        ' The largest inertia picks the precision for the whole table: if it exceeds 5e-4, masks
        ' with more integer digits are used; otherwise, for example with a maximum of 0.0002, both
        ' masks trade an integer digit for extra decimals. An empty table (LZ = 0) falls to the
        ' second pair.
        xMaxZi = 0
        For i = 1 To LZ
            If ZI(i) > xMaxZi Then xMaxZi = ZI(i)
        Next i

        If xMaxZi > 5 * 10 ^ -4 Then
            xB = " ###.####"
            xA = " ###.######"
        Else
            xB = " ##.#####"
            xA = " ##.########"
        End If

        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "TABELLA DEI TIPI DI SEZIONE")
        AggiungiRiga(Txt, "")

        ' The A/Chi heading is inserted only with DefTag, matching the extra ZAT column added to
        ' each row further down, so headings and data stay aligned.
        Str = "                   b     h     area "
        If DefTag Then Str = Str & "   A/Chi "
        AggiungiRiga(Txt, Str & "   inerzia materiale")

        Str = "sezione  forma     m     m      m2  "
        If DefTag Then Str = Str & "     m2  "
        AggiungiRiga(Txt, Str & "      m4   ")

        AggiungiRiga(Txt, "")

        For i = 1 To LZ

            Str = " ###   "
            Str = NumFormat(Str, i)

            Str = Str & "    " & FS(i) & "   "

            ' The b, h or tag text for the section comes from OutputBhSigla using the shape code
            ' FS(i).
            Str = Str & OutputBhSigla(FS(i), ZB(i), ZH(i), Zsigla(i))

            Str = Str & NumFormat(xB, ZA(i))

            If DefTag Then
                Str = Str & NumFormat(xB, ZAT(i))
            End If

            Str = Str & NumFormat(xA, ZI(i))

            AggiungiRiga(Txt, Str & NumFormat("      ##    ", Zmat(i)))

        Next i

    End Sub

    Public Sub OutputSpoOriz(ByRef Txt As Testo, ByVal OutRel As Boolean, ByVal KZ As Int32, ByRef SpAs() As Double, ByRef SpRe() As Double)

        Dim k As Int32
        Dim Str As String

        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "")
        AggiungiRiga(Txt, "SPOSTAMENTO ORIZZONTALE DEI TRAVERSI")
        AggiungiRiga(Txt, "")

        ' The loop runs from KZ down to 1 so the top floor is listed first. Values are multiplied
        ' by 1000 to print millimetres, e.g. 0.0125 becomes 12.500; OutRel adds the relative
        ' column from SpRe.
        If OutRel Then
            AggiungiRiga(Txt, " traverso      spostamento      spostamento")
            AggiungiRiga(Txt, "              assoluto (mm)    relativo (mm)")
            AggiungiRiga(Txt, "")
            For k = KZ To 1 Step -1
                Str = NumFormat("   ##          ", k)
                Str = Str & NumFormat("####.###         ", SpAs(k) * 1000)
                AggiungiRiga(Txt, Str & NumFormat("####.###", SpRe(k) * 1000))
            Next k

        Else
            AggiungiRiga(Txt, " traverso      spostamento")
            AggiungiRiga(Txt, "                   (mm)")
            AggiungiRiga(Txt, "")
            For k = KZ To 1 Step -1
                Str = NumFormat("   ##          ", k)
                AggiungiRiga(Txt, Str & NumFormat("####.###         ", SpAs(k) * 1000))
            Next k
        End If

    End Sub

    ''' <summary>
    ''' Each beam gives four rows (left and right moment, left and right shear), with one column per
    ''' load condition from 1 to TelR.nCar. With Tel = 0 the frame column is left blank. The header
    ''' is written only when Intest is True, so successive frames can share one heading.
    ''' </summary>
    Public Sub OutputExcel_Travi(ByRef Txt As Testo, ByVal Intest As Boolean, ByVal Tel As Int16, ByVal TelR As TelaioRet, ByVal SezCorr As Sezioni)

        Dim i, j, s, k, nB, IP1, IP2, nS, nC As Int16
        Dim Str, xms, xmd, xvs, xvd As String

        nC = TelR.Pilastri
        nS = TelR.Piani
        k = TelR.nCar

        If Intest Then
            If Tel = 0 Then
                Str = "            "
            Else
                Str = "      Telaio"
            End If
            Str = Str & "      Estr.1      Estr.2       Piano            "
            For s = 1 To k
                Str = Str & NumFormat("  CondCar ##", s)
            Next
            AggiungiRiga(Txt, Str)
        End If

        ' Bays lie between consecutive columns, so there are Pilastri - 1 of them, and each is
        ' identified by the node numbers NP(i) and NP(i + 1).
        For i = 1 To nC - 1

            IP1 = TelR.NP(i)
            IP2 = TelR.NP(i + 1)

            ' Storeys go from top to bottom, and beams whose section number NB(i, j) SezioneNulla
            ' reports as null are skipped entirely.
            For j = nS To 1 Step -1

                nB = TelR.NB(i, j)

                If SezioneNulla(nB, SezCorr.A, SezCorr.I) = False Then

                    If Tel = 0 Then
                        Str = "            "
                    Else
                        Str = NumFormat("         ###", Tel)
                    End If

                    ' The four rows share the frame, node and storey prefix and differ only in the
                    ' quantity label carried inside the storey mask.
                    xms = Str & NumFormat("         ###", IP1) & NumFormat("         ###", IP2) & NumFormat("         ###        Msin", j)
                    xmd = Str & NumFormat("         ###", IP1) & NumFormat("         ###", IP2) & NumFormat("         ###        Mdes", j)
                    xvs = Str & NumFormat("         ###", IP1) & NumFormat("         ###", IP2) & NumFormat("         ###        Vsin", j)
                    xvd = Str & NumFormat("         ###", IP1) & NumFormat("         ###", IP2) & NumFormat("         ###        Vdes", j)

                    For s = 1 To k

                        xms = xms & NumFormat("  ######.###", TelR.Ris(s).MS(i, j))
                        xmd = xmd & NumFormat("  ######.###", TelR.Ris(s).MD(i, j))
                        xvs = xvs & NumFormat("  ######.###", TelR.Ris(s).VS(i, j))
                        xvd = xvd & NumFormat("  ######.###", TelR.Ris(s).VD(i, j))

                    Next s

                    AggiungiRiga(Txt, xms)
                    AggiungiRiga(Txt, xmd)
                    AggiungiRiga(Txt, xvs)
                    AggiungiRiga(Txt, xvd)

                End If

            Next j

        Next i

    End Sub

    ''' <summary>
    ''' Works like OutputExcel_Travi but for the foundation beam, which has no storeys; the storey
    ''' column is printed as 0.
    ''' </summary>
    Public Sub OutputExcel_TraviFon(ByRef Txt As Testo, ByVal Intest As Boolean, ByVal Tel As Int16, ByVal TelR As TelaioRet, ByVal SezCorr As Sezioni)

        Dim i, s, k, IP1, IP2, nS, nC As Int16
        Dim Str, xms, xmd, xvs, xvd As String

        nC = TelR.Pilastri
        k = TelR.nCar

        If Intest Then
            If Tel = 0 Then
                Str = "            "
            Else
                Str = "      Telaio"
            End If
            Str = Str & "      Estr.1      Estr.2       Piano            "
            For s = 1 To k
                Str = Str & NumFormat("  CondCar ##", s)
            Next
            AggiungiRiga(Txt, Str)
        End If

        ' The index runs from 0 to Pilastri, one more segment than the bays, so the ends beyond
        ' the first and last column are included. A missing end node is written as 0 (IP1 at i =
        ' 0, IP2 at i = nC), and NF and the result arrays MFS, MFD, VFS and VFD must accept
        ' indices 0 to nC.
        For i = 0 To nC

            If i = 0 Then
                IP1 = 0
            Else
                IP1 = TelR.NP(i)
            End If

            If i = nC Then
                IP2 = 0
            Else
                IP2 = TelR.NP(i + 1)
            End If

            ' nS here holds the foundation section number NF(i), not a storey count.
            nS = TelR.NF(i)

            If SezioneNulla(nS, SezCorr.A, SezCorr.I) = False Then

                If Tel = 0 Then
                    Str = "            "
                Else
                    Str = NumFormat("         ###", Tel)
                End If

                xms = Str & NumFormat("         ###", IP1) & NumFormat("         ###", IP2) & NumFormat("         ###        Msin", 0)
                xmd = Str & NumFormat("         ###", IP1) & NumFormat("         ###", IP2) & NumFormat("         ###        Mdes", 0)
                xvs = Str & NumFormat("         ###", IP1) & NumFormat("         ###", IP2) & NumFormat("         ###        Vsin", 0)
                xvd = Str & NumFormat("         ###", IP1) & NumFormat("         ###", IP2) & NumFormat("         ###        Vdes", 0)

                For s = 1 To k

                    xms = xms & NumFormat("  ######.###", TelR.Ris(s).MFS(i))
                    xmd = xmd & NumFormat("  ######.###", TelR.Ris(s).MFD(i))
                    xvs = xvs & NumFormat("  ######.###", TelR.Ris(s).VFS(i))
                    xvd = xvd & NumFormat("  ######.###", TelR.Ris(s).VFD(i))

                Next s

                AggiungiRiga(Txt, xms)
                AggiungiRiga(Txt, xmd)
                AggiungiRiga(Txt, xvs)
                AggiungiRiga(Txt, xvd)

            End If

        Next i

    End Sub

    ''' <summary>
    ''' Each entry k of TelG.PO gets its own Testo, Txt(k), so Txt must have at least nPO entries.
    ''' Its columns are the steps 0 to kp, where kp is set by LimitiVet from that entry's Dt array.
    ''' </summary>
    Public Sub OutputExcel_SpoTravPO(ByRef Txt() As Testo, ByVal Intest As Boolean, ByVal Tel As Int16, ByVal TelG As TelaioGen)

        Dim s, n, t, k As Int16
        Dim Str, xspas, xspre, xfpia, xvpia As String
        Dim kx, kp As Int16

        kx = TelG.Ntr
        n = TelG.nPO

        For k = 1 To n

            LimitiVet(TelG.PO(k).Dt, kp)

            If Intest Then
                If Tel = 0 Then
                    Str = "            "
                Else
                    Str = "      Telaio"
                End If
                Str = Str & "                            Traverso            "
                ' The header lists steps 0 to kp, the same range as the data loop below, so each
                ' step heading sits over its values.
                For t = 0 To kp
                    Str = Str & NumFormat("   Passo ###", t)
                Next
                AggiungiRiga(Txt(k), Str)
            End If

            ' Traverses are listed from Ntr down to 1, with four rows each: absolute and relative
            ' displacement, scaled by 1000 to millimetres, and the ForPia and TagPia values,
            ' printed unscaled.
            For s = kx To 1 Step -1

                If Tel = 0 Then
                    Str = "            "
                Else
                    Str = NumFormat("         ###", Tel)
                End If

                xspas = Str & NumFormat("                                 ###        SpAs", s)
                xspre = Str & NumFormat("                                 ###        SpRe", s)
                xfpia = Str & NumFormat("                                 ###        Fpia", s)
                xvpia = Str & NumFormat("                                 ###        Vpia", s)

                For t = 0 To kp

                    xspas = xspas & NumFormat("  ######.###", TelG.PO(k).Ris(t).SpAs(s) * 1000)
                    xspre = xspre & NumFormat("  ######.###", TelG.PO(k).Ris(t).SpRe(s) * 1000)
                    xfpia = xfpia & NumFormat("  ######.###", TelG.PO(k).Ris(t).ForPia(s))
                    xvpia = xvpia & NumFormat("  ######.###", TelG.PO(k).Ris(t).TagPia(s))

                Next

                AggiungiRiga(Txt(k), xspas)
                AggiungiRiga(Txt(k), xspre)
                AggiungiRiga(Txt(k), xfpia)
                AggiungiRiga(Txt(k), xvpia)

            Next s

        Next k

    End Sub

End Module
