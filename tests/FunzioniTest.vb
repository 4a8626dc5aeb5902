Public Class FunzioniTest

    <Fact>
    Sub NumFormat_NeiFormatiDeiChiamanti()
        ' virgola fissa, esponenziale, valore troppo largo per il campo
        Assert.Equal("  3.14", InpOut.NumFormat("###.##", 3.14159))
        Assert.Equal(" 1.2346E+04", InpOut.NumFormat("##.####^^^^", 12345.6))
        Assert.Equal("+++", InpOut.NumFormat("#.#", 12345.6))
    End Sub

End Class
