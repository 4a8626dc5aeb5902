''' <summary>
''' Everything below is module level, so there is one copy per process, reachable without
''' qualification from any code in Tel2016. Holding a second frame or result set at the same time
''' needs a variable of its own.
''' </summary>
Module Definizioni
    'Dichiarazioni di tipo

    Public Structure InformazioniPerEsecuzione
        Dim FI As String                                'Percorso Completo del File di Input
        Dim FO As String                                'Percorso Completo del File di Output
        Dim Oper As Short                               '1-Complete] 2-Linear Dynamics] 3-Linear Statics
        ''' <summary>
        ''' In Visual Basic one As clause applies to every name listed before it, so DefEst and
        ''' DefTag are both Boolean. The same holds for every grouped declaration below, for example
        ''' the six arrays from M1() to N2() in RisultatiGen, which are all Double.
        ''' </summary>
        Dim DefEst, DefTag As Boolean                   'True: Fa calcolare al programma quantit√† non note
        Dim NoRotImp As Boolean                         'True: toglie le rotazioni non caricate
        Dim SistInt As Boolean                          'True: la discretizzazione interna (travi) √® a carico del programma
        Dim CalcRig As Boolean                          'True: EQUIVALENT TO DefEst And DefTag
        Dim SovrCQC As Boolean                          'True: Sovrapposizione effetti CQC ---- False: Sovrapposizione effetti quadratica simmetrica
        Dim OutMod As Single
        Dim EseguiEChiudi As Boolean
        Dim ScalaPx, ScalaPy As Single
        Dim Prog, Vers As String                        'Nome e versione del Programma
        Dim PosForm As Point                            'Posizione sullo schermo della finestra MDI di Tel2016
        Dim FileDati As Boolean                         'FileDati=True: l'acquisizione iniziale dei dati avviene da file di testo
    End Structure

    Public Structure Testo
        Dim NumRighe As Integer
        Dim RigaCorr As Integer
        ''' <summary>
        ''' In a fresh Testo, a() is Nothing and NumRighe and RigaCorr are 0. NumRighe is kept apart
        ''' from the bounds of a(), so the two must be updated together.
        ''' Lines sit in a(1) to a(NumRighe); RigaCorr counts lines already read.
        ''' </summary>
        Dim a() As String
    End Structure

    Public Structure SiglaAsta
        Dim Sigla1, Sigla2, Tipo As String      'Sigla1, tipo uguale alla Sigla iniziale e Sigla1<Sigla2
        Dim Livello As Short                    'Livello gerarchico delle aste
    End Structure

    Public Structure CorrispondenzaTelaio
        Dim Etichetta As Integer
        Dim Nodo As Integer                     'Etichetta del nodo associata ad Etichetta
        Dim NumAbb As Integer                   'Numero di abbassamenti
        Dim NumRot As Integer                   'Numero di rotazioni
    End Structure

    Public Structure CorrispondenzaSpaziale
        Dim Etichetta As Integer
        Dim riga1 As Integer
        Dim riga2 As Integer
        Dim riga3 As Integer
        Dim ContaRotazioni As Integer
    End Structure

    Public Structure SiglaNodo
        Dim Sigla As String
        Dim Livello As Short
    End Structure

    ''' <summary>
    ''' A fresh TelaioGen has 0 in every count, False in every flag and Nothing in every array, so
    ''' X, N, Car and the like must be dimensioned before use. Nodi, Aste, Traversi and NodFond are
    ''' Short, which caps them at 32767, while Ntr, NZ and the index arrays are Integer.
    ''' </summary>
    Public Structure TelaioGen
        Dim Intest As String                '(1) Intestazione del Telaio letta da input
        Dim Nodi As Short                   '(2) Numero Nodi
        Dim Aste As Short                   '(3) Numero Aste
        Dim Traversi As Short               '(4) Numero Traversi
        Dim NodFond As Short                '(5) Numero Nodi al piano terra
        Dim SN() As SiglaNodo
        Dim SiglaN() As String              '(6) Array delle sigle originali dei nodi letto da file
        Dim NI() As Integer                 '(7) Indice Originale del Nodo
        Dim V() As String                   '(8) Vincoli A-Assente, C-Cerniera, E-Incastro, CP-Cerniera I, DP-Incastro inclinato
        Dim X() As Double                   '(9) Coordinata X del Nodo
        Dim Y() As Double                   '(10) Coordinata Y del Nodo
        Dim VCed As Boolean                 '(11) Eventuali Vincoli Cedevoli
        Dim KV(,) As Double                 'Matrice Vincoli cedevoli
        Dim Wnkl As Boolean                 '(12) Eventuali Winkler nodali
        Dim TraRig As Boolean
        Dim MolRot As Boolean
        Dim Carp As Boolean
        Dim N(,) As Integer                '(13) Estremi delle aste
        Dim Ntr As Integer                  '(14) Numero totale traversi
        Dim Nlat As Integer                 '(15) Numero traversi di pendoli verticali
        Dim NZ As Integer                   '(16) Numero aste verticali
        Dim PI() As Integer                 '(17) Puntatori agli inizi dei traversi
        Dim SB As Integer                   'Numero di sottostrutture
        Dim F_pil() As Integer              'Puntatori ai piani dei nodi
        Dim F_nodo() As Integer             'Puntatori ai nodi
        Dim F_spo() As Integer              'Puntatore agli spostamenti ai nodi
        Dim CorTrImp() As Integer           '(18) Corrispondenza tra traversi completi e traversi impediti            
        Dim CorNoGra() As Integer           '(25) Corrispondenza tra nodi con gradi di libert√† e nodi originali
        Dim TipoAsta() As String            'Lista riassuntiva dei tipi di aste presenti nel telaio  
        Dim Estr(,) As Integer              '(19) Estremi originali delle travi
        Dim NT() As Integer                 '(20) Corrispondenza tra aste telaio e numero della trave
        Dim Dom(,) As Integer               'Corrispondenza tra il Telaio e Dom. Resistenza
        Dim SA() As SiglaAsta               'Codifica gerarchica delle aste
        Dim Easta() As Double               'Moduli Elastici Aste
        Dim Gasta() As Double               'Moduli Taglio Aste
        Dim B() As Double                   'Inerzia Flessionale Aste
        Dim K() As Double                   '(21) Costante Torsionale Aste
        Dim TrRig(,) As Double              '(22) Trasformazione da traversi con rotazione trave a traversi con rotazione nodo
        Dim KrMol(,) As Double              '(23) Molle alle estremit√† dei traversi per modellare la rotazione dei nodi
        Dim Res1() As Resistenza            'Dati di Resistenza allo stato limite ultimo
        Dim Res2() As Resistenza            'Dati di Resistenza secondo normative pushover
        ''' <summary>
        ''' The same rule applies to nPO against IntestPO and PO.
        ''' </summary>
        Dim nPO As Short                    'Numero di Pushover Condotte
        Dim IntestPO() As String            'Intestazione Pushover
        Dim PO() As Pushover                'Dati di SpettroPushover
        ''' <summary>
        ''' nCar is stored apart from IntestCar, Car and Ris, and nothing in the type ties the count
        ''' to their bounds. Whoever resizes the arrays must update nCar, and the reverse.
        ''' </summary>
        Dim nCar As Short                   'Numero totale condizioni di carico
        Dim IntestCar() As String           '(34) Array intestazioni carichi
        Dim Car() As CarGen                 'Dati di Carico
        Dim Ris() As RisultatiGen           'Dati Output
        Dim FMod() As FormaModaleGen        'Matrici Modali
        Dim KTT(,) As Double
        Dim KTA(,) As Double
        Dim KAA(,) As Double
        Dim Klat(,) As Double               'Matrice di rigidezza aste diagonali 
    End Structure

    Public Structure Resistenza
        Dim ChkM As Boolean                         'Verifica a momento
        Dim ChkV As Boolean                         'Verifica a taglio
        Dim ChkN As Boolean                         'Verifica a compressione
        Dim MRdN As Double                          'Momento di Rottura a Trazione
        Dim MRdP As Double                          'Momento di Rottura a Compressione
        Dim NRdN As Double                          'Sforzo Normale di Rottura a Trazione
        Dim NRdP As Double                          'Sforzo Normale di Rottura a Compressione
        Dim VRd As Double                           'Taglio di rottura
        Dim MdaN As Short                           'Momento da Sforzo Normale (0-Non calcolabile, 1-Problema Regolare, 2-Problema Irregolare)
        Dim NuN As Double                           'Carico Ultimo trave-colonna con Sforzo Normale V (N<0 se di compressione)
        Dim NuP As Double                           'Carico Ultimo trave-colonna senza Sforzo Normale v (N<0 se di compressione)
        Dim DatiMN(,) As Single
    End Structure

    Public Structure ParametriScala
        Dim AutoLs, AutoM, AutoV, AutoN, AutoDef As Boolean
        Dim Ls, M, V, N, Def As Single
    End Structure

    Public Structure TelaioRet
        Dim Intest As String                    '(1) Intestazione Telaio Retto
        Dim Pilastri As Integer                 '(2) Numero Pilastri
        Dim Piani As Integer                    '(3) Numero Piani
        Dim TraRig As Short                     '(4) Trattazione dei traversi rigidi
        Dim Wnkl As Boolean                     '(5) Inserimento di Winkler in fondazione
        Dim AltVar As Boolean                   '(6) Altezze del piano variabili
        Dim DL() As Double                      '(7) Passo pilastri
        Dim H(,) As Double                      '(8) Altezze dei piani
        Dim HI() As Double                      '(9) Altezze inverse
        Dim NP() As Integer                     '(10) Numero Pilastri
        Dim NB(,) As Integer                    '(11) Numero di campate per piano in ogni sottostruttura
        Dim NF() As Integer                     '(12) Numero di piani per sottostruttura
        Dim NR(,) As Integer                    '(13) Ordine corrispondenza rigidezze d'interpiano in ordinamento decrescente
        Dim BF() As Double                      '(14) Coefficiente di snellezza fondale
        Dim KF() As Double                      '(15) Rigidezza traslazionale del plinto di fondazione
        Dim TrRigFon(,) As Double
        Dim TrRigPil(,,) As Double
        Dim TrRigTra(,,) As Double
        Dim nCar As Short                       '(33) Numero di Condizioni di Carico
        Dim IntestCar() As String               '(34) Array intestazioni carichi
        Dim Car() As CarRet                     '(35) Array condizioni di carico
        Dim Ris() As RisultatiRet               '(36) Spostamenti, Rotazioni e forze in campo elastico
        Dim FMod() As FormaModaleRet            '(37) Matrici Modali
    End Structure

    Public Structure TelaioSpa
        Dim Intest As String
        Dim TZ As Integer
        Dim PSZ As Integer              'Numero Pilastri Spaziali Corrente
        Dim PilZ As Integer             'Numero Pilastri Spaziali Impostato
        Dim ExistRet As Boolean
        Dim TipoTel() As String
        Dim X0() As Double
        Dim Y0() As Double
        Dim Alfa() As Double            'Angoli Orizzontali dei Telai
        Dim PilGr() As Integer
        ''' <summary>
        ''' The plane frames are stored by value inside these arrays. TelS.TelG(i).Nodi = n updates
        ''' the stored frame, while copying TelS.TelG(i) to a local and editing that leaves the
        ''' array unchanged.
        ''' </summary>
        Dim TelR() As TelaioRet         'Telai piani che costituiscono la struttura spaziale
        Dim TelG() As TelaioGen         'Telai piani che costituiscono la struttura spaziale
        Dim nCar As Short                       '(33) Numero di Condizioni di Carico
        Dim IntestCar() As String               '(34) Array intestazioni carichi      
        Dim Car() As CarSpa                     '(35) Array condizioni di carico
        Dim Ris() As RisultatiSpa               '(36) Spostamenti, Rotazioni e forze in campo elastico
        Dim FMod() As FormaModaleSpa            '(37) Matrici Modali
        Dim Kss(,) As Double
        Dim Ksp(,) As Double
        Dim Kpp(,) As Double
        Dim Klat(,) As Double
    End Structure

    Public Structure CarAstaGen
        Dim Px, Py As Double
        Dim nCarConc As Short
        Dim x0() As Double
        Dim Fx() As Double
        Dim Fy() As Double
        Dim Mz() As Double
    End Structure

    Public Structure DatiSpettro
        Dim TipoSpettro As Short
        Dim Alfa As Double
        Dim Suolo As String
        Dim CatTop As String
        Dim CoeffS As Short
        Dim Beta, I, q, Smorz As Double
        Dim Eta, S, Fo, TC_star As Double
        Dim TB, TC, TD, TE, TF As Double
        Dim K1, K2, Rmin As Double
        Dim nCop As Short
        Dim Tsp() As Double
        Dim Asp() As Double
    End Structure

    Public Structure CarGen
        Dim MoAn As Boolean
        Dim TipoAna As Short
        Dim QN, QA, QAf As Integer
        Dim F(,) As Double
        Dim Fast(,,) As Double
        Dim CarAsta() As CarAstaGen
        Dim P(,) As Double
        Dim Spettro As DatiSpettro
        Dim nMod As Integer
        Dim Mas() As Double
        Dim SpoTrav() As Double
    End Structure

    Public Structure CarRet
        Dim MoAn As Boolean
        Dim IMom As Integer
        Dim INod As Integer
        Dim IOriz As Integer
        Dim IVert As Integer
        Dim Q(,) As Double
        Dim QF() As Double
        Dim MN(,) As Double
        Dim MNF() As Double
        Dim FYN(,) As Double
        Dim FYF() As Double
        Dim FX() As Double
        Dim Spettro As DatiSpettro
        Dim nMod As Integer
        Dim Mas() As Double
    End Structure

    Public Structure CarSpa
        Dim MoAn As Boolean
        Dim ICS, ICT As Short
        ''' <summary>
        ''' Xm As Double() is the same type as Xm() As Double, because the parentheses may follow
        ''' either the name or the type.
        ''' </summary>
        Dim Xm As Double()              'Coordinate di massa
        Dim Ym As Double()              'Coordinate di massa
        Dim Fsx(), Fsy() As Double
        Dim Msz() As Double
        Dim Spettro As DatiSpettro
        Dim nMod As Integer
        Dim AngSisma As Double
        Dim Mas() As Double
        Dim Mro() As Double
        Dim MassaTot As Double
    End Structure

    Public Structure CarSollGen
        Dim nTratti As Short
        Dim M1(), M2() As Double
        Dim V1(), V2() As Double
        Dim N1(), N2() As Double
        Dim x0() As Double
        Dim qv, qn As Double
    End Structure

    Public Structure StatoTelGen
        Dim Passo As Short
        Dim Cer1(), CrV1(), Snr1() As Short
        Dim Cer2(), CrV2(), Snr2() As Short
    End Structure

    Public Structure Pushover
        Dim TipoPO As Short                 '1-VTK] 2-TSP]  3-AC]  4-DC
        Dim MetVal As Short                 '1-ND]  2-UN]  3-3/4en
        Dim SegnoPO As Short                '0-Bidirezionale] 1-Unidirezionale
        Dim nModiPO As Short                '0-Modo principale è di traslazione 1-Modo principale è di rotazione ad x0 e y0 nullo
        Dim ModPO As Short                  '0-Distribuzione Modale] 1-Modo principale
        ''' <summary>
        ''' PassoPO is a Single, so 0.01 and 0.025 are stored only approximately and repeated sums
        ''' drift. For example, adding 0.01 a hundred times need not give exactly 1.
        ''' </summary>
        Dim PassoPO As Single                '0.01 se l'analisi è ND] 0.025 se l'analisi è UN
        Dim NodoRif As Integer              'Nodo di controllo
        Dim NodoTop As Integer              'Nodo in sommit√† privo di vincoli sulla rotazione
        ''' <summary>
        ''' SpoMax is a Single too, so comparing it exactly with a Double displacement can fail by a
        ''' rounding margin.
        ''' </summary>
        Dim SpoMax As Single                 'Spostamento massimo del NodoRif
        ''' <summary>
        ''' Each Pushover holds CarF and CarV by value. Copying a CarGen into them duplicates MoAn,
        ''' TipoAna, QN, QA, QAf, nMod and the scalars of Spettro. F, Fast, P, Mas, SpoTrav,
        ''' CarAsta, Tsp and Asp remain shared with the CarGen they came from.
        ''' </summary>
        Dim CarF, CarV As CarGen            'Condizione di carico relativa all'analisi PO
        ''' <summary>
        ''' Copying a Pushover copies Stato.Passo but shares the Cer, CrV and Snr arrays with the
        ''' source.
        ''' </summary>
        Dim Stato As StatoTelGen            'Durante l'analisi indica lo stato raggiunto ad ogni istante
        Dim Ris() As RisultatiGen           'Posizione Contenuta in Telaio.Dati. Risultati ottenuti col metodo PO
        'il punto di controllo

        Dim MoltF() As Double               'Moltiplicatori di carico relativi ai passi
        Dim Vb() As Double                  'Spostamenti ad ogni passo del Nodo di Controllo
        Dim Dt() As Double                  'Incrementi di Spostamento del Punto di Controllo
        Dim ag() As Double                  'Accelerazioni di piano se l'impo della PO è NodoTop
        Dim Mas() As Double                 'Massa del

        ''' <summary>
        ''' This spectrum is separate from CarF.Spettro and CarV.Spettro. Changing the scalars of
        ''' one does not change the others.
        ''' </summary>
        Dim Spettro As DatiSpettro          'Dati dello spettro elastico utilizzato nel metodo N2
    End Structure

    Public Structure RisultatiGen
        Dim R() As Double                           '(1) Modi di vibrare
        Dim Vb As Double                            '(3) Taglio Sismico Totale
        Dim SpAs(), SpRe() As Double                '(9,10) Spostamenti assoluti e relativi sui nodi
        Dim ForPia() As Double                      '(21-Capistrutura con il piano di riferimento) Vettore delle forze di piano
        Dim TagPia() As Double                      '(22-Capistrutura con il piano successivo) Vettore dei tagli di piano
        Dim AzSquil(,) As Double                    '(23) Forze inteme sollecitanti serie e parallelo ai nodi
        Dim AzVel(,) As Double                      '(24) Forze interne sollecitanti serie e parallelo per Velat()
        Dim AzVfix(,) As Double                     '(25) Forze interne sollecitanti serie e parallelo per Vfix()
        Dim vx(), vy(), rot() As Double             '(26-27-28) Spostamenti e rotazione per i traversi rigidi
        Dim M1(), M2(), V1(), V2(), N1(), N2() As Double
        Dim fi1(), fi2() As Double                  'non spostamenti, ma rotazioni lasciate libere dai vincoli
        Dim Delta() As Double                       'differenza di abbassamento su pilastri successivi
        Dim CarSoll() As CarSollGen                 'per ogni trave contiene le caratteristiche di tutti gli elementi
    End Structure

    Public Structure RisultatiRet
        Dim SpAs() As Double                '(9-Spostamento Assoluto) Vettore Spostamenti Contenuto Telaio Retto                                       
        Dim SpRe() As Double                '(10-Spostamento Relativo) Vettore Drift Interpiano Contenuto Telaio Retto
        Dim SqF(,,) As Double               '(11-Deform.Flessionale) Matrice Sollecitazioni N,V,M,F Contenuta Telaio
        Dim SqTrav() As Double              '(19-Sforzi Traslazioni) Vettore sforzi traslazioni orizzontali alla Winkler
        Dim vy(,), rot(,) As Double         '(21-Spost.Ver Traversi) Valori degli spostamenti veticali dei traversi
        'Valori delle rotazioni dei traversi
        Dim MD(,), MS(,) As Double          '(22-MomentiTraversi) Sollecitazioni M Matrice (n,0) per le travi, valore dx
        Dim VD(,), VS(,) As Double          '(23-TagliTraversi) Sollecitazioni V Matrice (n,0) per le travi, valore dx
        Dim MP(,), MT(,) As Double          '(24-MomentiPilastri) Sollecitazioni M Matrice (n,0) per i pilastri, 
        Dim VR(,) As Double                 '(25-TagliPilastri) Sollecitazioni V Matrice (n,0) per i pilastri
        Dim SN(,) As Double                 '(26-ForzeAssLaterali) Sollecitazioni N Matrice (n,0) per colonne laterali
        Dim MFD(), MFS(), VFD(), VFS() As Double    '(28-Sollecit Fondaz.) Sollecitazioni M V di sinistra e destra nei piani
    End Structure

    Public Structure RisultatiSpa
        Dim Rs() As Double          '(1) Modi di vibrare
    End Structure

    Public Structure Diagramma
        Dim nPun As Short
        Dim X(), Y() As Double
    End Structure

    Public Structure Materiali
        Dim NumMat As Short
        Dim E() As Double
        Dim G() As Double
        Dim Ni() As Double
    End Structure

    Public Structure Sezioni
        Dim NumSez As Short
        Dim FS() As String
        Dim B(), H(), A(), AT(), I() As Double
        Dim Sigla() As String
        Dim Mat() As Integer
    End Structure

    Public Structure DominiResistenza
        Dim nDom As Short
        Dim DatiR() As DatiResistenza
    End Structure

    Public Structure DatiResistenza
        Dim TipoDom As String
        Dim Dati() As Double
    End Structure

    Public Structure FormaModaleGen
        Dim ModPrinc As Short               'Numero di modi richiesti dall'utente
        Dim EigVal() As Double              '(1) Autovalori (lunghezza: QA)
        Dim EigVet(,) As Double             '(2) Autovettori (dimensioni: QA x QA)
        Dim T() As Double                   '(3) Periodi (lunghezza: QA)
        Dim Omega() As Double               '(5) Frequenze circolari (lunghezza: QA)
        Dim Beta() As Double                '(8) Semiampiezze adimensionalizzate (vettore di lunghezza: QA)
        Dim Part() As Double                '(9) Partecipazioni modali (lunghezza: QAf)
        Dim MasMod() As Double              '(10) Masse modali (lunghezza: QA)
        Dim Forze(,) As Double              '(7) Forze orizzontali modali nodali (dimensioni: QA x QAf)
        Dim FX(,) As Double                 '(8) Forze modali nodali su assi globali (dimensioni: QA x QAf)
        Dim RMod() As RisultatiGen
        Dim zita As Double                  'Smorzamento singolo modo
        Dim Rgrec(,) As Double              'Matrice Rgrecche
    End Structure

    Public Structure FormaModaleRet
        Dim ModPrinc As Short               'Numero di modi richiesti dall'utente
        Dim EigVal() As Double              '(1) Autovalori (lunghezza: QA)
        Dim EigVet(,) As Double             '(2) Autovettori (dimensioni: QA x QA)
        Dim T() As Double                   '(3) Periodi (lunghezza: QA)
        Dim Beta() As Double                '(8) Semiampiezze adimensionalizzate (vettore di lunghezza: QA)
        Dim Part() As Double                '(9) Partecipazioni modali (lunghezza: QAf)
        Dim MasMod() As Double              '(10) Masse modali (lunghezza: QA)
        Dim Forze(,) As Double              '(7) Forze orizzontali modali nodali (dimensioni: QA x QAf)
        Dim FX(,) As Double                 '(8) Forze modali nodali su assi globali (dimensioni: QA x QAf)
        Dim Rmod() As RisultatiRet
    End Structure

    Public Structure FormaModaleSpa
        Dim ModPrinc As Short               'Numero di modi richiesti dall'utente
        Dim EigVal() As Double              '(1) Autovalori (lunghezza: QA)
        Dim EigVet(,) As Double             '(2) Autovettori (dimensioni: QA x QA)
        Dim T() As Double                   '(3) Periodi (lunghezza: QA)
        Dim Omega() As Double               '(5) Frequenze circolari (lunghezza: QA)
        Dim Beta() As Double                '(8) Semiampiezze adimensionalizzate (vettore di lunghezza: QA)
        Dim Part() As Double                '(9) Partecipazioni modali (lunghezza: QAf)
        Dim MasMod() As Double              '(10) Masse modali (lunghezza: QA)
        Dim Forze(,) As Double              '(7) Forze orizzontali modali nodali (dimensioni: QA x QAf)
        Dim Fsx(,), Fsy(,), Msz(,) As Double '(7) Forze orizzontali modali nodali (dimensioni: QA x QAf)
        Dim Rs(,) As Double
        Dim zita As Double                  'Smorzamento singolo modo
        Dim Rgrec(,) As Double              'Matrice Rgrec
    End Structure

    'Costanti varie
    Public Const NomeProgramma As String = "Tel2016"
    Public Const VersioneProgramma As String = "5.3.k"
    Public Const DataVersione As String = "09.16"
    ''' <summary>
    ''' DefScalaP is a Double, while ScalaPx and ScalaPy are Single. Storing it in either narrows it
    ''' to Single precision.
    ''' </summary>
    Public Const DefScalaP As Double = 0.2                  'Scala degli schemi nella finestra PreProc
    Public Const DefScalaLs As Integer = 100                'Ls in pixels inizialmente nella finestra PreProc
    Public Const nMaxFasta As Integer = 3                   'Numero massimo di cicli nell'analisi a collasso
    ''' <summary>
    ''' CS, N2 and N1 are plain codes 1, 2 and 3, and N2 is below N1. Test against the names, not
    ''' against their order. Bare N1 and N2 mean these constants. The N1() and N2() arrays of
    ''' RisultatiGen and CarSollGen are reached only through an instance, as in RisCorr.N1(i).
    ''' </summary>
    Public Const CS As Integer = 1                          'Nodo Estremo Asta Compressione/Trazione (Interno)
    Public Const N2 As Integer = 2                          'Nodo Estremo Asta Compressione/Trazione (Interno)
    Public Const N1 As Integer = 3                          'Nodo Estremo Asta Compressione/Trazione (Interno)
    Public Const PassoSpoMax As Integer = 100               'Numero max di passi di spostamento dopo i quali si esce dal ciclo
    Public Const MaxSpoLab As Integer = 10000               'Massimo passo di spostamento trovato col metodo della bisezione

    'Dichiarazioni di variabile
    Public Info As InformazioniPerEsecuzione
    ''' <summary>
    ''' Testo is a value type. Assigning one to a local, or passing it ByVal, gives a separate
    ''' NumRighe and RigaCorr, so advancing RigaCorr on the copy leaves the global reader where it
    ''' was. The lines in a() stay shared.
    ''' </summary>
    Public TxtInp, TxtEco, TxtOut, TxtInfo As Testo             'Input travi, echo file, output results, Info
    Public TxtAST, TxtPIL, TxtSPI, TxtSPN, TxtSPO, TxtTRA As Testo
    ''' <summary>
    ''' Reaching an element by index changes it in place, as in TxtAstPO(i).RigaCorr += 1. Reading
    ''' an element into a local and changing that leaves the array untouched. These arrays are
    ''' Nothing until dimensioned.
    ''' </summary>
    Public TxtAstPO(), TxtSpnPO(), TxtSpoPO() As Testo          'Estrarre le reazioni di appoggio delle aste
    Public TelG As TelaioGen
    ''' <summary>
    ''' TelaioGen is a structure, so TelCorr = TelG copies only the counts, the flags and Intest.
    ''' The arrays are not copied: X, N, Car, Ris, FMod and the rest still point to the same
    ''' storage, so writing an element through one variable shows through the other. A ReDim on
    ''' either one gives that variable a new array and detaches it from the other.
    ''' </summary>
    Public TelCorr As TelaioGen                                 'Telaio attualmente elaborato
    Public TelR As TelaioRet                                    'Telaio retto
    Public TelS As TelaioSpa
    ''' <summary>
    ''' The same holds for RisultatiGen. Assigning RisCorr from an element of Ris() or of
    ''' FMod().RMod() copies only Vb. SpAs, M1, CarSoll and the other arrays stay shared with that
    ''' element.
    ''' </summary>
    Public RisCorr As RisultatiGen                              'Risultati attualmente elaborati
    Public Diag As Diagramma
    Public MatCorr As Materiali
    Public SezCorr As Sezioni
    Public DomRes As DominiResistenza
    Public TmpProg As String
    ''' <summary>
    ''' PixW and PixH stay 0 until assigned, so any scale obtained by dividing by them needs them
    ''' set first.
    ''' </summary>
    Public PixW As Integer, PixH As Integer                     'Dimensioni della LayOut

    Public Scala As ParametriScala                              'Scala del telaio e dei diagrammi

    ''' <summary>
    ''' SceltaVis, CurrPO and CurrPasso start at 0. VisualizzaPO, having no initialiser, starts
    ''' False.
    ''' </summary>
    Public SceltaVis As Short = 0
    Public CurrPO As Integer = 0                                'PO in esame
    Public CurrPasso As Integer = 0                             'Passo di riposizionamento
    Public VisualizzaPO As Boolean                              'Vero: l'utente vuole vedere gli spostamenti
End Module
