Module InpOut
' Procedure e funzioni relative all'input/output

    Sub AggiungiRiga(ByRef Txt As Testo, ByVal Dato As String)
        ' Grows the array by one slot per line, so the first line lands in a(1) and slot 0 stays
        ' unused; a Nothing array is created by the ReDim.
        Txt.NumRighe = Txt.NumRighe + 1
        ' Riprefissa la dimensione dell'array
        ReDim Preserve Txt.a(Txt.NumRighe)
        ' Aggiunge il dato alla coda
        Txt.a(Txt.NumRighe) = Dato
    End Sub
    ''' <summary>
    ''' Appends to the last line with ", " in between, so several values share one output line. With
    ''' no line added yet the text goes into a(0), which SalvaOutput does not write.
    ''' </summary>
    Sub AggiungiRigaInCoda(ByRef Txt As Testo, Dato As String)
        Txt.a(Txt.NumRighe) = Txt.a(Txt.NumRighe) & ", " & Dato
    End Sub
    ''' <summary>
    ''' True when at least ReqDati unread lines remain; Txt is a copy, so the cursor does not move.
    ''' With NumRighe 10 and RigaCorr 7, ReqDati 3 gives True and 4 gives False.
    ''' </summary>
    Function AncoraDati(ByVal Txt As Testo, ByVal ReqDati As Integer) As Boolean
        ' Se il numero di dati residui nell'archivio Txt è maggiore rispetto a quello richiesto
        If Txt.RigaCorr + ReqDati <= Txt.NumRighe Then
            AncoraDati = True
        Else
            AncoraDati = False
        End If
    End Function
    ''' <summary>
    ''' Steps the read cursor back so lines can be read again. Once ER is set nothing happens;
    ''' asking for more lines than have been read sets ER and leaves the cursor where it was. The
    ''' cursor may reach 0, the state before any read.
    ''' </summary>
    Sub DecrementaRiga(ByRef Txt As Testo, ByVal nDecr As Int16, ByRef ER As Boolean)
        ' decrementa di n linee l'indice di lettura su Txt
        If Not ER Then
            If Txt.RigaCorr < nDecr Then
                ER = True
            Else
                Txt.RigaCorr = Txt.RigaCorr - nDecr
            End If
        End If
    End Sub
    ''' <summary>
    ''' Str may hold several fields, each with literal text around it; each value takes the next
    ''' field, and the text after the last used field is appended. When values outnumber the fields,
    ''' the remaining text is written and the search starts again from the whole of Str. The first
    ''' empty optional value ends the list, so later values are ignored. Example:
    ''' FormatPlus("L=###.## m", "12,5") gives "L= 12.50 m".
    ''' </summary>
    Function FormatPlus(ByVal [Str] As String, ByVal V1 As String, Optional ByVal V2 As String = "", Optional ByVal V3 As String = "", Optional ByVal V4 As String = "", Optional ByVal V5 As String = "", Optional ByVal V6 As String = "", Optional ByVal V7 As String = "", Optional ByVal V8 As String = "") As String
        ' variante della funzione Format di MS Excel, consuma tante
        '                       Str = 123456789.12
        ' FormatPlus(Str,"$#####.###$")     gestisce variabili di piccola(indovina!) dimensione e formato fisso
        ' formula dell'uovo: variabilmente variabili 11.01.2014
        Dim StrOutput As String, V As String    'buona regola usare "VirgPunt()" prima di Val()
        Dim nInteri As Int16, nDecimali As Int16, nEsponent As Int16
        Dim StrTemp As String
        Dim TipoF As Int16                    ' indica se è richiesta la stampa:
        '                                            0=n/d
        '                                            1=a virgola fissa
        '                                            2=esponenziale
        '                                            3=validatore
        Dim StrForm As String                ' stringa formato
        Dim StrTemp2 As String
        Dim StrTemp3 As String

        StrForm = ""
        StrTemp2 = ""
        StrOutput = ""
        StrTemp = [Str]

        ' StrTemp goes in by value and comes back as the text after the field, so each call moves
        ' on through Str; StrTemp2 gets the text before it.
        FormatPlus_CercaF(StrTemp, StrForm, TipoF, nInteri, nDecimali, nEsponent, StrTemp2, StrTemp)
        If TipoF = 0 Then
            MsgBox("Errore: non è fornito alcun comando di formattazione", , "FormatPlus")
        Else
            ' *** APPLICAZIONE DEL FORMATO PER IL PRIMO VALORE
            V1 = VirgPunt(V1)
            ' VirgPunt runs for every field type, so commas in text for a '$' field also become
            ' points, and an empty value becomes "0".
            StrOutput = StrOutput & StrTemp2 & FormatPlus_1(StrForm, V1, TipoF, nInteri, nDecimali, nEsponent)
            ' ***
            If V2 = "" Then
                StrOutput = StrOutput & StrTemp
            Else
                V2 = VirgPunt(V2)
                FormatPlus_CercaF(StrTemp, StrForm, TipoF, nInteri, nDecimali, nEsponent, StrTemp2, StrTemp)   ' formato secondo valore
                ' A TipoF of 0 leaves StrTemp as the unused remainder, which is written before the
                ' search restarts from the beginning of Str.
                If TipoF = 0 Then
                    StrOutput = StrOutput & StrTemp
                    StrTemp = [Str]
                    FormatPlus_CercaF(StrTemp, StrForm, TipoF, nInteri, nDecimali, nEsponent, StrTemp2, StrTemp)   ' riparto da capo
                End If
                ' *** APPLICAZIONE DEL FORMATO PER IL SECONDO VALORE
                StrOutput = StrOutput & StrTemp2 & FormatPlus_1(StrForm, V2, TipoF, nInteri, nDecimali, nEsponent)
                ' ***
                If V3 = "" Then
                    StrOutput = StrOutput & StrTemp
                Else
                    V3 = VirgPunt(V3)
                    FormatPlus_CercaF(StrTemp, StrForm, TipoF, nInteri, nDecimali, nEsponent, StrTemp2, StrTemp)   ' formato terzo valore
                    If TipoF = 0 Then
                        StrOutput = StrOutput & StrTemp
                        StrTemp = [Str]
                        FormatPlus_CercaF(StrTemp, StrForm, TipoF, nInteri, nDecimali, nEsponent, StrTemp2, StrTemp)   ' riparto da capo
                    End If
                    ' *** APPLICAZIONE DEL FORMATO PER IL TERZO VALORE
                    StrOutput = StrOutput & StrTemp2 & FormatPlus_1(StrForm, V3, TipoF, nInteri, nDecimali, nEsponent)
                    ' ***
                    If V4 = "" Then
                        StrOutput = StrOutput & StrTemp
                    Else
                        V4 = VirgPunt(V4)
                        FormatPlus_CercaF(StrTemp, StrForm, TipoF, nInteri, nDecimali, nEsponent, StrTemp2, StrTemp)   ' formato quarto valore
                        If TipoF = 0 Then
                            StrOutput = StrOutput & StrTemp
                            StrTemp = [Str]
                            FormatPlus_CercaF(StrTemp, StrForm, TipoF, nInteri, nDecimali, nEsponent, StrTemp2, StrTemp)   ' riparto da capo
                        End If
                        ' *** APPLICAZIONE DEL FORMATO PER IL QUARTO VALORE
                        StrOutput = StrOutput & StrTemp2 & FormatPlus_1(StrForm, V4, TipoF, nInteri, nDecimali, nEsponent)
                        ' ***
                        If V5 = "" Then
                            StrOutput = StrOutput & StrTemp
                        Else
                            V5 = VirgPunt(V5)
                            FormatPlus_CercaF(StrTemp, StrForm, TipoF, nInteri, nDecimali, nEsponent, StrTemp2, StrTemp)   ' formato quinto valore
                            If TipoF = 0 Then
                                StrOutput = StrOutput & StrTemp
                                StrTemp = [Str]
                                FormatPlus_CercaF(StrTemp, StrForm, TipoF, nInteri, nDecimali, nEsponent, StrTemp2, StrTemp)   ' riparto da capo
                            End If
                            ' *** APPLICAZIONE DEL FORMATO PER IL QUINTO VALORE
                            StrOutput = StrOutput & StrTemp2 & FormatPlus_1(StrForm, V5, TipoF, nInteri, nDecimali, nEsponent)
                            ' ***
                            If V6 = "" Then
                                StrOutput = StrOutput & StrTemp
                            Else
                                V6 = VirgPunt(V6)
                                FormatPlus_CercaF(StrTemp, StrForm, TipoF, nInteri, nDecimali, nEsponent, StrTemp2, StrTemp)   ' formato sesto valore
                                If TipoF = 0 Then
                                    StrOutput = StrOutput & StrTemp
                                    StrTemp = [Str]
                                    FormatPlus_CercaF(StrTemp, StrForm, TipoF, nInteri, nDecimali, nEsponent, StrTemp2, StrTemp)   ' riparto da capo
                                End If
                                ' *** APPLICAZIONE DEL FORMATO PER IL SESTO VALORE
                                StrOutput = StrOutput & StrTemp2 & FormatPlus_1(StrForm, V6, TipoF, nInteri, nDecimali, nEsponent)
                                ' ***
                                If V7 = "" Then
                                    StrOutput = StrOutput & StrTemp
                                Else
                                    V7 = VirgPunt(V7)
                                    FormatPlus_CercaF(StrTemp, StrForm, TipoF, nInteri, nDecimali, nEsponent, StrTemp2, StrTemp)   ' formato settimo valore
                                    If TipoF = 0 Then
                                        StrOutput = StrOutput & StrTemp
                                        StrTemp = [Str]
                                        FormatPlus_CercaF(StrTemp, StrForm, TipoF, nInteri, nDecimali, nEsponent, StrTemp2, StrTemp)   ' riparto da capo
                                    End If
                                    ' *** APPLICAZIONE DEL FORMATO PER IL SETTIMO VALORE
                                    StrOutput = StrOutput & StrTemp2 & FormatPlus_1(StrForm, V7, TipoF, nInteri, nDecimali, nEsponent)
                                    ' ***
                                    If V8 = "" Then
                                        StrOutput = StrOutput & StrTemp
                                    Else
                                        V8 = VirgPunt(V8)
                                        FormatPlus_CercaF(StrTemp, StrForm, TipoF, nInteri, nDecimali, nEsponent, StrTemp2, StrTemp)   ' formato ottavo valore
                                        If TipoF = 0 Then
                                            StrOutput = StrOutput & StrTemp
                                            StrTemp = [Str]
                                            FormatPlus_CercaF(StrTemp, StrForm, TipoF, nInteri, nDecimali, nEsponent, StrTemp2, StrTemp)   ' riparto da capo
                                        End If
                                        ' *** APPLICAZIONE DEL FORMATO PER L'OTTAVO VALORE
                                        StrOutput = StrOutput & StrTemp2 & FormatPlus_1(StrForm, V8, TipoF, nInteri, nDecimali, nEsponent)
                                        StrOutput = StrOutput & StrTemp
                                        ' ***
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        FormatPlus = StrOutput
    End Function
    ''' <summary>
    ''' Formats one value with an already parsed field. For '#' fields a value that fails
    ''' FormatPlus_OkNum gives an empty string after the message.
    ''' </summary>
    Function FormatPlus_1(ByVal StrForm As String, ByVal V1 As String, ByVal TipoF As Int16, ByVal nInt As Int16, ByVal nDec As Int16, ByVal nEsp As Int16)
        ' Lavora su V1 e su StrForma
        Dim StrOutput As String = ""
        Dim i As Int16

        If (TipoF = 1 Or TipoF = 2) And Not FormatPlus_OkNum(V1) Then
            MsgBox("Errore: si cerca di stampare con formato numerico qualcosa che non è un numero", , "FormatPlus_1")
            FormatPlus_1 = StrOutput
            Exit Function
        End If

        Select Case TipoF
            Case 0
                ' cases gestiti durante la chiamata di CercaF
                MsgBox("Errore: non è stato individuato un comando di formattazione", , "NumFormat 2014")
            Case 1
                StrOutput = FormatPlus_Fix(StrForm, nInt, nDec, V1)
            ' The exponent field is E, a sign and nEsp-2 digits, hence 4 or 5 characters; the
            ' integer part needs a sign column plus at least one digit.
            Case 2
                ' adotta la formattazione esponenziale
                If nEsp < 4 Or nEsp > 5 Then
                    MsgBox("Errore: nella notazione esponenziale occorre riservare 4 o 5 caratteri per l'esponente", , "NumFormat 2014")
                ElseIf nInt < 2 Then
                    MsgBox("Errore: nella notazione esponenziale occorre riservare almeno due caratteriper la parte intera", , "NumFormat 2014")
                Else
                    StrOutput = FormatPlus_Exp(StrForm, nInt, nDec, nEsp, V1)
                End If
            ' A '$' field only fits text to its width: "abcdef" in "$$$$" gives "abcd", and "ab"
            ' gives "ab  ".
            Case 3
                ' non è richiesta nessuna stampa, cioè uno strumento per validate il dato in input
                StrOutput = Left(V1, nInt)
                If Len(StrOutput) < nInt Then
                    StrOutput = StrOutput & Space(nInt - Len(StrOutput))
                End If
        End Select

        FormatPlus_1 = StrOutput
    End Function
    ''' <summary>
    ''' Parses the first field of Str. A run of '#' gives nInt, counting the sign column; a point
    ''' followed by '#' adds nDec; a run of '^' after that makes the field exponential with nEsp
    ''' characters. A run of '$' gives a text field of nInt characters. Text before the field goes
    ''' to Pre and text after it to Post; with no field Pre gets all of Str and Post keeps its old
    ''' value. Example: "x=##.###^^^^ m" gives Pre "x=", nInt 2, nDec 3, nEsp 4, Post " m".
    ''' </summary>
    Private Sub FormatPlus_CercaF(ByVal [Str] As String, ByRef StrForm As String, ByRef TipoF As Int16, Optional ByRef nInt As Int16 = 0, Optional ByRef nDec As Int16 = 0, Optional ByRef nEsp As Int16 = 0, Optional ByRef Pre As String = "", Optional ByRef Post As String = "")
        Dim Tmp1 As String = ""       ' stringa di utioita
        Dim n, nn, n2, n3, n4 As Int16   'indici di utilità
        Dim PunFor, DolFor As Int16  'posizione rispettivamente del punto fermo "#", del dollaro "$"
        Dim PrimiIntercetti As Int16 ' posizione dei primi "PunFor" o "DolFor"
        ' Metti il formato
        StrForm = ""

        ' *** RICERCA DEL FORMATO
        PunFor = InStr([Str], "#")
        DolFor = InStr([Str], "$")
        ' *** CONTEGGIO TIPO FORMATO
        ' non ha "#" ne "$"
        If PunFor = 0 And DolFor = 0 Then
            TipoF = 0
            nInt = 0
            nDec = 0
            nEsp = 0
            Pre = [Str]
            Exit Sub
        End If
        If DolFor = 0 Or PunFor < DolFor Then          ' formattazione a virgola fissa
            TipoF = 1
            If PunFor = 1 Then
                Pre = ""
            Else
                Pre = Left([Str], PunFor - 1)  ' prima parte da trascurare 
            End If
            ' Str is a copy, so a caller may pass one variable as both Str and Post without
            ' disturbing the parse.
            [Str] = Right([Str], Len([Str]) - PunFor + 1)      ' solo il formato
            nInt = 1
            nDec = 0
            nEsp = 0
            For nn = 2 To CInt(Len([Str]))
                Tmp1 = Mid([Str], nn, 1)
                If Tmp1 = "#" Then nInt = nInt + 1 Else Exit For
            Next
            StrForm = Left([Str], nInt)
            If Len([Str]) = nInt Then
                Post = ""
            Else
                [Str] = Right([Str], Len([Str]) - nInt)
                ' A point not followed directly by '#' is left in Post as literal text.
                If Tmp1 = "." Then
                    ' ho dei decimali da controllare
                    n2 = InStr([Str], "#")
                    If n2 = 2 Then
                        ' ho trovato un decimale corretto
                        nDec = 1
                        For nn = 3 To CInt(Len([Str]))
                            Tmp1 = Mid([Str], nn, 1)
                            If Tmp1 = "#" Then nDec = nDec + 1 Else Exit For
                        Next
                        StrForm = StrForm & Left([Str], nDec + 1)
                        If Len([Str]) = nDec + 1 Then
                            [Str] = ""
                        Else
                            [Str] = Right([Str], Len([Str]) - nDec - 1)
                            Tmp1 = Left([Str], 1)
                        End If
                    End If
                End If

                ' '^' is accepted right after the integer run or after the decimals, so "###^^^^"
                ' is a valid exponential field.
                If Tmp1 = "^" Then
                    ' ho trovato un esponente corretto
                    TipoF = 2 ' formattazione esponenziale
                    nEsp = 1
                    For nn = 2 To CInt(Len([Str]))
                        Tmp1 = Mid([Str], nn, 1)
                        If Tmp1 = "^" Then nEsp = nEsp + 1 Else Exit For
                    Next
                    StrForm = StrForm & Left([Str], nEsp)
                    If Len([Str]) = nEsp Then
                        [Str] = ""
                    Else
                        [Str] = Right([Str], Len([Str]) - nEsp)
                    End If
                End If
                Post = [Str]
            End If
        Else
            TipoF = 3 ' Validatore
            If DolFor = 1 Then
                Pre = ""
            Else
                Pre = Left([Str], DolFor - 1)  ' prima parte da trascurare 
            End If
            [Str] = Right([Str], Len([Str]) - DolFor + 1)      ' solo il formato
            nInt = 1
            nDec = 0
            nEsp = 0
            For nn = 2 To CInt(Len([Str]))
                Tmp1 = Mid([Str], nn, 1)
                If Tmp1 = "$" Then nInt = nInt + 1 Else Exit For
            Next
            StrForm = Left([Str], nInt)
            If Len([Str]) = nInt Then
                Post = ""
            Else
                Post = Right([Str], Len([Str]) - nInt)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Writes a sign column, nInt-1 mantissa digits with nDec decimals, then E, the exponent sign
    ''' and nEsp-2 digits.
    ''' </summary>
    Private Function FormatPlus_Exp(ByVal StrForm As String, ByVal nInt As Int16, ByVal nDec As Int16, ByVal nEsp As Int16, ByVal V1 As String) As String
        ' Non deve mai ricevere numeri negativi
        Dim Enner As Int16      ' indica l'esponente
        Dim Sottoformato As String, Sottoformato2 As String      ' stringhe temporanee che conterranno una parte di formattazione
        Dim Simb As Int16       ' segno +/-
        Dim Parte_Frazionaria As Double   ' parte frazionaria
        Dim Parte_Base As String, Parte_Pot As String

        Dim NumerFraz As Double

        NumerFraz = Val(V1)
        ' trove il segno +/-
        If NumerFraz < 0 Then Simb = 1 Else Simb = 0
        NumerFraz = Math.Abs(NumerFraz)

        ' forza il parametro "E" (lo zero, il cui Log10 è meno infinito, ha esponente 0)
        If NumerFraz = 0 Then Enner = 0 Else Enner = Int(Math.Log10(NumerFraz)) - nInt + 2
        ' verifico che l'esponente sia compatibile devo trasformarlo a virgola fissa
        ' la stringa di formato declinata a "E"
        If (nEsp = 4 And Math.Abs(Enner) > 99) Or (nEsp = 5 And Math.Abs(Enner) > 999) Then
            ' Two exponent digits allow up to 99 and three up to 999; beyond that the field is
            ' filled with '+' for the length of StrForm.
            Return StrDup(Len(StrForm), "+")
        End If
        ' Enner leaves nInt-1 integer digits in the mantissa: 12345 with nInt 3 gives Enner 3 and
        ' 12.345 here.
        Parte_Frazionaria = NumerFraz / (10 ^ Enner)

        ' *** TRASFORMAZIONE A VIRGOLA FISSA ***

        ' trasformazione della parte frazionaria
        ' "Sottoformato" è la parte frazionaria da indicare
        Sottoformato = StrDup(nInt - 1, "#")
        If nDec > 0 Then Sottoformato = Sottoformato & "." & StrDup(nDec, "#")
        Parte_Base = FormatPlus_Fix(Sottoformato, CShort(nInt - 1), nDec, Str(Parte_Frazionaria))
        ' The sign or a space always takes one column, which is why the mantissa has only nInt-1
        ' digits.
        If Simb = 1 Then
            Parte_Base = "-" & Parte_Base
        Else
            Parte_Base = " " & Parte_Base
        End If

        ' trasformazione della parte esponenziale = parte esponente
        Sottoformato2 = "#." & StrDup(nEsp - 2, "#")
        Parte_Pot = FormatPlus_Fix(Sottoformato2, 1, nEsp - 2, Str(Math.Abs(Enner) / (10 ^ (nEsp - 2))))
        ' Only the last nEsp-2 characters, the digits after the point, are kept.
        Parte_Pot = Right(Parte_Pot, nEsp - 2)      ' troncamento degli interi
        ' A zero exponent takes the minus branch and is written with E-.
        If Enner > 0 Then
            Parte_Pot = "E+" & Parte_Pot
        Else
            Parte_Pot = "E-" & Parte_Pot
        End If

        FormatPlus_Exp = Parte_Base & Parte_Pot
    End Function
    ''' <summary>
    ''' Rounds to nDec decimals and lays the value out as nInt characters, sign included, a point
    ''' and nDec decimals. Example: "###.##" with 12.5 gives " 12.50".
    ''' </summary>
    Private Function FormatPlus_Fix(ByVal StrForm As String, ByVal nInt As Int16, ByVal nDec As Int16, ByVal V1 As String) As String
        ' Si gestisce il take away dei decimali mantenendo in ingresso un dato univoco
        ' Ben funziona con forzature del valore solo tramiteSTR, non tramite valori espressi in FP.
        ' Non produce arrotondamenti eccessivi.
        Dim StrOutput As String
        Dim Simb As Int16    ' segno +/-
        Dim Parte_Frazionaria As Double    ' parte frazionaria
        Dim Enner As Int16   ' esponente necessario
        Dim Parte_Base, Parte_Int, Parte_Dec As String

        Dim NumerFraz As Double

        NumerFraz = Val(V1)
        If NumerFraz < 0 Then Simb = 1 Else Simb = 0
        NumerFraz = Math.Abs(NumerFraz)
        ' trasformazione della parte frazionaria
        Parte_Frazionaria = Math.Round(NumerFraz * 10 ^ nDec)
        ' The rounding above sends halves to even, so 0.125 with two decimals gives 12 and prints
        ' 0.12. Enner is the integer digits needed: 1250 with nDec 2 gives 4 - 2 = 2. Max(1, ...)
        ' makes zero, whose Log10 is negative infinity, count as one digit.
        Enner = Math.Round(Math.Max(1, Int(Math.Log10(Parte_Frazionaria)) + 1) - nDec)   ' cifre necessarie
        ' Minn quando il numeor è troppo piccolo rispetto ai decimali assegnati
        ' Puòessere pari a 10^rialzo-1
        If Enner + Simb > nInt Then
            ' The sign needs its own column, so -12.5 in "##.#" gives "++++" although 12.5 fits.
            StrOutput = StrDup(Len(StrForm), "+")
        Else
            ' Str puts a space before positive numbers and Trim removes it. The zero padding below
            ' keeps one digit before the point: 0.05 with two decimals becomes "005" and prints
            ' 0.05.
            Parte_Base = Trim(Str(Parte_Frazionaria))
            ' In caso di parte frazionaria nulla
            If Len(Parte_Base) < nDec + 1 Then Parte_Base = StrDup(nDec + 1 - Len(Parte_Base), "0") & Parte_Base

            ' Aggiunta del segno negativo
            If Simb = 1 Then Parte_Base = "-" & Parte_Base

            ' Left padding with spaces to nInt+nDec characters right-aligns the number before it
            ' is split at nInt.
            If Len(Parte_Base) < nInt + nDec Then Parte_Base = Space(nInt + nDec - Len(Parte_Base)) & Parte_Base

            ' modifiche accondentse al puntoparte decimale
            Parte_Int = Left(Parte_Base, nInt)
            Parte_Dec = Right(Parte_Base, nDec)
            StrOutput = Parte_Int
            If nDec > 0 Then StrOutput = StrOutput & "." & Parte_Dec
        End If
        ' ***
        FormatPlus_Fix = StrOutput
    End Function
    ''' <summary>
    ''' Formats one value with the first field of Str, keeping the text before and after it. Only
    ''' '#' fields are handled; a '$' field gives an empty string. As in FormatPlus, V1 is passed
    ''' through VirgPunt, so the decimal comma of a number turned into text by the culture reads as a
    ''' point.
    ''' </summary>
    Function NumFormat(ByVal [Str] As String, ByVal V1 As String) As String
        ' Con Str leggo il formato completo NumFormat"##.###" che può avere dei
        ' prefissi che saranno rispettati.
        ' V1 è da considerarsi solo un numero in formato simbolico o numerico.
        Dim StrOutput As String
        Dim nInteri As Int16, nDecimali As Int16, nEsponent As Int16
        Dim TipoF As Int16                    ' indica se è richiesta la stampa:
        '                                            0=n/d
        '                                            1=a virgola fissa
        '                                            2=esponenziale
        Dim StrForm As String                ' stringa formato
        Dim Sottoformato As String           ' sottostringa "qualsiasi" = "pre", spesso inutilizzata
        Dim Prefisso As String               ' sottostringa "qualsiasi" = "post", spesso inutilizzata
        Dim NumerFraz As Double

        ' cerco se il valore da formattare è effettivamente formattabile
        StrForm = ""
        Sottoformato = ""
        Prefisso = ""
        StrOutput = ""
        ' Caso 1: formatto un numero
        If Not FormatPlus_OkNum(V1) Then
            MsgBox("Errore: si cerca di stampare con formato numerico qualcosa che non è un numero", , "NumFormat 2014")
            NumFormat = StrOutput
            Exit Function
        End If
        V1 = VirgPunt(V1)
        NumerFraz = Val(V1)

        FormatPlus_CercaF([Str], StrForm, TipoF, nInteri, nDecimali, nEsponent, Sottoformato, Prefisso)
        Select Case TipoF
            Case 0
                ' cases gestiti durante la chiamata di CercaF
                MsgBox("Errore: non è stato individuato un comando di formattazione", , "NumFormat 2014")
            Case 1
                ' adotta la formattazione a virgola fissa
                StrOutput = Sottoformato & FormatPlus_Fix(StrForm, nInteri, nDecimali, V1) & Prefisso
            Case 2
                ' adotta la formattazione esponenziale
                If nEsponent < 4 Or nEsponent > 5 Then
                    MsgBox("Errore: nella notazione esponenziale occorre riservare 4 o 5 caratteri per l'esponente", , "NumFormat 2014")
                ElseIf nInteri < 2 Then
                    MsgBox("Errore: nella notazione esponenziale occorre riservare almeno due caratteriper la parte intera", , "NumFormat 2014")
                Else
                    StrOutput = Sottoformato & FormatPlus_Exp(StrForm, nInteri, nDecimali, nEsponent, V1) & Prefisso
                End If
        End Select

        NumFormat = StrOutput
    End Function
    ''' <summary>
    ''' Accepts digits, signs, one E and one decimal separator, point and comma counted together. A
    ''' sign may stand only first or right after E; E may not be first or last, and lowercase e is
    ''' rejected. "-1,5E+3" passes, "1-2" and "1.2,3" fail. An empty string passes.
    ''' </summary>
    Private Function FormatPlus_OkNum(ByVal [Str] As String) As Boolean
        ' Verifica che nella stringa siano presenti solo valori numerici oppure consentiti
        Dim Tmp1 As String
        Dim n, n2, n3 As Int16

        FormatPlus_OkNum = True

        Tmp1 = "1234567890+-E.,"
        n2 = 0
        n3 = 0

        For n = 1 To CInt(Len([Str]))
            Select Case InStr(Tmp1, Mid([Str], n, 1))
                Case 0
                    FormatPlus_OkNum = False
                    Exit For
                Case 1 To 10         ' Caratteri numerici validi
                Case 11 To 12        ' segno più/meno
                    ' n2 is 0 until E is seen, so n2 + 1 is the first position; afterwards it is
                    ' the position right after E.
                    If n <> n2 + 1 Then
                        ' non è consentito trovare un segno Più/Meno dopo che è iniziata la definizione del formato intero
                        FormatPlus_OkNum = False
                        Exit For
                    End If
                Case 13              ' definizione dell'esponente
                    If n2 = 0 And n > 1 And n < Len([Str]) Then
                        ' L'esponente è consentito solo una ed una volta
                        n2 = n
                    Else
                        FormatPlus_OkNum = False
                        Exit For
                    End If
                Case 14 To 15        ' separazione decimale
                    If n3 = 0 Then
                        ' Il separatore valido è consentito solo una ed una volta
                        n3 = n
                    Else
                        FormatPlus_OkNum = False
                        Exit For
                    End If
                Case Else
                    FormatPlus_OkNum = False
                    Exit For
            End Select
        Next
    End Function
    ''' <summary>
    ''' Reads every item of every line of FI into one flat list from InpDati(1). Items are separated
    ''' by commas; text in double quotes is one item, commas included, without the quotes. With no
    ''' items InpDati is left as it was, so only NumDati tells how many are valid.
    ''' </summary>
    Sub LeggiDati(FI As String, ByRef InpDati As String(), ByRef NumDati As Integer)
        ' Lettura di un array di variabili [reali] in input da un file FI
        Dim Numero As Integer
        Dim R1 As Integer, Pos1 As Integer, Pos2 As Integer
        Dim Str1 As String, Parola As String, In_Virg As Boolean
        Numero = FreeFile()
        FileOpen(Numero, FI, OpenMode.Input)
        NumDati = 0
        While Not EOF(Numero)
            Str1 = LineInput(Numero)
            ' Everything from the first apostrophe is dropped as a comment, even inside quotes.
            Pos1 = InStr(Str1, "'")
            If Pos1 > 0 Then Str1 = Left(Str1, Pos1 - 1)
            If Len(Str1) > 0 Then
                In_Virg = False
                Parola = "" : R1 = 0
                Do
                    R1 = R1 + 1
                    If Mid(Str1, R1, 1) = """" Then In_Virg = Not In_Virg
                    ' Tabs outside quotes become one space each, except at the start of the line
                    ' where they are dropped.
                    If Not In_Virg And Mid(Str1, R1, 1) = vbTab Then    ' passa su doppio spazio, elimina tabulazioni
                        If Not Parola = "" Then Parola = Parola + " "
                    Else
                        Parola = Parola + Mid(Str1, R1, 1)
                    End If
                Loop Until R1 = Len(Str1)
                Str1 = Parola              ' salvo il risultato obbligatoio del passaggio con Str1
            End If
            While Not Len(Str1) = 0 ' estrae tutti i dati dalla riga presente
                ' determino se il dato si trova tra apici
                Pos1 = InStr(Str1, ",")
                Pos2 = InStr(Str1, """")
                ' A quote before the next comma starts a quoted item; an unclosed quote takes the
                ' rest of the line.
                If Pos2 > 0 And (Pos2 < Pos1 Or Pos1 = 0) Then
                    Str1 = Right(Str1, Len(Str1) - Pos2)
                    Pos2 = InStr(Str1, """")
                    If Pos2 = 0 Then
                        ' è stato trovato solo il primo apice e la stringa non è terminata
                        Parola = Str1
                        Str1 = ""
                    Else
                        Parola = Left(Str1, Pos2 - 1)
                        Pos1 = InStr(Pos2, Str1, ",")
                        ' The cut goes to the comma after the closing quote, so text between them
                        ' is dropped: "a b" c, d gives a b and d. With no comma after, the text
                        ' after the quote becomes the next item.
                        Str1 = Right(Str1, Len(Str1) - Math.Max(Pos1, Pos2))
                    End If
                Else
                    Pos1 = InStr(Str1, ",")
                    If Pos1 = 0 Then
                        Parola = Str1      ' Ulitmo elemento della stringa con più parole
                        Str1 = ""
                    Else
                        Parola = Left(Str1, Pos1 - 1)
                        Str1 = Right(Str1, Len(Str1) - Pos1)
                    End If
                End If
                Parola = Trim(Parola)
                ' Items empty after Trim, such as between two commas or an empty quoted pair, are
                ' not stored.
                If Not Parola = "" Then
                    NumDati = NumDati + 1
                    ReDim Preserve InpDati(NumDati)
                    InpDati(NumDati) = Parola
                End If
            End While
            ' ripete per l'elemento successivo, col trattamento delle virgole
        End While
        FileClose(Numero)
    End Sub
    ''' <summary>
    ''' One routine both reads and writes, so a calculation can list its variables once and run the
    ''' list to load input or to produce output in the same order. Once ER is set every call does
    ''' nothing, so a caller can check it once after a series. At the end of TxtInp Var is set to 0.
    ''' </summary>
    Sub LeggiScriviDouble(ByVal Leggi As Boolean, ByRef Var As Double, ByVal InCoda As Boolean, ByRef ER As Boolean)
        ' Funzione unica per la lettura input
        ' e la stampa dell'output
        If ER Then Exit Sub
        If Leggi Then
            Var = Val(PrelevaStringa(TxtInp, ER))
        Else
            If InCoda Then
                ' Str gives a leading space for non-negative values; InCoda puts the value on the
                ' current last line after ", ".
                AggiungiRigaInCoda(TxtOut, VirgPunt(Str(Var)))
            Else
                AggiungiRiga(TxtOut, VirgPunt(Str(Var)))
            End If
        End If
    End Sub
    ''' <summary>
    ''' As for Double; the Double from Val is rounded to even when stored, so "2.5" reads as 2 and
    ''' "3.5" as 4.
    ''' </summary>
    Sub LeggiScriviInteger(ByVal Leggi As Boolean, ByRef Var As Integer, ByVal InCoda As Boolean, ByRef ER As Boolean)
        ' Funzione unica per la lettura input
        ' e la stampa dell'output
        If ER Then Exit Sub
        If Leggi Then
            Var = Val(PrelevaStringa(TxtInp, ER))
        Else
            If InCoda Then
                AggiungiRigaInCoda(TxtOut, VirgPunt(Str(Var)))
            Else
                AggiungiRiga(TxtOut, VirgPunt(Str(Var)))
            End If
        End If
    End Sub
    ''' <summary>
    ''' As for Double, with the value narrowed to Single precision.
    ''' </summary>
    Sub LeggiScriviSingle(ByVal Leggi As Boolean, ByRef Var As Single, ByVal InCoda As Boolean, ByRef ER As Boolean)
        ' Funzione unica per la lettura input
        ' e la stampa dell'output
        If ER Then Exit Sub
        If Leggi Then
            Var = Val(PrelevaStringa(TxtInp, ER))
        Else
            If InCoda Then
                AggiungiRigaInCoda(TxtOut, VirgPunt(Str(Var)))
            Else
                AggiungiRiga(TxtOut, VirgPunt(Str(Var)))
            End If
        End If
    End Sub
    ''' <summary>
    ''' The text is converted by Visual Basic rules: True or False, or a number where nonzero means
    ''' True. At the end of the list ER is set and Var is left as it was.
    ''' </summary>
    Sub LeggiScriviBoolean(ByVal Leggi As Boolean, ByRef Var As Boolean, ByVal InCoda As Boolean, ByRef ER As Boolean)
        ' Funzione unica per la lettura input
        ' e la stampa dell'output
        If ER Then Exit Sub
        If Leggi Then
            Dim Dato As String = PrelevaStringa(TxtInp, ER)
            If Not ER Then Var = Dato
        Else
            If InCoda Then
                AggiungiRigaInCoda(TxtOut, VirgPunt(Str(Var)))
            Else
                AggiungiRiga(TxtOut, VirgPunt(Str(Var)))
            End If
        End If
    End Sub
    ''' <summary>
    ''' Text is stored and written as it is, without VirgPunt, so commas in it stay.
    ''' </summary>
    Sub LeggiScriviString(ByVal Leggi As Boolean, ByRef Var As String, ByVal InCoda As Boolean, ByRef ER As Boolean)
        ' Funzione unica per la lettura input
        ' e la stampa dell'output
        If ER Then Exit Sub
        If Leggi Then
            Var = PrelevaStringa(TxtInp, ER)
        Else
            If InCoda Then
                AggiungiRigaInCoda(TxtOut, Var)
            Else
                AggiungiRiga(TxtOut, Var)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Advances before reading, so the first call returns a(1). At the end the cursor stays put and
    ''' ER is set; once ER is set no further line is read.
    ''' </summary>
    Function PrelevaStringa(ByRef Txt As Testo, ByRef ER As Boolean) As String
        ' Funzione che legge un'archivio a lista Txt
        ' Segnala la fine della lista con ER
        ' e ritorna una stringa vuota
        PrelevaStringa = ""
        If ER Then Exit Function
        If Txt.RigaCorr >= Txt.NumRighe Then
            ER = True
        Else
            Txt.RigaCorr = Txt.RigaCorr + 1
            PrelevaStringa = Txt.a(Txt.RigaCorr)
        End If
    End Function
    Sub ResetTesto(ByRef Txt As Testo)
        ' Keeps a one-slot array rather than Nothing; the next AggiungiRiga fills a(1).
        ReDim Txt.a(0)           ' azzero completo
        Txt.NumRighe = 0
        Txt.RigaCorr = 0
    End Sub
    Sub SalvaOutput(ByVal Txt As Testo, ByVal FO As String)
        ' Salva in un file di nome "FO" il contenuto dell'archivio a lista "Txt"
        Dim Numero As Int16, n As Integer
        Numero = FreeFile()
        ' Output mode replaces an existing file. Lines a(1) to a(NumRighe) are written one per
        ' line; a(0) is skipped.
        FileOpen(Numero, FO, OpenMode.Output)
        For n = 1 To Txt.NumRighe
            PrintLine(Numero, Txt.a(n))
        Next
        FileClose(Numero)
    End Sub
    ''' <summary>
    ''' Zero and anything Val reads as zero, such as "abc", give an empty string, so zero is shown
    ''' as a blank.
    ''' </summary>
    Function Val_Null(ByVal V As Object) As String
        ' restituisce la stringa in formato standard, specifico per questo applicativo.
        If Val(V) = 0 Then
            Val_Null = ""
        Else
            Val_Null = Format(V, "")
        End If
    End Function
    ''' <summary>
    ''' Every comma becomes a point, thousands separators included: "1,234.5" becomes "1.234.5",
    ''' which Val reads as 1.234.
    ''' </summary>
    Function VirgPunt(ByVal S As String) As String
        ' Copia la stringa S e modifica tutte le virgole in punti
        Dim tmp1 As String, i As Int16, Stmp As String, L As Int16

        If Len(S) = 0 Then
            ' An empty string gives "0", so a blank value is formatted as zero.
            VirgPunt = 0
            Exit Function
        End If

        Stmp = ""
        For i = 1 To CInt(Len(S))
            tmp1 = Mid(S, i, 1)
            If tmp1 = "," Then tmp1 = "."
            Stmp = Stmp + tmp1
        Next

        VirgPunt = Stmp
    End Function
End Module
