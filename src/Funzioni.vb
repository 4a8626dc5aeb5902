''' <summary>
''' Funzioni di uso generale: nomi di file, interpolazione, ricerca ed estremi nei vettori, distanza
''' tra punti dello schermo e cartelle del sistema. I nomi di file accettano sia "\" che "/" come
''' separatore.
''' </summary>
Module Funzioni

    Function PercorsoFile(ByVal NomeFile As String) As String
        ' Cartella del file, senza separatore finale; "" se il nome non ha cartella
        Dim ISep As Integer = Math.Max(InStrRev(NomeFile, "\"), InStrRev(NomeFile, "/"))
        If ISep > 0 Then PercorsoFile = Left(NomeFile, ISep - 1) Else PercorsoFile = ""
    End Function

    Function NomeFileConEst(ByVal NomeFile As String) As String
        ' Nome del file con l'estensione, senza la cartella
        NomeFileConEst = Mid(NomeFile, Math.Max(InStrRev(NomeFile, "\"), InStrRev(NomeFile, "/")) + 1)
    End Function

    Function NomeFileSenzaEst(ByVal NomeFile As String) As String
        ' Nome del file senza cartella e senza estensione
        NomeFileSenzaEst = NomeSenzaEstens(NomeFileConEst(NomeFile))
    End Function

    Function NomeSenzaEstens(ByVal NomeFile As String) As String
        ' Percorso completo senza l'estensione: il punto conta solo dopo l'ultimo separatore
        Dim IPunto As Integer = InStrRev(NomeFile, ".")
        If IPunto > Math.Max(InStrRev(NomeFile, "\"), InStrRev(NomeFile, "/")) Then NomeSenzaEstens = Left(NomeFile, IPunto - 1) Else NomeSenzaEstens = NomeFile
    End Function

    Function ValInterpol(ByVal X As Double, ByVal X1 As Double, ByVal X2 As Double, ByVal Y1 As Double, ByVal Y2 As Double) As Double
        ' Interpolazione lineare tra (X1, Y1) e (X2, Y2)
        ValInterpol = Y1 + (X - X1) * (Y2 - Y1) / (X2 - X1)
    End Function

    Function Cerca(ByVal Valore As Integer, ByVal Vettore() As Integer) As Integer
        ' Indice del primo elemento uguale a Valore, a partire da 1; 0 se non c'è
        For i As Integer = 1 To UBound(Vettore)
            If Vettore(i) = Valore Then Return i
        Next
        Cerca = 0
    End Function

    Function Min1D(ByVal Da As Integer, ByVal A As Integer, ByVal Vettore() As Double) As Double
        ' Minimo di Vettore(Da..A), estremi compresi
        Min1D = Vettore(Da)
        For i As Integer = Da + 1 To A
            If Vettore(i) < Min1D Then Min1D = Vettore(i)
        Next
    End Function

    Function Max1D(ByVal Da As Integer, ByVal A As Integer, ByVal Vettore() As Double) As Double
        ' Massimo di Vettore(Da..A), estremi compresi
        Max1D = Vettore(Da)
        For i As Integer = Da + 1 To A
            If Vettore(i) > Max1D Then Max1D = Vettore(i)
        Next
    End Function

    Function Distanza(ByVal P1 As Point, ByVal P2 As Point) As Double
        ' Distanza in pixel tra due punti dello schermo
        Distanza = Math.Sqrt((P2.X - P1.X) ^ 2 + (P2.Y - P1.Y) ^ 2)
    End Function

    Function ProgramPath() As String
        ' Cartella dell'eseguibile, senza separatore finale (vi risiede Tel2016.ini)
        ProgramPath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("\"c, "/"c)
    End Function

    Function PercorsoDiWindows() As String
        ' Cartella di Windows, senza separatore finale; "" dove non esiste
        PercorsoDiWindows = Environment.GetFolderPath(Environment.SpecialFolder.Windows).TrimEnd("\"c)
    End Function

    Function RevStringa(ByVal Stringa As String) As String
        ' Stringa letta al contrario
        RevStringa = StrReverse(Stringa)
    End Function

End Module
