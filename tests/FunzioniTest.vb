''' <summary>
''' Checks InpOut.NumFormat against the picture strings its callers pass: '#' for digit places, '.'
''' for the point, '^^^^' for an exponent, and '+++' when the value is too wide for the field. It
''' also checks that an Italian culture still yields a '.' decimal point.
''' </summary>
Public Class FunzioniTest

    <Fact>
    Sub NumFormat_NeiFormatiDeiChiamanti()
        ' virgola fissa, esponenziale, valore troppo largo per il campo
        Assert.Equal("  3.14", InpOut.NumFormat("###.##", 3.14159))
        Assert.Equal(" 1.2346E+04", InpOut.NumFormat("##.####^^^^", 12345.6))
        Assert.Equal("+++", InpOut.NumFormat("#.#", 12345.6))
        ' lo zero in esponenziale ha esponente 0
        Assert.Equal(" 0.0000E-00", InpOut.NumFormat("##.####^^^^", 0))
    End Sub

    <Fact>
    Sub NumFormat_ConLaVirgolaDecimaleDellaCultura()
        Dim Cultura = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("it-IT")
        Try
            Assert.Equal("  3.14", InpOut.NumFormat("###.##", 3.14159))
            Assert.Equal(" 1.2346E+04", InpOut.NumFormat("##.####^^^^", 12345.6))
        Finally
            Thread.CurrentThread.CurrentCulture = Cultura
        End Try
    End Sub

End Class
