''' <summary>
''' The inputs of one calculation, filled by CalcBox from sInp/dInp, and the values worked out
''' on the way (iPmmHg, iQar, iQae, iModelloScelto ...).
''' </summary>
Public Class DatiInput
    ''' <summary>
    ''' SeleVeri needs it to equal a model's nominal height exactly when a length is fixed; 750
    ''' finds a model named 75, 760 finds none and the calculation stays a selection.
    ''' </summary>
    Public Property AltezzaEsterna As Double
    Public Property AltezzaLatoDiago As Double
    Public Property Altitudine As Double
    Public Property Calc_IEC As Double
    Public Property CodValuta As Double
    Public Property CodeTempRange As Double
    Public Property CodiceMaterialeSerranda As Double
    Public Property DPmax As Double
    Public Property DiametroAlbero As Double
    Public Property FattoreSicurezza As Double
    ''' <summary>
    ''' Any value above 0 wins over the AZ, AR, AE and AF options in FiancoDefinito;
    ''' AdeguoCodiceSigillatura overwrites it with the panel it is given.
    ''' </summary>
    Public Property FiancoScelto As Double
    Public Property ForAdr As Integer
    Public Property H_Select As Double
    Public Property Hmax_mm As Double
    Public Property Hmin_mm As Double
    Public Property InpuCalc_IEC As Double
    Public Property L_Select As Double
    ''' <summary>
    ''' Only 1 means the exhaust side, and only when TipoByPass is above 0.
    ''' </summary>
    Public Property LatoBypass As Double
    Public Property Lmax_mm As Double
    Public Property Lmin_mm As Double
    ''' <summary>
    ''' With a bypass it must be above 0 and below LunghezzaScelta, else Err_Lung_Bp; QuotaV adds 40
    ''' to it, so 400 gives 440.
    ''' </summary>
    Public Property LunghezzaByPass As Double
    ''' <summary>
    ''' Above 0 asks SeleVeri for a verification.
    ''' </summary>
    Public Property LunghezzaEsterna As Double
    ''' <summary>
    ''' checkGeo_ForCalcPia accepts only a value above 0 and at most 12000, together with a model
    ''' above 0.
    ''' </summary>
    Public Property LunghezzaScelta As Double
    Public Property ModoCalcolo As Double
    ''' <summary>
    ''' Only the value 1 runs the second calculation.
    ''' </summary>
    Public Property NoCalSecond As Double
    ''' <summary>
    ''' 0 or less counts as 1 in checkGeo_ForCalcPia.
    ''' </summary>
    Public Property NumeroApparecchiInSerie As Double
    ''' <summary>
    ''' The Opz fields count as set only when equal to OP_SI.
    ''' </summary>
    Public Property OpzAE As Double
    Public Property OpzAF As Double
    Public Property OpzAR As Double
    Public Property OpzAZ As Double
    Public Property OpzCD As Double
    Public Property OpzCS As Double
    Public Property OpzNS As Double
    Public Property OpzRF As Double
    Public Property OpzTV As Double
    Public Property OpzXS As Double
    Public Property Opz_RuotaSettorized As Double
    Public Property PLT_ROTA As Double
    Public Property Passo As Double
    ''' <summary>
    ''' Starts as an empty string, not Nothing; it is the key VerificaPassword looks up and is
    ''' written on each log header line.
    ''' </summary>
    Public Property Password As String = ""
    Public Property PathClie As String = ""
    ''' <summary>
    ''' ScrivoLog combines it with RecuBox.log; an empty path leaves the file name relative to the
    ''' current directory.
    ''' </summary>
    Public Property PathLog As String = ""
    Public Property Patm As Double
    ''' <summary>
    ''' ControlloInput fails with Err_No_Calc when either standard flow is 0 or negative.
    ''' </summary>
    Public Property PortataAriaEspulsaStd As Double
    Public Property PortataAriaRinnovoStd As Double
    ''' <summary>
    ''' 0 becomes POS_PA in SceltaOpzioniAlbero.
    ''' </summary>
    Public Property PosizioneAlbero As Double
    Public Property PowerBelt As Double
    Public Property Purge As Double
    Public Property RPM As Double
    Public Property RendimentoMin As Double
    ''' <summary>
    ''' RicalcoloEstate feeds these second temperatures and humidities to the library; the flows it
    ''' uses come from AdeguoPortataStd with SECONDO_CALCOLO and iPmmHg.
    ''' </summary>
    Public Property SecondPortataAriaEspulsa As Double
    Public Property SecondPortataAriaRinnovo As Double
    Public Property SecondTempAriaEspulsaIN As Double
    Public Property SecondTempAriaRinnovoIN As Double
    Public Property SecondUmidRelEspulsaIN As Double
    Public Property SecondUmidRelRinnovoIN As Double
    Public Property Serie As Double
    Public Property SezioneAlbero As Double
    Public Property SigillaturaSuppl As Double
    Public Property SporgenzaAlbero As Double
    Public Property StepCento As Double
    Public Property Tel_TP As Double
    Public Property Tel_TS As Double
    Public Property TempAriaEspulsaIN As Double
    ''' <summary>
    ''' With TempAriaEspulsaIN it drives SetNoFrostQBP: at -20 and 22 °C with a dry efficiency of 80
    ''' %, f = 22/(0.8*42) ≈ 0.655, so 34.5 % of the fresh air bypasses and the mix is -20 +
    ''' 0.655*33.6 ≈ 2.0 °C; when f is below 1 the mix always comes to the sum of the two inlet
    ''' temperatures.
    ''' </summary>
    Public Property TempAriaRinnovoIN As Double
    Public Property TestH2O As Double
    ''' <summary>
    ''' Any value above NO_BP counts as a bypass.
    ''' </summary>
    Public Property TipoByPass As Double
    Public Property TipoCalc_IEC As Double
    Public Property TipoLunghezzaScelta As Double
    Public Property TipoPortata As Double
    Public Property TipoRendimentoMinimo As Double
    ''' <summary>
    ''' ControlloInput accepts 0 to 100 inclusive.
    ''' </summary>
    Public Property UmidRelEspulsaIN As Double
    Public Property UmidRelRinnovoIN As Double
    Public Property UtenteUsa As Double
    Public Property dia_mm As Double
    Public Property iDP_Diff As Double
    ''' <summary>
    ''' Must be above 0 for checkGeo_ForCalcPia; TornoTaglio_SerieE reads it as the series E model.
    ''' </summary>
    Public Property iModelloScelto As Double
    Public Property iPmmHg As Double
    Public Property iQae As Double
    Public Property iQar As Double
    Public Property iTaglio_E As Double
    Public Property iTariffNumber As String = ""
    Public Property kCab As Double
    Public Property kClie As Double
    Public Property kDrive As Double
    Public Property kGruppo As Double
    Public Property kMatTel As Double
    Public Property kMolt As Double
    Public Property kSc_WA_SL1 As Double
    Public Property kSc_WA_SL2 As Double
    Public Property kSc_WR_SL1 As Double
    Public Property kSc_WR_SL2 As Double
    Public Property kSc_WS_SL1 As Double
    Public Property kSc_WS_SL2 As Double
    Public Property kTel As Double
    Public Property mate_rota As Double
    Public Property materiale As Double
    Public Property passo_rota As Double
    Public Property posFlussi As Double
