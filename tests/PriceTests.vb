''' <summary>
''' Checks that Prezzo, given an order code that a selection run wrote, returns the same price
''' Calcola stored for that row, for plates and wheels alike, and that malformed codes give distinct
''' return values. Calcola takes the input array and two arrays passed in as Nothing, fills them,
''' and returns the row count. Prezzo takes a code and the rate array Sconti builds from the same
''' input, and returns the price through its third argument. The last test assigns the shared
''' IPLTCalc and CliePass, which ScontoForDll reads and writes, and sets IPLTCalc back to Nothing at
''' the end.
''' </summary>
Public Class PriceTests

    <Fact>
    Sub PlateCode_PricesToItsSelectionRow()
        Dim d() As Double = Piastra()
        ' The same array d feeds both Calcola and Sconti, so these two settings reach the
        ' selection and the decoder alike.
        d(78) = 0.7 : d(82) = 0.8
        Dim dOut(,) As Double = Nothing, sOut(,) As String = Nothing
        Dim n As Integer = Calcola(d, dOut, sOut)
        Dim prezzati As Integer = 0
        For i = 0 To n - 1
            ' B07 and B14 codes carry a Z after the version, which the decoder does not read.
            If sOut(i, OUT_Descri).Contains(" 1Z") Then Continue For
            Dim p As Double
            Assert.Equal(0, Prezzo(sOut(i, OUT_Descri), Sconti(d, True), p))
            ' The check uses six decimal places, so the two price paths may differ only by
            ' rounding below that.
            Assert.Equal(dOut(i, OUTPrezzo), p, 6)
            prezzati += 1
        Next
        ' Because of the skip above, this makes sure at least three rows were actually priced, so
        ' the loop cannot pass with nothing checked.
        Assert.True(prezzati > 2)
    End Sub

    <Fact>
    Sub WheelCode_PricesToItsSelectionRow_InTheGroupsCurrency()
        Dim d() As Double = Ruota()
        d(75) = 0.9 : d(77) = 0.8
        Dim dOut(,) As Double = Nothing, sOut(,) As String = Nothing
        Dim n As Integer
        Dim p As Double
        ' Each material is written at index 23 and the whole selection is decoded again; wheel
        ' prices must match exactly, with no tolerance. The checks after the loop reuse sOut from
        ' the last run, which is MATROTA_AL.
        For Each materiale In New Integer() {MATROTA_AH, MATROTA_AL}
            d(23) = materiale
            n = Calcola(d, dOut, sOut)
            For i = 0 To n - 1
                Assert.Equal(0, Prezzo(sOut(i, 0), Sconti(d, False), p))
                Assert.Equal(dOut(i, OUTROTAPrezzo), p)
            Next
        Next
        Dim s() As Double = Sconti(d, False)
        ' Only the group field of the rates changes. The price must fall within 1 of the euro
        ' price times 0.86, so a euro price of 1000 allows 859 to 861.
        s(CodGruppo) = GR_INGHILTERRA
        Dim gbp As Double
        Prezzo(sOut(0, 0), s, gbp)
        Assert.InRange(gbp, Math.Round(dOut(0, OUTROTAPrezzo) * 0.86) - 1, Math.Round(dOut(0, OUTROTAPrezzo) * 0.86) + 1)
        Assert.Equal("GBP", NomeValuta(GR_INGHILTERRA))
        Assert.Equal("EURO", NomeValuta(GR_ITALIA))
    End Sub

    <Fact>
    Sub TwoUnitsInParallel_ShareTheFixedLength()
        Dim d() As Double = Piastra()
        d(1) = 12000 : d(2) = -10 : d(7) = 11000
        d(17) = PARALLELO : d(18) = 2 : d(24) = 1000 : d(25) = 1300
        Dim dOut(,) As Double = Nothing, sOut(,) As String = Nothing
        ' Exactly one row comes back. Its code ends in X2 and its total length is 1300, the value
        ' written at index 25.
        Assert.Equal(1, Calcola(d, dOut, sOut))
        Assert.Equal("BI AL 10 N 0650 C 1 AZ CD SC X2", sOut(0, OUT_Descri))
        Assert.Equal(1300, dOut(0, OUTLunghTotale))
        Dim p As Double
        Assert.Equal(0, Prezzo(sOut(0, OUT_Descri), Sconti(d, True), p))
        Assert.Equal(dOut(0, OUTPrezzo), p, 6)
    End Sub

    <Fact>
    Sub CustomerPassword_IsRefused()
        Dim p As Double
        ' With a fourth password argument, Prezzo returns 2 even for a code that decodes. Calcola
        ' returns Err_No_Pasw for both plate and wheel input when that password is the first
        ' element of the string array.
        Assert.Equal(2, Prezzo("BI AL 10 N 0550 C 1 AZ CD SC", New Double(21) {}, p, "CUSTOMER-1"))
        Dim dOut(,) As Double = Nothing, sOut(,) As String = Nothing
        Assert.Equal(Err_No_Pasw, Calcola(Piastra(), dOut, sOut, New String() {"CUSTOMER-1", "0", "", ""}))
        Assert.Equal(Err_No_Pasw, Calcola(Ruota(), dOut, sOut, New String() {"CUSTOMER-1", "0", "", ""}))
    End Sub

    <Fact>
    Sub PlateCode_Decoding()
        Dim s() As Double = Sconti(Piastra(), True)
        Dim base, p As Double
        ' Return values: 0 for a code that decodes, 3 for a cut-short code, 1 for an unknown
        ' material or a value it does not accept in a known field.
        Assert.Equal(0, Prezzo("BI AL 10 N 0550 C 1 AZ CD SC", s, base))
        Assert.Equal(3, Prezzo("BI AL 10 N 05", s, p))
        Assert.Equal(1, Prezzo("BI XX 10 N 0550 C 1 AZ CD SC", s, p))
        Assert.Equal(1, Prezzo("BI AL 11 N 0550 C 1 AZ CD SC", s, p))
        ' Option groups: TV is read and priced, a stray character leaves a remainder of 1.
        Assert.Equal(0, Prezzo("BI AL 10 N 0550 C 1 TV AZ CD SC", s, p))
        Assert.True(p > base)
        Assert.Equal(3, Prezzo("BI AL 10 N 0550 C 1 AZ CD SC Q", s, p))
        ' A seven-character bypass ending adds the bypass; the BS form writes 00 for the shaft.
        Assert.Equal(0, Prezzo("BI AL 10 N 0550 C 1 AZ CD SC ABBP250", s, p))
        Assert.True(p > base)
        Dim bs As Double
        Assert.Equal(0, Prezzo("BI AL 10 N 0550 C 1 AZ CD SC 00BS250", s, bs))
        ' Both bypass spellings must price exactly the same.
        Assert.Equal(p, bs)
    End Sub

    <Fact>
    Sub WheelCode_Decoding()
        Dim s() As Double = Sconti(Ruota(), False)
        Dim base, p As Double
        Assert.Equal(0, Prezzo("RI AL 1400 N 1 TR K 1500-1500 V10", s, base))
        Assert.Equal(3, Prezzo("RI AL 14", s, p))
        ' A non-digit inside the diameter or the sizes gives 3, the same result as a cut-short
        ' code.
        Assert.Equal(3, Prezzo("RI AL 14X0 N 1 TR K 1500-1500 V10", s, p))
        Assert.Equal(3, Prezzo("RI AL 1400 N 1 TR K 15X0-1500 V10", s, p))
        ' The square casing of side diameter + 100 is the default one; another size is priced.
        Assert.Equal(0, Prezzo("RI AL 1400 N 1 TR K 1600-1700 V10", s, p))
        Assert.True(p > base)
        Assert.Equal(0, Prezzo("RI AL 1400 N 1 TR K 1500-1500 V10 MC PP", s, p))
        Assert.True(p > base)
        ' A code that stops after the TN field still decodes, and it prices below the full base
        ' code.
        Assert.Equal(0, Prezzo("RI AL 1400 N 1 TN", s, p))
        Assert.True(p < base)
        ' With no drive letter the sizes and options start one position earlier: priced as drive N.
        Dim senzaLettera As Double
        Assert.Equal(0, Prezzo("RI AL 1400 N 1 TR N 1500-1500 V10 MC PP", s, p))
        Assert.Equal(0, Prezzo("RI AL 1400 N 1 TR 1500-1500 V10 MC PP", s, senzaLettera))
        Assert.Equal(p, senzaLettera)
        ' Position names are also mapped to numbers: H35 gives 253.
        Assert.Equal(253, TornaCodicePosizione("H35"))
    End Sub

    <Fact>
    Sub CustomerRates_FollowSeriesModelAndCustomer()
        IPLTCalc = New PLT_CALCLib.Piastre
        CliePass = New DatiCliente With {.Sc_B_SL1 = 0.8, .Sc_Z_SL1 = 0.7, .Sc_E_SL1 = 0.6, .Sc_E_SL2 = 0.5, .NumeMktArch = 1553}
        ' For SERIE_Z, MOD_B06 takes Sc_B_SL1 and MOD_B07 takes Sc_Z_SL1, and SERIE_E with MOD_B16
        ' takes Sc_E_SL2. With NumeMktArch 1553, ScMo on the shared IPLTCalc becomes 594.
        Assert.Equal(0.8, ScontoForDll(SERIE_Z, MOD_B06))
        Assert.Equal(0.7, ScontoForDll(SERIE_Z, MOD_B07))
        Assert.Equal(0.5, ScontoForDll(SERIE_E, MOD_B16))
        Assert.Equal(594, IPLTCalc.ScMo)
        CliePass.NumeMktArch = 3519
        ' With NumeMktArch 3519 the rate for SERIE_D is 1, and ScMo takes the 3519 itself.
        Assert.Equal(1, ScontoForDll(SERIE_D, 5))
        Assert.Equal(3519, IPLTCalc.ScMo)
        IPLTCalc = Nothing
    End Sub

End Class
