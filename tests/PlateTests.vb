''' <summary>
''' Runs the plate calculation end to end through Helpers.Calcola and checks the returned rows: the
''' order, the limits and the description format in selection, the same row again in verification,
''' error codes for bad limits and bypass choices, summer columns, the log file, the order codes,
''' side panel rules and frost bypass data. The tests share the module state dataInp, so they rely
''' on Helpers turning off parallel runs.
''' </summary>
Public Class PlateTests

    <Fact>
    Sub Selection_ReturnsUnitsCheapestFirstWithinTheLimits()
        Dim dOut(,) As Double = Nothing, sOut(,) As String = Nothing
        Dim n As Integer = Calcola(Piastra(), dOut, sOut)
        Assert.InRange(n, 1, 899)
        For i = 0 To n - 1
            If i > 0 Then Assert.True(dOut(i, OUTPrezzo) >= dOut(i - 1, OUTPrezzo))
            Assert.InRange(dOut(i, OUTTempAriaRinnovo), -5.0, 22.0)
            Assert.InRange(dOut(i, OUTTempAriaEspulsa), -5.0, 22.0)
            Assert.True(dOut(i, OUTRendimento) >= 50)
            Assert.InRange(dOut(i, OUTDPrinnovo), 0.1, 250)
            Assert.InRange(dOut(i, OUTDPespulsa), 0.1, 250)
            ' The description must repeat the inputs: series B, material AL, the model's code, the
            ' total length as four digits and pitch C.
            Assert.StartsWith("BI AL " & SiglaModelloB(dOut(i, OUTkModello)) & " N " & Format(dOut(i, OUTLunghTotale), "0000") & " C ", sOut(i, OUT_Descri))
        Next
        Assert.Equal("EURO", sOut(0, OUT_NOME_VALUTA))
        Assert.Equal("8419.50.80", sOut(0, OUT_TARIFF_NUMBER))
        Assert.False(String.IsNullOrEmpty(sOut(0, OUT_VER_PLT)))
        Assert.False(String.IsNullOrEmpty(sOut(0, OUT_VER_RECUBOX)))
        ' No rows: nothing to order.
        Ordina(dOut, sOut, OUTPrezzo, 0, n)
        Assert.Equal(0, n)
    End Sub

    <Fact>
    Sub Verification_OfASelectedUnit_GivesThatRow()
        ' Series E also takes the cut of the model's name, and its XM models their height.
        For Each serie In New Integer() {SERIE_B, SERIE_E}
            Dim dOut(,) As Double = Nothing, sOut(,) As String = Nothing
            Dim d() As Double = Piastra()
            d(21) = serie
            Dim n As Integer = Calcola(d, dOut, sOut)
            For riga = 0 To n - 1
                ' Each selected row's height and total length go into d(24) and d(25). The rerun
                ' must then be a verification that returns exactly that row, with values equal to
                ' 6 decimals and the same description.
                d(24) = dOut(riga, OUTAltezzaRecup) : d(25) = dOut(riga, OUTLunghTotale)
                Dim vOut(,) As Double = Nothing, vsOut(,) As String = Nothing
                Assert.Equal(1, Calcola(d, vOut, vsOut))
                For Each c In New Integer() {OUTkModello, OUTTempAriaRinnovo, OUTTempAriaEspulsa, OUTDPrinnovo, OUTDPespulsa, OUTPrezzo}
                    Assert.Equal(dOut(riga, c), vOut(0, c), 6)
                Next
                Assert.Equal(sOut(riga, OUT_Descri), vsOut(0, OUT_Descri))
            Next
        Next
    End Sub

    <Fact>
    Sub Selection_ErrorsAndLimits()
        Dim dOut(,) As Double = Nothing, sOut(,) As String = Nothing
        Dim d() As Double = Piastra()
        Dim n As Integer = Calcola(d, dOut, sOut)
        Dim primo As String = sOut(0, OUT_Descri)
        ' Lowering the allowed pressure drop to 60 Pa must either remove rows or change the
        ' cheapest one. Every remaining row must stay within 60 Pa on both sides.
        d(14) = 60
        Dim n2 As Integer = Calcola(d, dOut, sOut)
        Assert.True(n2 < n OrElse sOut(0, OUT_Descri) <> primo)
        For i = 0 To n2 - 1
            Assert.True(dOut(i, OUTDPrinnovo) <= 60 And dOut(i, OUTDPespulsa) <= 60)
        Next
        ' Zero is refused with an input error instead of being taken as no limit.
        d(14) = 0
        Assert.Equal(Errinput_DeltaPmax, Calcola(d, dOut, sOut))
        d = Piastra()
        ' A 250 mm bypass is refused at temperature range TEMP_V and accepted at TEMP_D. The
        ' accepted bypass shows at the end of the description.
        d(39) = BP_BP : d(40) = 250 : d(41) = 1 : d(22) = TEMP_V
        Assert.Equal(Err_BP_EXP_Plastic, Calcola(d, dOut, sOut))
        d(22) = TEMP_D
        Assert.InRange(Calcola(d, dOut, sOut), 1, 899)
        Assert.EndsWith(" SC ABBP250", sOut(0, OUT_Descri))
    End Sub

    <Fact>
    Sub Verification_OfAnUnknownHeight_IsASelection()
        Dim d() As Double = Piastra()
        ' 777 mm matches no model height, so the run falls back to a selection with several rows.
        ' SeleVeri reports the reason, including that height.
        d(24) = 777 : d(25) = 1200
        Dim dOut(,) As Double = Nothing, sOut(,) As String = Nothing
        Assert.True(Calcola(d, dOut, sOut) > 1)
        Dim sError As String = ""
        Assert.Equal(SELEZIONE, SeleVeri(sError))
        Assert.Contains("777", sError)
    End Sub

    <Fact>
    Sub SecondCalculation_FillsTheSummerColumns()
        Dim d() As Double = Piastra()
        ' d(49) asks for a second calculation on the summer inputs (32 °C fresh, 26 °C exhaust).
        ' Its outlets must stay between those two temperatures while the winter columns keep the
        ' -5..22 range.
        d(49) = 1
        Dim dOut(,) As Double = Nothing, sOut(,) As String = Nothing
        Dim n As Integer = Calcola(d, dOut, sOut)
        For i = 0 To n - 1
            Assert.InRange(dOut(i, SecondOUTTempAriaRinnovo), 26.0, 31.99)
            Assert.InRange(dOut(i, SecondOUTTempAriaEspulsa), 26.01, 32.0)
            Assert.True(dOut(i, SecondOUTDPrinnovo) > 0)
            Assert.InRange(dOut(i, OUTTempAriaRinnovo), -5.0, 22.0)
        Next
    End Sub

    <Fact>
    Sub LogFolder_GetsTheRows()
        Dim cartella As String = IO.Path.Combine(IO.Path.GetTempPath(), "recubox-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(cartella)
        Dim dOut(,) As Double = Nothing, sOut(,) As String = Nothing
        ' sInp(1)="1" with a folder in sInp(3) asks for RecuBox.log there. The test expects the
        ' result count and the last row's description in it, so it uses a fresh temp folder and
        ' deletes it afterwards.
        Dim n As Integer = Calcola(Piastra(), dOut, sOut, New String() {MKT, "1", "", cartella})
        Dim testo As String = IO.File.ReadAllText(IO.Path.Combine(cartella, "RecuBox.log"))
        Assert.Contains("results: " & n, testo)
        Assert.Contains(sOut(n - 1, OUT_Descri), testo)
        IO.Directory.Delete(cartella, True)
    End Sub

    <Fact>
    Sub OrderCode_OfAPlateUnit()
        ' dataInp is shared between tests, so its TestH2O is set before the order code is built.
        dataInp.TestH2O = 0
        Assert.Equal("BI AL 07 N 1200 C 1Z TV AZ CD CS SC BBBP250",
                     TornaSiglaRecuperatore(0, SINGOLO, SERIE_B, GR_ITALIA, MATE_AL, MOD_B07, TEMP_N, 1200, PASSO_C, 1, 1,
                                            OP_SI, OP_NO, OP_NO, "AZ", OP_NO, OP_SI, OP_NO, 1, BP_BP, 250, POS_PB,
                                            P_QUADRO, SPORG_P100, DIA_12, ALLUMINIO, 30, 0))
        ' Above B06 with pitch R the unit is written as series A with pitch C.
        Assert.Equal("AU AC 08 D 0900 C 1 AE SC", TornaSiglaRecuperatore(0, SINGOLO, SERIE_B, GR_INGHILTERRA, MATE_AC, MOD_B08, TEMP_D,
                     900, PASSO_R, 1, 1, 0, 0, 0, "AE", 0, 0, 0, 1, NO_BP, 0, 0, 0, 0, 0, 0, 30, 0))
    End Sub

    <Fact>
    Sub SeriesZ_AndSidePanel_Rules()
        ' A B06 counts as series Z only with some pitches, such as LL, while B07 and above always
        ' count as series Z.
        Assert.False(Is_SerieZ(MOD_B05, PASSO_C, 0))
        Assert.False(Is_SerieZ(MOD_B06, PASSO_C, 0))
        Assert.True(Is_SerieZ(MOD_B06, PASSO_LL, 0))
        Assert.True(Is_SerieZ(MOD_B07, PASSO_C, 0))
        ' Replaces the shared inputs with option AE on. Setting the sealing code for AF then
        ' changes the defined side from AE to AF, and AF survives a request for AZ on a B07.
        dataInp = New DatiInput With {.OpzAE = OP_SI}
        Assert.Equal(k_FIANCO_AE, FiancoDefinito())
        Assert.Equal(1, AdeguoCodiceSigillatura(k_FIANCO_AF, 0))
        Assert.Equal(k_FIANCO_AF, FiancoDefinito())
        Assert.Equal(k_FIANCO_AF, AdeguaFianco(FiancoDefinito(), k_FIANCO_AZ, SERIE_B, MOD_B07))
        Assert.Equal("AF", SiglaFianco(SERIE_B, k_FIANCO_AF))
    End Sub

    <Fact>
    Sub FrostingUnits_GetTheBypassShareThatKeepsThemClear()
        Dim d() As Double = Piastra()
        ' At -25 °C fresh air with 60 % exhaust humidity, at least one row must frost. Frosting
        ' rows need a bypass share strictly inside 0..100 and a mixed temperature between the
        ' fresh inlet and the fresh outlet. Rows that do not frost must report no bypass share.
        d(2) = -25 : d(9) = 60
        Dim dOut(,) As Double = Nothing, sOut(,) As String = Nothing
        Dim n As Integer = Calcola(d, dOut, sOut)
        Dim gelo As Integer = 0
        For i = 0 To n - 1
            If dOut(i, OutPercSupBrinEspulsa) > 0 Then
                gelo += 1
                Assert.InRange(dOut(i, OUTnoFrostQBP), 0.1, 99.9)
                Assert.InRange(dOut(i, OUTnoFrostMixTemp), -25.0, dOut(i, OUTTempAriaRinnovo))
            Else
                Assert.Equal(0, dOut(i, OUTnoFrostQBP))
            End If
        Next
        Assert.True(gelo > 0)
    End Sub

End Class