End Class

''' <summary>
''' The customer record that the password service fills.
''' </summary>
Public Class DatiCliente
    ''' <summary>
    ''' VerificaPassword puts a new record in CliePass before each lookup, so a lookup starts from
    ''' these defaults.
    ''' </summary>
    Public RagioneSociale As String = ""
    Public sValuta As String = ""
    Public Valuta As Integer
    Public CodGr As Integer
    Public Gruppo As Integer
    Public NumeMktArch As Integer
    Public Moltiplica As Double
    Public Perm_2 As Boolean
    Public Sc_F_SL1 As Double
    Public Sc_F_SL2 As Double
    Public Sc_F_SL3 As Double
    Public Sc_Z_SL1 As Double
    Public Sc_Z_SL2 As Double
    Public Sc_Z_SL3 As Double
    Public Sc_A_SL1 As Double
    Public Sc_B_SL1 As Double
    Public Sc_E_SL1 As Double
    Public Sc_E_SL2 As Double
    Public Sc_WR_SL1 As Double
    Public Sc_WR_SL2 As Double
    Public Sc_WS_SL1 As Double
    Public Sc_WS_SL2 As Double
    Public Sc_WA_SL1 As Double
    Public Sc_WA_SL2 As Double
End Class

''' <summary>
''' dataInp, CliePass and IPLTCalc are shared by the whole process: the plate helpers read dataInp
''' and drive IPLTCalc, so they work only after the inputs are filled in, and any calculation
''' overwrites the previous one's state.
''' </summary>
Module ModInterfaccia
    Public dataInp As New DatiInput
    Public CliePass As New DatiCliente
    ''' <summary>
    ''' Declared without New, so it is Nothing until assigned; RicalcoloEstate sets its inputs and
    ''' calls Selezione once per row, last row first.
    ''' </summary>
    Public IPLTCalc As PLT_CALCLib.Piastre
    Public Sel_R(,) As Double

    ''' <summary>
    ''' The log folder is the PathLog that CalcRecuInc takes from sInp(3).
    ''' </summary>
    Public ReadOnly Property Data_Dir_Log As String
        Get
            Return dataInp.PathLog
        End Get
    End Property

    'dInp(0): calcolo piastre; ogni altro valore e' un calcolo rotativo
    Public Const CALC_PIASTRE As Integer = 1
    ''' <summary>
    ''' SeleVeri returns VERIFICA only for a fixed length whose height names a model, SELEZIONE in
    ''' every other case; RicalcoloEstate always verifies.
    ''' </summary>
    Public Const SELEZIONE As Integer = 1
    Public Const VERIFICA As Integer = 2
    ''' <summary>
    ''' RicalcoloEstate passes SECONDO_CALCOLO to AdeguoPortataStd.
    ''' </summary>
    Public Const PRIMO_CALCOLO As Integer = 1
    Public Const SECONDO_CALCOLO As Integer = 2
    Public Const COD_FOR_AHRI As Integer = 1
    Public Const COD_JALREREN_IND As Integer = 2750

    'Codici di errore: da 900 in su, dove altrimenti va il numero di risultati
    Public Const Err_No_Pasw As Integer = 901
    ''' <summary>
    ''' ControlloInput sets it for any failed check: a flow of 0 or less, a humidity outside 0 to
    ''' 100, or a plate calculation lacking series, material or pitch.
    ''' </summary>
    Public Const Err_No_Calc As Integer = 902
    Public Const Errinput_DeltaPmax As Integer = 903
    Public Const Err_BP_EXP_Plastic As Integer = 904
    ''' <summary>
    ''' VerificaLunghezzaBypass returns it; a bypass as long as the unit, 2000 in 2000 mm, fails
    ''' because the test is &gt;=.
    ''' </summary>
    Public Const Err_Lung_Bp As Integer = 905
    Public Const Err_H2O_Max As Integer = 906
    Public Const Err_H2O_Min As Integer = 907
    Public Const Err_SETPOINT_MIN As Integer = 908
    Public Const Err_SETPOINT_MAX As Integer = 909

    'Colonne di sOut
    Public Const OUT_Descri As Integer = 0
    ''' <summary>
    ''' Row 0's description is passed as the product code to CalcPrezzo in the example program.
    ''' </summary>
    Public Const OUT_NOME_VALUTA As Integer = 1
    Public Const OUT_VER_PLT As Integer = 2
    Public Const OUT_VER_RECUBOX As Integer = 3
    Public Const OUT_VER_ROTALIB As Integer = 4
    Public Const OUT_VER_DRAVIBEX As Integer = 5
    Public Const OUT_TARIFF_NUMBER As Integer = 6

    'Colonne di dOut, calcolo piastre
    Public Const OUTkModello As Integer = 0
    Public Const OUTSingDoppio As Integer = 1
    Public Const OUTTempAriaEspulsa As Integer = 2
    Public Const OUTUmidRelEspulsa As Integer = 3
    Public Const OUTTempAriaRinnovo As Integer = 4
    Public Const OUTUmidRelRinnovo As Integer = 5
    Public Const OUTVelocitaEspulsa As Integer = 6
    Public Const OUTDPespulsa As Integer = 7
    Public Const OUTVelocitaRinnovo As Integer = 8
    Public Const OUTDPrinnovo As Integer = 9
    Public Const OUTCondensaEspulsa As Integer = 10
    Public Const OUTCondensaRinnovo As Integer = 11
    ''' <summary>
    ''' Fed back as dInp(25), with column 14 as dInp(24), to verify a selected unit.
    ''' </summary>
    Public Const OUTLunghTotale As Integer = 12
    Public Const OUT_TaglioE As Integer = 13
    Public Const OUTAltezzaRecup As Integer = 14
    Public Const OUTLunghAlettata As Integer = 15
    Public Const OUTLunghByPass As Integer = 16
    Public Const OUTDp_ByPass As Integer = 17
    Public Const OUTPotenza As Integer = 18
    Public Const OutPercSupBrinEspulsa As Integer = 19
    Public Const OutPercSupBrinRinnovo As Integer = 20
    Public Const OUTRendimento As Integer = 21
    Public Const OUTRappTemp As Integer = 22
    Public Const OUTDryEta As Integer = 23
    Public Const OUTDryRappTemp As Integer = 24
    Public Const OUTBrinaStartTemp As Integer = 25
    Public Const OUTFiancoSelected As Integer = 26
    Public Const OUTNumeroRecup As Integer = 27
    Public Const OUTPrezzo As Integer = 28
    Public Const OUTNumModul As Integer = 29
    Public Const OUTPeso As Integer = 30
    Public Const OUTQuotaVSerranda As Integer = 31
    Public Const OUTDiagonale As Integer = 32
    Public Const OUTQuotaB7_SerieE As Integer = 33
    Public Const OUTQuotaB6_SerieE As Integer = 34
    Public Const OUTQuotaH_SerieE As Integer = 35
    Public Const OUTQuotaD_SerieE As Integer = 36
    Public Const OUTQuotaD3_SerieE As Integer = 37
    Public Const OUTQuotaC As Integer = 38
    Public Const OUTVeloByPass As Integer = 39
    Public Const OUTEfEnergetica As Integer = 40
    Public Const OUTClasseRecu As Integer = 41
    Public Const OUTDP_Max As Integer = 42
    Public Const OUT_DryEta_bal_designT As Integer = 43
    Public Const OUTEtaWet_QarDesignT As Integer = 44
    Public Const OUT_DryEta_EN13053 As Integer = 45
    Public Const OUTDPr_std As Integer = 46
    Public Const OUTDPe_std As Integer = 47
    Public Const OUTOUTDP_diff_incr As Integer = 48
    Public Const DeliveryTime As Integer = 49
    Public Const OUTPesoLordo As Integer = 50
    Public Const OUTAttuatori As Integer = 51
    Public Const OUTTorque As Integer = 52
    Public Const OUTCodSerie As Integer = 53
    Public Const OUTCodSpacing As Integer = 54
    ''' <summary>
    ''' SetNoFrostQBP gives the bypass share rounded to 0.1 % and the mixed temperature.
    ''' </summary>
    Public Const OUTnoFrostQBP As Integer = 55
    Public Const OUTnoFrostMixTemp As Integer = 56
    Public Const OUTExcessWater As Integer = 57
    Public Const OUTOUTH2O_Spruzzata As Integer = 58
    'secondo calcolo, piastre
    Public Const SecondOUTTempAriaEspulsa As Integer = 70
    Public Const SecondOUTUmidRelEspulsa As Integer = 71
    Public Const SecondOUTTempAriaRinnovo As Integer = 72
    Public Const SecondOUTUmidRelRinnovo As Integer = 73
    Public Const SecondOUTDPespulsa As Integer = 74
    Public Const SecondOUTDPrinnovo As Integer = 75
    Public Const SecondOUTPotenza As Integer = 76
    Public Const SecondOUTRendimento As Integer = 77
    ''' <summary>
    ''' Highest plate column: a plate dOut needs 101 columns, which ReDim dOut(30, 100) gives.
    ''' </summary>
    Public Const SecondOUTLibero_10 As Integer = 100

    'Colonne di dOut, calcolo rotativi
    Public Const OUTROTATempAriaRinnovo As Integer = 0
    Public Const OUTROTAUmidRelRinnovo As Integer = 1
    Public Const OUTROTAVelocitaRinnovo As Integer = 2
    Public Const OUTROTADPrinnovo As Integer = 3
    Public Const OUTROTADPr_std As Integer = 4
    Public Const OUTROTATempAriaEspulsa As Integer = 5
    Public Const OUTROTAUmidRelEspulsa As Integer = 6
    Public Const OUTROTAVelocitaEspulsa As Integer = 7
    Public Const OUTROTADPespulsa As Integer = 8
    Public Const OUTROTADPe_std As Integer = 9
    Public Const OUTROTAPotenza As Integer = 10
    Public Const OUTROTAPotenzaSensibile As Integer = 11
    Public Const OUTROTARappTemp As Integer = 12
    Public Const OUTROTARappHumid As Integer = 13
    Public Const OUTROTATempEfficiency As Integer = 14
    Public Const OUTROTAUmifEfficiency As Integer = 15
    Public Const OUTROTATransfHumidity As Integer = 16
    Public Const OUTROTAExc_Water As Integer = 17
    Public Const OUTROTABrina As Integer = 18
    Public Const OUTROTA_ERP As Integer = 19
    Public Const OUTROTAeatr_250PaNoPurge As Integer = 20
    Public Const OUTROTAeatr_250PaPurge As Integer = 21
    Public Const OUTROTAoacf_0Pa As Integer = 22
    Public Const OUTROTAoacf_250PaNoPurge As Integer = 23
    Public Const OUTROTAoacf_250PaPurge As Integer = 24
    Public Const OUTROTAoacf_500PaNoPurge As Integer = 25
    Public Const OUTROTAoacf_750PaNoPurge As Integer = 26
    Public Const OUTROTA_H As Integer = 27
    Public Const OUTROTA_Larg As Integer = 28
    Public Const OUTROTA_Prof As Integer = 29
    Public Const OUTROTAPeso As Integer = 30
    Public Const OUTROTA_Diam As Integer = 31
    Public Const OUTROTA_kPasso As Integer = 32
    Public Const OUTROTA_PDrive As Integer = 33
    ''' <summary>
    ''' Column 34, read as the price by Mostra.
    ''' </summary>
    Public Const OUTROTAPrezzo As Integer = 34
    Public Const OUTROTA_ADrive As Integer = 35
    Public Const OUTROTA_VDrive As Integer = 36
    Public Const OUTROTA_FDrive As Integer = 37
    Public Const OUTROTA_EffEnergetica As Integer = 38
    Public Const OUTROTA_ClasseRecu As Integer = 39
    Public Const OUTROTA_PotenzaElet As Integer = 40
    Public Const OUTROTA_COP As Integer = 41
    Public Const OUTROTA_QHRS As Integer = 42
    Public Const OUTROTA_EtaDryBal As Integer = 43
    Public Const OUTROTA_EtaHumBal As Integer = 44
    Public Const OUTROTA_NumSettoriCasing As Integer = 45
    Public Const OUTROTA_NumSettoriRotor As Integer = 46
    ''' <summary>
    ''' Second-calculation wheel columns follow directly at 47 to 68, unlike the plate ones that
    ''' start at 70.
    ''' </summary>
    Public Const SecondOUTROTA_EtaDryBal As Integer = 47
    Public Const SecondOUTROTA_EtaHumBal As Integer = 48
    Public Const SecondOUTROTATempAriaRinnovo As Integer = 49
    Public Const SecondOUTROTAUmidRelRinnovo As Integer = 50
    Public Const SecondOUTROTAVelocitaRinnovo As Integer = 51
    Public Const SecondOUTROTADPrinnovo As Integer = 52
    Public Const SecondOUTROTADPrin_Std As Integer = 53
    Public Const SecondOUTROTATempAriaEspulsa As Integer = 54
    Public Const SecondOUTROTAUmidRelEspulsa As Integer = 55
    Public Const SecondOUTROTAVelocitaEspulsa As Integer = 56
    Public Const SecondOUTROTADPespulsa As Integer = 57
    Public Const SecondOUTROTADPesp_Std As Integer = 58
    Public Const SecondOUTROTAPotenza As Integer = 59
    Public Const SecondOUTROTAPotenzaSens As Integer = 60
    Public Const SecondOUTROTARappTemp As Integer = 61
    Public Const SecondOUTROTARappHumid As Integer = 62
    Public Const SecondOUTROTATempEfficiency As Integer = 63
    Public Const SecondOUTROTAUmifEfficiency As Integer = 64
    Public Const SecondOUTROTATransfHumidity As Integer = 65
    Public Const SecondOUTROTAExc_Water As Integer = 66
    Public Const SecondOUTROTA_Brina As Integer = 67
    Public Const SecondOUTROTAErp As Integer = 68

End Module
