' STAND-IN for the plate calculation library (PLT_CALCLib.Piastre, a COM component in the real
' product, not available here). A plain engine written from RecuBox's calls, not the library's
' physics: a table of model sizes per series, lengths in DeltaLungh steps, a cross-flow
' effectiveness from NTU, laminar pressure drops growing with face velocity, outlet states from
' energy balances, a price from size, options, rate, multiplier and the group's currency.
Namespace PLT_CALCLib

    Public Class Piastre

        ' Settings written by RecuBox
        Public clabpl, Taglio, SelezioneVerifica, MaxPerditaCaricoAmmessa, TipoRendimentoMin, RendimentoMinimo As Double
        Public TemperatureRange, PressioneAtmosferica, AltitudineSulMare, PortataAriaRinnovo, TempInAriaRinnovo As Double
        Public UmidRelRinnovoIN, PortataAriaEspulsa, TempInAriaEspulsa, UmidRelEspulsaIn, OrigineCliente, DP_diff_int As Double
        Public ApparecchiModulari, NumeroDiSerrande, IsWesp, SafetyFactor, DeltaLungh, SerieScelta, Materiale As Double
        Public CodiceDelPassoScelto, TipoLunghezzaScelta, LimiteLunghezzaEsterna, LunghezzaScelta, TipoAltezzaLimite As Double
        Public LimiteAltezzaRecuperatore, OpzioneCP, OpzionePV, OpzioneFiancoCliente, FiancoForzato, Opz_AF, OpzioneAZ As Double
        Public OpzioneCD, OpzioneCS, OpzioneNS, OpzioneRF, OpzioneTV, OpzioneSC, OpzioneXS, OpzioneOspedale As Double
        Public CodiceTipoByPass, DataLunghezzaByPass, LatoByPass, SerrandaVerniciata, NumeroApparecchiInSerie As Double
        Public ModelloScelto, Precision, ModoCalcolo, CodiceCliente, PermessoPassiEstesi, GruppoCommerciale, ScMo As Double
        Public Sconto_F07_12, Sconto_F14_16, Sconto_F18_24, Sconto_Z07_12, Sconto_Z14_17, Sconto_Z18_24 As Double
        Public Sconto_A03_06, Sconto_B03_06, Sconto_E0706_1211, Sconto_E1413_1614, Sconto_E1816_2422 As Double
        Public MoltiplicatorePrezzi As Double = 1

        Private Const CP As Double = 1005
        Private Const TELAIO As Double = 30

        Private Class Risultato
            Public Serie, SerieCalc, Modello, Passo As Integer
            Public H, Pmm, Lf, Ltot, NTU, Eps, EpsBal As Double
            Public Tr, URr, Te, URe, Dxr, Dxe, Vr, Ve, DPr, DPe, Potenza, FrostE, RTdry, TFrost, Prezzo As Double
        End Class

        Private Ris As New List(Of Risultato)

        ' Nominal height (mm) of a model: F codes 1..13 are F04..F24, the others B01..B24.
        Private Shared Function Altezza(ByVal serie As Integer, ByVal modello As Integer) As Double
            Dim F() As Double = {400, 500, 600, 700, 800, 900, 1000, 1200, 1400, 1600, 1800, 2000, 2400}
            Dim B() As Double = {100, 200, 300, 400, 500, 600, 700, 750, 800, 850, 900, 1000, 1200, 1400, 1500, 1600, 1700, 1800, 2000, 2400}
            If serie = 1 Then
                If modello >= 1 And modello <= 13 Then Return F(modello - 1)
            ElseIf modello >= 1 And modello <= 20 Then
                Return B(modello - 1)
            End If
            Return 0
        End Function

        ' Plate spacing (mm) of a pitch code C M L S N W F R U X T E.
        Private Shared Function PassoMm(ByVal passo As Integer) As Double
            Dim P() As Double = {2.5, 3.5, 4.5, 1.8, 2.0, 5.5, 7.0, 3.0, 4.0, 6.0, 8.0, 3.0}
            If passo >= 1 And passo <= 12 Then Return P(passo - 1)
            Return 0
        End Function

        Private Function Pa() As Double
            If PressioneAtmosferica > 0 Then Return PressioneAtmosferica * 100
            Return 101325
        End Function

        Private Function X(ByVal T As Double, ByVal UR As Double) As Double
            Return ModRotaLib.X(Pa(), T, UR)
        End Function

        Private Function UR(ByVal T As Double, ByVal xx As Double) As Double
            Return ModRotaLib.UR(Pa(), T, xx)
        End Function

        ' Cross-flow effectiveness, both fluids unmixed.
        Private Shared Function EpsCross(ByVal NTU As Double, ByVal Cr As Double) As Double
            If NTU <= 0 Then Return 0
            Return 1 - Math.Exp(NTU ^ 0.22 / Cr * (Math.Exp(-Cr * NTU ^ 0.78) - 1))
        End Function

        ' Group's currency for the price lists, by RecuBox's group codes.
        Private Shared Function Valuta(ByVal gruppo As Integer) As Double
            Select Case gruppo
                Case 2, 26
                    Return 0.86
                Case 6
                    Return 0.94
                Case 9
                    Return 7.46
                Case 11, 12
                    Return 11.5
                Case 14, 15
                    Return 11.2
                Case 3
                    Return 1.47
                Case 25
                    Return 1.08
                Case 23
                    Return 4.3
            End Select
            Return 1
        End Function

        ' Commercial rate for a series and model from the Sconto_ settings.
        Private Function Rate(ByVal serie As Integer, ByVal modello As Integer) As Double
            Select Case serie
                Case 1
                    Return Sconto_F07_12
                Case 12
                    If modello > 13 Then Return Sconto_E1413_1614
                    Return Sconto_E0706_1211
                Case 2
                    Return Sconto_B03_06
                Case 10
                    Return Sconto_A03_06
                Case 3
                    If modello <= 6 Then Return Sconto_B03_06
                    Return Sconto_Z07_12
            End Select
            Return 1
        End Function

        ' The one price rule of the library, for selections and for PriceCalc.
        Private Shared Function Listino(ByVal gruppo As Integer, ByVal mate As Integer, ByVal serie As Integer, ByVal modello As Integer, _
                                        ByVal passo As Integer, ByVal temp As Integer, ByVal tv As Integer, ByVal xs As Integer, _
                                        ByVal cs As Integer, ByVal ns As Integer, ByVal tipoBp As Integer, ByVal lungBp As Double, _
                                        ByVal sconto As Double, ByVal molt As Double, ByVal Ltot As Double, ByVal nUnita As Integer) As Double
            Dim H, area, base As Double
            H = Altezza(serie, modello)
            If H = 0 Or PassoMm(passo) = 0 Then Return 0
            area = (Ltot - 2 * TELAIO) / PassoMm(passo) * (H / 1000) ^ 2
            base = 120 + 7.5 * area * (1 + 0.3 * (mate - 1)) + 45 * (2 * H + 2 * Ltot) / 1000
            base = base * (1 + 0.1 * temp) * (1 + 0.08 * tv + 0.05 * xs + 0.03 * cs + 0.03 * ns)
            If tipoBp > 0 Then base = base + 90 + 0.25 * H * lungBp / 1000
            Return Math.Round(base * Math.Max(1, nUnita) * sconto * molt * Valuta(gruppo), 2)
        End Function

        Private Function Unita() As Integer
            Return Math.Max(1, CInt(NumeroApparecchiInSerie))
        End Function

        Private Function Calcola(ByVal serie As Integer, ByVal serieCalc As Integer, ByVal modello As Integer, _
                                 ByVal passo As Integer, ByVal Ltot As Double) As Risultato
            Dim r As New Risultato
            Dim Qr, Qe, mr, mEsp, Cmin, A, dh, h, Tr, Te, xr, xe, xs As Double
            r.Serie = serie : r.SerieCalc = serieCalc : r.Modello = modello : r.Passo = passo
            r.H = Altezza(serieCalc, modello)
            r.Pmm = PassoMm(passo)
            r.Ltot = Ltot
            r.Lf = Ltot - 2 * TELAIO
            If r.H = 0 Or r.Pmm = 0 Or r.Lf <= 0 Then Return Nothing
            Qr = PortataAriaRinnovo / Unita()
            Qe = PortataAriaEspulsa / Unita()
            mr = Qr / 3600 * 1.204
            mEsp = Qe / 3600 * 1.204
            Cmin = Math.Min(mr, mEsp) * CP
            A = r.H / 1000 * r.Lf / 1000 / 2
            r.Vr = Qr / 3600 / A
            r.Ve = Qe / 3600 / A
            dh = 2 * r.Pmm / 1000
            r.DPr = 32 * 0.000018 * r.Vr * r.H / 1000 / dh ^ 2 + 0.9 * r.Vr ^ 2
            r.DPe = 32 * 0.000018 * r.Ve * r.H / 1000 / dh ^ 2 + 0.9 * r.Ve ^ 2
            r.DPr = r.DPr * (1 + DP_diff_int / 5000)
            r.DPe = r.DPe * (1 + DP_diff_int / 5000)
            h = 3.8 * 0.026 / dh
            r.NTU = h / 2 * r.Lf / r.Pmm * (r.H / 1000) ^ 2 / Cmin * (1 - SafetyFactor / 100)
            r.Eps = EpsCross(r.NTU, Math.Min(mr, mEsp) / Math.Max(mr, mEsp))
            r.EpsBal = EpsCross(r.NTU, 1)
            Tr = TempInAriaRinnovo : Te = TempInAriaEspulsa
            r.Tr = Tr + r.Eps * Cmin / (mr * CP) * (Te - Tr)
            r.Te = Te - r.Eps * Cmin / (mEsp * CP) * (Te - Tr)
            xr = X(Tr, UmidRelRinnovoIN) : xe = X(Te, UmidRelEspulsaIn)
            xs = X(r.Te, 100)
            If xe > xs Then r.Dxe = (xe - xs) * 1000 : xe = xs
            xs = X(r.Tr, 100)
            If xr > xs Then r.Dxr = (xr - xs) * 1000 : xr = xs
            r.URr = UR(r.Tr, xr)
            r.URe = UR(r.Te, xe)
            r.Potenza = mr * CP * Math.Abs(r.Tr - Tr) / 1000 * Unita()
            If r.Te < 0 And r.Dxe > 0 Then r.FrostE = Math.Min(100, 100 * -r.Te / (Te - r.Te))
            r.RTdry = 0
            If Te <> Tr Then r.RTdry = 100 * (Te - r.Te) / (Te - Tr)
            r.TFrost = -99.9
            If Te > 0 And r.Eps > 0 Then r.TFrost = Te - Te / (r.Eps * Cmin / (mEsp * CP))
            r.Prezzo = Listino(GruppoCommerciale, Materiale, serieCalc, modello, passo, TemperatureRange, OpzioneTV, OpzioneXS, _
                               OpzioneCS, OpzioneNS, CodiceTipoByPass, LunghezzaByPassScelta(), Rate(serieCalc, modello), _
                               MoltiplicatorePrezzi, Ltot, Unita())
            Return r
        End Function

        Private Function LunghezzaByPassScelta() As Double
            If CodiceTipoByPass > 0 Then Return DataLunghezzaByPass
            Return 0
        End Function

        Private Function Rendimento0(ByVal r As Risultato) As Double
            If TempInAriaEspulsa = TempInAriaRinnovo Then Return r.Eps * 100
            Return 100 * (r.Tr - TempInAriaRinnovo) / (TempInAriaEspulsa - TempInAriaRinnovo)
        End Function

        ''' <summary>
        ''' Computes the results and returns their count, cheapest first: in selection the
        ''' shortest unit of each model of the series that meets the limits, in verification the
        ''' units of ModelloScelto that share LunghezzaScelta.
        ''' </summary>
        Public Function Selezione() As Integer
            Dim serie, serieCalc, passo, m, m0, m1 As Integer
            Dim L, Lmax, passoL As Double
            Dim r As Risultato
            Ris.Clear()
            serie = SerieScelta : passo = CodiceDelPassoScelto
            If SelezioneVerifica = 2 Then
                serieCalc = serie
                If serie = 3 Then serie = 2
                L = LunghezzaScelta / Unita()
                If TipoLunghezzaScelta <> 1 Then L = L + 2 * TELAIO
                r = Calcola(serie, serieCalc, ModelloScelto, passo, L)
                If r IsNot Nothing Then Ris.Add(r)
                Return Ris.Count
            End If
            m0 = 3 : m1 = 20
            If serie = 1 Then m0 = 1 : m1 = 13
            passoL = Math.Max(1, DeltaLungh)
            For m = m0 To m1
                If serie = 12 AndAlso Array.IndexOf(New Integer() {7, 9, 11, 12, 13, 14, 16, 18, 19, 20}, m) < 0 Then Continue For
                serieCalc = serie
                Dim p As Integer = passo
                If serie = 2 And (m > 6 Or (m = 6 And (passo = 3 Or passo = 6 Or passo = 7))) Then serieCalc = 3
                If serie = 10 And m > 6 Then serieCalc = 3 : p = 8
                Dim H As Double = Altezza(serieCalc, m)
                If LimiteAltezzaRecuperatore > 0 Then
                    If H * IIf(TipoAltezzaLimite = 1, Math.Sqrt(2), 1) > LimiteAltezzaRecuperatore Then Continue For
                End If
                Lmax = Math.Min(6 * H, 6000)
                If LimiteLunghezzaEsterna <> 0 Then Lmax = Math.Min(Lmax, Math.Abs(LimiteLunghezzaEsterna))
                L = passoL * Math.Ceiling(300 / passoL)
                Do While L <= Lmax
                    r = Calcola(IIf(serieCalc = 3, 2, serie), serieCalc, m, p, L)
                    If r IsNot Nothing AndAlso Rendimento0(r) >= RendimentoMinimo _
                       AndAlso (MaxPerditaCaricoAmmessa <= 0 OrElse (r.DPr <= MaxPerditaCaricoAmmessa And r.DPe <= MaxPerditaCaricoAmmessa)) Then
                        Ris.Add(r)
                        Exit Do
                    End If
                    L = L + passoL
                Loop
            Next
            Ris.Sort(Function(a, b) a.Prezzo.CompareTo(b.Prezzo))
            Return Ris.Count
        End Function

        Public Function PriceCalc(ByVal NumGr As Integer, ByVal kMat As Integer, ByVal kSerie As Integer, ByVal Batt As Integer, _
                                  ByVal kMod As Integer, ByVal kPasso As Integer, ByVal kTemp As Integer, ByVal nrModuli As Integer, _
                                  ByVal OptSC As Integer, ByVal OptTV As Integer, ByVal OptReg As Integer, ByVal OptXS As Integer, _
                                  ByVal kReg As Integer, ByVal OptAZ As Integer, ByVal OptSu As Integer, ByVal OptCS As Integer, _
                                  ByVal OptNS As Integer, ByVal TipoBp As Integer, ByVal len_Bypass As Double, ByVal Scon As Double, _
                                  ByVal Coeff_moltplic As Double, ByVal LungExt As Double, ByVal TipoFia As Integer, _
                                  ByVal TipoInst As Integer, ByVal NrUnita As Integer) As Double
            Return Listino(NumGr, kMat, kSerie, kMod, kPasso, kTemp, OptTV, OptXS, OptCS, OptNS, TipoBp, len_Bypass, Scon, _
                           Coeff_moltplic, LungExt, NrUnita)
        End Function

        ' Results by index
        Public Function CodiceSerie(ByVal i As Integer) As Integer
            Return Ris(i).Serie
        End Function
        Public Function CodiceModello(ByVal i As Integer) As Integer
            Return Ris(i).Modello
        End Function
        Public Function CodicePasso(ByVal i As Integer) As Integer
            Return Ris(i).Passo
        End Function
        Public Function ModelloDoppio(ByVal i As Integer) As Integer
            Return 0
        End Function
        Public Function TempEspulsaOut(ByVal i As Integer) As Double
            Return Ris(i).Te
        End Function
        Public Function UReEspulsaOut(ByVal i As Integer) As Double
            Return Ris(i).URe
        End Function
        Public Function TempRinnovoOut(ByVal i As Integer) As Double
            Return Ris(i).Tr
        End Function
        Public Function UReRinnovoOut(ByVal i As Integer) As Double
            Return Ris(i).URr
        End Function
        Public Function VelocitaFrontaleEspulsa(ByVal i As Integer) As Double
            Return Ris(i).Ve
        End Function
        Public Function VelocitaFrontaleRinnovo(ByVal i As Integer) As Double
            Return Ris(i).Vr
        End Function
        Public Function DPaEspulsa(ByVal i As Integer) As Double
            Return Ris(i).DPe
        End Function
        Public Function DPaRinnovo(ByVal i As Integer) As Double
            Return Ris(i).DPr
        End Function
        Public Function DxEspulsa(ByVal i As Integer) As Double
            Return Ris(i).Dxe
        End Function
        Public Function DxRinnovo(ByVal i As Integer) As Double
            Return Ris(i).Dxr
        End Function
        ' Length of all the units together; each one is Ltot long.
        Public Function LunghezzaTotale(ByVal i As Integer) As Double
            Return Ris(i).Ltot * Unita()
        End Function
        Public Function LunghezzaAlettata(ByVal i As Integer) As Double
            Return Ris(i).Lf
        End Function
        Public Function AltezzaModelloScelto(ByVal i As Integer) As Double
            Return Ris(i).H
        End Function
        Public Function ProfonditaModelloScelto(ByVal i As Integer) As Double
            Return Ris(i).H
        End Function
        Public Function DiagonaleModelloScelto(ByVal i As Integer) As Double
            Return Math.Round(Ris(i).H * Math.Sqrt(2))
        End Function
        Public Function QuotaC(ByVal i As Integer) As Double
            Return TELAIO
        End Function
        Public Function QuotaD(ByVal i As Integer) As Double
            Return Math.Round(Ris(i).H * Math.Sqrt(2) / 2)
        End Function
        Public Function TaglioDimensionamento(ByVal i As Integer) As Double
            If Ris(i).SerieCalc <> 12 Then Return 0
            If Taglio > 0 Then Return Taglio
            If Ris(i).Modello >= 16 Then Return 230
            Return 134
        End Function
        Public Function NewGeo_SERIE_E(ByVal TaglioE As Double, ByVal modello As Integer, ByVal jk As Integer) As Double
            Dim H As Double = Altezza(12, modello)
            Select Case jk
                Case 1
                    Return Math.Round(H * Math.Sqrt(2))
                Case 2
                    Return H
                Case 3
                    Return H - TaglioE
                Case 4
                    Return H / 2
                Case 5
                    Return H + TaglioE
                Case 6
                    Return TaglioE
                Case 7
                    Return TaglioE / 2
            End Select
            Return TELAIO
        End Function
        Public Function LunghezzaByPass(ByVal i As Integer) As Double
            Return LunghezzaByPassScelta()
        End Function
        Public Function DP_ByPass(ByVal i As Integer) As Double
            If LunghezzaByPassScelta() <= 0 Then Return 0
            Return 0.9 * (PortataAriaRinnovo / Unita() / 3600 / (Ris(i).H / 1000 * LunghezzaByPassScelta() / 1000)) ^ 2
        End Function
        Public Function NewVelocitaSerranda(ByVal modello As Integer, ByVal serie As Integer, ByVal nRecu As Double, _
                                           ByVal nApp As Integer, ByVal LB As Double, ByVal TaglioE As Double) As Double
            If LB <= 0 Then Return 0
            Return PortataAriaRinnovo / Math.Max(1, nRecu) / 3600 / (Altezza(serie, modello) / 1000 * LB / 1000)
        End Function
        Public Function Potenza(ByVal i As Integer) As Double
            Return Ris(i).Potenza
        End Function
        Public Function PercentFrostEspulsa(ByVal i As Integer) As Double
            Return Ris(i).FrostE
        End Function
        Public Function PercentFrostRinnovo(ByVal i As Integer) As Double
            Return 0
        End Function
        Public Function Prezzo(ByVal i As Integer) As Double
            Return Ris(i).Prezzo
        End Function
        Public Function Rendimento(ByVal i As Integer) As Double
            Return Rendimento0(Ris(i))
        End Function
        Public Function TemperatureRatio(ByVal i As Integer) As Double
            Return Rendimento0(Ris(i))
        End Function
        Public Function EtaDry(ByVal i As Integer) As Double
            Return Ris(i).Eps * 100
        End Function
        Public Function RTdry(ByVal i As Integer) As Double
            Return Ris(i).RTdry
        End Function
        Public Function Eta_dry_Qae_bal() As Double
            If Ris.Count = 0 Then Return 0
            Return Ris(0).EpsBal * 100
        End Function
        Public Function TempStartFrost(ByVal i As Integer) As Double
            Return Ris(i).TFrost
        End Function
        Public Function OpzioneFiancoSelected(ByVal i As Integer) As Integer
            If OpzioneFiancoCliente > 0 Then Return OpzioneFiancoCliente
            Return 1
        End Function
        Public Function OpzRFselected(ByVal i As Integer) As Integer
            Return OpzioneRF
        End Function
        Public Function NumeroRecuperatori(ByVal i As Integer) As Integer
            Return Unita()
        End Function
        Public Function NumeroModuli(ByVal i As Integer) As Integer
            Return CInt(Math.Ceiling(Ris(i).Ltot / 2400))
        End Function
        Public Function PesoTotale(ByVal i As Integer) As Double
            Dim r As Risultato = Ris(i)
            Return Math.Round((r.Lf / r.Pmm * (r.H / 1000) ^ 2 * 0.405 + 1.5 * (4 * r.H + 4 * r.Ltot) / 1000) * Unita(), 1)
        End Function
        Public Function Calc_DryEta_bal_designT(ByVal i As Integer) As Double
            Return Ris(i).EpsBal * 100
        End Function
        Public Function Eta_wet_Qar_bal_designT(ByVal i As Integer) As Double
            Return EpsCross(Ris(i).NTU * 1.15, 1) * 100
        End Function
        Public Function CalcCOP_DryEta(ByVal i As Integer) As Double
            Return Ris(i).EpsBal * 100
        End Function
        ' Energy efficiency after the fans' power (EN 13053 way, 0.6 fan efficiency, 25 K).
        Public Function CalcCOP_Eff(ByVal i As Integer) As Double
            Dim r As Risultato = Ris(i)
            Dim Pel, Prec As Double
            Pel = (r.DPr * PortataAriaRinnovo + r.DPe * PortataAriaEspulsa) / 3600 / 0.6
            Prec = Math.Min(PortataAriaRinnovo, PortataAriaEspulsa) / 3600 * 1.204 * CP * r.EpsBal * 25
            Return r.EpsBal * 100 * (1 - Pel / Prec)
        End Function
        Public Function CalcCOP_H(ByVal i As Integer) As Integer
            Dim e As Double = CalcCOP_Eff(i)
            Dim k As Integer = 1
            For Each s As Double In New Double() {71, 64, 55, 45, 36}
                If e >= s Then Return k
                k = k + 1
            Next
            Return 6
        End Function
        Public Function PressDifferenzialeMax(ByVal i As Integer) As Double
            Return Math.Round(1500000 / Ris(i).H)
        End Function
        Public Function DPr_std(ByVal i As Integer) As Double
            Return Ris(i).DPr * 1.204 / (Pa() / 287.05 / (273.15 + TempInAriaRinnovo))
        End Function
        Public Function DPe_std(ByVal i As Integer) As Double
            Return Ris(i).DPe * 1.204 / (Pa() / 287.05 / (273.15 + TempInAriaEspulsa))
        End Function
        Public Function DP_diff_incremento(ByVal i As Integer) As Double
            Return DP_diff_int / 5000
        End Function
        Public Function NrApp_AHU() As Integer
            Return Unita()
        End Function
        Public Function P_mm() As Double
            If Ris.Count = 0 Then Return 0
            Return Ris(0).Pmm
        End Function

    End Class

End Namespace
