' Run settings for the frame-analysis program are built in three layers: built-in defaults, then
' the Tel2016.ini file in the program folder, then command-line switches, each layer overriding
' the one before. Input and output file names are then checked, and the input file's first
' non-comment line is read to find which program (TELGEN, TELRET or TELSPA) and version it belongs
' to; only TELGEN goes on to read data. SalvaImpostazioni writes the same KEY=VERO/FALSO lines
' that ImpostazioniFileIni reads back. Every routine opens and closes its own file number, so the
' numbers can be reused between calls.
Imports System.Math

Module Tel2016
    ''' <summary>
    ''' Copies every line of a fixed text file into Txt.a and writes VB statements that assign those
    ''' lines to TxtInfo.Testo and then display them.
    ''' </summary>
    Sub ZZZ_prepara(ByRef Txt As Testo)
        Dim I As Short = 0
        FileOpen(2, "c:/tel2016.txt", OpenMode.Input)
        Do While Not EOF(2)
            I = I + 1
            ' Lines are stored from index 1, and the array grows by one element per line, so index
            ' 0 stays unused.
            ReDim Preserve Txt.a(I)
            Txt.a(I) = LineInput(2)
        Loop
        Txt.NumRighe = I
        FileClose(2)

        FileOpen(2, "c:/tel2016.out", OpenMode.Output)
        PrintLine(2, "ReDim TxtInfo.Testo(" & Trim(Str(Txt.NumRighe)) & ")")
        For I = 1 To Txt.NumRighe
            PrintLine(2, "TxtInfo.Testo(" & Trim(Str(I)) & ") = " & Chr(34) & Txt.a(I) & Chr(34))
        Next
        PrintLine(2, "TxtInfo.NumRighe = " & Trim(Str(Txt.NumRighe)))
        PrintLine(2, "ResetSceltaVis()")
        PrintLine(2, "SceltaVis = 8   ' mostra informazioni")
        PrintLine(2, "CaricaBoxOutput(TxtInfo.Testo)")
        FileClose(2)
    End Sub

    ''' <summary>
    ''' Fills Pos with the indices of ArrVal in ascending order of value, using a bubble sort on the
    ''' indices; ArrVal itself is not moved. Indices are 1-based, M comes from UBound(Pos), and
    ''' ArrVal must reach index M. Example: ArrVal(1..3) = 5, 2, 9 gives Pos = 2, 1, 3. The strict
    ''' comparison leaves equal values in their original order, and M-1 passes are always enough.
    ''' </summary>
    Sub TrovaOrdine(ByVal ArrVal() As Double, ByRef Pos() As Integer)
        Dim I As Integer, K As Integer
        Dim M As Integer = UBound(Pos)

        For I = 1 To M
            Pos(I) = I
        Next I
        For K = 1 To M - 1
            For I = 1 To M - 1
                ' Swap takes Object parameters, so the Integer elements are converted on the way
                ' in and copied back when the call returns.
                If ArrVal(Pos(I + 1)) < ArrVal(Pos(I)) Then Swap(Pos(I), Pos(I + 1))
            Next I
        Next K
    End Sub
    Sub Swap(ByRef A As Object, ByRef B As Object)
        Dim TMP As Object
        TMP = A
        A = B
        B = TMP
    End Sub
    Function EsisteFile(ByVal File As String) As Boolean
        EsisteFile = Dir(File, FileAttribute.Normal) <> ""
    End Function
    ''' <summary>
    ''' Only keys found in the file change a value; the others keep what the caller passed in. A
    ''' line matches a key when the key name appears anywhere before the first "=", so lines without
    ''' "=" never match. Example: "scalaPx = 0.3" is upper-cased, the key is found before the "=",
    ''' and Val gives 0.3. Because the line is upper-cased first, FI and FO come back upper-case.
    ''' </summary>
    Sub ImpostazioniFileIni(ByVal NomeFileIni As String, ByRef FI As String, ByRef FO As String, ByRef DefEst As Boolean, ByRef DefTag As Boolean, ByRef SistInt As Boolean, ByRef CalcRig As Boolean, ByRef SovrCQC As Boolean, ByRef OutMod As Single, ByRef ScalaPx As Single, ByRef ScalaPy As Single)   ' variabili di io
        Dim Uguale As Integer
        Dim RigaIni As String
        If EsisteFile(NomeFileIni) Then
            FileOpen(1, NomeFileIni, OpenMode.Input)
            Do While Not EOF(1)
                RigaIni = LineInput(1)
                Uguale = InStr(RigaIni, "=")
                RigaIni = UCase(RigaIni)
                If 0 < InStr(RigaIni, "FILEINP") And InStr(RigaIni, "FILEINP") < Uguale Then
                    FI = Trim(Right(RigaIni, Len(RigaIni) - Uguale))
                ElseIf 0 < InStr(RigaIni, "FILEOUT") And InStr(RigaIni, "FILEOUT") < Uguale Then
                    FO = Trim(Right(RigaIni, Len(RigaIni) - Uguale))
                ElseIf 0 < InStr(RigaIni, "DEFEST") And InStr(RigaIni, "DEFEST") < Uguale Then
                    ' A flag is true when VERO appears anywhere on the line; anything else, FALSO
                    ' included, gives false.
                    DefEst = (InStr(RigaIni, "VERO") > 0)
                ElseIf 0 < InStr(RigaIni, "DEFTAG") And InStr(RigaIni, "DEFTAG") < Uguale Then
                    DefTag = (InStr(RigaIni, "VERO") > 0)
                ElseIf 0 < InStr(RigaIni, "SISTINT") And InStr(RigaIni, "SISTINT") < Uguale Then
                    SistInt = (InStr(RigaIni, "VERO") > 0)
                ElseIf 0 < InStr(RigaIni, "CALCRIG") And InStr(RigaIni, "CALCRIG") < Uguale Then
                    CalcRig = (InStr(RigaIni, "VERO") > 0)
                ElseIf 0 < InStr(RigaIni, "SOVRCQC") And InStr(RigaIni, "SOVRCQC") < Uguale Then
                    SovrCQC = (InStr(RigaIni, "VERO") > 0)
                ElseIf 0 < InStr(RigaIni, "OUTMOD") And InStr(RigaIni, "OUTMOD") < Uguale Then
                    OutMod = Val(Trim(Right(RigaIni, Len(RigaIni) - Uguale)))
                ElseIf 0 < InStr(RigaIni, "SCALAPX") And InStr(RigaIni, "SCALAPX") < Uguale Then
                    ScalaPx = Val(Trim(Right(RigaIni, Len(RigaIni) - Uguale)))
                ElseIf 0 < InStr(RigaIni, "SCALAPY") And InStr(RigaIni, "SCALAPY") < Uguale Then
                    ScalaPy = Val(Trim(Right(RigaIni, Len(RigaIni) - Uguale)))
                End If
            Loop
            FileClose(1)
        End If
    End Sub
    Sub ImpostazioniRigaDiComando(ByRef FI As String, ByRef FO As String, ByRef DefEst As Boolean, ByRef DefTag As Boolean, ByRef NoRotImp As Boolean, ByRef SistInt As Boolean, ByRef CalcRig As Boolean, ByRef SovrCQC As Boolean, ByRef OutMod As Single, ByRef EseguiEChiudi As Boolean)
        Dim Uguale As Short
        Dim Spazio As Short
        Dim ComLine As String

        ' Every test is a plain substring search on the upper-cased command line. When both forms
        ' of a switch appear, the one tested later wins; for example, /DE together with /NDE
        ' leaves DefEst False.
        ComLine = UCase(Command())
        If InStr(ComLine, "/INP") Then FI = NomeFile("/INP=", ComLine)
        If InStr(ComLine, "/OUT") Then FO = NomeFile("/OUT=", ComLine)
        If InStr(ComLine, "/DE") Then DefEst = True
        If InStr(ComLine, "/NDE") Then DefEst = False
        If InStr(ComLine, "/DT") Then DefTag = True
        If InStr(ComLine, "/NDT") Then DefTag = False
        If InStr(ComLine, "/NOROT") Then NoRotImp = True
        If InStr(ComLine, "/SI") Then SistInt = True
        If InStr(ComLine, "/ST") Then SistInt = False
        If InStr(ComLine, "/RIG") Then CalcRig = True
        If InStr(ComLine, "/NRIG") Then CalcRig = False
        If InStr(ComLine, "/S=CQC") Then SovrCQC = True
        If InStr(ComLine, "/S=SRSS") Then SovrCQC = False
        If InStr(ComLine, "/OM=") Then
            ' Example: with "/OM=0.1 /E", Uguale is 1 and the next "/" is at 9, so Mid takes "0.1
            ' " and Val returns 0.1.
            Uguale = InStr(ComLine, "/OM=")
            Spazio = InStr(Uguale + 1, ComLine, "/")
            If Spazio = 0 Then Spazio = Len(ComLine) + 1
            ' The value runs up to the next switch or the end of the line. Val reads only the
            ' leading number, so trailing spaces before the next switch do no harm.
            OutMod = Val(Mid(ComLine, Uguale + 4, Spazio - Uguale - 4))
        End If
        If InStr(ComLine, "/E") Then EseguiEChiudi = True
    End Sub
    ''' <summary>
    ''' Adds Dato to the echo text only when ER is false.
    ''' </summary>
    Sub EcoDati(ByRef Txt As Testo, ByVal Dato As String, ByVal ER As Boolean)
        If ER Then Exit Sub
        AggiungiRiga(Txt, Dato)
    End Sub
    Sub InterpretaDati(ByRef Info As InformazioniPerEsecuzione, ByVal Inp As Testo, ByRef Eco As Testo, ByRef Dati As Testo, ByRef ErrInp As Boolean)
        ' The global TxtEco buffer is cleared, not the Eco parameter. A Prog value that matches
        ' none of the three names leaves ErrInp as the caller set it.
        ResetTesto(TxtEco)

        If Info.Prog = "TELGEN" Then
            LeggiDatiGen(ErrInp)
        ElseIf Info.Prog = "TELRET" Then
            MsgBox("La versione corrente è per ora limitata a TelGen; per telaio piano a maglie rettangolari usa Tel2008, vers. 5.1")
            ErrInp = True
        ElseIf Info.Prog = "TELSPA" Then
            MsgBox("La versione corrente è per ora limitata a TelGen; per telaio spaziale usa Tel2008, vers. 5.1")
            ErrInp = True
        End If
    End Sub
    ''' <summary>
    ''' RevStringa's result is searched as FI reversed, so IPunto and ISlash count from the end of
    ''' the name to the last "." and the last "\". Example: "C:\DATI\TEL.DAT" gives IPunto 4 and
    ''' ISlash 8, so 11 characters are kept and FO becomes "C:\DATI\TEL.OUT".
    ''' </summary>
    Private Sub DefinisciFO(ByVal FI As String, ByRef FO As String)  ' se non è specificato file di output
        Dim Lfi As Short = Len(FI)
        FO = RevStringa(FI)
        Dim IPunto As Short = InStr(FO, ".")
        Dim ISlash As Short = InStr(FO, "\")
        If IPunto < ISlash Then  ' FI = MIOPROG.EXT
            FO = UCase(Left(FI, Lfi - IPunto)) & ".OUT"   ' => FO = MIOPROG.OUT
            ' An input file already named .OUT would otherwise be overwritten by its own output,
            ' so it gets ".OUTPUT".
            If UCase(FO) = UCase(FI) Then FO = FO & "PUT" ' => FO = MIOPROGOUTPUT
        Else
            ' FI = MIOPROG (senza estensione!!) => FO = MIOPROG.out
            FO = FI & ".out"
        End If
    End Sub
    ''' <summary>
    ''' Returns False, after a message, when the file is missing, is empty, or names no known
    ''' program. The file is closed after the EOF test because VerificaProg reopens it with the same
    ''' file number.
    ''' </summary>
    Function VerificaFileInput(ByVal FI As String, ByRef Prog As String, ByRef Vers As String) As Boolean
        If Not EsisteFile(FI) Then
            MsgBox("Attenzione: il file di input non esiste", MsgBoxStyle.Exclamation, "Errore nell'aperture dei files")
        Else
            FileOpen(1, FI, OpenMode.Input)
            If EOF(1) Then
                FileClose(1)
                MsgBox("Attenzione: il file di input è vuoto", MsgBoxStyle.Exclamation, "Errore nell'aperture dei files")
            Else
                FileClose(1)
                If Not VerificaProg(FI, Prog, Vers) Then
                    MsgBox("Attenzione: non è stato individuato il programma cui si riferisce il file di input", MsgBoxStyle.Exclamation, "Errore nell'aperture dei files")
                Else
                    VerificaFileInput = True
                End If
            End If
        End If
    End Function
    Function VerificaProg(ByVal FI As String, ByRef Prog As String, ByRef Vers As String) As Boolean
        Dim IProg As Short
        Dim Riga As String, ProgTrovato As String

        ' The loop reads a line before testing EOF, so it relies on the caller having already
        ' rejected an empty file.
        FileOpen(1, FI, OpenMode.Input)
        Do
            Riga = Trim(LineInput(1))
        Loop While InStr(Riga, "'") = 1 And Not EOF(1)
        FileClose(1)
        Riga = UCase(Riga)
        ProgTrovato = ""
        If InStr(Riga, "TELGEN") > 0 Then
            ProgTrovato = "TELGEN"
        ElseIf InStr(Riga, "TELRET") > 0 Then
            ProgTrovato = "TELRET"
        ElseIf InStr(Riga, "TELSPA") > 0 Then
            ProgTrovato = "TELSPA"
        End If
        If ProgTrovato = "" Then
            ' When no name is recognised, the user picks a program in a dialog that returns its
            ' choice through TmpProg; an empty choice counts as a cancel.
            My.Forms.FormSceltaProgramma.ShowDialog()
            Prog = TmpProg
            If Prog = "" Then
                VerificaProg = False
                Exit Function
            End If
            Vers = ""
        Else
            Prog = ProgTrovato
            IProg = InStr(Riga, ProgTrovato)
            ' IProg+5 is the last letter of the six-letter name, so the version is whatever
            ' follows it. Example: "TELGEN 2.1" gives Right(" 2.1"), trimmed to "2.1".
            Vers = Trim(Right(Riga, Len(Riga) - IProg - 5))
        End If
        VerificaProg = True
    End Function
    ''' <summary>
    ''' Every failure jumps to Errore, which shows one shared message and returns False.
    ''' </summary>
    Function VerificaFile(ByVal FI As String, ByRef FO As String) As Boolean
        If FI = "" Or Not EsisteFile(FI) Then GoTo Errore   ' NOTA: provoca intenzionalmente un errore se FI/=nomefile valido
        FileOpen(1, FI, OpenMode.Input)
        If EOF(1) Then   ' NOTA: provoca un errore se è vuoto
            FileClose(1)
            GoTo Errore
        End If
        FileClose(1)
        If FO = "" Then Call DefinisciFO(FI, FO)
        If FI = FO Then GoTo Errore

        On Error Resume Next
        ' Opening for output creates FO, or empties it if it already exists. Errors are suppressed
        ' here because the existence test below detects a failed open.
        FileOpen(1, FO, OpenMode.Output)
        FileClose(1)
        On Error GoTo 0
        If Not EsisteFile(FO) Then GoTo Errore 'NOTA: provoca intenzionalmente un errore se FO=/=nomefile
        If GetAttr(FO) And FileAttribute.ReadOnly Then GoTo Errore ' NOTA: provoca intenzionalmente un errore se FO è in sola lettura
        VerificaFile = True
        Exit Function

Errore:
        MsgBox("Attenzione si è verificato un errore nell'accesso o nella lettura dei files di input o di output: impossibile effettuare il calcolo", MsgBoxStyle.Exclamation, "Errore nell'aperture dei files")
        VerificaFile = False
    End Function

    ''' <summary>
    ''' Overwrites the INI file in the program folder. FI, FO and NoRotImp are not saved. Str writes
    ''' numbers with a "." decimal separator and a leading space, for example " .05", which Val
    ''' reads back after Trim.
    ''' </summary>
    Sub SalvaImpostazioni(ByVal DefEst As Boolean, ByVal DefTag As Boolean, ByVal SistInt As Boolean, ByVal CalcRig As Boolean, ByVal SovrCQC As Boolean, ByVal OutMod As Single, ByVal ScalaPx As Single, ByVal ScalaPy As Single)
        Dim FileIni As String = ProgramPath() & "\Tel2016.ini"
        FileOpen(1, FileIni, OpenMode.Output)
        If DefEst Then
            PrintLine(1, "DEFEST=VERO")
        Else
            PrintLine(1, "DEFEST=FALSO")
        End If
        If DefTag Then
            PrintLine(1, "DEFTAG=VERO")
        Else
            PrintLine(1, "DEFTAG=FALSO")
        End If
        If SistInt Then
            PrintLine(1, "SISTINT=VERO")
        Else
            PrintLine(1, "SISTINT=FALSO")
        End If
        If CalcRig Then
            PrintLine(1, "CALCRIG=VERO")
        Else
            PrintLine(1, "CALCRIG=FALSO")
        End If
        If SovrCQC Then
            PrintLine(1, "SOVRCQC=VERO")
        Else
            PrintLine(1, "SOVRCQC=FALSO")
        End If
        PrintLine(1, "OUTMOD=" & Str(OutMod))
        PrintLine(1, "SCALAPX=" & Str(ScalaPx))
        PrintLine(1, "SCALAPY=" & Str(ScalaPy))
        FileClose(1)
    End Sub
    ''' <summary>
    ''' Tipo must be five characters long, like "/INP=". The value runs up to the character before
    ''' the next "/" and also drops the space that comes before that "/". Example: "/INP=A.TXT /E"
    ''' gives Mid(6, 5) = "A.TXT". With no later switch, spazio is set to Len+2, so the value runs
    ''' to the end of the line.
    ''' </summary>
    Function NomeFile(ByVal Tipo As String, ByVal Riga As String) As String
        Dim liv As Integer = InStr(Riga, Tipo)
        If liv > 0 Then
            Dim spazio As Integer = InStr(liv + 1, Riga, "/")
            If spazio = 0 Then spazio = Len(Riga) + 2
            NomeFile = Mid(Riga, liv + 5, spazio - liv - 6)
        Else
            NomeFile = ""
        End If
    End Function
    Sub ImpostazioniGenerali(ByRef Info As InformazioniPerEsecuzione)
        Dim NomeFileIni As String = ProgramPath() & "\Tel2016.ini"

        ' The order matters: defaults first, then the INI file, then the command line, so each
        ' later source overrides the earlier ones. FI and FO get no defaults and keep their
        ' incoming values unless the INI file or the command line sets them.
        ImpostazioniDiDefault(Info.DefEst, Info.DefTag, Info.NoRotImp, Info.SistInt, Info.CalcRig, Info.SovrCQC, Info.OutMod, Info.ScalaPx, Info.ScalaPy)

        ImpostazioniFileIni(NomeFileIni, Info.FI, Info.FO, Info.DefEst, Info.DefTag, Info.SistInt, Info.CalcRig, Info.SovrCQC, Info.OutMod, Info.ScalaPx, Info.ScalaPy)

        ImpostazioniRigaDiComando(Info.FI, Info.FO, Info.DefEst, Info.DefTag, Info.NoRotImp, Info.SistInt, Info.CalcRig, Info.SovrCQC, Info.OutMod, Info.EseguiEChiudi)
    End Sub

    Sub ImpostazioniDiDefault(ByRef DefEst As Boolean, ByRef DefTag As Boolean, ByRef NoRotImp As Boolean, ByRef SistInt As Boolean, ByRef CalcRig As Boolean, ByRef SovrCQC As Boolean, ByRef OutMod As Single, ByRef ScalaPx As Single, ByRef ScalaPy As Single)
        Dim pw As String = PercorsoDiWindows()
        ' Errors are ignored so that a temp folder that already exists does not stop the program.
        On Error Resume Next
        MkDir(pw & "\temp")
        On Error GoTo 0

        DefEst = True
        DefTag = False
        NoRotImp = False
        SistInt = True
        CalcRig = False
        SovrCQC = True
        OutMod = 0.05
        ScalaPx = 0.2
        ScalaPy = 0.2
    End Sub
End Module
