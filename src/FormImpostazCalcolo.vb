''' <summary>
''' Lets the user view and change the calculation settings held in the shared Definizioni.Info
''' object. On load, each setting is copied into a check box, a radio-button pair or a text box.
''' Clicking OK writes every control back into the same shared object and closes the form. Cancel
''' only closes, so edits never reach the settings.
''' </summary>
Public Class FormImpostazCalcolo

    ''' <summary>
    ''' OutMod is shown as a percentage: a stored 0.9 becomes Str(90) = " 90", and Trim drops the
    ''' leading space to leave "90".
    ''' </summary>
    Private Sub FormImpostazCalcolo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Check boxes

        If Definizioni.Info.DefEst = True Then
            ChkDefEst.CheckState = CheckState.Checked
        Else
            ChkDefEst.CheckState = CheckState.Unchecked
        End If

        If Definizioni.Info.DefTag = True Then
            ChkDefTag.CheckState = CheckState.Checked
        Else
            ChkDefTag.CheckState = CheckState.Unchecked
        End If

        If Definizioni.Info.NoRotImp = True Then
            ChkNoRotaz.CheckState = CheckState.Checked
        Else
            ChkNoRotaz.CheckState = CheckState.Unchecked
        End If

        ' Gruppo radio button SistInt

        BtnSI.Checked = Definizioni.Info.SistInt
        ' Each radio pair gets opposite states so exactly one is selected; SistInt True selects
        ' BtnSI.
        BtnST.Checked = Not Definizioni.Info.SistInt

        ' Frame output
        If Definizioni.Info.CalcRig = True Then
            ChkStampaRig.CheckState = CheckState.Checked
        Else
            ChkStampaRig.CheckState = CheckState.Unchecked
        End If

        ' Frame sovrapposizione effetti

        BtnCQC.Checked = Definizioni.Info.SovrCQC
        ' SovrCQC True selects BtnCQC, False selects BtnSRSS, and OK stores only BtnCQC's state.
        BtnSRSS.Checked = Not Definizioni.Info.SovrCQC

        ' Frame analisi modale
        TxtOutMod.Text = Trim(Str(Definizioni.Info.OutMod * 100))

    End Sub

    ' Uscita dalla form cliccando ok
    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOk.Click
        ' Check boxes

        If ChkDefEst.CheckState = CheckState.Checked Then
            Definizioni.Info.DefEst = True
        Else
            Definizioni.Info.DefEst = False
        End If

        If ChkDefTag.CheckState = CheckState.Checked Then
            Definizioni.Info.DefTag = True
        Else
            Definizioni.Info.DefTag = False
        End If

        If ChkNoRotaz.CheckState = CheckState.Checked Then
            Definizioni.Info.NoRotImp = True
        Else
            Definizioni.Info.NoRotImp = False
        End If

        ' Gruppo radio button SistInt 

        Definizioni.Info.SistInt = BtnSI.Checked

        ' Frame output
        If ChkStampaRig.CheckState = CheckState.Checked Then
            Definizioni.Info.CalcRig = True
        Else
            Definizioni.Info.CalcRig = False
        End If

        ' Frame sovrapposizione effetti

        Definizioni.Info.SovrCQC = BtnCQC.Checked

        ' Frame analisi modale

        Definizioni.Info.OutMod = Val(TxtOutMod.Text) / 100

        ' Just before this, Val reads the leading number of the text and divides by 100, so "90"
        ' stores 0.9 and text with no leading number stores 0.
        Me.Close()

    End Sub

    ''' <summary>
    ''' Settings change only in BtnOk_Click, so closing here keeps the loaded values.
    ''' </summary>
    Private Sub BtnAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAnnulla.Click
        Me.Close()
    End Sub
End Class
