''' <summary>
''' Covers helpers outside selection: the galvavan code of one matrix row, the certification strings
''' per group, the AHRI result read from the shared dataInp, the bounds of Check_AHRI, two moist-air
''' functions, and country-code mapping. TornaAHRI takes no arguments and reads dataInp, so the AHRI
''' test edits that object step by step. Each of its assertions depends on the edits made before it.
''' </summary>
Public Class ServiceTests

    <Fact>
    Sub GalvavanCode_OfARow()
        Dim m(1, 19) As Double
        ' The row index 1 is passed to the function, and row 0 of the matrix stays all zeros.
        Dim riga() As Double = {1, 2, 2, 5, 6, 7, 8, 9, 3, 49, 4, 50, 2, 51, 52, 53, 1, 3, 2, 1}
        For k = 0 To 19 : m(1, k) = riga(k) : Next
        Assert.Equal("RRU-K-E5-6/7/8-9-E3/1-ID2-PS-S3-R4-T5-DGR-CPG", TornaSiglaRotaGalvavan(1, m))
        ' Changing entries 0 and 2 turns the prefix into RRX-K-B, and entry 9 set to 65 leaves
        ' nothing between E3/ and -ID.
        m(1, 0) = 7 : m(1, 2) = 1 : m(1, 9) = 65
        Assert.StartsWith("RRX-K-B5-", TornaSiglaRotaGalvavan(1, m))
        Assert.Contains("E3/-ID", TornaSiglaRotaGalvavan(1, m))
    End Sub

    <Fact>
    Sub CertificationString_WithAndWithoutAhriAndHy()
        ' GR_INGHILTERRA with k_FIANCO_AZ gives GBP, adds HY_REC_P and appends the AHRI tag passed
        ' in. An empty tag adds nothing after TUV.
        Assert.Equal("{""currency"": ""GBP"", ""certifications"": ""EUROVENTT_AAHE,TUV,HY_REC_P,AHRI1""}",
                     TornaStringaComposta(GR_INGHILTERRA, OP_NO, k_FIANCO_AZ, TEMP_N, "AHRI1"))
        Assert.Equal("{""currency"": ""EUR"", ""certifications"": ""EUROVENTT_AAHE,TUV""}",
                     TornaStringaComposta(GR_ITALIA, OP_NO, k_FIANCO_AE, TEMP_N, ""))
        ' With OP_SI and TEMP_D, HY_REC_P is absent.
        Assert.DoesNotContain("HY_REC_P", TornaStringaComposta(GR_ITALIA, OP_SI, k_FIANCO_AZ, TEMP_D, ""))
        Assert.Equal("{""currency"": ""CHF"", ""certifications"": ""EUROVENT_AARE,TUV,AHRI2""}",
                     TornaStringaCompostaRota(GR_SVIZZERA, "AHRI2"))
    End Sub

    <Fact>
    Sub Ahri_InsideAndOutsideTheLimits()
        dataInp = New DatiInput With {.UtenteUsa = 0, .PortataAriaRinnovoStd = 5000, .PortataAriaEspulsaStd = 5000,
            .TempAriaRinnovoIN = 30, .UmidRelRinnovoIN = 40, .TempAriaEspulsaIN = 22, .UmidRelEspulsaIN = 40, .iPmmHg = 760,
            .SecondPortataAriaRinnovo = 5000, .SecondPortataAriaEspulsa = 5000, .SecondTempAriaRinnovoIN = -5,
            .SecondUmidRelRinnovoIN = 80, .SecondTempAriaEspulsaIN = 22, .SecondUmidRelEspulsaIN = 40}
        ' With UtenteUsa at 0 the result is empty. Setting it to 1 makes the same air data
        ' classify as AHRI1.
        Assert.Equal("", TornaAHRI())
        dataInp.UtenteUsa = 1
        Assert.Equal("AHRI1", TornaAHRI())
        dataInp.TempAriaRinnovoIN = -5
        Assert.Equal("AHRI2", TornaAHRI())
        ' The first calculation fails, so the second one decides.
        dataInp.SecondTempAriaRinnovoIN = 32 : dataInp.SecondUmidRelRinnovoIN = 40
        Assert.Equal("AHRI1", TornaAHRI())
        ' Flows of 3000 against 5000 give a ratio of 0.6, or 1.67 taken the other way. Both lie
        ' outside the 0.8 to 1.25 that Check_AHRI accepts, so AHRI2 results.
        dataInp.PortataAriaEspulsaStd = 3000
        dataInp.SecondPortataAriaEspulsa = 3000
        Assert.Equal("AHRI2", TornaAHRI())
    End Sub

    <Fact>
    Sub CheckAhri_Bounds()
        ' Limits: the first argument passes at 1.67 and fails at 1.66, the second passes up to 95,
        ' and the third-to-fourth ratio passes from 0.8 to 1.25 (1250 and 800 pass, 1260 and 790
        ' fail).
        Assert.True(Check_AHRI(1.67, 50, 1000, 1000, 760))
        Assert.False(Check_AHRI(1.66, 50, 1000, 1000, 760))
        Assert.True(Check_AHRI(20, 95, 1000, 1000, 760))
        Assert.False(Check_AHRI(20, 95.1, 1000, 1000, 760))
        Assert.True(Check_AHRI(20, 50, 1250, 1000, 760))
        Assert.False(Check_AHRI(20, 50, 1260, 1000, 760))
        Assert.True(Check_AHRI(20, 50, 800, 1000, 760))
        Assert.False(Check_AHRI(20, 50, 790, 1000, 760))
        Assert.False(Check_AHRI(35, 60, 1000, 1000, 760))
        Assert.False(Check_AHRI(5, 10, 1000, 1000, 760))
    End Sub

    <Fact>
    Sub WetBulb_OfKnownAir()
        ' 25 °C and 50 % at sea level have a wet bulb of about 17.9 °C.
        Dim x As Double = B_Calc_X(1, 25, 0.5)
        Assert.InRange(x, 0.0097, 0.0101)
        ' The first result goes into B_EntalpiaX, and that value into B_WBdaUR.
        Assert.InRange(B_WBdaUR(1, 25, B_EntalpiaX(25, x)), 17.5, 18.3)
    End Sub

    <Fact>
    Sub CountryCodes()
        Assert.Equal(COD_FOR_AHRI, TornaCodCountry("1", "244"))
        Assert.Equal(COD_FOR_AHRI, TornaCodCountry("2", "39"))
        Assert.Equal(0, TornaCodCountry("1", "39"))
        ' A Nothing first argument returns 0 rather than failing.
        Assert.Equal(0, TornaCodCountry(Nothing, "244"))
    End Sub

End Class
