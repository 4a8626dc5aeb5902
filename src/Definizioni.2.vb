Module Definizioni

    ' ___Struttura delle variabili d'archivio

    Structure Testo ' archivio a listeda 
        ''' <summary>
        ''' Lines sit in a(1) to a(NumRighe); RigaCorr counts lines already read.
        ''' </summary>
        Public a As String()
        Public NumRighe As Integer
        Public RigaCorr As Integer
    End Structure

    ' Archivi di input e di output
    Public TxtInp As Testo, TxtOut As Testo

End Module
