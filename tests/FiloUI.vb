' I test non girano in parallelo: il programma tiene il suo stato in variabili di modulo.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the tests' window work on one long-lived STA thread, since the program's default form
''' instances (My.Forms) belong to the thread that made them.
''' </summary>
Friend Module FiloUI
    Private ReadOnly Coda As New System.Collections.Concurrent.BlockingCollection(Of Action)
    Private Filo As Thread
    Private ErroreFinestra As Exception

    Sub Esegui(ByVal Azione As Action)
        SyncLock Coda
            If Filo Is Nothing Then
                Filo = New Thread(Sub()
                                      ' un'eccezione in un evento (Paint) fa fallire il test invece di chiudere la finestra
                                      AddHandler Application.ThreadException, Sub(Mittente, Evento) ErroreFinestra = Evento.Exception
                                      For Each Passo As Action In Coda.GetConsumingEnumerable()
                                          Passo()
                                      Next
                                  End Sub)
                Filo.IsBackground = True
                Filo.SetApartmentState(ApartmentState.STA)
                Filo.Start()
            End If
        End SyncLock
        Dim Errore As Exception = Nothing
        Dim Fatto As New ManualResetEventSlim(False)
        Coda.Add(Sub()
                     Try
                         Azione()
                         If ErroreFinestra IsNot Nothing Then Throw ErroreFinestra
                     Catch ex As Exception
                         Errore = ex
                     End Try
                     ErroreFinestra = Nothing
                     Fatto.Set()
                 End Sub)
        Fatto.Wait()
        If Errore IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(Errore).Throw()
    End Sub

    ''' <summary>The program's main window, as the start creates it.</summary>
    Function Principale() As Global.Tel2016.FormBase
        Principale = Global.Tel2016.My.MyProject.Forms.FormBase
        If Not Principale.Visible Then Principale.Show()
        Application.DoEvents()
    End Function

    ''' <summary>Runs a control's painting into a bitmap, since Refresh paints nothing until X has mapped the window.</summary>
    Sub Ridisegna(ByVal Controllo As Control)
        Application.DoEvents()
        Using Immagine As New Drawing.Bitmap(Controllo.Width, Controllo.Height)
            Controllo.DrawToBitmap(Immagine, New Drawing.Rectangle(Drawing.Point.Empty, Immagine.Size))
        End Using
    End Sub

    ''' <summary>Opens a data file and runs File > Esegui calcolo, as a user does.</summary>
    Function ApriECalcola(ByVal Nome As String) As Global.Tel2016.FormBase
        Dim NoDati As Boolean
        ApriECalcola = Principale()
        Global.Tel2016.Definizioni.Info.FI = FileDati(Nome)
        ApriECalcola.ApriFileDati(NoDati)
        Assert.False(NoDati)
        ApriECalcola.MnuEseguiCalcolo.PerformClick()
    End Function

    ''' <summary>Runs Azione while a timer hands each modal window it opens (MsgBox, dialog) to Rispondi.</summary>
    Sub RispondiAiDialoghi(ByVal Azione As Action, ByVal Rispondi As Action(Of Form))
        Dim Orologio As New Windows.Forms.Timer With {.Interval = 200}
        AddHandler Orologio.Tick, Sub()
                                      For Each Finestra As Form In Application.OpenForms.Cast(Of Form).ToList()
                                          If Finestra.Modal And Finestra.Visible Then Rispondi(Finestra)
                                      Next
                                  End Sub
        Orologio.Start()
        Try
            Azione()
        Finally
            Orologio.Dispose()
        End Try
    End Sub

    ''' <summary>Path of a data file copied beside the tests.</summary>
    Function FileDati(ByVal Nome As String) As String
        FileDati = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Dati", Nome)
    End Function
End Module
