' STAND-IN for the outside calculation DLL of the rotary wheels and of the evaporative (IEC)
' calculation, not available here. Plain engines written from RecuBox's calls, not the DLL's
' physics: a counterflow NTU wheel with laminar channels, moisture moved by the matrix material,
' leakage from seals and carry-over, a wheel price list, and an indirect evaporative cooler that
' brings the exhaust towards its wet bulb before the plate.
Public Module ModRotaLib

    Private Const CP As Double = 1005
    Private Const PROF As Double = 0.2
    Private Const POROSITA As Double = 0.85
    ''' <summary>Returned by SeleRota when no wheel meets the limits.</summary>
    Public Const NESSUNA_RUOTA As Integer = 951

    Friend Function Psat(ByVal T As Double) As Double
        If T >= 0 Then Return 611.2 * Math.Exp(17.62 * T / (243.12 + T))
        Return 611.2 * Math.Exp(22.46 * T / (272.62 + T))
    End Function

    Friend Function X(ByVal P As Double, ByVal T As Double, ByVal UR As Double) As Double
        Dim pv As Double = UR / 100 * Psat(T)
        Return 0.622 * pv / (P - pv)
    End Function

    Friend Function UR(ByVal P As Double, ByVal T As Double, ByVal xx As Double) As Double
        Return Math.Min(100, 100 * xx * P / ((0.622 + xx) * Psat(T)))
    End Function

    Private Function Entalpia(ByVal T As Double, ByVal xx As Double) As Double
        Return 1.006 * T + xx * (2501 + 1.86 * T)
    End Function

    ' Wet-bulb temperature: the saturated state of the same enthalpy.
    Private Function BulboUmido(ByVal P As Double, ByVal T As Double, ByVal xx As Double) As Double
        Dim lo As Double = -40, hi As Double = T, m As Double
        Dim h As Double = Entalpia(T, xx)
        For k As Integer = 1 To 60
            m = (lo + hi) / 2
            If Entalpia(m, X(P, m, 100)) > h Then hi = m Else lo = m
        Next
        Return (lo + hi) / 2
    End Function

    ' Channel height (mm) of the wheel pitches N E C M L.
    Private Function Canale(ByVal kp As Integer) As Double
        Dim c() As Double = {1.9, 2.2, 1.5, 1.7, 2.5}
        If kp >= 1 And kp <= 5 Then Return c(kp - 1)
        Return 1.9
    End Function

    ' Share of the humidity difference a matrix moves: AL, AR, AT, AZ, AC, AH.
    Private Function Igroscopia(ByVal mate As Integer) As Double
        Dim f() As Double = {0.1, 0.85, 0.5, 0.9, 0.75, 0.8}
        If mate >= 1 And mate <= 6 Then Return f(mate - 1)
        Return 0.1
    End Function

    ' One wheel at one set of conditions. Flow 1 is the fresh air. modo: RecuBox's calculation
    ' mode, 1 two wheels in parallel (half the flow each), 2 two wheels in series (twice the
    ' matrix). Returns power, sensible power, temperature ratio, humidity efficiency, outlet
    ' temperatures and humidities, velocities, pressure drops, moisture moved, excess water,
    ' balanced efficiency, frost flag and the pressure drops at standard density.
    Private Function Ruota(ByVal D As Double, ByVal kp As Integer, ByVal mate As Integer, _
                           ByVal Q1 As Double, ByVal T1 As Double, ByVal UR1 As Double, _
                           ByVal Q2 As Double, ByVal T2 As Double, ByVal UR2 As Double, _
                           ByVal Pmbar As Double, ByVal rpm As Double, ByVal modo As Integer) As Double()
        Dim r(17) As Double
        Dim P, Af, V, Asup, dh, m1, m2, C1, C2, Cmin, Cr, h, NTU, eps, epsBal, Cm, fRot, eh, x1, x2, x1o, x2o, xs, profondita As Double
        P = IIf(Pmbar > 0, Pmbar * 100, 101325)
        If rpm <= 0 Then rpm = 10
        If modo = 1 Then Q1 = Q1 / 2 : Q2 = Q2 / 2
        profondita = PROF
        If modo = 2 Then profondita = 2 * PROF
        Af = 0.5 * Math.PI * (D / 1000) ^ 2 / 4 * 0.92
        V = 2 * Af * profondita
        dh = Canale(kp) / 1000
        r(8) = Q1 / 3600 / Af
        r(9) = Q2 / 3600 / Af
        r(10) = 32 * 0.000018 * r(8) / POROSITA * profondita / dh ^ 2 + 0.6 * (r(8) / POROSITA) ^ 2
        r(11) = 32 * 0.000018 * r(9) / POROSITA * profondita / dh ^ 2 + 0.6 * (r(9) / POROSITA) ^ 2
        m1 = Q1 / 3600 * 1.204 : m2 = Q2 / 3600 * 1.204
        C1 = m1 * CP : C2 = m2 * CP
        Cmin = Math.Min(C1, C2) : Cr = Cmin / Math.Max(C1, C2)
        h = 2.5 * 0.026 / dh
        Asup = 4 * POROSITA / dh * V / 2
        NTU = h * Asup / (2 * Cmin)
        Cm = V * (1 - POROSITA) * 2700 * 900 * rpm / 60
        fRot = 1 - 1 / (9 * (Cm / Cmin) ^ 1.93)
        If Cr < 1 Then
            eps = (1 - Math.Exp(-NTU * (1 - Cr))) / (1 - Cr * Math.Exp(-NTU * (1 - Cr))) * fRot
        Else
            eps = NTU / (1 + NTU) * fRot
        End If
        epsBal = NTU / (1 + NTU) * fRot
        eh = eps * Igroscopia(mate)
        r(4) = T1 + eps * Cmin / C1 * (T2 - T1)
        r(6) = T2 - eps * Cmin / C2 * (T2 - T1)
        x1 = X(P, T1, UR1) : x2 = X(P, T2, UR2)
        x1o = x1 + eh * Cmin / C1 * (x2 - x1)
        x2o = x2 - eh * Cmin / C2 * (x2 - x1)
        xs = X(P, r(6), 100)
        If x2o > xs Then r(13) = (x2o - xs) * m2 * 3600 : x2o = xs
        xs = X(P, r(4), 100)
        If x1o > xs Then r(13) = r(13) + (x1o - xs) * m1 * 3600 : x1o = xs
        r(5) = UR(P, r(4), x1o)
        r(7) = UR(P, r(6), x2o)
        r(0) = m1 * (Entalpia(r(4), x1o) - Entalpia(T1, x1))
        r(1) = m1 * 1.006 * (r(4) - T1)
        r(2) = IIf(T2 <> T1, 100 * (r(4) - T1) / (T2 - T1), 100 * eps)
        r(3) = IIf(x2 <> x1, 100 * (x1o - x1) / (x2 - x1), 100 * eh)
        r(12) = m1 * (x1o - x1) * 3600
        r(14) = 100 * epsBal
        r(15) = IIf(r(6) < 0 And r(13) > 0, 1, 0)
        r(16) = r(10) * 1.204 / (P / 287.05 / (273.15 + T1))
        r(17) = r(11) * 1.204 / (P / 287.05 / (273.15 + T2))
        Return r
    End Function

    ''' <summary>
    ''' Selects the wheels (500 to 2500 mm, or the one diameter asked) whose casing fits the
    ''' limits and that meet the pressure drop and the minimum temperature ratio. Fills Sel_R
    ''' columns 0-45 and returns the count, or NESSUNA_RUOTA.
    ''' </summary>
    Public Function SeleRota(ByVal UtenteUsa As Integer, ByVal Settorizzata As Integer, ByVal PowerBelt As Integer, _
                             ByVal ModoCalcolo As Integer, ByVal NoCalSecond As Integer, ByVal TipoRendMin As Integer, _
                             ByVal kDrive As Integer, ByVal kTel As Integer, ByVal Tel_TS As Integer, ByVal kPasso As Integer, _
                             ByVal mate As Integer, ByVal Purge As Integer, ByVal kMatTel As Integer, ByVal posFlussi As Double, _
                             ByVal Dia As Double, ByVal RPM As Double, ByVal Q1 As Double, ByVal T1 As Double, ByVal UR1 As Double, _
                             ByVal Q2 As Double, ByVal T2 As Double, ByVal UR2 As Double, ByVal Pmbar As Double, _
                             ByVal RendMin As Double, ByVal DPmax As Double, ByVal Q1b As Double, ByVal T1b As Double, _
                             ByVal UR1b As Double, ByVal Q2b As Double, ByVal T2b As Double, ByVal UR2b As Double, _
                             ByVal Hmin As Double, ByVal Lmin As Double, ByVal Hmax As Double, ByVal Lmax As Double, _
                             ByVal Hsel As Double, ByVal Lsel As Double, ByVal RipeteOrdinamento As Double, _
                             ByRef Sel_R(,) As Double) As Integer
        Dim trovate As New List(Of Double())
        Dim D, D0, D1, eatr As Double
        Dim r, r2, riga As Double()
        D0 = 500 : D1 = 2500
        If Dia > 0 Then D0 = Dia : D1 = Dia
        D = D0
        Do While D <= D1
            Dim lato As Double = D + 100
            Dim entra As Boolean = True
            For Each lim As Double In New Double() {Hmax, Lmax, Hsel, Lsel}
                If lim > 0 And lato > lim Then entra = False
            Next
            r = Ruota(D, kPasso, mate, Q1, T1, UR1, Q2, T2, UR2, Pmbar, RPM, ModoCalcolo)
            If DPmax > 0 And (r(10) > DPmax Or r(11) > DPmax) Then entra = False
            If r(2) < RendMin Then entra = False
            If entra Then
                ReDim riga(45)
                Array.Copy(r, riga, 15)
                Torna_OACF_EATR(D, Q1, 250, RPM, 0, riga(15), riga(17))
                Torna_OACF_EATR(D, Q1, 250, RPM, Math.Max(1, Purge), riga(16), riga(18))
                Torna_OACF_EATR(D, Q1, 500, RPM, 0, riga(19), eatr)
                Torna_OACF_EATR(D, Q1, 750, RPM, 0, riga(20), eatr)
                riga(21) = r(15) : riga(23) = r(16) : riga(24) = r(17)
                riga(25) = D : riga(26) = kPasso : riga(27) = 1
                If NoCalSecond = 1 Then
                    r2 = Ruota(D, kPasso, mate, Q1b, T1b, UR1b, Q2b, T2b, UR2b, Pmbar, RPM, ModoCalcolo)
                    Array.Copy(r2, 0, riga, 28, 14)
                    riga(42) = r2(15) : riga(43) = r2(16) : riga(44) = r2(17) : riga(45) = r2(14)
                End If
                trovate.Add(riga)
            End If
            D = D + 100
        Loop
        If trovate.Count = 0 Then Return NESSUNA_RUOTA
        ReDim Sel_R(trovate.Count - 1, 45)
        For i As Integer = 0 To trovate.Count - 1
            For j As Integer = 0 To 45
                Sel_R(i, j) = trovate(i)(j)
            Next
        Next
        Return trovate.Count
    End Function

    ''' <summary>
    ''' Casing, weight, list price (euro) and drive of a wheel. A casing size of 0 means the
    ''' square casing of side Dia + 100. Parts beyond the rotor are priced only with a casing.
    ''' </summary>
    Public Sub GeoRotaNew(ByVal Settorizzata As Integer, ByVal Dia As Double, ByVal mate As Integer, ByVal kPasso As Integer, _
                          ByVal kTel As Integer, ByVal kMatTel As Integer, ByVal TelTP As Integer, ByVal kDrive As Integer, _
                          ByVal kCab As Integer, ByVal posFlussi As Double, ByVal H As Double, ByVal L As Double, _
                          ByVal PowerBelt As Integer, ByRef Peso As Double, ByRef Rota_H As Double, ByRef Rota_L As Double, _
                          ByRef Rota_Prof As Double, ByRef PrezzoBase As Double, ByRef PowerDrive As Double, _
                          ByRef PowerNeed As Double, ByRef KV_Drive As Integer, ByRef KF_Drive As Integer)
        Dim fMat() As Double = {1, 1.25, 1.15, 1.4, 1.2, 1.3}
        Dim fPasso() As Double = {1, 0.95, 1.15, 1.08, 0.9}
        Dim fTel() As Double = {1, 1.25, 1.4, 2.2}
        Dim pDrive() As Double = {0, 180, 320, 120, 150, 400, 380, 130, 390}
        Dim pBelt() As Double = {0, 25, 40, 30}
        If H <= 0 Then H = Dia + 100
        If L <= 0 Then L = Dia + 100
        Rota_H = H : Rota_L = L
        Rota_Prof = IIf(kTel > 0, 250, 200)
        Peso = Math.PI * (Dia / 1000) ^ 2 / 4 * 0.92 * PROF * (1 - POROSITA) * 2700
        PrezzoBase = 140 + 380 * (Dia / 1000) ^ 2 * fMat(Math.Max(0, Math.Min(5, mate - 1))) * fPasso(Math.Max(0, Math.Min(4, kPasso - 1)))
        If kTel > 0 Then
            Peso = Peso + (2 * H + 2 * L) / 1000 * 9
            PrezzoBase = PrezzoBase + 55 * (2 * H + 2 * L) / 1000 * fTel(Math.Max(0, Math.Min(3, kMatTel)))
            PrezzoBase = PrezzoBase + pDrive(Math.Max(0, Math.Min(8, kDrive))) + IIf(kCab = 1, 35, 0) + pBelt(Math.Max(0, Math.Min(3, PowerBelt)))
        End If
        Peso = Math.Round(Peso, 1)
        PowerDrive = IIf(Dia <= 1200, 90, IIf(Dia <= 2000, 180, 370))
        PowerNeed = Math.Round(0.06 * Dia)
        KV_Drive = IIf(kDrive = 4, 230, 400)
        KF_Drive = 50
    End Sub

    ''' <summary>
    ''' Electrical power, COP, energy efficiency and class (1 = H1 ... 6 = H6) and the balanced
    ''' efficiencies of a wheel, and of the second conditions when NoCalSecond is 1.
    ''' </summary>
    Public Function Torna_ClasseEnergetica(ByVal UtenteUsa As Integer, ByVal NoCalSecond As Integer, ByVal RPM As Double, _
                                           ByVal kPasso As Integer, ByVal mate As Integer, ByVal KModoFlussi As Integer, _
                                           ByVal Dia As Double, ByVal Q As Double, ByVal Pmbar As Double, ByVal PowerDrive As Double, _
                                           ByVal T1 As Double, ByVal T2 As Double, ByVal UR1 As Double, ByVal UR2 As Double, _
                                           ByVal Qb As Double, ByVal T1b As Double, ByVal T2b As Double, ByVal UR1b As Double, _
                                           ByVal UR2b As Double, ByRef PotenzaElettrica As Double, ByRef COP As Double, _
                                           ByRef EffEnergetica As Double, ByRef EtaProgetto As Double, ByRef ClasseRecu As Double, _
                                           ByRef QHRS As Object, ByRef EtaDryBal As Object, ByRef EtaHumBal As Object, _
                                           ByRef EtaDryBal2 As Object, ByRef EtaHumBal2 As Object) As Integer
        Dim r As Double()
        Dim qRuota As Double = Q / Math.Max(1, KModoFlussi)
        r = Ruota(Dia, kPasso, mate, qRuota, T1, UR1, qRuota, T2, UR2, Pmbar, RPM, 0)
        EtaDryBal = r(2) : EtaHumBal = r(3)
        QHRS = Math.Abs(r(1)) * Math.Max(1, KModoFlussi)
        PotenzaElettrica = (r(10) + r(11)) * qRuota / 3600 / 0.6 * Math.Max(1, KModoFlussi) + PowerDrive
        COP = 0
        If PotenzaElettrica > 0 Then COP = QHRS * 1000 / PotenzaElettrica
        EffEnergetica = 0
        If COP > 0 Then EffEnergetica = r(14) * (1 - 1 / COP)
        EtaProgetto = r(14)
        ClasseRecu = 6
        For Each s As Double In New Double() {36, 45, 55, 64, 71}
            If EffEnergetica >= s Then ClasseRecu = ClasseRecu - 1
        Next
        EtaDryBal2 = 0 : EtaHumBal2 = 0
        If NoCalSecond = 1 Then
            qRuota = Qb / Math.Max(1, KModoFlussi)
            r = Ruota(Dia, kPasso, mate, qRuota, T1b, UR1b, qRuota, T2b, UR2b, Pmbar, RPM, 0)
            EtaDryBal2 = r(2) : EtaHumBal2 = r(3)
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Outdoor-air correction factor and exhaust-air transfer ratio (%) of a wheel: seal leakage
    ''' grows with the pressure difference, carry-over with the speed; a purge sector (1..3)
    ''' returns most of the carry-over to the outdoor side. Returns 1 on a wheel or flow of 0.
    ''' </summary>
    Public Function Torna_OACF_EATR(ByVal Dia As Double, ByVal Q As Double, ByVal DP As Double, ByVal RPM As Double, _
                                    ByVal kPurge As Integer, ByRef OACF As Double, ByRef EATR As Double) As Integer
        Dim carry, leak, taglio As Double
        If Dia <= 0 Or Q <= 0 Then Return 1
        If RPM <= 0 Then RPM = 10
        carry = POROSITA * Math.PI * (Dia / 1000) ^ 2 / 4 * 0.92 * PROF * RPM * 60
        leak = 12 * Dia / 1000 * Math.Sqrt(Math.Max(0, DP))
        taglio = Math.Min(0.9, 0.3 * kPurge)
        EATR = 100 * (carry * (1 - taglio) + 0.5 * leak) / Q
        OACF = 1 + (leak + carry * taglio) / Q
        Return 0
    End Function

    ''' <summary>
    ''' Indirect evaporative cooling on a plate: the exhaust is sprayed towards its wet bulb,
    ''' then cools the fresh air with the plate's dry efficiency. iMODevap 0 reads iDry as the
    ''' supply set-point, 1 reads iWet as the water sprayed (kg/h); one and a half times the
    ''' water evaporated is sprayed. Returns 0, 1 (water above 3 times what the exhaust can take),
    ''' 2 (below a tenth of it), 5 (set-point below the reachable supply temperature) or 6
    ''' (above the dry plate's outlet); on 5 and 6 T1o is that limit.
    ''' </summary>
    Public Function CalcIEC(ByVal P_atm As Double, ByVal T1 As Double, ByVal UR1 As Double, ByVal T2 As Double, ByVal UR2 As Double, _
                            ByVal iDry As Double, ByVal iWet As Double, ByVal iMODevap As Integer, ByVal Depth As Double, _
                            ByVal L_length As Double, ByVal H_height As Double, ByVal Heli As Double, ByVal Quota_D As Double, _
                            ByVal nApp As Integer, ByVal Q1 As Double, ByVal Q2 As Double, ByVal eta_dry As Double, _
                            ByVal RTdry As Double, ByVal comb As Integer, ByVal DryWet As Integer, _
                            ByRef T1o As Double, ByRef T2o As Double, ByRef UR2o As Double, ByRef UR1o As Double, _
                            ByRef Eta As Double, ByRef Potenza As Double, ByRef ExcessWater As Double, _
                            ByRef H2O As Double, ByRef Rapporto As Double) As Integer
        Dim P, m1, m2, x1, x2, WB, EvapMax, Evap, f, Tmax, Tmin, eps, T2w As Double
        P = P_atm * 101325
        eps = IIf(eta_dry > 1, eta_dry / 100, eta_dry)
        m1 = Q1 / 3600 * 1.204 : m2 = Q2 / 3600 * 1.204
        x1 = X(P, T1, UR1) : x2 = X(P, T2, UR2)
        WB = BulboUmido(P, T2, x2)
        EvapMax = m2 * (X(P, WB, 100) - x2) * 3600
        Dim cr As Double = Math.Min(m1, m2) / m1
        Tmax = T1 - eps * cr * (T1 - T2)
        Tmin = T1 - eps * cr * (T1 - (T2 - 0.95 * (T2 - WB)))
        If iMODevap = 1 Then
            H2O = iWet
            If H2O > 3 * EvapMax Then Return 1
            If H2O < 0.1 * EvapMax Then Return 2
            Evap = Math.Min(EvapMax, H2O / 1.5)
        Else
            If iDry < Tmin Then T1o = Tmin : Return 5
            If iDry > Tmax Then T1o = Tmax : Return 6
            Evap = (Tmax - iDry) / (Tmax - Tmin) * EvapMax
            H2O = 1.5 * Evap
        End If
        f = IIf(EvapMax > 0, Evap / EvapMax, 0)
        T2w = T2 - f * 0.95 * (T2 - WB)
        T1o = T1 - eps * cr * (T1 - T2w)
        ExcessWater = H2O - Evap
        UR1o = UR(P, T1o, x1)
        T2o = T2w + m1 / m2 * (T1 - T1o)
        UR2o = UR(P, T2o, x2 + Evap / 3600 / m2)
        Eta = 100 * (T1 - T1o) / (T1 - WB)
        Potenza = m1 * 1.006 * (T1 - T1o)
        Rapporto = IIf(T1 <> T2, 100 * (T1 - T1o) / (T1 - T2), 0)
        Return 0
    End Function

End Module
