''' <summary>
''' Selects and prices heat-recovery units, either plate exchangers through the IPLTCalc library
''' object or rotary wheels through SeleRota and related helpers, and prices single product codes.
''' CalcRecuInc is the main entry: it checks the password, copies the numeric input array into the
''' shared dataInp record with AssettoInputDaMatrice, loads commercial data from CliePass or from
''' the input array, and then dispatches to CalcPiastre or CalcRotativi. Both calculation paths
''' write one row per result into dOut and sOut, indexed by the OUT column constants, and return
''' either a result count or an error code. dataInp, CliePass and IPLTCalc are shared by every
''' method here, so the order of calls matters: inputs are loaded first, then commercial data, then
''' library settings, then the selection itself. CalcoloEvaporativo only works after a plate
''' selection has filled IPLTCalc, and CalcPrezzo prices a code string without running a selection.
''' </summary>
Public Class CalcBox
    ''' <summary>
    ''' Runs CalcIEC on the first result row, index 0, of a finished plate selection. It reads
    ''' geometry and dry efficiency from IPLTCalc at index 0 and air conditions from dataInp, then
    ''' writes the outcome back into row 0 of dOut. It returns CalcIEC's status code unchanged, and
    ''' CalcPiastre maps that code to its own result or error value.
    ''' </summary>
    Public Function CalcoloEvaporativo(ByRef dOut(,) As Double) As Integer
        Dim TempRinnovo, UmidRel, TempEspulsa, UmidRelEspulsa As Double
        Dim CalcConcluso As Integer
        Dim P_atm, w_RinnovoOut, u_RelRinnovoOut, w_EspulsaOut, u_RelEspulsaOut, Eta As Double
        Dim ExcessWater, H2O_Spruzzata As Double
        Dim PotenzaOut, OUTRapporto As Double

        ' Converts mmHg to atmospheres by dividing by 760, so iPmmHg = 760 gives P_atm = 1.0 and
        ' 722 gives about 0.95.
        P_atm = dataInp.iPmmHg / 760

        TempRinnovo = dataInp.TempAriaRinnovoIN
        UmidRel = dataInp.UmidRelRinnovoIN
        TempEspulsa = dataInp.TempAriaEspulsaIN
        UmidRelEspulsa = dataInp.UmidRelEspulsaIN
        Dim iDry, iWet As Double
        Dim iMODevap As Integer
        iMODevap = 0
        ' When TipoCalc_IEC is 1, InpuCalc_IEC is the dry input and iMODevap stays 0. Any other
        ' value treats it as the wet input and sets iMODevap to 1. For example, TipoCalc_IEC = 2
        ' with InpuCalc_IEC = 18 gives iDry = 0, iWet = 18 and iMODevap = 1.
        If dataInp.TipoCalc_IEC = 1 Then
            iDry = dataInp.InpuCalc_IEC
            iWet = 0
        Else
            iDry = 0
            iWet = dataInp.InpuCalc_IEC
            iMODevap = 1
        End If
        Dim Depth, L_length, H_height, Heli, Quota_D As Double
        Dim nApp As Integer

        Dim Qinp_r As Double
        Dim Qinp_e As Double


        Depth = IPLTCalc.ProfonditaModelloScelto(0)
        ' The finned length goes through Round_PerDifetto, as AssettoOut does for
        ' OUTLunghAlettata, so the evaporative calculation uses the same length that is reported
        ' for row 0.
        L_length = Round_PerDifetto(IPLTCalc.LunghezzaAlettata(0))
        H_height = IPLTCalc.P_mm()
        Heli = IPLTCalc.AltezzaModelloScelto(0)
        Quota_D = IPLTCalc.QuotaD(0)
        nApp = IPLTCalc.NrApp_AHU()

        Dim eta_dry, RTdry As Double
        ' iQar and iQae hold the flows already adjusted by Assetto_LibCalcValoComuni, so that
        ' method must have run before this one; CalcPiastre calls it before the selection.
        Qinp_r = dataInp.iQar
        Qinp_e = dataInp.iQae

        eta_dry = IPLTCalc.Calc_DryEta_bal_designT(0)
        RTdry = IPLTCalc.Eta_dry_Qae_bal

        Dim comb As Integer
        Dim DryWet As Integer

        comb = 5
        DryWet = 1

        ' CalcIEC's return code decides which of the trailing result variables are copied into
        ' dOut below.
        CalcConcluso = CalcIEC(P_atm, TempRinnovo, UmidRel, _
                               TempEspulsa, UmidRelEspulsa, _
                               iDry, iWet, iMODevap, _
                               Depth, L_length, H_height, Heli, Quota_D, _
                               nApp, Qinp_r, Qinp_e, _
                               eta_dry, RTdry, comb, DryWet, _
                               w_RinnovoOut, w_EspulsaOut, _
                               u_RelEspulsaOut, u_RelRinnovoOut, _
                               Eta, PotenzaOut, ExcessWater, H2O_Spruzzata, OUTRapporto)

        CalcoloEvaporativo = CalcConcluso
        ' Status 0 copies all nine evaporative results into row 0, replacing the values AssettoOut
        ' wrote there for the same columns.
        If CalcConcluso = 0 Then
            dOut(0, OUTTempAriaEspulsa) = w_EspulsaOut
            dOut(0, OUTUmidRelEspulsa) = u_RelEspulsaOut
            dOut(0, OUTTempAriaRinnovo) = w_RinnovoOut
            dOut(0, OUTUmidRelRinnovo) = u_RelRinnovoOut
            dOut(0, OUTPotenza) = PotenzaOut
            dOut(0, OUTRendimento) = Eta
            dOut(0, OUTRappTemp) = OUTRapporto
            dOut(0, OUTExcessWater) = ExcessWater
            dOut(0, OUTOUTH2O_Spruzzata) = H2O_Spruzzata

        Else
            ' Any nonzero status first clears the same nine columns, so no stale selection value
            ' survives. Afterwards, codes 1 and 2 keep only the sprayed water, codes 5 and 6 keep
            ' only the renewal outlet temperature, and every other code leaves all nine at 0.
            dOut(0, OUTTempAriaEspulsa) = 0
            dOut(0, OUTUmidRelEspulsa) = 0
            dOut(0, OUTTempAriaRinnovo) = 0
            dOut(0, OUTUmidRelRinnovo) = 0
            dOut(0, OUTPotenza) = 0
            dOut(0, OUTRendimento) = 0
            dOut(0, OUTRappTemp) = 0
            dOut(0, OUTExcessWater) = 0
            dOut(0, OUTOUTH2O_Spruzzata) = 0

            Select Case CalcConcluso
                Case 1, 2
                    dOut(0, OUTOUTH2O_Spruzzata) = H2O_Spruzzata
                Case 5, 6
                    ' The renewal outlet temperature is reported 0.1 lower than CalcIEC's value;
                    ' for example, 12.4 becomes 12.3.
                    dOut(0, OUTTempAriaRinnovo) = w_RinnovoOut - 0.1
            End Select
        End If


    End Function
    ''' <summary>
    ''' Forwards all arguments to Torna_OACF_EATR and returns its result. The function has no
    ''' declared type, so its return value is an Object. The caller gets results only through that
    ''' return value and the ByRef OACF and EATR.
    ''' </summary>
    Public Function Calc_OACF_EATR(ByVal Dia_mm As Double, _
                              ByVal Qr As Double, _
                              ByVal DP As Double, _
                              ByVal Rpm As Integer, _
                              ByVal kPurge As Integer, _
                              ByRef OACF As Double, _
                              ByRef EATR As Double)

        Calc_OACF_EATR = Torna_OACF_EATR(Dia_mm, Qr, DP, Rpm, kPurge, OACF, EATR)

    End Function
    ''' <summary>
    ''' Prices one product code. It returns 2 when the password check fails, 3 when the normalised
    ''' code is too short, and otherwise the status of CalcPrezzoRotativo or CalcPrezzoPiastra.
    ''' dPrice, sclie and sValuta are reset first, so they stay at 0 or empty on codes 2 and 3.
    ''' </summary>
    Public Function CalcPrezzo(ByVal sPassWord As String, _
                               ByVal sPat As String, _
                               ByVal sSigla As String, _
                                ByVal d_sc() As Double, _
                                ByRef sclie As String, _
                                ByRef sValuta As String, _
                                ByRef nValuta As Integer, _
                                ByRef dPrice As Double) As Integer


        Dim CalcConcluso As Integer
        Dim lOk As Boolean
        Dim Codice As String
        Dim code_top As String
        Dim LunghezzaCodice As Integer
        Dim iCodGr As Double
        Dim mastersc As Boolean


        lOk = True
        mastersc = False

        ' dataInp is shared across calls, so the address mode and client path are reset here;
        ' without this, a path from an earlier call could reach VerificaPassword.
        dataInp.ForAdr = 0
        dataInp.PathClie = ""
        dataInp.Password = Trim(sPassWord)
        sclie = ""
        sValuta = ""

        dPrice = 0
        CalcConcluso = 0

        ' A value of 9999 in d_sc(InfoCalc) selects master pricing. The password check is skipped,
        ' no client fields are returned, and the price group is taken from d_sc(1) instead of
        ' CliePass.
        If d_sc(InfoCalc) = 9999 Then
            mastersc = True
            lOk = True
        End If

        If Not mastersc Then
            ' A non-empty path switches ForAdr to 1 and stores the trimmed path before
            ' VerificaPassword is called. An empty path leaves ForAdr at 0 and PathClie empty.
            If sPat <> "" Then
                dataInp.ForAdr = 1
                dataInp.PathClie = Trim(sPat)
            End If
            lOk = VerificaPassword()
        End If


        If lOk Then
            If Not mastersc Then
                ' CliePass fields are read only after a successful check, and nValuta is left
                ' untouched in master mode.
                sclie = CliePass.RagioneSociale
                sValuta = CliePass.sValuta
                nValuta = CliePass.Valuta
                iCodGr = CliePass.CodGr
            Else
                iCodGr = d_sc(1)
            End If

            ' The code has its spaces removed and is upper-cased, so "r 12345 67890" becomes
            ' "R1234567890". A leading R routes to rotary pricing, which needs at least 12
            ' characters. Any other first character routes to plate pricing, which needs at least
            ' 14. For example, a 13-character plate code returns 3 without pricing.
            Codice = StrConv(ToglieSpazi(sSigla), vbUpperCase)
            code_top = Left(Codice, 1)

            LunghezzaCodice = Len(Codice)

            If code_top = "R" Then
                If LunghezzaCodice >= 12 Then
                    CalcConcluso = CalcPrezzoRotativo(Codice, iCodGr, d_sc, dPrice)
                Else
                    CalcConcluso = 3
                End If
            Else
                If LunghezzaCodice > 13 Then
                    CalcConcluso = CalcPrezzoPiastra(Codice, iCodGr, d_sc, dPrice)
                Else
                    CalcConcluso = 3
                End If
            End If
        Else
            CalcConcluso = 2
        End If

        CalcPrezzo = CalcConcluso

    End Function
    ''' <summary>
    ''' Main calculation entry. sInp(0) is the password, sInp(1) the address mode, and sInp(2) and
    ''' sInp(3) the client and log paths, which are read only when the mode is 1. dInp(0) chooses
    ''' plate or rotary. It returns Err_No_Pasw on a failed check; otherwise it returns
    ''' ControlloInput's error code or the result count or error from CalcPiastre or CalcRotativi.
    ''' </summary>
    Public Function CalcRecuInc(ByVal sInp() As String, _
                                ByVal dInp() As Double, _
                                ByRef dOut(,) As Double, _
                                ByRef sSigla(,) As String) As Integer
        Dim CalcConcluso As Integer
        Dim lOk As Boolean
        Dim tipo_CalcD As Integer

        lOk = True
        CalcConcluso = 0
        tipo_CalcD = 0


        dataInp.Password = sInp(0)
        dataInp.ForAdr = sInp(1)

        ' Both paths are cleared first, so a call with mode 0 never keeps the paths from a
        ' previous call.
        dataInp.PathClie = ""
        dataInp.PathLog = ""

        If dataInp.ForAdr = 1 Then
            dataInp.PathClie = sInp(2)
            dataInp.PathLog = sInp(3)
        End If

        dataInp.PLT_ROTA = dInp(0)

        ' For any password other than the master literal, dInp(50) is forced to 0 before the input
        ' is parsed, so the user-origin flag read later cannot come from the caller. The array is
        ' passed ByVal, but it is still the caller's array, so the caller sees this write.
        If dataInp.Password <> "MASTER-PASSWORD" Then
            dInp(50) = tipo_CalcD
        End If

        ' IPLTCalc is created only for plate calculations. The rotary path and its commercial-data
        ' setup never touch it.
        If dataInp.PLT_ROTA = CALC_PIASTRE Then
            IPLTCalc = New PLT_CALCLib.Piastre
        End If

        If dataInp.Password <> "MASTER-PASSWORD" Then
            lOk = VerificaPassword()
        End If

        ' A failed check returns before any input is parsed, so dataInp keeps whatever the
        ' previous call left in it apart from the fields set above.
        If lOk = False Then
            CalcRecuInc = Err_No_Pasw
            Exit Function
        End If

        If dataInp.Password <> "MASTER-PASSWORD" Then
            If CliePass.Perm_2 Then dInp(50) = tipo_CalcD
        End If

        ' The input matrix is loaded for both paths. With the master password ControlloInput is
        ' skipped, so lOk stays True and CalcConcluso stays 0.
        AssettoInputDaMatrice(dInp, dataInp.PLT_ROTA)
        If dataInp.Password <> "MASTER-PASSWORD" Then
            lOk = ControlloInput(dataInp.PLT_ROTA, CalcConcluso)
        End If


        ' Commercial data comes from dInp positions 71 to 84 for the master password, and from
        ' CliePass otherwise. It must be set before the calculation, because prices are computed
        ' during selection.
        If lOk Then
            If dataInp.Password = "MASTER-PASSWORD" Then
                Assetto_DatiCommercialiMkt(dInp, dataInp.PLT_ROTA)
            Else
                If dataInp.PLT_ROTA = CALC_PIASTRE Then
                    Assetto_DatiCommerciali()
                Else
                    Assetto_DatiCommercialiRota()
                End If
            End If

            If dataInp.PLT_ROTA = CALC_PIASTRE Then
                CalcConcluso = CalcPiastre(dOut, sSigla)
                ' The library object is released after each plate run, and the next plate call
                ' creates a fresh one.
                IPLTCalc = Nothing
            Else
                CalcConcluso = CalcRotativi(dOut, sSigla)
            End If

        End If
        CalcRecuInc = CalcConcluso

    End Function

    ''' <summary>
    ''' Runs a plate selection or verification. It validates the mode-specific inputs, sets library
    ''' values and geometry, and calls IPLTCalc.Selezione. It then sizes and fills the output
    ''' arrays, sorts them by price, and optionally runs the summer recalculation and the
    ''' evaporative calculation. The return value is the result count, which may be trimmed or
    ''' replaced by an error code.
    ''' </summary>
    Private Function CalcPiastre(ByRef dOut(,) As Double, ByRef sOut(,) As String) As Integer
        Dim sError, sSC As String
        Dim NumeroRisultati As Integer
        Dim NumeroRemixApp As Integer
        Dim OkCross As Boolean
        Dim bDbAperto As Boolean
        Dim NumeroRisultatiEff As Integer
        Dim Calc_IEC_Conc As Integer
        sSC = ""
        sError = ""
        IPLTCalc.clabpl = 11032013
        IPLTCalc.Taglio = 0
        dataInp.iTariffNumber = "8419.50.80"

        RitornoRecord(dataInp.Password)
        ' SeleVeri decides between selection and verification and may return a message in sError.
        ' sOut must already be sized by the caller here, because the message goes into sOut(0, 1)
        ' before any ReDim.
        IPLTCalc.SelezioneVerifica = SeleVeri(sError)

        If dataInp.Password <> "MASTER-PASSWORD" AndAlso sError <> "" Then
            CalcPiastre = Err_No_Calc
            sOut(0, 1) = sError
            Exit Function
        End If

        ' Verification mode opens the database through mdlFunctions.Init. bDbAperto records this
        ' so the connection is closed after the checks; the early exits in the verification branch
        ' close it themselves.
        If IPLTCalc.SelezioneVerifica = VERIFICA Then
            mdlFunctions.Init()
            bDbAperto = True

        End If


        ' Common values are set before geometry because Assetto_LibCalcGeometria calls
        ' Set_PLTForVeri, which zeroes the pressure-drop and efficiency limits set here when in
        ' verification mode.
        Assetto_LibCalcValoComuni()
        Assetto_LibCalcGeometria()
        OkCross = True


        If IPLTCalc.SelezioneVerifica = VERIFICA Then
            If dataInp.Password <> "MASTER-PASSWORD" Then
                ' checkGeo_ForCalcPia receives NumeroRemixApp, which GoSecondoCalcolo reads later.
                ' With the master password these checks are skipped and NumeroRemixApp stays 0.
                OkCross = checkGeo_ForCalcPia(NumeroRemixApp)

                If Not OkCross Then
                    CalcPiastre = Err_No_Calc
                    mdlFunctions.DB.CloseConnection()
                    Exit Function
                End If

                If OkCross Then
                    If VerificaLunghezzaBypass(sSC) = Err_Lung_Bp Then
                        CalcPiastre = Err_No_Calc
                        sOut(0, 1) = sSC
                        mdlFunctions.DB.CloseConnection()
                        Exit Function
                    End If
                End If
            End If
        Else

            ' Selection mode needs a positive maximum pressure drop; for example, DPmax = 0
            ' returns Errinput_DeltaPmax. No database is open in this branch, so nothing needs
            ' closing.
            If dataInp.DPmax <= 0 Then
                CalcPiastre = Errinput_DeltaPmax
                Exit Function
            End If

            If Check_SerraLatoEspulsa() Then
                If dataInp.CodeTempRange >= TEMP_V Then
                    CalcPiastre = Err_BP_EXP_Plastic
                    Exit Function
                End If

            End If
        End If


        If bDbAperto Then
            mdlFunctions.DB.CloseConnection()
        End If

        ' OkCross can only be False on the path that has already exited, so the selection runs
        ' whenever this point is reached.
        If OkCross Then
            NumeroRisultati = IPLTCalc.Selezione()
            ' ReDim discards previous contents and creates rows 0 to NumeroRisultati, one more
            ' than the results need. The column bound SecondOUTLibero_10 must cover every OUT
            ' column that AssettoOut writes.
            ReDim dOut(NumeroRisultati, SecondOUTLibero_10)
            ReDim sOut(NumeroRisultati, 10)
        End If


        ' Only counts from 1 to 899 are treated as results. Zero, or 900 and above, skips output
        ' filling and is returned as it stands.
        If NumeroRisultati > 0 And NumeroRisultati < 900 Then

            AssettoOut(NumeroRisultati, dOut, sOut)
            ' Ordina sorts the rows by price and reports the effective row count, which replaces
            ' the count from Selezione for everything that follows.
            Ordina(dOut, sOut, OUTPrezzo, NumeroRisultati, NumeroRisultatiEff, False)
            NumeroRisultati = NumeroRisultatiEff


            If GoSecondoCalcolo(NumeroRemixApp) Then
                RicalcoloEstate(NumeroRisultati, dOut)
            End If

            ' The evaporative calculation uses row 0 after sorting. Status 0 reduces the result to
            ' that single row; statuses 1, 2, 5 and 6 replace the count with error codes; any
            ' other status leaves the count unchanged.
            If dataInp.Calc_IEC = 1 Then
                Calc_IEC_Conc = CalcoloEvaporativo(dOut)
                Select Case Calc_IEC_Conc
                    Case 0
                        NumeroRisultati = 1
                    Case 1
                        NumeroRisultati = Err_H2O_Max
                    Case 2
                        NumeroRisultati = Err_H2O_Min
                    Case 5
                        NumeroRisultati = Err_SETPOINT_MIN
                    Case 6
                        NumeroRisultati = Err_SETPOINT_MAX
                End Select
            End If


        End If


        CalcPiastre = NumeroRisultati

        ' The log is written only when a log directory is set, and only by runs that reach this
        ' point; the early exits above write no log.
        If Data_Dir_Log <> "" Then
            ScrivoLog(NumeroRisultati, dOut, sOut)
        End If
    End Function


    ''' <summary>
    ''' Copies the client's group, per-range discounts and price multiplier from CliePass into
    ''' IPLTCalc for plate pricing. CodiceCliente is set to 0, while the dedicated discounts are
    ''' looked up with the client's archive number.
    ''' </summary>
    Private Sub Assetto_DatiCommerciali()
        dataInp.kGruppo = CliePass.Gruppo
        dataInp.kClie = CliePass.NumeMktArch
        IPLTCalc.CodiceCliente = 0
        IPLTCalc.PermessoPassiEstesi = 1
        IPLTCalc.GruppoCommerciale = dataInp.kGruppo

        Call ScontiDedicati(CliePass.NumeMktArch)

        IPLTCalc.Sconto_F07_12 = CliePass.Sc_F_SL1
        IPLTCalc.Sconto_F14_16 = CliePass.Sc_F_SL2
        IPLTCalc.Sconto_F18_24 = CliePass.Sc_F_SL3
        IPLTCalc.Sconto_Z07_12 = CliePass.Sc_Z_SL1
        IPLTCalc.Sconto_Z14_17 = CliePass.Sc_Z_SL2
        IPLTCalc.Sconto_Z18_24 = CliePass.Sc_Z_SL3
        IPLTCalc.Sconto_A03_06 = CliePass.Sc_A_SL1
        IPLTCalc.Sconto_B03_06 = CliePass.Sc_B_SL1
        IPLTCalc.Sconto_E0706_1211 = CliePass.Sc_E_SL1
        IPLTCalc.Sconto_E1413_1614 = CliePass.Sc_E_SL2
        IPLTCalc.Sconto_E1816_2422 = CliePass.Sc_E_SL2
        IPLTCalc.MoltiplicatorePrezzi = CliePass.Moltiplica


    End Sub

    ''' <summary>
    ''' Copies the rotary client data into dataInp only. CalcRotativi later reads kSc_*, kMolt,
    ''' kGruppo and CodValuta to build the price and the currency name.
    ''' </summary>
    Private Sub Assetto_DatiCommercialiRota()
        dataInp.kClie = CliePass.NumeMktArch
        dataInp.kMolt = CliePass.Moltiplica
        dataInp.kGruppo = CliePass.Gruppo

        dataInp.kSc_WR_SL1 = CliePass.Sc_WR_SL1
        dataInp.kSc_WR_SL2 = CliePass.Sc_WR_SL2
        dataInp.kSc_WS_SL1 = CliePass.Sc_WS_SL1
        dataInp.kSc_WS_SL2 = CliePass.Sc_WS_SL2
        dataInp.kSc_WA_SL1 = CliePass.Sc_WA_SL1
        dataInp.kSc_WA_SL2 = CliePass.Sc_WA_SL2
        dataInp.CodValuta = CliePass.Valuta

    End Sub
    ''' <summary>
    ''' Master-mode commercial data comes straight from the input array: dInp(71) to dInp(74) hold
    ''' the client, group, currency and multiplier. Plate calculations push dInp(75) to dInp(84)
    ''' into IPLTCalc's discounts, while rotary calculations store dInp(75) to dInp(80) in dataInp.
    ''' </summary>
    Private Sub Assetto_DatiCommercialiMkt(ByVal dInp() As Double, ByVal TipoCalc As Integer)
        dataInp.kClie = dInp(71)
        dataInp.kMolt = dInp(74)
        dataInp.kGruppo = dInp(72)
        dataInp.CodValuta = dInp(73)
        If TipoCalc = CALC_PIASTRE Then
            IPLTCalc.CodiceCliente = dataInp.kClie
            IPLTCalc.PermessoPassiEstesi = 1
            IPLTCalc.GruppoCommerciale = dataInp.kGruppo
            ScontiDedicati(IPLTCalc.CodiceCliente)
            IPLTCalc.Sconto_F07_12 = dInp(75)
            IPLTCalc.Sconto_F14_16 = dInp(76)
            IPLTCalc.Sconto_F18_24 = dInp(77)
            IPLTCalc.Sconto_Z07_12 = dInp(78)
            IPLTCalc.Sconto_Z14_17 = dInp(79)
            IPLTCalc.Sconto_Z18_24 = dInp(80)
            IPLTCalc.Sconto_A03_06 = dInp(81)
            IPLTCalc.Sconto_B03_06 = dInp(82)
            IPLTCalc.Sconto_E0706_1211 = dInp(83)
            IPLTCalc.Sconto_E1413_1614 = dInp(84)
            IPLTCalc.Sconto_E1816_2422 = dInp(84)
            IPLTCalc.MoltiplicatorePrezzi = dataInp.kMolt
        Else
            dataInp.kSc_WR_SL1 = dInp(75)
            dataInp.kSc_WR_SL2 = dInp(76)
            dataInp.kSc_WS_SL1 = dInp(77)
            dataInp.kSc_WS_SL2 = dInp(78)
            dataInp.kSc_WA_SL1 = dInp(79)
            dataInp.kSc_WA_SL2 = dInp(80)
        End If

    End Sub
    ''' <summary>
    ''' SetPressAmb returns the pressure value and fills Pamb_mbar and Z_altitudine.
    ''' AdeguoPortataStd then turns the input flows into the first-condition flows, which are stored
    ''' in iQar and iQae for CalcoloEvaporativo and also passed to the library.
    ''' </summary>
    Private Sub Assetto_LibCalcValoComuni()
        IPLTCalc.MaxPerditaCaricoAmmessa = dataInp.DPmax
        IPLTCalc.TipoRendimentoMin = dataInp.TipoRendimentoMinimo
        IPLTCalc.RendimentoMinimo = dataInp.RendimentoMin
        IPLTCalc.TemperatureRange = dataInp.CodeTempRange
        Dim Qar, Qae As Double
        Dim P_atmD, Pamb_mbar, Z_altitudine As Double
        P_atmD = SetPressAmb(Pamb_mbar, Z_altitudine)
        AdeguoPortataStd(PRIMO_CALCOLO, P_atmD, Qar, Qae)
        dataInp.iQar = Qar
        dataInp.iQae = Qae
        IPLTCalc.PressioneAtmosferica = Pamb_mbar
        IPLTCalc.AltitudineSulMare = Z_altitudine
        IPLTCalc.PortataAriaRinnovo = Qar
        IPLTCalc.TempInAriaRinnovo = dataInp.TempAriaRinnovoIN()
        IPLTCalc.UmidRelRinnovoIN = dataInp.UmidRelRinnovoIN
        IPLTCalc.PortataAriaEspulsa = Qae
        IPLTCalc.TempInAriaEspulsa = dataInp.TempAriaEspulsaIN()
        IPLTCalc.UmidRelEspulsaIn = dataInp.UmidRelEspulsaIN
        IPLTCalc.OrigineCliente = dataInp.UtenteUsa()
        IPLTCalc.DP_diff_int = dataInp.iDP_Diff

    End Sub
    ''' <summary>
    ''' Selection settings: one unit in series and the AF option off in both the library and
    ''' dataInp. An unset external length limit of 0 is replaced by -12000.
    ''' </summary>
    Private Sub Set_PLTForSele()
        IPLTCalc.NumeroApparecchiInSerie = 1
        If IPLTCalc.LimiteLunghezzaEsterna = 0 Then
            IPLTCalc.LimiteLunghezzaEsterna = -12000
        End If
        IPLTCalc.Opz_AF = OP_NO
        dataInp.OpzAF = OP_NO
    End Sub
    ''' <summary>
    ''' Verification settings: the model is fixed by TornoModelloFissato and the length type is
    ''' external. The selection limits are zeroed at the end, so the fixed model is evaluated
    ''' without filtering, and DeltaLungh = 1 overrides the step chosen in Assetto_LibCalcGeometria.
    ''' </summary>
    Private Sub Set_PLTForVeri()

        dataInp.iModelloScelto = TornoModelloFissato()
        dataInp.TipoLunghezzaScelta = LUNG_EXT

        If dataInp.Password <> "MASTER-PASSWORD" Then
            Select Case dataInp.ModoCalcolo
                ' Outside the master literal, SINGOLO and DUE_SERIE force one unit in series and
                ' every other mode needs at least two. For example, an input of 1 becomes 2, while
                ' 3 stays 3.
                Case SINGOLO, DUE_SERIE
                    dataInp.NumeroApparecchiInSerie = 1
                Case Else
                    If dataInp.NumeroApparecchiInSerie < 2 Then
                        dataInp.NumeroApparecchiInSerie = 2
                    End If
            End Select


        End If
        IPLTCalc.NumeroApparecchiInSerie = dataInp.NumeroApparecchiInSerie
        IPLTCalc.LunghezzaScelta = dataInp.LunghezzaScelta

        ' A model above MOD_A06 requested in series A is sent to the library as series B with
        ' pitch PASSO_R. dataInp.Serie stays A, so the caller's series-A handling still runs.
        If dataInp.iModelloScelto > MOD_A06 And dataInp.Serie = SERIE_A Then
            IPLTCalc.SerieScelta = SERIE_B
            IPLTCalc.CodiceDelPassoScelto = PASSO_R
        End If

        IPLTCalc.ModelloScelto = dataInp.iModelloScelto
        IPLTCalc.TipoLunghezzaScelta = dataInp.TipoLunghezzaScelta

        ' A series B choice, including one promoted just above, becomes series Z when Is_SerieZ
        ' accepts the model, pitch and modular count.
        If IPLTCalc.SerieScelta = SERIE_B Then
            If Is_SerieZ(IPLTCalc.ModelloScelto, IPLTCalc.CodiceDelPassoScelto, IPLTCalc.ApparecchiModulari) Then

                IPLTCalc.SerieScelta = SERIE_Z

            End If
        End If

        IPLTCalc.DeltaLungh = 1
        IPLTCalc.LimiteAltezzaRecuperatore = 0
        IPLTCalc.LimiteLunghezzaEsterna = 0
        IPLTCalc.MaxPerditaCaricoAmmessa = 0
        IPLTCalc.RendimentoMinimo = 0
        IPLTCalc.TipoRendimentoMin = 0
        IPLTCalc.Precision = 0

        IPLTCalc.ModoCalcolo = dataInp.ModoCalcolo
    End Sub

    ''' <summary>
    ''' Pushes geometry and option inputs from dataInp into IPLTCalc. It then calls the selection or
    ''' verification setup, which overrides some of these values, and finally applies
    ''' series-specific side and cut rules.
    ''' </summary>
    Private Sub Assetto_LibCalcGeometria()
        dataInp.iTaglio_E = 0
        IPLTCalc.ApparecchiModulari = 0
        IPLTCalc.NumeroDiSerrande = 0
        IPLTCalc.IsWesp = 1


        ' The safety factor is accepted only from -50 to 50 inclusive; for example, 60 becomes 0
        ' and -50 is kept.
        If dataInp.FattoreSicurezza >= -50 And dataInp.FattoreSicurezza <= 50 Then
            IPLTCalc.SafetyFactor = dataInp.FattoreSicurezza
        Else
            IPLTCalc.SafetyFactor = 0
        End If

        If dataInp.StepCento = 1 Then
            IPLTCalc.DeltaLungh = DELTA_100
        Else
            IPLTCalc.DeltaLungh = DELTA_50
        End If

        IPLTCalc.SerieScelta = dataInp.Serie
        IPLTCalc.Materiale = dataInp.materiale
        IPLTCalc.CodiceDelPassoScelto = dataInp.Passo
        ' The chosen length is set equal to the external length before both are passed to the
        ' library, so the two library values match.
        dataInp.LunghezzaScelta = dataInp.LunghezzaEsterna
        IPLTCalc.TipoLunghezzaScelta = dataInp.TipoLunghezzaScelta
        IPLTCalc.LimiteLunghezzaEsterna = dataInp.LunghezzaEsterna
        IPLTCalc.LunghezzaScelta = dataInp.LunghezzaScelta()

        IPLTCalc.TipoAltezzaLimite = dataInp.AltezzaLatoDiago
        IPLTCalc.LimiteAltezzaRecuperatore = dataInp.AltezzaEsterna
        IPLTCalc.OpzioneCP = 0
        IPLTCalc.OpzionePV = 0
        IPLTCalc.OpzioneFiancoCliente = FiancoDefinito()
        If dataInp.FiancoScelto = 0 Then
            IPLTCalc.FiancoForzato = 0
        Else
            IPLTCalc.FiancoForzato = 1
        End If
        IPLTCalc.Opz_AF = dataInp.OpzAF()
        IPLTCalc.OpzioneAZ = dataInp.OpzAZ
        IPLTCalc.OpzioneCD = dataInp.OpzCD()

        IPLTCalc.OpzioneCS = dataInp.OpzCS
        IPLTCalc.OpzioneNS = dataInp.OpzNS
        IPLTCalc.OpzioneRF = dataInp.OpzRF()
        IPLTCalc.OpzioneTV = dataInp.OpzTV()
        IPLTCalc.OpzioneSC = dataInp.SigillaturaSuppl
        IPLTCalc.OpzioneXS = dataInp.OpzXS
        ' Turning on the XS option also turns on SC when SC was 0.
        If dataInp.OpzXS = OP_SI Then
            If IPLTCalc.OpzioneSC = 0 Then
                IPLTCalc.OpzioneSC = OP_SI
            End If
        End If

        IPLTCalc.OpzioneOspedale = 0
        IPLTCalc.CodiceTipoByPass = dataInp.TipoByPass()
        IPLTCalc.DataLunghezzaByPass = dataInp.LunghezzaByPass
        IPLTCalc.LatoByPass = dataInp.LatoBypass
        IPLTCalc.SerrandaVerniciata = dataInp.CodiceMaterialeSerranda

        Dim DiametroAlbero, SporgAlbero, SezioneAlbero As Integer
        DiametroAlbero = dataInp.DiametroAlbero
        SporgAlbero = dataInp.SporgenzaAlbero
        SezioneAlbero = dataInp.SezioneAlbero

        ' Shaft options are chosen only for damper material codes below ALL_NOPP. The local copies
        ' passed in are not written back to dataInp here.
        If (dataInp.CodiceMaterialeSerranda < ALL_NOPP) Then Call SceltaOpzioniAlbero(SezioneAlbero, DiametroAlbero, SporgAlbero)


        If IPLTCalc.SelezioneVerifica = SELEZIONE Then
            Set_PLTForSele()
        Else
            Set_PLTForVeri()
        End If

        ' For series A, any bypass forces the AE side, turns AZ off in both the library and
        ' dataInp, and skips the AE check. Without a bypass, the AE input chooses between the AE
        ' and AZ sides. Series E in verification takes its cut from TornoTaglio_SerieE.
        Select Case dataInp.Serie
            Case SERIE_A

                If dataInp.TipoByPass > NO_BP Then
                    IPLTCalc.OpzioneFiancoCliente = k_FIANCO_AE
                    IPLTCalc.OpzioneAZ = OP_NO
                    dataInp.OpzAE = OP_SI
                    dataInp.OpzAZ = OP_NO
                    Exit Select
                End If
                If dataInp.OpzAE = OP_SI Then
                    IPLTCalc.OpzioneFiancoCliente = k_FIANCO_AE
                    IPLTCalc.OpzioneAZ = OP_NO
                    dataInp.OpzAZ = OP_NO
                Else
                    IPLTCalc.OpzioneFiancoCliente = k_FIANCO_AZ
                    IPLTCalc.OpzioneAZ = OP_SI
                    dataInp.OpzAE = OP_NO
                    dataInp.OpzAZ = OP_SI
                End If

            Case SERIE_E
                If IPLTCalc.SelezioneVerifica = VERIFICA Then
                    dataInp.iTaglio_E = TornoTaglio_SerieE()
                    IPLTCalc.Taglio = dataInp.iTaglio_E
                End If
        End Select

    End Sub
    ''' <summary>
    ''' Fills rows 0 to NumRis-1 of dOut and sOut from IPLTCalc's per-result values. Along the way
    ''' it derives dimensions, bypass speed, gross weight, actuators, torque, no-frost data and the
    ''' product description. Row 0 also carries the currency name, version strings and tariff
    ''' number. It must run before Ordina, which sorts these rows.
    ''' </summary>
    Private Sub AssettoOut(ByVal NumRis As Integer, _
                           ByRef dOut(,) As Double, ByRef sOut(,) As String)
        Dim k_serie, k_mod, k_fianco, num_recu, _
            k_spacing As Integer
        Dim LunghezzaAlettata As Double
        Dim QuotaVS As Double
        Dim QuotaC As Double
        Dim Diagonale As Double
        Dim insieme As String
        Dim AppInseriti As Integer
        Dim code_fianco As String
        Dim i_s As Integer
        Dim TaglioEffettivo As Double
        Dim jk As Integer
        Dim QuotaSerieE, LunghTotale As Double

        insieme = ""
        ' AppInseriti is always reset to 1 before its only use in the bypass speed call.
        AppInseriti = IPLTCalc.NrApp_AHU


        For i_s = 0 To NumRis - 1

            k_serie = IPLTCalc.CodiceSerie(i_s)
            k_mod = IPLTCalc.CodiceModello(i_s)
            ' The side comes from FiancoDefinito, which takes no argument here, so every row uses
            ' the same requested side.
            k_fianco = FiancoDefinito()
            k_spacing = IPLTCalc.CodicePasso(i_s)


            LunghezzaAlettata = Round_PerDifetto(IPLTCalc.LunghezzaAlettata(i_s))
            QuotaC = IPLTCalc.QuotaC(i_s)

            dOut(i_s, OUTkModello) = k_mod
            dOut(i_s, OUTSingDoppio) = IPLTCalc.ModelloDoppio(i_s)
            dOut(i_s, OUTTempAriaEspulsa) = IPLTCalc.TempEspulsaOut(i_s)
            dOut(i_s, OUTUmidRelEspulsa) = IPLTCalc.UReEspulsaOut(i_s)
            dOut(i_s, OUTTempAriaRinnovo) = IPLTCalc.TempRinnovoOut(i_s)
            dOut(i_s, OUTUmidRelRinnovo) = IPLTCalc.UReRinnovoOut(i_s)
            dOut(i_s, OUTVelocitaEspulsa) = IPLTCalc.VelocitaFrontaleEspulsa(i_s)
            dOut(i_s, OUTDPespulsa) = IPLTCalc.DPaEspulsa(i_s)
            dOut(i_s, OUTVelocitaRinnovo) = IPLTCalc.VelocitaFrontaleRinnovo(i_s)
            dOut(i_s, OUTDPrinnovo) = IPLTCalc.DPaRinnovo(i_s)
            dOut(i_s, OUTCondensaEspulsa) = IPLTCalc.DxEspulsa(i_s)
            dOut(i_s, OUTCondensaRinnovo) = IPLTCalc.DxRinnovo(i_s)
            dOut(i_s, OUTLunghTotale) = Round_PerDifetto(IPLTCalc.LunghezzaTotale(i_s))

            Diagonale = IPLTCalc.AltezzaModelloScelto(i_s)


            TaglioEffettivo = 0

            ' Only series E rows have a cut. Other rows keep 0, which is passed on to the bypass
            ' speed, the dimensions and the description.
            If (k_serie = SERIE_E) Then
                TaglioEffettivo = IPLTCalc.TaglioDimensionamento(i_s)
            End If

            dOut(i_s, OUT_TaglioE) = TaglioEffettivo
            dOut(i_s, OUTAltezzaRecup) = Diagonale
            dOut(i_s, OUTLunghAlettata) = LunghezzaAlettata
            dOut(i_s, OUTLunghByPass) = IPLTCalc.LunghezzaByPass(i_s)
            dOut(i_s, OUTDp_ByPass) = IPLTCalc.DP_ByPass(i_s)
            dOut(i_s, OUTPotenza) = IPLTCalc.Potenza(i_s)
            dOut(i_s, OutPercSupBrinEspulsa) = IPLTCalc.PercentFrostEspulsa(i_s)
            dOut(i_s, OutPercSupBrinRinnovo) = IPLTCalc.PercentFrostRinnovo(i_s)
            dOut(i_s, OUTPrezzo) = IPLTCalc.Prezzo(i_s)
            dOut(i_s, OUTRendimento) = IPLTCalc.Rendimento(i_s)
            dOut(i_s, OUTRappTemp) = IPLTCalc.TemperatureRatio(i_s)
            dOut(i_s, OUTDryEta) = IPLTCalc.EtaDry(i_s)
            dOut(i_s, OUTDryRappTemp) = IPLTCalc.RTdry(i_s)
            dOut(i_s, OUTBrinaStartTemp) = IPLTCalc.TempStartFrost(i_s)
            dOut(i_s, OUTFiancoSelected) = AdeguaFianco(k_fianco, _
                           IPLTCalc.OpzioneFiancoSelected(i_s), k_serie, _
                           k_mod)
            dOut(i_s, OUTNumeroRecup) = IPLTCalc.NumeroRecuperatori(i_s)

            num_recu = dOut(i_s, OUTNumeroRecup)
            dOut(i_s, OUTNumModul) = IPLTCalc.NumeroModuli(i_s)

            dOut(i_s, OUTPeso) = IPLTCalc.PesoTotale(i_s)
            ' LunghTotale is the rounded total length reused for the torque and the description.
            LunghTotale = Round_PerDifetto(dOut(i_s, OUTLunghTotale))

            ' QuotaV is reported as the damper dimension only for bypass types other than NO_BP,
            ' BS_BP and BZ_BP; those three report 0.
            Select Case dataInp.TipoByPass

                Case NO_BP, BS_BP, BZ_BP
                    QuotaVS = 0
                Case Else
                    QuotaVS = QuotaV

            End Select


            dOut(i_s, OUTQuotaVSerranda) = QuotaVS

            ' Series E dimensions are computed for each index from E_E to E_C and routed to their
            ' columns. Any index without a matching Case is computed but not stored. E_E4
            ' overwrites the height written above, and E_B1 also replaces Diagonale, which later
            ' feeds the gross weight, actuator count and torque.
            If (k_serie = SERIE_E) Then
                For jk = E_E To E_C
                    QuotaSerieE = IPLTCalc.NewGeo_SERIE_E(TaglioEffettivo, k_mod, jk)

                    Select Case jk
                        Case E_E
                            dOut(i_s, OUTDiagonale) = QuotaSerieE
                        Case E_E4
                            dOut(i_s, OUTAltezzaRecup) = QuotaSerieE
                        Case E_B1
                            dOut(i_s, OUTQuotaB7_SerieE) = QuotaSerieE
                            Diagonale = dOut(i_s, OUTQuotaB7_SerieE)
                        Case E_B
                            dOut(i_s, OUTQuotaB6_SerieE) = QuotaSerieE
                        Case E_E3
                            dOut(i_s, OUTQuotaH_SerieE) = QuotaSerieE
                        Case E_D
                            dOut(i_s, OUTQuotaD_SerieE) = QuotaSerieE
                        Case E_D1
                            dOut(i_s, OUTQuotaD3_SerieE) = QuotaSerieE
                        Case E_C
                            dOut(i_s, OUTQuotaC) = QuotaSerieE

                    End Select

                Next


            Else
                ' Non-E rows take the library's diagonal and C dimension directly, while Diagonale
                ' keeps the model height for the later weight, actuator and torque calculations.
                dOut(i_s, OUTDiagonale) = IPLTCalc.DiagonaleModelloScelto(i_s)
                dOut(i_s, OUTQuotaC) = IPLTCalc.QuotaC(i_s)
            End If

            ' The bypass air speed is computed only when a bypass type is set; otherwise it is 0.
            If dataInp.TipoByPass > NO_BP Then
                AppInseriti = 1
                dOut(i_s, OUTVeloByPass) = IPLTCalc.NewVelocitaSerranda(k_mod, k_serie, dOut(i_s, OUTNumeroRecup), AppInseriti, IPLTCalc.LunghezzaByPass(i_s), TaglioEffettivo)

            Else
                dOut(i_s, OUTVeloByPass) = 0

            End If


            dOut(i_s, OUTEfEnergetica) = IPLTCalc.CalcCOP_Eff(i_s)

            dOut(i_s, OUTClasseRecu) = IPLTCalc.CalcCOP_H(i_s)
            dOut(i_s, OUTDP_Max) = TornaDP_Massima(IPLTCalc.PressDifferenzialeMax(i_s))
            dOut(i_s, OUT_DryEta_bal_designT) = IPLTCalc.Calc_DryEta_bal_designT(i_s)
            dOut(i_s, OUTEtaWet_QarDesignT) = IPLTCalc.Eta_wet_Qar_bal_designT(i_s)
            dOut(i_s, OUT_DryEta_EN13053) = IPLTCalc.CalcCOP_DryEta(i_s)
            dOut(i_s, OUTDPr_std) = IPLTCalc.DPr_std(i_s)
            dOut(i_s, OUTDPe_std) = IPLTCalc.DPe_std(i_s)
            ' The differential-pressure increment is scaled by 100, so a library value of 0.035 is
            ' stored as 3.5.
            dOut(i_s, OUTOUTDP_diff_incr) = IPLTCalc.DP_diff_incremento(i_s) * 100
            dOut(i_s, DeliveryTime) = TempoConsegna(k_serie)
            dOut(i_s, OUTPesoLordo) = calc_PesoLordo(dOut(i_s, OUTPeso), _
                                                   Diagonale, _
                                                   dOut(i_s, OUTLunghTotale))
            dOut(i_s, OUTAttuatori) = NrAttuatori(Diagonale, num_recu, _
                                                 k_serie)
            dOut(i_s, OUTTorque) = ValoreTorque(Diagonale, LunghTotale, k_serie)


                dOut(i_s, OUTCodSerie) = k_serie
                dOut(i_s, OUTCodSpacing) = k_spacing
                ' No-frost bypass data is computed only when the incoming renewal air is below 0,
                ' some frost is reported on either side, and the frost start temperature is above
                ' -99.9. TempMixNoFrost starts as the renewal outlet temperature and is stored
                ' after SetNoFrostQBP.
                If dataInp.TempAriaRinnovoIN < 0 Then

                    If dOut(i_s, OutPercSupBrinEspulsa) > 0 Or dOut(i_s, OutPercSupBrinRinnovo) > 0 Then

                        Dim TempMixNoFrost As Double
                        TempMixNoFrost = dOut(i_s, OUTTempAriaRinnovo)
                        If dOut(i_s, OUTBrinaStartTemp) > -99.9 Then
                            dOut(i_s, OUTnoFrostQBP) = SetNoFrostQBP(i_s, k_serie, k_mod, _
                                                                k_spacing, LunghezzaAlettata, TempMixNoFrost)

                            dOut(i_s, OUTnoFrostMixTemp) = TempMixNoFrost
                        End If

                    End If

                End If

                ' The side code is derived from the series and the side adjusted above.
                ' TornaSiglaRecuperatore combines it with the row's values and dataInp options
                ' into the description in OUT_Descri.
                code_fianco = SiglaFianco(k_serie, dOut(i_s, OUTFiancoSelected))

                insieme = TornaSiglaRecuperatore(dOut(i_s, OUTSingDoppio), _
                                                    dataInp.ModoCalcolo, k_serie, dataInp.kGruppo, dataInp.materiale, k_mod, _
                                                            dataInp.CodeTempRange, LunghTotale, k_spacing, dOut(i_s, OUTNumModul), _
                                                            dOut(i_s, OUTNumeroRecup), dataInp.OpzTV, dataInp.OpzXS, IPLTCalc.OpzRFselected(i_s), code_fianco, _
                                                            dataInp.OpzCD, dataInp.OpzCS, dataInp.OpzNS, _
                                                            dataInp.SigillaturaSuppl(), dataInp.TipoByPass, dOut(i_s, OUTLunghByPass), dataInp.PosizioneAlbero, _
                                                            dataInp.SezioneAlbero, dataInp.SporgenzaAlbero, dataInp.DiametroAlbero, _
                                                            dataInp.CodiceMaterialeSerranda, QuotaC, TaglioEffettivo)

                sOut(i_s, OUT_Descri) = insieme

                ' Header strings are written only on row 0, so the caller reads the currency and
                ' versions from the first row.
                If i_s = 0 Then
                    sOut(i_s, OUT_NOME_VALUTA) = NomeValuta(dataInp.CodValuta)
                    sOut(i_s, OUT_VER_PLT) = Definisci_VersioniDll(2)
                    sOut(i_s, OUT_VER_RECUBOX) = Definisci_VersioniDll(0)
                    sOut(i_s, OUT_VER_ROTALIB) = Definisci_VersioniDll(1)
                    sOut(i_s, OUT_VER_DRAVIBEX) = "9.3.06.20"
                    sOut(i_s, OUT_TARIFF_NUMBER) = "8419.50.80"

                End If

        Next


    End Sub


    ''' <summary>
    ''' Maps input-array positions into dataInp. Positions 1 to 20 and 22 mean the same thing for
    ''' both types, while position 21 and positions 23 onward differ: for example, dInp(21) is the
    ''' series for plates and the diameter for rotary wheels.
    ''' </summary>
    Private Sub AssettoInputDaMatrice(ByVal dInp() As Double, ByVal TipoCalc As Integer)
        dataInp.PortataAriaRinnovoStd = dInp(1)
        dataInp.TempAriaRinnovoIN = dInp(2)
        dataInp.UmidRelRinnovoIN = dInp(3)
        dataInp.SecondPortataAriaRinnovo = dInp(4)
        dataInp.SecondTempAriaRinnovoIN = dInp(5)
        dataInp.SecondUmidRelRinnovoIN = dInp(6)
        dataInp.PortataAriaEspulsaStd = dInp(7)
        dataInp.TempAriaEspulsaIN = dInp(8)
        dataInp.UmidRelEspulsaIN = dInp(9)
        dataInp.SecondPortataAriaEspulsa = dInp(10)
        dataInp.SecondTempAriaEspulsaIN = dInp(11)
        dataInp.SecondUmidRelEspulsaIN = dInp(12)
        dataInp.TipoPortata = dInp(13)
        dataInp.DPmax = dInp(14)
        dataInp.TipoRendimentoMinimo = dInp(15)
        dataInp.RendimentoMin = dInp(16)
        dataInp.ModoCalcolo = dInp(17)
        dataInp.NumeroApparecchiInSerie = dInp(18)
        dataInp.Patm = dInp(19)
        dataInp.Altitudine = dInp(20)

        dataInp.CodeTempRange = dInp(22)
        If TipoCalc = CALC_PIASTRE Then
            ' A relative humidity of 0 becomes 0.01 for plates only; for example, 0 becomes 0.01
            ' while 0.005 is kept.
            If dataInp.UmidRelRinnovoIN = 0 Then dataInp.UmidRelRinnovoIN = 0.01
            If dataInp.SecondUmidRelRinnovoIN = 0 Then dataInp.SecondUmidRelRinnovoIN = 0.01
            If dataInp.UmidRelEspulsaIN = 0 Then dataInp.UmidRelEspulsaIN = 0.01
            If dataInp.SecondUmidRelEspulsaIN = 0 Then dataInp.SecondUmidRelEspulsaIN = 0.01

            dataInp.Serie = dInp(21)
            dataInp.materiale = dInp(23)
            dataInp.AltezzaEsterna = dInp(24)
            dataInp.LunghezzaEsterna = dInp(25)
            dataInp.Passo = dInp(26)

            Dim iFianco, iSigillatura As Integer
            ' dInp(28) is read twice: AdeguoCodiceSigillatura combines it with the side in
            ' dInp(27) to make the sealing code, and TestH2O keeps the raw value.
            iFianco = dInp(27)

            iSigillatura = dInp(28)
            dataInp.SigillaturaSuppl = AdeguoCodiceSigillatura(iFianco, iSigillatura)

            dataInp.TestH2O = dInp(28)

            dataInp.OpzAZ = dInp(29)
            dataInp.OpzAR = dInp(30)
            dataInp.OpzAE = dInp(31)
            dataInp.OpzAF = dInp(32)
            dataInp.OpzCD = dInp(33)
            dataInp.OpzCS = dInp(34)
            dataInp.OpzNS = dInp(35)
            dataInp.OpzRF = dInp(36)
            dataInp.OpzTV = dInp(37)
            dataInp.OpzXS = dInp(38)

            dataInp.TipoByPass = dInp(39)
            dataInp.LunghezzaByPass = dInp(40)
            dataInp.PosizioneAlbero = dInp(42)
            dataInp.SporgenzaAlbero = dInp(43)
            dataInp.SezioneAlbero = dInp(44)
            dataInp.DiametroAlbero = dInp(45)
            dataInp.CodiceMaterialeSerranda = dInp(46)
            dataInp.LatoBypass = dInp(41)
            dataInp.FattoreSicurezza = dInp(47)
            dataInp.StepCento = dInp(48)

            dataInp.NoCalSecond = dInp(49)

            ' dInp(50) has already been forced to 0 by CalcRecuInc for any password other than the
            ' master literal.
            dataInp.UtenteUsa = dInp(50)

            dataInp.iDP_Diff = dInp(51)
            dataInp.Calc_IEC = dInp(52)
            dataInp.TipoCalc_IEC = dInp(53)
            dataInp.InpuCalc_IEC = dInp(54)

        Else
            '   Attenzione d_in(18) : Viene passato NumeroApp da matrice, Ma non lo usiamo
            dataInp.dia_mm = dInp(21)
            dataInp.mate_rota = dInp(23)
            ' Material MATROTA_AR is stored as MATROTA_AZ. CalcRotativi swaps it back for geometry
            ' only, and only for one client code.
            If CInt(dInp(23)) = MATROTA_AR Then dataInp.mate_rota = MATROTA_AZ
            dataInp.Hmax_mm = dInp(24)
            dataInp.Lmax_mm = dInp(25)
            dataInp.Hmin_mm = dInp(26)
            dataInp.Lmin_mm = dInp(27)
            dataInp.passo_rota = dInp(28)
            dataInp.kTel = dInp(29)
            dataInp.Tel_TS = dInp(30)
            dataInp.Tel_TP = dInp(31)
            dataInp.kMatTel = dInp(32)
            dataInp.Purge = dInp(33)
            dataInp.kDrive = dInp(34)
            dataInp.kCab = dInp(35)
            dataInp.RPM = dInp(36)
            dataInp.posFlussi = dInp(37)
            dataInp.NoCalSecond = dInp(38)
            dataInp.H_Select = dInp(39)
            dataInp.L_Select = dInp(40)
            dataInp.PowerBelt = dInp(41)
            dataInp.Opz_RuotaSettorized = dInp(42)

            dataInp.UtenteUsa = 0
            ' UtenteUsa is 1 only when dInp(50) equals COD_FOR_AHRI; any other value gives 0.
            If dInp(50) = COD_FOR_AHRI Then dataInp.UtenteUsa = 1


        End If
    End Sub

    ''' <summary>
    ''' Runs the rotary selection. It derives mass flows for one or two air conditions, lets
    ''' SeleRota fill Sel_R with one row per candidate wheel, and copies and derives each row's
    ''' performance, geometry, price, energy class and code into dOut and sOut. dOut and sOut are
    ''' not resized here, so the caller's arrays must already hold every row. It returns SeleRota's
    ''' count, not the count from Ordina.
    ''' </summary>
    Private Function CalcRotativi(ByRef dOut(,) As Double, ByRef sOut(,) As String) As Integer
        Dim ContaSeleRotative, i, j As Integer
        Dim ConcludiCalcoli As Integer
        Dim NumSettori As Integer


        Dim DiaRota_mm, Rota_H, Rota_L, Rota_P, Rota_Prof As Double
        Dim RipeteOrdinamento As Double
        Dim SiglaRota As String
        Dim Kp As Integer
        Dim RPM_rota As Integer
        Dim KModoFlussi As Integer
        Dim kConfig As Integer
        Dim PrezzoBase, PowerDrive, PowerNeed As Double
        Dim KV_Drive, KF_Drive As Integer

        Dim kparaNr, kdoppioNr, kQueryNr As Integer

        Dim PotenzaElettrica, COP, EffEnergetica, EtaProgetto, ClasseRecu As Double
        Dim QHRS As Object = 0
        Dim EtaDryBal As Object = 0
        Dim EtaHumBal As Object = 0
        Dim EtaDryBal2 As Object = 0
        Dim EtaHumBal2 As Object = 0
        Dim FattoreRecupero As Double
        Dim Prezzo As Double
        Dim R_Temp, R_H, Rend_Temp, Rend_H As Double


        ConcludiCalcoli = 0

        Dim Pamb_mbar, Z_altitudine, P_atmD As Double
        Dim Qae, Qar As Double
        Dim Umid_rel_rinnovoIN, Temp_rinnovoIN As Double
        Dim Temp_espulsaIN, Umid_rel_espulsaIN As Double
        Dim PortataARIAQ_R As Double
        Dim PortataARIAQ_E As Double

        Dim Qmin As Double

        Dim Qae1_2calcoli, Qar1_2calcoli As Double
        Dim Temp_rinnovoIN1_2calcoli As Double
        Dim Umid_rel_rinnovoIN1_2calcoli As Double
        Dim Temp_espulsaIN1_2calcoli As Double
        Dim Umid_rel_espulsaIN1_2calcoli As Double
        Dim PortataARIAQ_R_1_2calcoli As Double
        Dim PortataARIAQ_E_1_2calcoli As Double
        Dim Qmin1_2calcoli As Double

        Dim mr As Integer


        P_atmD = SetPressAmb(Pamb_mbar, Z_altitudine)
        AdeguoPortataStd(PRIMO_CALCOLO, P_atmD, Qae, Qar)

        ' Hourly flows become per-second values scaled by GST; for example, Qae = 3600 gives 1 ×
        ' GST.
        PortataARIAQ_E = (Qae / 3600) * GST
        Temp_rinnovoIN = dataInp.TempAriaRinnovoIN
        Umid_rel_rinnovoIN = dataInp.UmidRelRinnovoIN
        PortataARIAQ_R = (Qar / 3600) * GST

        Temp_espulsaIN = dataInp.TempAriaEspulsaIN
        Umid_rel_espulsaIN = dataInp.UmidRelEspulsaIN

        ' Qmin, the smaller of the two flows, is the denominator of the efficiency ratios below.
        ' Flows of zero make those Double divisions non-finite instead of raising an error.
        Qmin = min_D(PortataARIAQ_E, PortataARIAQ_R)

        ' Second-condition flows and states are computed only when NoCalSecond is 1; otherwise
        ' those variables stay 0 when passed to SeleRota and Torna_ClasseEnergetica.
        If dataInp.NoCalSecond = 1 Then
            AdeguoPortataStd(SECONDO_CALCOLO, P_atmD, Qae1_2calcoli, Qar1_2calcoli)
            PortataARIAQ_E_1_2calcoli = (Qae1_2calcoli / 3600) * GST
            Temp_rinnovoIN1_2calcoli = dataInp.SecondTempAriaRinnovoIN
            Umid_rel_rinnovoIN1_2calcoli = dataInp.SecondUmidRelRinnovoIN
            PortataARIAQ_R_1_2calcoli = (Qar1_2calcoli / 3600) * GST
            Temp_espulsaIN1_2calcoli = dataInp.SecondTempAriaEspulsaIN
            Umid_rel_espulsaIN1_2calcoli = dataInp.SecondUmidRelEspulsaIN
            Qmin1_2calcoli = min_D(PortataARIAQ_E_1_2calcoli, PortataARIAQ_R_1_2calcoli)

        End If

        ' The ratio of the exhaust flow to the smaller flow: exhaust 2.0 and renewal 1.6 give
        ' 1.25, and an exhaust flow that is the smaller one gives 1.
        RipeteOrdinamento = PortataARIAQ_E / Qmin
        ContaSeleRotative = SeleRota(dataInp.UtenteUsa, dataInp.Opz_RuotaSettorized, dataInp.PowerBelt, dataInp.ModoCalcolo, dataInp.NoCalSecond, dataInp.TipoRendimentoMinimo, dataInp.kDrive, _
                                     dataInp.kTel, dataInp.Tel_TS, dataInp.passo_rota, dataInp.mate_rota, _
                                     dataInp.Purge, dataInp.kMatTel, dataInp.posFlussi, dataInp.dia_mm, _
                                     dataInp.RPM, Qae, _
                                     Temp_rinnovoIN, Umid_rel_rinnovoIN, Qar, Temp_espulsaIN, _
                                     Umid_rel_espulsaIN, Pamb_mbar, dataInp.RendimentoMin, dataInp.DPmax, _
                                     Qae1_2calcoli, Temp_rinnovoIN1_2calcoli, Umid_rel_rinnovoIN1_2calcoli, Qar1_2calcoli, _
                                     Temp_espulsaIN1_2calcoli, Umid_rel_espulsaIN1_2calcoli, dataInp.Hmin_mm, dataInp.Lmin_mm, dataInp.Hmax_mm, dataInp.Lmax_mm, dataInp.H_Select, dataInp.L_Select, RipeteOrdinamento, Sel_R)


        If ContaSeleRotative > 0 And ContaSeleRotative < 900 Then
            For i = 0 To ContaSeleRotative - 1

                dOut(i, OUTROTATempAriaRinnovo) = Sel_R(i, 4)
                dOut(i, OUTROTAUmidRelRinnovo) = Sel_R(i, 5)
                dOut(i, OUTROTAVelocitaRinnovo) = Sel_R(i, 8)
                dOut(i, OUTROTADPrinnovo) = Sel_R(i, 10)
                dOut(i, OUTROTADPr_std) = Sel_R(i, 23)
                dOut(i, OUTROTATempAriaEspulsa) = Sel_R(i, 6)
                dOut(i, OUTROTAUmidRelEspulsa) = Sel_R(i, 7)
                dOut(i, OUTROTAVelocitaEspulsa) = Sel_R(i, 9)
                dOut(i, OUTROTADPespulsa) = Sel_R(i, 11)
                dOut(i, OUTROTADPe_std) = Sel_R(i, 24)

                dOut(i, OUTROTAPotenza) = Sel_R(i, 0)
                dOut(i, OUTROTAPotenzaSensibile) = Sel_R(i, 1)
                dOut(i, OUTROTARappTemp) = Sel_R(i, 2)

                ' The humidity ratio is Sel_R column 3 divided by that flow ratio, and the
                ' temperature efficiency is column 2 multiplied by it. With a ratio of 1.25,
                ' column 2 = 70 gives a temperature efficiency of 87.5, and column 3 = 80 gives a
                ' humidity ratio of 64 and a humidity efficiency of 80.
                dOut(i, OUTROTARappHumid) = Sel_R(i, 3) / (PortataARIAQ_E / Qmin)


                dOut(i, OUTROTATempEfficiency) = dOut(i, OUTROTARappTemp) _
                                                * PortataARIAQ_E / Qmin

                dOut(i, OUTROTAUmifEfficiency) = Sel_R(i, 3)

                ' For DUE_SERIE the four values are replaced by AssettoOutEfficienza's, which are
                ' computed from the outlet and inlet states instead of SeleRota's ratios.
                If dataInp.ModoCalcolo = DUE_SERIE Then
                    Call AssettoOutEfficienza(i, Sel_R, _
                                              R_Temp, R_H, _
                                            Rend_Temp, _
                                            Rend_H)

                    dOut(i, OUTROTARappTemp) = R_Temp
                    dOut(i, OUTROTARappHumid) = R_H
                    dOut(i, OUTROTATempEfficiency) = Rend_Temp
                    dOut(i, OUTROTAUmifEfficiency) = Rend_H

                End If

                dOut(i, OUTROTATransfHumidity) = Sel_R(i, 12)
                dOut(i, OUTROTAExc_Water) = Sel_R(i, 13)
                dOut(i, OUTROTABrina) = Sel_R(i, 21)

                dOut(i, OUTROTA_ERP) = Sel_R(i, 14)

                dOut(i, OUTROTAeatr_250PaNoPurge) = Sel_R(i, 17)
                dOut(i, OUTROTAeatr_250PaPurge) = Sel_R(i, 18)

                dOut(i, OUTROTAoacf_0Pa) = 0

                dOut(i, OUTROTAoacf_250PaNoPurge) = Sel_R(i, 15)
                dOut(i, OUTROTAoacf_250PaPurge) = Sel_R(i, 16)
                dOut(i, OUTROTAoacf_500PaNoPurge) = Sel_R(i, 19)
                dOut(i, OUTROTAoacf_750PaNoPurge) = Sel_R(i, 20)

                DiaRota_mm = Sel_R(i, 25)
                Kp = Sel_R(i, 26)
                kConfig = Sel_R(i, 27)
                mr = dataInp.mate_rota


                ' For one client code, material AZ is swapped to AR for geometry only. The energy
                ' class and the price still use dataInp.mate_rota.
                If dataInp.kClie = COD_JALREREN_IND Then
                    If dataInp.mate_rota = MATROTA_AZ Then mr = MATROTA_AR
                End If

                GeoRotaNew(dataInp.Opz_RuotaSettorized, _
                           DiaRota_mm, mr, Kp, dataInp.kTel, dataInp.kMatTel, _
                           dataInp.Tel_TP, dataInp.kDrive, dataInp.kCab, _
                           dataInp.posFlussi, dataInp.H_Select, dataInp.L_Select, _
                           dataInp.PowerBelt, Rota_P, Rota_H, Rota_L, Rota_Prof, PrezzoBase, PowerDrive, PowerNeed, KV_Drive, KF_Drive)
                dOut(i, OUTROTA_H) = Rota_H
                dOut(i, OUTROTA_Larg) = Rota_L
                dOut(i, OUTROTA_Prof) = Rota_Prof

                ' Without a casing type, the height and width are reported as 0 and the depth as
                ' 200.
                If dataInp.kTel = 0 Then
                    dOut(i, OUTROTA_H) = 0
                    dOut(i, OUTROTA_Larg) = 0
                    dOut(i, OUTROTA_Prof) = 200
                End If

                ' The weight is the unit weight times kConfig, but every mode other than SINGOLO
                ' replaces it with twice the unit weight regardless of kConfig; for example, a
                ' unit weight of 150 in PARALLELO gives 300.
                dOut(i, OUTROTAPeso) = Rota_P * kConfig

                If Not dataInp.ModoCalcolo = SINGOLO Then

                    dOut(i, OUTROTAPeso) = Rota_P * 2
                End If

                dOut(i, OUTROTA_Diam) = DiaRota_mm
                dOut(i, OUTROTA_kPasso) = Kp

                RPM_rota = dataInp.RPM

                ' PARALLELO counts two flow paths for the energy class; every other mode counts
                ' one.
                If dataInp.ModoCalcolo = PARALLELO Then
                    KModoFlussi = 2
                Else
                    KModoFlussi = 1
                End If

                dOut(i, OUTROTA_PDrive) = PowerDrive
                dOut(i, OUTROTA_ADrive) = PowerNeed
                dOut(i, OUTROTA_VDrive) = KV_Drive
                dOut(i, OUTROTA_FDrive) = KF_Drive

                Dim COP_data As Integer

                COP_data = Torna_ClasseEnergetica(dataInp.UtenteUsa, dataInp.NoCalSecond, RPM_rota, Kp, _
                                              dataInp.mate_rota, KModoFlussi, DiaRota_mm, _
                                              Qae, Pamb_mbar, PowerDrive, _
                                              Temp_rinnovoIN, Temp_espulsaIN, _
                                              Umid_rel_rinnovoIN, Umid_rel_espulsaIN, _
                                              Qae1_2calcoli, Temp_rinnovoIN1_2calcoli, Temp_espulsaIN1_2calcoli, _
                                              Umid_rel_rinnovoIN1_2calcoli, Umid_rel_espulsaIN1_2calcoli, _
                                              PotenzaElettrica, COP, EffEnergetica, EtaProgetto, ClasseRecu, _
                                              QHRS, EtaDryBal, EtaHumBal, EtaDryBal2, EtaHumBal2)

                dOut(i, OUTROTA_EffEnergetica) = EffEnergetica
                dOut(i, OUTROTA_ClasseRecu) = ClasseRecu

                dOut(i, OUTROTA_PotenzaElet) = PotenzaElettrica


                dOut(i, OUTROTA_COP) = COP


                dOut(i, OUTROTA_QHRS) = QHRS
                dOut(i, OUTROTA_EtaDryBal) = EtaDryBal
                dOut(i, OUTROTA_EtaHumBal) = EtaHumBal

                dOut(i, SecondOUTROTA_EtaDryBal) = EtaDryBal2
                dOut(i, SecondOUTROTA_EtaHumBal) = EtaHumBal2

                ' AL and AT materials use the first discount level and all other materials the
                ' second. A diameter above DIA_MAX_RECU switches from the WR discounts to the WS
                ' discounts.
                Select Case dataInp.mate_rota

                    Case MATROTA_AL, MATROTA_AT

                        FattoreRecupero = dataInp.kSc_WR_SL1

                        If DiaRota_mm > DIA_MAX_RECU Then FattoreRecupero = dataInp.kSc_WS_SL1

                    Case Else
                        FattoreRecupero = dataInp.kSc_WR_SL2

                        If DiaRota_mm > DIA_MAX_RECU Then FattoreRecupero = dataInp.kSc_WS_SL2
                End Select

                ' Price = base × discount factor × 5.48 × multiplier × exchange rate × kConfig,
                ' doubled for modes other than SINGOLO. For example, base 1000, factor 0.5,
                ' multiplier 1, rate 1 and kConfig 1 in SINGOLO give 2740. Math.Round rounds
                ' halves to even.
                Prezzo = PrezzoBase * FattoreRecupero
                Prezzo = Prezzo * 5.48 * dataInp.kMolt
                Prezzo = CambioDallEuro(dataInp.kGruppo) * Prezzo * kConfig

                If Not dataInp.ModoCalcolo = SINGOLO Then
                    Prezzo = Prezzo * 2
                End If

                dOut(i, OUTROTAPrezzo) = System.Math.Round(Prezzo, 0)

                'muovo il flag di select controllo auto/man
                'uso la variabile SiglaRota che poi rimetto a posto

                For j = 1 To 3
                    ' Each of the first three characters of posFlussi is read with Val: the first
                    ' goes to kparaNr, the second to kQueryNr and the third to kdoppioNr. For
                    ' example, "102" gives 1, 0 and 2, and a non-digit character gives 0.
                    SiglaRota = Mid(dataInp.posFlussi, j, 1)
                    Select Case j
                        Case 1
                            kparaNr = Val(SiglaRota)
                        Case 2
                            kQueryNr = Val(SiglaRota)

                        Case 3
                            kdoppioNr = Val(SiglaRota)

                    End Select
                Next

                ' The second and third digits are passed to TornaSiglaRota in the order kdoppioNr
                ' then kQueryNr.
                SiglaRota = TornaSiglaRota(dataInp.kGruppo, dataInp.mate_rota, DiaRota_mm, Kp, _
                                       dataInp.kTel, dataInp.kMatTel, dataInp.Tel_TP, dataInp.kDrive, _
                                       Rota_H, Rota_L, kparaNr, kdoppioNr, kQueryNr, dataInp.kCab, _
                                       dataInp.Purge, dataInp.PowerBelt, kConfig, _
                                       dataInp.Opz_RuotaSettorized, dataInp.ModoCalcolo, NumSettori)


                sOut(i, OUT_Descri) = Trim(SiglaRota)

                ' NumSettori is passed to TornaSiglaRota and not set anywhere else in this method.
                ' The casing flag is 1 only when it exceeds 1, and the rotor column stores its raw
                ' value.
                dOut(i, OUTROTA_NumSettoriCasing) = 0
                If NumSettori > 1 Then dOut(i, OUTROTA_NumSettoriCasing) = 1
                dOut(i, OUTROTA_NumSettoriRotor) = NumSettori

                ' Sel_R columns 28 to 45 hold the second-condition results, copied for every row
                ' whether or not a second condition was requested.
                dOut(i, SecondOUTROTATempAriaRinnovo) = Sel_R(i, 32)
                dOut(i, SecondOUTROTAUmidRelRinnovo) = Sel_R(i, 33)
                dOut(i, SecondOUTROTAVelocitaRinnovo) = Sel_R(i, 36)
                dOut(i, SecondOUTROTADPrinnovo) = Sel_R(i, 38)
                dOut(i, SecondOUTROTADPrin_Std) = Sel_R(i, 43)
                dOut(i, SecondOUTROTATempAriaEspulsa) = Sel_R(i, 34)
                dOut(i, SecondOUTROTAUmidRelEspulsa) = Sel_R(i, 35)
                dOut(i, SecondOUTROTAVelocitaEspulsa) = Sel_R(i, 37)
                dOut(i, SecondOUTROTADPespulsa) = Sel_R(i, 39)
                dOut(i, SecondOUTROTADPesp_Std) = Sel_R(i, 44)


                dOut(i, SecondOUTROTAPotenza) = Sel_R(i, 28)
                dOut(i, SecondOUTROTAPotenzaSens) = Sel_R(i, 29)
                dOut(i, SecondOUTROTARappTemp) = Sel_R(i, 30)
                ' These ratios use the second-condition flows, which are 0 unless NoCalSecond was
                ' 1.
                dOut(i, SecondOUTROTARappHumid) = Sel_R(i, 31) / (PortataARIAQ_E_1_2calcoli / Qmin1_2calcoli)

                dOut(i, SecondOUTROTATempEfficiency) = dOut(i, SecondOUTROTARappTemp) * PortataARIAQ_E_1_2calcoli / Qmin1_2calcoli
                dOut(i, SecondOUTROTAUmifEfficiency) = Sel_R(i, 31)
                dOut(i, SecondOUTROTATransfHumidity) = Sel_R(i, 40)
                dOut(i, SecondOUTROTAExc_Water) = Sel_R(i, 41)
                dOut(i, SecondOUTROTA_Brina) = Sel_R(i, 42)
                dOut(i, SecondOUTROTAErp) = Sel_R(i, 45)


                If dataInp.ModoCalcolo = DUE_SERIE Then
                    Call AssettoOutEfficienza_SecondoCalcolo(i, Sel_R, _
                                              R_Temp, R_H, _
                                            Rend_Temp, _
                                            Rend_H)

                    dOut(i, SecondOUTROTARappTemp) = R_Temp
                    dOut(i, SecondOUTROTARappHumid) = R_H
                    dOut(i, SecondOUTROTATempEfficiency) = Rend_Temp
                    dOut(i, SecondOUTROTAUmifEfficiency) = Rend_H

                End If

                ' Row 0 carries the header strings, and the plate library version is left empty
                ' because no plate library is used on this path.
                If i = 0 Then
                    sOut(i, OUT_NOME_VALUTA) = NomeValuta(dataInp.CodValuta)
                    sOut(i, OUT_VER_PLT) = ""
                    sOut(i, OUT_VER_RECUBOX) = Definisci_VersioniDll(0)
                    sOut(i, OUT_VER_ROTALIB) = Definisci_VersioniDll(1)

                    sOut(i, OUT_VER_DRAVIBEX) = "9.3.06.20"
                    sOut(i, OUT_TARIFF_NUMBER) = "8419.50.80"

                End If
            Next

            ' Rows are sorted by price only after all of them are filled. ConcludiCalcoli receives
            ' Ordina's count, but the method returns the unsorted count from SeleRota.
            Ordina(dOut, sOut, OUTROTAPrezzo, ContaSeleRotative, ConcludiCalcoli, False)

        End If

        CalcRotativi = ContaSeleRotative

    End Function
    ''' <summary>
    ''' Recomputes the second-condition ratios from the outlet state in Sel_R columns 32 and 33.
    ''' Each ratio is |outlet − renewal inlet| / |exhaust inlet − renewal inlet| × 100, with
    ''' humidity ratios from B_Calc_X at Patm / 1000 and RH / 100. The efficiencies scale the ratios
    ''' by the renewal flow over the smaller flow. For example, renewal 0, exhaust 20 and outlet 14
    ''' give 70; with Qar 3000 and Qae 2500 that becomes 84. Equal inlet temperatures or humidities
    ''' give a zero divisor.
    ''' </summary>
    Public Sub AssettoOutEfficienza_SecondoCalcolo(ByVal i As Integer, _
                                                   ByVal Sel_R(,) As Double, _
                                      ByRef R_Temp As Double, ByRef R_H As Double, _
                                      ByRef Rend_Temp As Double, ByRef Rend_H As Double)

        Dim T1ra, UR1ra As Double
        Dim X1ra As Double
        Dim Q1_min As Double
        Dim Qae1, Qar1 As Double
        Dim RappUmid, RappTemp, X_EspulsaIN As Double
        Dim X_RinnovoIN As Double


        UR1ra = Sel_R(i, 33)
        Qar1 = dataInp.SecondPortataAriaRinnovo
        Qae1 = dataInp.SecondPortataAriaEspulsa
        Q1_min = min_D(Qar1, Qae1)
        T1ra = Sel_R(i, 32)
        X1ra = B_Calc_X(dataInp.Patm / 1000, T1ra, UR1ra / 100)
        X_RinnovoIN = B_Calc_X(dataInp.Patm / 1000, dataInp.SecondTempAriaRinnovoIN, dataInp.SecondUmidRelRinnovoIN / 100)
        X_EspulsaIN = B_Calc_X(dataInp.Patm / 1000, dataInp.SecondTempAriaEspulsaIN, dataInp.SecondUmidRelEspulsaIN / 100)
        RappTemp = Math.Abs(T1ra - dataInp.SecondTempAriaRinnovoIN) / Math.Abs(dataInp.SecondTempAriaEspulsaIN - dataInp.SecondTempAriaRinnovoIN) * 100
        RappUmid = Math.Abs(X1ra - X_RinnovoIN) / Math.Abs(X_EspulsaIN - X_RinnovoIN) * 100
        R_Temp = RappTemp
        R_H = RappUmid
        Rend_Temp = RappTemp * Qar1 / Q1_min
        Rend_H = RappUmid * Qar1 / Q1_min

    End Sub

    ''' <summary>
    ''' Does the same for the first condition, using the outlet state in Sel_R columns 4 and 5, the
    ''' first inlet states and the standard input flows. A renewal flow that is the smaller one
    ''' leaves the efficiency equal to the ratio; for example, Qar 2000 and Qae 2500 keep 70 as 70.
    ''' </summary>
    Public Sub AssettoOutEfficienza(ByVal i As Integer, _
                                    ByVal Sel_R(,) As Double, _
                                      ByRef R_Temp As Double, ByRef R_H As Double, _
                                      ByRef Rend_Temp As Double, ByRef Rend_H As Double)


        Dim T1ra, UR1ra As Double
        Dim X1ra As Double
        Dim Q1_min As Double
        Dim Qae1, Qar1 As Double
        Dim RappUmid, RappTemp, X_EspulsaIN As Double
        Dim X_RinnovoIN As Double


        UR1ra = Sel_R(i, 5)
        Qar1 = dataInp.PortataAriaRinnovoStd
        Qae1 = dataInp.PortataAriaEspulsaStd
        Q1_min = min_D(Qar1, Qae1)
        T1ra = Sel_R(i, 4)
        X1ra = B_Calc_X(dataInp.Patm / 1000, T1ra, UR1ra / 100)
        X_RinnovoIN = B_Calc_X(dataInp.Patm / 1000, dataInp.TempAriaRinnovoIN, dataInp.UmidRelRinnovoIN / 100)
        X_EspulsaIN = B_Calc_X(dataInp.Patm / 1000, dataInp.TempAriaEspulsaIN, dataInp.UmidRelEspulsaIN / 100)
        RappTemp = Math.Abs(T1ra - dataInp.TempAriaRinnovoIN) / Math.Abs(dataInp.TempAriaEspulsaIN - dataInp.TempAriaRinnovoIN) * 100
        RappUmid = Math.Abs(X1ra - X_RinnovoIN) / Math.Abs(X_EspulsaIN - X_RinnovoIN) * 100

        R_Temp = RappTemp
        R_H = RappUmid
        Rend_Temp = RappTemp * Qar1 / Q1_min
        Rend_H = RappUmid * Qar1 / Q1_min


    End Sub

End Class
