''' <summary>
''' Helpers of the plate calculation: input checks, selection or verification, side panels,
''' second calculation, log and the figures AssettoOut adds to the library's results.
''' </summary>
Module ModPiastre

    ''' <summary>
    ''' Asks the password service for the customer of dataInp.Password.
    ''' </summary>
    Function VerificaPassword() As Boolean
        CliePass = New DatiCliente
        VerificaPassword = RitornoRecord(dataInp.Password)
    End Function

    ''' <summary>
    ''' Checks a customer's inputs; on failure codice gets Err_No_Calc.
    ''' </summary>
    Function ControlloInput(ByVal tipo As Integer, ByRef codice As Integer) As Boolean
        Dim ok As Boolean = True
        If dataInp.PortataAriaRinnovoStd <= 0 Or dataInp.PortataAriaEspulsaStd <= 0 Then ok = False
        If dataInp.UmidRelRinnovoIN < 0 Or dataInp.UmidRelRinnovoIN > 100 Then ok = False
        If dataInp.UmidRelEspulsaIN < 0 Or dataInp.UmidRelEspulsaIN > 100 Then ok = False
        If tipo = CALC_PIASTRE And (dataInp.Serie = 0 Or dataInp.materiale = 0 Or dataInp.Passo = 0) Then ok = False
        If Not ok Then codice = Err_No_Calc
        ControlloInput = ok
    End Function

    ''' <summary>
    ''' A fixed length (dInp(25) above 0) asks for the verification of the model that dInp(24)
    ''' names by its height; otherwise a selection, where a negative dInp(25) limits the length.
    ''' </summary>
    Function SeleVeri(ByRef sError As String) As Integer
        SeleVeri = SELEZIONE
        If dataInp.LunghezzaEsterna > 0 Then
            If TornoModelloFissato() = 0 Then
                sError = "No model of this series has the height " & dataInp.AltezzaEsterna & " mm"
            Else
                SeleVeri = VERIFICA
            End If
        End If
    End Function

    ''' <summary>
    ''' Model of the chosen series whose nominal height (the size in its name: "07" 700 mm, "75"
    ''' 750 mm) equals dInp(24); 0 when none does. A series E model has the height of the B model
    ''' whose code it reuses (12XM is B16, 1600 mm), not the one its name starts with.
    ''' </summary>
    Function TornoModelloFissato() As Integer
        Dim k As Integer
        Dim n As Double
        TornoModelloFissato = 0
        For k = 1 To MOD_B24
            n = Val(Left(SiglaModello(dataInp.Serie, dataInp.materiale, k, 0), 2))
            If dataInp.Serie = SERIE_E And n > 0 Then n = Val(SiglaModelloB(k))
            If n > 30 Then n = n * 10 Else n = n * 100
            If n > 0 And n = dataInp.AltezzaEsterna Then
                TornoModelloFissato = k
                Exit For
            End If
        Next
    End Function

    ''' <summary>
    ''' Cut of the fixed series E model: the one its name carries at the standard cut (230 for
    ''' the XM models, 134 for the others).
    ''' </summary>
    Function TornoTaglio_SerieE() As Double
        TornoTaglio_SerieE = DefiniscoTipoTaglio(SiglaModelloE(dataInp.iModelloScelto, 134))
    End Function

    ''' <summary>
    ''' B models computed as series Z: above B06, and B06 with pitch L, LL or LLL.
    ''' </summary>
    Function Is_SerieZ(ByVal kModello As Integer, ByVal kPasso As Integer, ByVal Modulari As Integer) As Boolean
        Is_SerieZ = TornakSerie_PLT("B", SiglaModelloB(kModello), kPasso) = SERIE_Z
    End Function

    ''' <summary>
    ''' Side panel asked for: dInp(27) first, then the AZ, AR, AE, AF options; 0 leaves the
    ''' choice to the library.
    ''' </summary>
    Function FiancoDefinito() As Integer
        FiancoDefinito = 0
        If dataInp.FiancoScelto > 0 Then
            FiancoDefinito = dataInp.FiancoScelto
        ElseIf dataInp.OpzAZ = OP_SI Then
            FiancoDefinito = k_FIANCO_AZ
        ElseIf dataInp.OpzAR = OP_SI Then
            FiancoDefinito = k_FIANCO_AR
        ElseIf dataInp.OpzAE = OP_SI Then
            FiancoDefinito = k_FIANCO_AE
        ElseIf dataInp.OpzAF = OP_SI Then
            FiancoDefinito = k_FIANCO_AF
        End If
    End Function

    ''' <summary>
    ''' Keeps the side panel of dInp(27) and gives the sealing code for it: AE and AF panels
    ''' have no sealing of their own, so SM (0) there becomes SC (1).
    ''' </summary>
    Function AdeguoCodiceSigillatura(ByVal iFianco As Integer, ByVal iSigillatura As Integer) As Integer
        dataInp.FiancoScelto = iFianco
        AdeguoCodiceSigillatura = iSigillatura
        If iSigillatura = 0 And iFianco >= k_FIANCO_AE Then AdeguoCodiceSigillatura = 1
    End Function

    ''' <summary>
    ''' A shaft combination that gives no letter falls back to a square shaft of 100 mm in
    ''' position A.
    ''' </summary>
    Sub SceltaOpzioniAlbero(ByVal Sezione As Integer, ByVal Diametro As Integer, ByVal Sporgenza As Integer)
        If TornoIndex_CarAlbero(Sezione, Diametro, Sporgenza) = 0 Then
            dataInp.SezioneAlbero = P_QUADRO
            dataInp.DiametroAlbero = DIA_12
            dataInp.SporgenzaAlbero = SPORG_P100
        End If
        If dataInp.PosizioneAlbero = 0 Then dataInp.PosizioneAlbero = POS_PA
    End Sub

    Function checkGeo_ForCalcPia(ByRef NumeroRemixApp As Integer) As Boolean
        NumeroRemixApp = Math.Max(1, dataInp.NumeroApparecchiInSerie)
        checkGeo_ForCalcPia = dataInp.iModelloScelto > 0 And dataInp.LunghezzaScelta > 0 And dataInp.LunghezzaScelta <= 12000
    End Function

    ''' <summary>
    ''' The bypass must leave room for plates in the fixed length.
    ''' </summary>
    Function VerificaLunghezzaBypass(ByRef sMsg As String) As Integer
        VerificaLunghezzaBypass = 0
        If dataInp.TipoByPass > NO_BP Then
            If dataInp.LunghezzaByPass <= 0 Or dataInp.LunghezzaByPass >= dataInp.LunghezzaScelta Then
                sMsg = "Bypass length " & dataInp.LunghezzaByPass & " does not fit in " & dataInp.LunghezzaScelta & " mm"
                VerificaLunghezzaBypass = Err_Lung_Bp
            End If
        End If
    End Function

    ''' <summary>
    ''' True for a bypass on the exhaust side (dInp(41) = 1).
    ''' </summary>
    Function Check_SerraLatoEspulsa() As Boolean
        Check_SerraLatoEspulsa = dataInp.TipoByPass > NO_BP And dataInp.LatoBypass = 1
    End Function

    Function GoSecondoCalcolo(ByVal NumeroRemixApp As Integer) As Boolean
        GoSecondoCalcolo = dataInp.NoCalSecond = 1
    End Function

    ''' <summary>
    ''' Verifies each result's unit at the second conditions. Rows are done last to first, so the
    ''' library is left on row 0's unit.
    ''' </summary>
    Sub RicalcoloEstate(ByVal NumRis As Integer, ByRef dOut(,) As Double)
        Dim i As Integer
        Dim Qar, Qae As Double
        AdeguoPortataStd(SECONDO_CALCOLO, dataInp.iPmmHg, Qar, Qae)
        IPLTCalc.PortataAriaRinnovo = Qar
        IPLTCalc.PortataAriaEspulsa = Qae
        IPLTCalc.TempInAriaRinnovo = dataInp.SecondTempAriaRinnovoIN
        IPLTCalc.UmidRelRinnovoIN = dataInp.SecondUmidRelRinnovoIN
        IPLTCalc.TempInAriaEspulsa = dataInp.SecondTempAriaEspulsaIN
        IPLTCalc.UmidRelEspulsaIn = dataInp.SecondUmidRelEspulsaIN
        IPLTCalc.SelezioneVerifica = VERIFICA
        IPLTCalc.TipoLunghezzaScelta = LUNG_EXT
        IPLTCalc.MaxPerditaCaricoAmmessa = 0
        IPLTCalc.RendimentoMinimo = 0
        IPLTCalc.LimiteLunghezzaEsterna = 0
        IPLTCalc.LimiteAltezzaRecuperatore = 0
        For i = NumRis - 1 To 0 Step -1
            IPLTCalc.SerieScelta = dOut(i, OUTCodSerie)
            IPLTCalc.ModelloScelto = dOut(i, OUTkModello)
            IPLTCalc.CodiceDelPassoScelto = dOut(i, OUTCodSpacing)
            If IPLTCalc.SerieScelta = SERIE_B AndAlso Is_SerieZ(IPLTCalc.ModelloScelto, IPLTCalc.CodiceDelPassoScelto, 0) Then
                IPLTCalc.SerieScelta = SERIE_Z
            End If
            IPLTCalc.LunghezzaScelta = dOut(i, OUTLunghTotale)
            If IPLTCalc.Selezione() = 1 Then
                dOut(i, SecondOUTTempAriaEspulsa) = IPLTCalc.TempEspulsaOut(0)
                dOut(i, SecondOUTUmidRelEspulsa) = IPLTCalc.UReEspulsaOut(0)
                dOut(i, SecondOUTTempAriaRinnovo) = IPLTCalc.TempRinnovoOut(0)
                dOut(i, SecondOUTUmidRelRinnovo) = IPLTCalc.UReRinnovoOut(0)
                dOut(i, SecondOUTDPespulsa) = IPLTCalc.DPaEspulsa(0)
                dOut(i, SecondOUTDPrinnovo) = IPLTCalc.DPaRinnovo(0)
                dOut(i, SecondOUTPotenza) = IPLTCalc.Potenza(0)
                dOut(i, SecondOUTRendimento) = IPLTCalc.Rendimento(0)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Appends the results to RecuBox.log in the log folder.
    ''' </summary>
    Sub ScrivoLog(ByVal NumRis As Integer, ByVal dOut(,) As Double, ByVal sOut(,) As String)
        Dim i As Integer
        Using sw As New IO.StreamWriter(IO.Path.Combine(Data_Dir_Log, "RecuBox.log"), True)
            sw.WriteLine(Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & dataInp.Password & " results: " & NumRis)
            If NumRis < 900 Then
                For i = 0 To NumRis - 1
                    sw.WriteLine(sOut(i, OUT_Descri) & "; price " & dOut(i, OUTPrezzo) & "; supply " & _
                                 dOut(i, OUTTempAriaRinnovo) & " C; exhaust " & dOut(i, OUTTempAriaEspulsa) & _
                                 " C; DP " & dOut(i, OUTDPrinnovo) & "/" & dOut(i, OUTDPespulsa) & " Pa")
                Next
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Customer-specific price list, by the rule ScontoForDll applies.
    ''' </summary>
    Sub ScontiDedicati(ByVal CodiceCliente As Integer)
        Dim d_sc(InfoCalc) As Double
        d_sc(Cod_clie) = CodiceCliente
        ScontoForDll_Clie(0, 0, d_sc)
    End Sub

    Function AdeguaFianco(ByVal kFianco As Integer, ByVal FiancoSelected As Integer, ByVal kSerie As Integer, ByVal kModello As Integer) As Integer
        AdeguaFianco = FiancoSelected
        If kFianco > 0 Then AdeguaFianco = kFianco
    End Function

    Function SiglaFianco(ByVal kSerie As Integer, ByVal kFianco As Integer) As String
        Select Case kFianco
            Case k_FIANCO_AZ
                SiglaFianco = "AZ"
            Case k_FIANCO_AR
                SiglaFianco = "AR"
            Case k_FIANCO_AE
                SiglaFianco = "AE"
            Case k_FIANCO_AF
                SiglaFianco = "AF"
            Case Else
                SiglaFianco = ""
        End Select
    End Function

    ''' <summary>
    ''' Height of the damper above the unit: the bypass opening plus its 40 mm frame.
    ''' </summary>
    Function QuotaV() As Double
        QuotaV = dataInp.LunghezzaByPass + 40
    End Function

    ''' <summary>
    ''' Differential pressure allowed, rounded down to 10 Pa.
    ''' </summary>
    Function TornaDP_Massima(ByVal PressMax As Double) As Double
        TornaDP_Massima = Round_PerDifetto(PressMax / 10) * 10
    End Function

    ''' <summary>
    ''' Delivery time in working days.
    ''' </summary>
    Function TempoConsegna(ByVal kSerie As Integer) As Double
        Select Case kSerie
            Case SERIE_B, SERIE_A
                TempoConsegna = 15
            Case SERIE_F, SERIE_Z
                TempoConsegna = 20
            Case Else
                TempoConsegna = 30
        End Select
    End Function

    ''' <summary>
    ''' Gross weight: the unit on a pallet of its footprint (25 kg/m2 plus 10 kg).
    ''' </summary>
    Function calc_PesoLordo(ByVal Peso As Double, ByVal Diagonale As Double, ByVal Lunghezza As Double) As Double
        calc_PesoLordo = Math.Round(Peso + 25 * Diagonale / 1000 * Lunghezza / 1000 + 10, 1)
    End Function

    ''' <summary>
    ''' One damper actuator per unit, two above 1500 mm; none without bypass.
    ''' </summary>
    Function NrAttuatori(ByVal Diagonale As Double, ByVal NumRecu As Integer, ByVal kSerie As Integer) As Integer
        NrAttuatori = 0
        If dataInp.TipoByPass > NO_BP Then
            NrAttuatori = Math.Max(1, NumRecu)
            If Diagonale > 1500 Then NrAttuatori = NrAttuatori * 2
        End If
    End Function

    ''' <summary>
    ''' Damper torque, 4 Nm per m2 of damper, as the next standard actuator (5, 10, 20, 40 Nm).
    ''' </summary>
    Function ValoreTorque(ByVal Diagonale As Double, ByVal Lunghezza As Double, ByVal kSerie As Integer) As Double
        Dim Nm As Double
        ValoreTorque = 0
        If dataInp.TipoByPass > NO_BP Then
            Nm = 4 * Diagonale / 1000 * Lunghezza / 1000
            For Each t As Double In New Double() {5, 10, 20, 40}
                ValoreTorque = t
                If Nm <= t Then Exit For
            Next
        End If
    End Function

    ''' <summary>
    ''' Share of fresh air (%) sent through the bypass so that the exhaust leaves the plates at
    ''' 0 °C, and the supply temperature after mixing.
    ''' </summary>
    Function SetNoFrostQBP(ByVal i As Integer, ByVal kSerie As Integer, ByVal kModello As Integer, _
                           ByVal kPasso As Integer, ByVal LunghezzaAlettata As Double, ByRef TempMix As Double) As Double
        Dim eta, Tr, Te, f As Double
        eta = IPLTCalc.EtaDry(i) / 100
        Tr = dataInp.TempAriaRinnovoIN
        Te = dataInp.TempAriaEspulsaIN
        f = 1
        If eta > 0 And Te > Tr Then f = Math.Max(0, Math.Min(1, Te / (eta * (Te - Tr))))
        TempMix = Tr + f * eta * (Te - Tr)
        SetNoFrostQBP = Math.Round((1 - f) * 100, 1)
    End Function

End Module
