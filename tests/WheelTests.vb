''' <summary>
''' Runs the wheel selection on the Ruota input and checks that rows come cheapest first, stay
''' within ranges and carry the code TornaSiglaRota builds. Other tests cover a change of material,
''' the second calculation, two series, the no-fit error, the leakage routine and order codes. The
''' two-series test looks rows up in the shared Sel_R matrix that Calcola leaves filled, and feeds
''' them to CalcBox. It therefore relies on the Calcola call just before it.
''' </summary>
Public Class WheelTests

    <Fact>
    Sub Selection_ReturnsWheelsCheapestFirstWithTheirCodes()
        Dim dOut(,) As Double = Nothing, sOut(,) As String = Nothing
        Dim n As Integer = Calcola(Ruota(), dOut, sOut)
        ' A return value below 900 is a row count; NoWheelFits shows 900 or above for an error.
        Assert.InRange(n, 1, 899)
        Dim ns As Integer
        For i = 0 To n - 1
            If i > 0 Then Assert.True(dOut(i, OUTROTAPrezzo) >= dOut(i - 1, OUTROTAPrezzo))
            Assert.InRange(dOut(i, OUTROTA_Diam), 500, 2500)
            Assert.InRange(dOut(i, OUTROTATempAriaRinnovo), -5.0, 22.0)
            Assert.InRange(dOut(i, OUTROTATempAriaEspulsa), -5.0, 22.0)
            Assert.InRange(dOut(i, OUTROTADPrinnovo), 0.1, 200)
            Assert.InRange(dOut(i, OUTROTADPespulsa), 0.1, 200)
            Assert.True(dOut(i, OUTROTAPrezzo) > 0)
            ' Rebuilding the code from fixed options plus the row's diameter, height and width
            ' must give the stored code exactly, once trimmed.
            Assert.Equal(Trim(TornaSiglaRota(GR_ITALIA, MATROTA_AL, dOut(i, OUTROTA_Diam), RPASSO_N, TELAIO_STD, MAT_TEL_ZN, 0,
                                             DU_CONST_RPM, dOut(i, OUTROTA_H), dOut(i, OUTROTA_Larg), 1, 1, 1, 0, 0, POWER_STD, 1,
                                             ROTOR_INTERO, SINGOLO, ns)), sOut(i, 0))
        Next
        Assert.StartsWith("RI AL ", sOut(0, 0))
        Assert.Equal("EURO", sOut(0, OUT_NOME_VALUTA))
    End Sub

    <Fact>
    Sub HygroscopicWheel_MovesMoreMoisture()
        Dim dOut(,) As Double = Nothing, sOut(,) As String = Nothing
        Dim d() As Double = Ruota()
        ' Fixing index 21 at 1500 leaves exactly one row. Switching to MATROTA_AR must raise the
        ' humidity efficiency by more than 20 and change the code to RI AZ.
        d(21) = 1500
        Assert.Equal(1, Calcola(d, dOut, sOut))
        Dim al As Double = dOut(0, OUTROTAUmifEfficiency)
        d(23) = MATROTA_AR
        Assert.Equal(1, Calcola(d, dOut, sOut))
        Assert.True(dOut(0, OUTROTAUmifEfficiency) > al + 20)
        Assert.StartsWith("RI AZ 1500", sOut(0, 0))
    End Sub

    <Fact>
    Sub SecondCalculation_AndTwoSeries()
        Dim dOut(,) As Double = Nothing, sOut(,) As String = Nothing
        Dim d() As Double = Ruota()
        d(38) = 1 : d(72) = GR_INGHILTERRA
        Dim n As Integer = Calcola(d, dOut, sOut)
        ' Keyed by diameter, this holds each single-series price for the two-series check below.
        Dim singolo As New Dictionary(Of Double, Double)
        For i = 0 To n - 1
            singolo(dOut(i, OUTROTA_Diam)) = dOut(i, OUTROTAPrezzo)
            Assert.InRange(dOut(i, SecondOUTROTATempAriaRinnovo), 26.0, 31.99)
            Assert.InRange(dOut(i, SecondOUTROTATempAriaEspulsa), 26.01, 32.0)
            Assert.True(dOut(i, SecondOUTROTADPrinnovo) > 0)
        Next
        d(17) = DUE_SERIE
        n = Calcola(d, dOut, sOut)
        Assert.InRange(n, 1, 899)
        Assert.StartsWith("2 x R", sOut(0, 0))
        Dim rt, rh, et, eh As Double
        For i = 0 To n - 1
            Dim j As Integer = 0
            ' This finds the Sel_R row whose column 25 equals this row's diameter.
            While Sel_R(j, 25) <> dOut(i, OUTROTA_Diam) : j += 1 : End While
            ' The stored efficiencies must equal, to 9 decimals, what CalcBox recomputes from that
            ' Sel_R row.
            Call New CalcBox().AssettoOutEfficienza(j, Sel_R, rt, rh, et, eh)
            Assert.Equal(rt, dOut(i, OUTROTARappTemp), 9)
            Assert.Equal(eh, dOut(i, OUTROTAUmifEfficiency), 9)
            Call New CalcBox().AssettoOutEfficienza_SecondoCalcolo(j, Sel_R, rt, rh, et, eh)
            Assert.Equal(et, dOut(i, SecondOUTROTATempEfficiency), 9)
            Assert.InRange(rt, 0.0, 100.0)
            ' Two wheels, each priced once in the group's currency.
            If singolo.ContainsKey(dOut(i, OUTROTA_Diam)) Then
                ' The price must be within 2 of twice the single price, so 1000 allows 1998 to
                ' 2002. Removing each match and asserting the dictionary is empty requires every
                ' single-series diameter to appear here.
                Assert.InRange(dOut(i, OUTROTAPrezzo), 2 * singolo(dOut(i, OUTROTA_Diam)) - 2, 2 * singolo(dOut(i, OUTROTA_Diam)) + 2)
                singolo.Remove(dOut(i, OUTROTA_Diam))
            End If
        Next
        Assert.Empty(singolo)
    End Sub

    <Fact>
    Sub NoWheelFits()
        Dim dOut(,) As Double = Nothing, sOut(,) As String = Nothing
        Dim d() As Double = Ruota()
        d(14) = 5
        ' Index 14 set to 5 leaves no wheel: the return value is 900 or above and the first code
        ' stays Nothing.
        Assert.True(Calcola(d, dOut, sOut) >= 900)
        Assert.Null(sOut(0, 0))
    End Sub

    <Fact>
    Sub Leakage_GrowsWithPressure_PurgeCutsTransfer()
        Dim box As New CalcBox
        Dim oacf, eatr, oacf2, eatr2 As Double
        box.Calc_OACF_EATR(1500, 5000, 250, 10, 0, oacf, eatr)
        Assert.True(oacf > 1 And eatr > 0)
        ' Doubling the third argument from 250 to 500 raises both outputs. A last argument of 1
        ' instead of 0 lowers eatr.
        box.Calc_OACF_EATR(1500, 5000, 500, 10, 0, oacf2, eatr2)
        Assert.True(oacf2 > oacf And eatr2 > eatr)
        box.Calc_OACF_EATR(1500, 5000, 250, 10, 1, oacf2, eatr2)
        Assert.True(eatr2 < eatr)
    End Sub

    <Fact>
    Sub OrderCode_OfAWheel()
        Dim ns As Integer
        Assert.Equal("RI AL 1500 N 1 TR K 1600-1600 V00", Trim(TornaSiglaRota(GR_ITALIA, MATROTA_AL, 1500, RPASSO_N, TELAIO_STD,
                     MAT_TEL_ZN, 0, DU_CONST_RPM, 1600, 1600, 1, 0, 1, 0, 0, POWER_STD, 1, ROTOR_INTERO, SINGOLO, ns)))
        ' ns comes back equal to the digit after the drive letter in the code: 1 here, 8 below.
        ' The second code is compared untrimmed.
        Assert.Equal(1, ns)
        Assert.Equal("RU AZ 3000 C 8 PE", TornaSiglaRota(GR_INGHILTERRA, MATROTA_AR, 3000, RPASSO_C, NO_TELAIO, MAT_TEL_ZN, 1,
                     DU_NONE, 0, 0, 1, 0, 1, 0, 0, POWER_STD, 1, ROTOR_INTERO, SINGOLO, ns))
        Assert.Equal(8, ns)
    End Sub

End Class
