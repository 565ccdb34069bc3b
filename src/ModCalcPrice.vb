' Turns product designation strings into the numeric codes that the PLT_CALCLib pricing library
' expects, and returns a price. Plate units go through CalcPrezzoPiastra. TornoValoriFissi reads
' the fixed fields, two option parsers strip paired option codes from the tail, and the electrical
' remainder is decoded; a rate is then chosen and Piastre.PriceCalc computes the price. Rotary
' units go through CalcPrezzoRotativo. TornoValoriFissiRuota reads the rotor fields, the Public
' TornoValoriMot_Casing reads the motor and casing part, and the Private overload reads its option
' tail; GeoRotaNew then gives a base price that is scaled by a rate and converted from euro. Rates
' come from the d_sc array when its InfoCalc slot holds 9999, and from CliePass fields otherwise.
' The shared IPLTCalc object is created at the start of CalcPrezzoPiastra and released at its end,
' and the rate helpers write ScMo to it, so they must run in between.
Option Strict Off
Option Explicit On

Imports PLT_CALCLib

Module ModCalcPrice

    ''' <summary>
    ''' Model codes of series F handed to the calculation library.
    ''' </summary>
    Public Const MOD_PLT06 = 3
    ''' <summary>
    ''' The values rise by one with the size. CodModello_PLTCalcLib maps F model texts "07" to "24"
    ''' onto these; any other F model text leaves the code at 0, which TornoValoriFissi treats as a
    ''' failure.
    ''' </summary>
    Public Const MOD_PLT07 = 4
    Public Const MOD_PLT08 = 5
    Public Const MOD_PLT09 = 6
    Public Const MOD_PLT10 = 7
    Public Const MOD_PLT12 = 8
    Public Const MOD_PLT14 = 9
    Public Const MOD_PLT16 = 10
    Public Const MOD_PLT18 = 11
    Public Const MOD_PLT20 = 12
    Public Const MOD_PLT24 = 13

    'Variab x tabela sconti
    Public Const Cod_clie = 0
    ''' <summary>
    ''' These are indexes into the d_sc array passed by callers. Slot Cod_clie holds the customer
    ''' number read by ScontoForDll_Clie, and the Sc_ slots hold the per-series and per-material
    ''' rates.
    ''' </summary>
    Public Const CodGruppo = 1
    Public Const CodValuta = 2
    Public Const Multi = 3
    Public Const Sc_F_SL1 = 4
    Public Const Sc_F_SL2 = 5
    Public Const Sc_F_SL3 = 6
    Public Const Sc_Z_SL1 = 7
    Public Const Sc_Z_SL2 = 8
    Public Const Sc_Z_SL3 = 9
    Public Const Sc_A_SL1 = 10
    Public Const Sc_B_SL1 = 11
    Public Const Sc_E_SL1 = 12
    Public Const Sc_E_SL2 = 13
    Public Const Sc_E_SL3 = 14
    Public Const Sc_WR_SL1 = 15
    Public Const Sc_WR_SL2 = 16
    Public Const Sc_WS_SL1 = 17
    Public Const Sc_WS_SL2 = 18
    Public Const Sc_WA_SL1 = 19
    Public Const Sc_WA_SL2 = 20
    ''' <summary>
    ''' This is the highest slot read, so d_sc needs at least 22 elements. A value of 9999 here
    ''' makes both rate helpers read d_sc instead of CliePass.
    ''' </summary>
    Public Const InfoCalc = 21

    ''' <summary>
    ''' Returns 0 on success, 1 when the fixed fields cannot be parsed, and 3 when the electrical
    ''' remainder has an unsupported length. dPrice is written only when PriceCalc runs, so on any
    ''' nonzero result it keeps the caller's value. NumGr is passed straight through to PriceCalc.
    ''' </summary>
    Public Function CalcPrezzoPiastra(ByVal sSigla As String, ByVal NumGr As Integer, ByVal d_sc() As Double, ByRef dPrice As Double) As Integer

        Dim kMat As Integer
        Dim kSerie As Integer
        Dim kPasso As Integer
        Dim kTemp As Integer
        Dim kMod As Integer
        Dim Batt As Integer
        Dim TipoFia As Integer
        Dim OptReg As Integer
        Dim kReg As Integer
        Dim bRet As Boolean
        Dim len_Bypass As Double
        Dim LungExt As Double
        Dim nrModuli As Integer
        Dim kMatSerranda As Integer
        Dim sModel As String
        Dim sSiglaEnd As String
        Dim SigliTipoTB As String
        Dim nrOfChar As Integer
        Dim OptCS As Integer
        Dim OptNS As Integer
        Dim OptSu As Integer
        Dim OptSC As Integer
        Dim OptXS As Integer
        Dim OptTV As Integer
        Dim OptAZ As Integer
        Dim NrUnita As Integer
        Dim TipoInst As Integer
        Dim TipoBp As Integer
        Dim Scon As Double
        Dim Coeff_moltplic As Double

        ' A fresh library object is built on every call. ScontoForDll and ScontoForDll_Clie set
        ' its ScMo property, so it has to exist before either of them is called.
        IPLTCalc = New PLT_CALCLib.Piastre()

        ' The option parsers set their outputs only when a code is found, so these must start at
        ' zero. TipoFia relies on the Integer default of 0.
        Batt = 0
        OptSC = 0
        OptTV = 0
        OptReg = 0
        OptXS = 0
        OptAZ = 0
        OptSu = 0
        OptCS = 0
        OptNS = 0
        kReg = 0
        SigliTipoTB = ""
        sSiglaEnd = ""
        sModel = ""
        nrOfChar = 0
        len_Bypass = 0
        TipoInst = 0
        ' This is the unit count used when no installation code is present. CodInst_PLTCalcLib
        ' overwrites it when one is.
        NrUnita = 1
        CalcPrezzoPiastra = 0

        '____________________________________________________________________________________________

        bRet = TornoValoriFissi(sSigla, kMat, kMod, kSerie, LungExt, kPasso, kTemp, nrModuli, sModel, SigliTipoTB)

        ' When the fixed parse fails, only the return code is set to 1. None of the option parsing
        ' runs and no price is computed.
        If bRet Then
            ' The two parsers hand the text back and forth. The first reads the tail in
            ' SigliTipoTB and writes its remainder into sSiglaEnd; the second reads sSiglaEnd and
            ' writes its remainder back into SigliTipoTB. TipoFia from the first call drives a cut
            ' in the second, so the order matters. Example tail "TVCSX2": TV is found and "CSX2"
            ' remains; CS is found and "X2" remains.
            Call TornoOpzioniTel_Fia(SigliTipoTB, OptTV, OptAZ, TipoFia, OptXS, sSiglaEnd)
            Call TornoOpzioniCpt_Sig(sSiglaEnd, TipoFia, OptCS, OptNS, OptSC, SigliTipoTB)
            nrOfChar = Len(SigliTipoTB)
            ' The length of what is left after the option codes picks the decoder. A length of 7
            ' is a bypass code, 2 is an installation code, and 9 is a bypass code followed by an
            ' installation code. Any other nonzero length fails with 3. An empty remainder skips
            ' decoding and prices with the zero defaults.
            If nrOfChar > 0 Then 'SETTORE ELETTRICO
                Select Case nrOfChar
                    Case 7
                        Call CodByPass_PLTCalcLib(SigliTipoTB, TipoBp, kMatSerranda, len_Bypass)
                    Case 2
                        Call CodInst_PLTCalcLib(SigliTipoTB, TipoInst, NrUnita) 'installation and NrUnita
                    Case 9
                        ' With 9 characters, the first 7 go to the bypass parser and the last 2 to
                        ' the installation parser. Continuing the example tail, "X2" yields
                        ' TipoInst 1 and NrUnita 2.
                        Call CodByPass_PLTCalcLib(Microsoft.VisualBasic.Left(SigliTipoTB, 7), TipoBp, kMatSerranda, len_Bypass)
                        'The last characters are the installation code, too
                        Dim siglaPart As String
                        siglaPart = Microsoft.VisualBasic.Right(SigliTipoTB, 2)
                        Call CodInst_PLTCalcLib(siglaPart, TipoInst, NrUnita)
                    Case Else
                        CalcPrezzoPiastra = 3
                        bRet = False
                End Select
            End If
            If bRet Then
                ' kMatSerranda is set only by the bypass parser. Without a bypass code it stays at
                ' the Integer default of 0.
                IPLTCalc.SerrandaVerniciata = kMatSerranda
                IPLTCalc.Opz_AF = 0
                ' Opz_AF is 1 only when the last side code found by TornoOpzioniTel_Fia is AF.
                If TipoFia = k_FIANCO_AF Then
                    IPLTCalc.Opz_AF = 1
                End If
                ' Only the four-character model of series E picks a cut; every other series sends 0.
                If kSerie = SERIE_E Then
                    IPLTCalc.Taglio = DefiniscoTipoTaglio(sModel)
                Else
                    IPLTCalc.Taglio = 0
                End If

                'non c'è questo parametro sul bancale degli sconti e vale 9999
                If d_sc(InfoCalc) = 9999 Then
                    ' Both branches return the rate for this series and model and also set
                    ' IPLTCalc.ScMo from the customer number. They differ only in where they read:
                    ' d_sc or CliePass.
                    Scon = ScontoForDll_Clie(kSerie, kMod, d_sc)
                Else
                    Scon = ScontoForDll(kSerie, kMod)
                End If

                ' The multiplier is fixed at 1 for every call from here.
                Coeff_moltplic = 1

                ' Batt, OptReg, kReg and OptSu are never changed after being set to 0 above, so
                ' PriceCalc always receives 0 for them from this function.
                dPrice = IPLTCalc.PriceCalc(NumGr, kMat, kSerie, Batt, kMod, kPasso, kTemp, nrModuli, OptSC, OptTV, OptReg, OptXS, kReg, OptAZ, OptSu, OptCS, OptNS, TipoBp, len_Bypass, Scon, Coeff_moltplic, LungExt, TipoFia, TipoInst, NrUnita) 'SETTORE ELETTRICO
            End If

        Else
            CalcPrezzoPiastra = 1
        End If

        ' The object is released on every path, including failures. Any later use of IPLTCalc
        ' needs it to be created again first.
        IPLTCalc = Nothing

    End Function

    ''' <summary>
    ''' Returns 230 for the eight E model texts listed and 134 for anything else. That includes the
    ''' E variants "0807", "0908", "1009" and "1211", which CodModello_PLTCalcLib does accept.
    ''' </summary>
    Public Function DefiniscoTipoTaglio(ByVal str As String) As Double
        Dim tagl As Double

        tagl = 134

        Select Case str
            'All sizes in CROSSFLOW are 230 mm = 6 module
            Case "0806"
                tagl = 230
            Case "0907"
                tagl = 230
            Case "1008"
                tagl = 230
            Case "1210"
                tagl = 230
            Case "12XM"
                tagl = 230
            Case "14XM"
                tagl = 230
            Case "16XM"
                tagl = 230
            Case "20XM"
                tagl = 230

        End Select

        DefiniscoTipoTaglio = tagl

    End Function
    ''' <summary>
    ''' The rate is chosen by series, with a model split for E and Z; a series with no case gets 1.
    ''' The caller passes the same array whose InfoCalc slot held 9999.
    ''' </summary>
    Public Function ScontoForDll_Clie(ByVal MySerie_dll As Integer, ByVal MyMod_dll As Integer, ByVal d_sc() As Double) As Double
        Dim Sconto As Double = 0
        Dim rate As Double
        Select Case MySerie_dll
            Case SERIE_F
                rate = d_sc(Sc_F_SL1)
            Case SERIE_E
                rate = d_sc(Sc_E_SL1)
                ' For E, the models above B12 are the XM models.
                If MyMod_dll > MOD_B12 Then
                    ' The test depends on the MOD_B constants rising with size.
                    ' CodModello_PLTCalcLib maps the E XM texts to MOD_B16 through MOD_B24, so
                    ' those get SL2 and the four-digit E sizes get SL1.
                    rate = d_sc(Sc_E_SL2) 'E 20-24
                End If
            Case SERIE_B
                rate = d_sc(Sc_B_SL1)
            Case SERIE_A
                rate = d_sc(Sc_A_SL1)
            Case SERIE_Z
                rate = d_sc(Sc_Z_SL1)
                ' Z uses the B rate up to model B06.
                If MyMod_dll <= MOD_B06 Then
                    ' A B model "06" with pitch L, LL or LLL becomes SERIE_Z in TornakSerie_PLT,
                    ' and here it still takes the B rate.
                    rate = d_sc(Sc_B_SL1)
                End If
            Case Else
                rate = 1
        End Select

        Sconto = rate

        ' The customer number is stored as a Double and rounded by CInt. Customers 493, 3519 and
        ' 3801 pass their own number to ScMo, the four grouped numbers all pass 594, and everyone
        ' else passes 0.
        Select Case CInt(d_sc(Cod_clie))
            Case 493, 3519, 3801
                IPLTCalc.ScMo = CInt(d_sc(Cod_clie))
            Case 501, 594, 1553, 3141
                IPLTCalc.ScMo = 594
            Case Else
                IPLTCalc.ScMo = 0
        End Select

        ScontoForDll_Clie = Sconto
    End Function

    ''' <summary>
    ''' Uses the same selection rules as ScontoForDll_Clie, but reads the rates and the customer
    ''' number from the CliePass fields.
    ''' </summary>
    Public Function ScontoForDll(ByVal MySerie_dll As Integer, ByVal MyMod_dll As Integer) As Double

        Dim Sconto As Double = 0
        Dim rate As Double

        Select Case MySerie_dll
            Case SERIE_F
                rate = CliePass.Sc_F_SL1
            Case SERIE_E
                rate = CliePass.Sc_E_SL1
                ' MOD_B12 is the same split between the E sizes and the XM models as in the
                ' array-based version.
                If MyMod_dll > MOD_B12 Then
                    rate = CliePass.Sc_E_SL2 'E 20-24
                End If
            Case SERIE_B
                rate = CliePass.Sc_B_SL1
            Case SERIE_A
                rate = CliePass.Sc_A_SL1
            Case SERIE_Z
                rate = CliePass.Sc_Z_SL1
                If MyMod_dll <= MOD_B06 Then
                    rate = CliePass.Sc_B_SL1
                End If
            Case Else
                rate = 1
        End Select

        Sconto = rate

        ' NumeMktArch plays the role of the d_sc Cod_clie slot here, with the same three-way
        ' mapping to ScMo.
        Select Case CliePass.NumeMktArch
            Case 493, 3519, 3801
                IPLTCalc.ScMo = CliePass.NumeMktArch
            Case 501, 594, 1553, 3141
                IPLTCalc.ScMo = 594
            Case Else
                IPLTCalc.ScMo = 0
        End Select

        ScontoForDll = Sconto
    End Function

    ''' <summary>
    ''' The first character picks the installation type: X 1, S 2, P 3, Z 4, and anything else 0.
    ''' The last character gives the unit count through Val, so "S3" yields type 2 with 3 units. A
    ''' non-digit last character yields 0 units.
    ''' </summary>
    Private Sub CodInst_PLTCalcLib(ByVal sSiglaOpz As String, ByRef TipoInstallazione As Integer, ByRef NrUnita As Integer)

        Dim inst As String
        Dim conUnita As String

        NrUnita = 1
        inst = Microsoft.VisualBasic.Left(sSiglaOpz, 1)
        Select Case inst
            Case "X"
                TipoInstallazione = 1
            Case "S"
                TipoInstallazione = 2
            Case "P"
                TipoInstallazione = 3
            Case "Z"
                TipoInstallazione = 4
            Case Else
                TipoInstallazione = 0
        End Select

        conUnita = Microsoft.VisualBasic.Right(sSiglaOpz, 1)
        NrUnita = Val(conUnita)

    End Sub

    ''' <summary>
    ''' Only the last five characters are read: a material letter, a bypass-type letter and a
    ''' three-digit length. For "..VS120" the results are ALL_VERNICIATO, BS_BP and 120. Characters
    ''' before those five are ignored.
    ''' </summary>
    Private Sub CodByPass_PLTCalcLib(ByVal sSiglaOpz As String, ByRef k_BpDll As Integer, ByRef k_Mat As Integer, ByRef LungBP As Double)
        Dim PartMateEta As String
        Dim PartMateEtaMate As String
        Dim TipoBP As String
        Dim Materiale As String

        PartMateEta = Microsoft.VisualBasic.Right(sSiglaOpz, 5)
        PartMateEtaMate = Microsoft.VisualBasic.Left(PartMateEta, 2)
        Materiale = Microsoft.VisualBasic.Left(PartMateEtaMate, 1)
        Select Case Materiale
            Case "B"
                k_Mat = ALLUMINIO
            Case "V"
                k_Mat = ALL_VERNICIATO
            Case "F"
                k_Mat = ALL_NOPP
            Case "Z"
                k_Mat = ALL_VERNICIATO_NOPP
            Case Else
                ' An unknown material letter falls back to plain aluminium rather than failing.
                k_Mat = ALLUMINIO
        End Select

        TipoBP = Microsoft.VisualBasic.Right(PartMateEtaMate, 1)
        ' Val reads leading digits only, so a non-numeric length gives 0.
        LungBP = Val(Microsoft.VisualBasic.Right(PartMateEta, 3))
        Select Case TipoBP
            Case "S"
                k_BpDll = BS_BP
            Case "P"
                k_BpDll = BP_BP
            Case "D"
                k_BpDll = BD_BP
            Case "C"
                k_BpDll = BC_BP
            Case "E"
                k_BpDll = BE_BP
            Case "N"
                k_BpDll = BN_BP
            Case "Z"
                k_BpDll = BZ_BP
            Case "R"
                k_BpDll = BR_BP
            Case "I"
                k_BpDll = BI_BP
            Case "G" 'NewDesign
                k_BpDll = BG_BP
            Case "T" 'NewDesign
                k_BpDll = BT_BP
            Case "H" 'NewDesign
                k_BpDll = BH_BP
            Case "K" 'NewDesign
                k_BpDll = BK_BP
            Case Else
                ' An unknown type letter means no bypass. No error is raised.
                k_BpDll = NO_BP
        End Select

    End Sub

    ''' <summary>
    ''' Finds CS, NS and the SC/DC/SV/SM family anywhere in the text and returns whatever is left
    ''' after cutting two characters from the front for each code counted. InStr is not tied to even
    ''' positions. A trailing T marks the water test, which shifts the SC codes by 3. Example
    ''' "CSSCX1T": the T is dropped, CS and SC are counted, OptSC becomes 4, and "X1" remains.
    ''' </summary>
    Private Sub TornoOpzioniCpt_Sig(ByVal sSiglaOpz As String, ByVal TipoFia As Integer, ByRef MyOptCS As Integer, _
                    ByRef MyOptNS As Integer, ByRef MyOptSC As Integer, ByRef sSiglaEnd As String)

        Dim NumCaratterz As Integer
        Dim nrC As Integer
        Dim i As Integer
        Dim TestAcqua As Integer

        sSiglaEnd = ""
        nrC = 0
        NumCaratterz = 0
        TestAcqua = 0
        NumCaratterz = Len(sSiglaOpz)

        ' MyOptCS and MyOptNS are only ever set to 1 here. The caller must start them at 0, which
        ' CalcPrezzoPiastra does.
        If InStr(sSiglaOpz, "CS") > 0 Then
            MyOptCS = 1
            nrC = nrC + 1
        End If
        ' With no CS and no side panel, AZ or AR, two more characters are cut from the front of the
        ' remainder.
        If TipoFia <= k_FIANCO_AR And MyOptCS = 0 Then
            nrC = nrC + 1
        End If
        If InStr(sSiglaOpz, "NS") > 0 Then
            MyOptNS = 1
            nrC = nrC + 1
        End If
        ' The T is removed from the text and the length, but it is not counted in nrC, so it never
        ' eats into the remainder.
        If Microsoft.VisualBasic.Right(sSiglaOpz, 1) = "T" Then
            TestAcqua = 1
            sSiglaOpz = Microsoft.VisualBasic.Strings.Left(sSiglaOpz, NumCaratterz - 1)
            NumCaratterz = Len(sSiglaOpz)
        End If

        ' When several of these codes appear, the last test that matches wins, and SM always ends
        ' at 0. Each one found still adds a pair to the cut.
        If InStr(sSiglaOpz, "SC") > 0 Then
            MyOptSC = 1
            If TestAcqua = 1 Then MyOptSC = 4
            nrC = nrC + 1
        End If
        If InStr(sSiglaOpz, "DC") > 0 Then
            MyOptSC = 2
            If TestAcqua = 1 Then MyOptSC = 5
            nrC = nrC + 1
        End If
        If InStr(sSiglaOpz, "SV") > 0 Then
            MyOptSC = 3
            If TestAcqua = 1 Then MyOptSC = 6
            nrC = nrC + 1
        End If
        If InStr(sSiglaOpz, "SM") > 0 Then
            MyOptSC = 0
            nrC = nrC + 1
        End If
        ' When the pairs cover the whole text, sSiglaEnd stays "". The caller then sees length 0
        ' and skips the electrical codes.
        i = nrC * 2
        If i < NumCaratterz Then
            sSiglaEnd = Microsoft.VisualBasic.Strings.Right(sSiglaOpz, NumCaratterz - i)
        End If

    End Sub
    ''' <summary>
    ''' TV, TA and TW all set the same flag, but each one found adds a pair to the cut. AZ sets both
    ''' MyOptAZ and the side type. Among AZ, AR, AE and AF the last one found sets TipoFia; with
    ''' none found, TipoFia keeps the caller's value.
    ''' </summary>
    Private Sub TornoOpzioniTel_Fia(ByVal sSiglaOpz As String, ByRef MyOptTV As Integer, ByRef MyOptAZ As Integer, _
                    ByRef TipoFia As Integer, ByRef MyOptXS As Integer, ByRef sSiglaEnd As String)

        Dim NumCaratterz As Integer
        Dim nrC As Integer
        Dim i As Integer

        nrC = 0
        NumCaratterz = 0
        NumCaratterz = Len(sSiglaOpz)

        If InStr(sSiglaOpz, "TV") > 0 Then
            MyOptTV = 1
            nrC = nrC + 1
        End If
        If InStr(sSiglaOpz, "TA") > 0 Then
            MyOptTV = 1
            nrC = nrC + 1
        End If
        If InStr(sSiglaOpz, "TW") > 0 Then
            MyOptTV = 1
            nrC = nrC + 1
        End If
        If InStr(sSiglaOpz, "XS") > 0 Then
            MyOptXS = 1
            nrC = nrC + 1
        End If
        If InStr(sSiglaOpz, "AZ") > 0 Then
            MyOptAZ = 1
            TipoFia = k_FIANCO_AZ
            nrC = nrC + 1
        End If
        If InStr(sSiglaOpz, "AR") > 0 Then
            TipoFia = k_FIANCO_AR
            nrC = nrC + 1
        End If
        If InStr(sSiglaOpz, "AE") > 0 Then
            TipoFia = k_FIANCO_AE
            nrC = nrC + 1
        End If
        If InStr(sSiglaOpz, "AF") > 0 Then
            TipoFia = k_FIANCO_AF
            nrC = nrC + 1
        End If
        ' The remainder is the rightmost characters left after removing two per code counted. With
        ' no codes it is the whole text.
        i = nrC * 2
        sSiglaEnd = Microsoft.VisualBasic.Strings.Right(sSiglaOpz, NumCaratterz - i)

    End Sub
    ''' <summary>
    ''' This overload has three parameters and is separate from the six-parameter Public function of
    ''' the same name; argument count picks between them. RC or MC anywhere sets MotCablato, and the
    ''' last two characters pick the belt option: PP 1, VB 2, PB 3. For example, "MCVB" gives 1 and
    ''' 2. MotCablato is never cleared here.
    ''' </summary>
    Private Sub TornoValoriMot_Casing(ByVal sSigla As String, ByRef MotCablato As Integer, ByRef OpzCinghia As Integer)

        Dim NumCaratterz As Integer
        Dim nrC As Integer
        Dim PosMC As Integer
        Dim PosRC As Integer

        nrC = 0
        NumCaratterz = 0
        NumCaratterz = Len(sSigla)

        PosRC = InStr(sSigla, "RC")
        PosMC = InStr(sSigla, "MC")

        If PosRC > 0 Or PosMC > 0 Then
            MotCablato = 1
            nrC = nrC + 1
        End If

        ' A text that is exactly one two-character motor code has no belt suffix.
        If nrC = 1 And NumCaratterz = 2 Then
            OpzCinghia = 0
        Else
            Select Case Microsoft.VisualBasic.Strings.Right(sSigla, 2)
                Case "PP"
                    OpzCinghia = 1
                Case "VB"
                    OpzCinghia = 2
                Case "PB"
                    OpzCinghia = 3
                Case Else
                    OpzCinghia = 0
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Returns 0 on success and 3 when either the rotor fields or the motor fields fail, so callers
    ''' cannot tell the two apart. dPrice is written only on success. CodGrup selects the currency
    ''' conversion.
    ''' </summary>
    Public Function CalcPrezzoRotativo(ByVal sSigla As String, ByVal CodGrup As Integer, ByVal d_sc() As Double, ByRef dPrice As Double) As Integer

        Dim rate As Double
        Dim bRet As Boolean = True

        Dim Rota_P As Double
        Dim Rota_H As Double
        Dim Rota_L As Double
        Dim Rota_Prof As Double
        Dim PrezzoBase As Double
        Dim PowerDrive As Double
        Dim PowerNeed As Double
        Dim Diametro As Double
        Dim H_mm As Double
        Dim L_mm As Double

        Dim KV_Drive As Integer
        Dim KF_Drive As Integer
        Dim TipoTelaio As Integer
        Dim kMatTel As Integer
        Dim TelTP As Integer
        Dim MotCablato As Integer
        Dim OpzCinghia As Integer
        Dim checkBox As Integer 'true or false
        Dim TipoPosiz As Integer
        Dim kMat As Integer
        Dim PasForLib As Integer
        Dim kDrive As Integer
        Dim TipoRotore As Integer
        Dim NrSettori As Integer
        Dim SiglaMot As String = ""

        CalcPrezzoRotativo = 0
        MotCablato = 0

        ' On success SiglaMot holds everything after character 12, or after character 13 when the
        ' diameter is 3600 or more.
        bRet = TornoValoriFissiRuota(sSigla, kMat, Diametro, PasForLib, NrSettori, kMatTel, TelTP, TipoTelaio, TipoRotore, SiglaMot)

        If bRet Then
            '*** inizio gestione motore
            If SiglaMot <> "" Then
                ' SiglaMot is both the text parsed and the ByRef options output, so after this
                ' call it holds only the characters after position 13 of the motor designation (12
                ' with no drive letter), or "" when there are none. The second parse below reads
                ' that tail.
                bRet = TornoValoriMot_Casing(SiglaMot, kDrive, H_mm, L_mm, TipoPosiz, SiglaMot)
            End If
            ' With no motor part, kDrive, H_mm, L_mm and TipoPosiz keep their default 0 and bRet
            ' stays True.
            If bRet Then

                ' MotCablato and OpzCinghia stay 0 unless the option tail carries a code.
                If SiglaMot <> "" Then TornoValoriMot_Casing(SiglaMot, MotCablato, OpzCinghia)

                ' The casing is treated as custom unless height equals length and both equal the
                ' diameter plus 100. Example: diameter 1200 with H and L both 1300 gives checkBox
                ' 0 and both sizes are sent as 0. H 1300 with L 1400 keeps the sizes.
                If H_mm <> L_mm Then
                    checkBox = 1
                ElseIf H_mm <> Diametro + 100 Then
                    checkBox = 1
                Else
                    checkBox = 0
                End If

                If checkBox = 0 Then
                    H_mm = 0
                    L_mm = 0
                End If

                ' GeoRotaNew must run before the price is built from PrezzoBase. The commercial
                ' rate does not depend on its results.
                Call GeoRotaNew(TipoRotore, Diametro, kMat, PasForLib, TipoTelaio, kMatTel, TelTP, kDrive, MotCablato, TipoPosiz, H_mm, L_mm, OpzCinghia, Rota_P, Rota_H, Rota_L, Rota_Prof, PrezzoBase, PowerDrive, PowerNeed, KV_Drive, KF_Drive)

                'commercial rate
                rate = SetValoriCommercialiNew(kMat, Diametro, d_sc)

                ' Example: PrezzoBase 1000 with rate 0.5 gives 1000 × 0.5 × 5.48 = 2740.
                Dim PrezzoEuro As Double

                ' PrezzoBase comes from GeoRotaNew, so that call must run first.
                PrezzoEuro = PrezzoBase * rate * 5.48

                Dim TotPrice As Double

                ' CambioDallEuro(CodGrup) is the euro-to-currency factor for the customer group.
                TotPrice = CambioDallEuro(CodGrup) * PrezzoEuro 'passaggio da euro a valuta

                ' Math.Round with no mode rounds halves to even, so 2740.5 becomes 2740 and 2741.5
                ' becomes 2742.
                dPrice = Math.Round(TotPrice)
            Else
                CalcPrezzoRotativo = 3
            End If
        Else
            CalcPrezzoRotativo = 3
        End If

    End Function
    ''' <summary>
    ''' Chooses the WR rate for the rotor material and switches to the matching WS slot above
    ''' DIA_MAX_RECU. AL and AT use the SL1 pair; AR and every other material use the SL2 pair.
    ''' </summary>
    Private Function SetValoriCommercialiNew(ByVal MateLib As Integer, ByVal Dia As Double, ByVal d_sc() As Double) As Double
        'commercial rate, not a discount

        Dim rate As Double

        ' This is the same 9999 switch used for plate units: d_sc slots when set, CliePass fields
        ' otherwise.
        If d_sc(InfoCalc) = 9999.0 Then
            Select Case MateLib
                Case MATROTA_AL, MATROTA_AT 'WA
                    rate = d_sc(Sc_WR_SL1)
                    ' The check is strictly greater than, so a diameter equal to DIA_MAX_RECU
                    ' keeps the WR rate.
                    If Dia > DIA_MAX_RECU Then
                        rate = d_sc(Sc_WS_SL1)
                    End If
                Case MATROTA_AR 'WR
                    rate = d_sc(Sc_WR_SL2)
                    If Dia > DIA_MAX_RECU Then
                        rate = d_sc(Sc_WS_SL2)
                    End If
                Case Else
                    rate = d_sc(Sc_WR_SL2)
                    If Dia > DIA_MAX_RECU Then
                        rate = d_sc(Sc_WS_SL2)
                    End If
            End Select
        Else
            ' These are the CliePass counterparts of the d_sc slots above, with the same material
            ' split and diameter switch.
            Select Case MateLib
                Case MATROTA_AL, MATROTA_AT 'WA
                    rate = CliePass.Sc_WR_SL1
                    If Dia > DIA_MAX_RECU Then
                        rate = CliePass.Sc_WS_SL1
                    End If
                Case MATROTA_AR 'WR
                    rate = CliePass.Sc_WR_SL2
                    If Dia > DIA_MAX_RECU Then
                        rate = CliePass.Sc_WS_SL2
                    End If
                Case Else
                    rate = CliePass.Sc_WR_SL2
                    If Dia > DIA_MAX_RECU Then
                        rate = CliePass.Sc_WS_SL2
                    End If
            End Select
        End If

        SetValoriCommercialiNew = rate

    End Function
    ''' <summary>
    ''' Maps the two-letter rotor material to its library constant; unknown text gives 0.
    ''' TornoValoriFissiRuota does not reject 0.
    ''' </summary>
    Private Function TornaMateriale(ByVal str As String) As Integer

        Select Case str
            Case "AL"
                TornaMateriale = MATROTA_AL
            Case "AR"
                TornaMateriale = MATROTA_AR
            Case "AT"
                TornaMateriale = MATROTA_AT
            Case "AZ"
                TornaMateriale = MATROTA_AZ
            Case "AC"
                TornaMateriale = MATROTA_AC
            Case "AH"
                TornaMateriale = MATROTA_AH

            Case Else
                TornaMateriale = 0
        End Select

    End Function

    Private Function TornakMatTel(ByVal str As String) As Integer

        Select Case str
            Case "T"
                TornakMatTel = MAT_TEL_ZN
            Case "V"
                TornakMatTel = MAT_TEL_TV
            Case "Z"
                TornakMatTel = MAT_TEL_ALU
            Case "I", "X"
                TornakMatTel = MAT_TEL_IX
            Case Else
                TornakMatTel = 0
        End Select

    End Function

    ''' <summary>
    ''' Rotor pitch letter to library constant, with 0 for anything else. The plate series uses
    ''' TornaPasso_PLT instead.
    ''' </summary>
    Private Function TornakPassoRota(ByVal str As String) As Integer

        Select Case str
            Case "N"
                TornakPassoRota = RPASSO_N
            Case "E"
                TornakPassoRota = RPASSO_E
            Case "C"
                TornakPassoRota = RPASSO_C
            Case "M"
                TornakPassoRota = RPASSO_M
            Case "L"
                TornakPassoRota = RPASSO_L
            Case Else
                TornakPassoRota = 0
        End Select

    End Function

    ''' <summary>
    ''' Returns the frame type as 0, 1 or 2, and sets SeTP to 1 only for P and W, the pressed
    ''' variants of types 1 and 2. SeTP is cleared first, so it never keeps an old value.
    ''' </summary>
    Private Function TornaTipoTel(ByVal str As String, ByRef SeTP As Integer) As Integer

        SeTP = 0

        Select Case str
            Case "R"
                TornaTipoTel = 1
            Case "P"  'TP telaio presso
                TornaTipoTel = 1
                SeTP = 1
            Case "N"
                TornaTipoTel = 0
            Case "U"
                TornaTipoTel = 2
            Case "W"  'TP calastrello presso
                TornaTipoTel = 2
                SeTP = 1
            Case Else
                TornaTipoTel = 0
        End Select

    End Function

    ''' <summary>
    ''' Layout: drive letter at 1, four-digit height at 2-5, four-digit length at 7-10,
    ''' three-character position at 11-13, and options after 13. Position 6 is not read. With no
    ''' drive letter (a digit at 1) each part starts one position earlier.
    ''' </summary>
    Public Function TornoValoriMot_Casing(ByVal sSigla As String, ByRef kDrive As Integer, ByRef H_mm As Double, _
                                                  ByRef L_mm As Double, ByRef TipoPosiz As Integer, ByRef sSiglaOpz As String) As Boolean
        ' Example "K1300x1400H01MCVB": drive DU_CONST_RPM, H 1300, L 1400, position code 210 and
        ' option tail "MCVB". Character 6, "x", is skipped. On a failed size parse the function
        ' returns False before TipoPosiz is set.
        Dim NoMot As Boolean
        Dim bRet As Boolean = True

        Dim iPos As Integer
        Dim iPosL As Integer
        Dim iPosMT As Integer
        Dim iPosSenSul As Integer
        Dim NumCaratterz As Integer
        Dim Sigla1 As String

        ' Clearing the output first means the caller's variable is "" on every early exit as well.
        sSiglaOpz = ""
        NumCaratterz = Len(sSigla)
        iPos = 1
        iPosL = 2
        iPosMT = 7
        iPosSenSul = 11

        ' NoMot from TornaCodDrive moves every later field one position to the left.
        Sigla1 = Mid(sSigla, iPos, 1)
        kDrive = TornaCodDrive(Sigla1, NoMot)
        If NoMot = True Then 'no rotor direction
            iPosL = 1
            iPosMT = 6
            iPosSenSul = 10
        End If

        ' Each size must be exactly four characters that IsNumeric accepts; otherwise the function
        ' returns False at once.
        Sigla1 = Mid(sSigla, iPosL, 4)
        If IsNumeric(Sigla1) Then
            H_mm = Val(Sigla1)
        Else
            TornoValoriMot_Casing = False
            Exit Function
        End If

        Sigla1 = Mid(sSigla, iPosMT, 4)
        If IsNumeric(Sigla1) Then
            L_mm = Val(Sigla1)
        Else
            TornoValoriMot_Casing = False
            Exit Function
        End If

        ' This rejects zero or negative sizes such as "0000".
        If H_mm <= 0 Or L_mm <= 0 Then
            TornoValoriMot_Casing = False
            Exit Function
        End If

        ' The three position characters are turned into a number by TornaCodicePosizione.
        Sigla1 = Mid(sSigla, iPosSenSul, 3)
        TipoPosiz = TornaCodicePosizione(Sigla1)

        ' Only characters past the position field are returned as options; a designation ending at
        ' the position field leaves sSiglaOpz "".
        If NumCaratterz > iPosSenSul + 2 Then
            sSiglaOpz = Microsoft.VisualBasic.Right(sSigla, NumCaratterz - (iPosSenSul + 2))
        End If

        TornoValoriMot_Casing = bRet

    End Function
    ''' <summary>
    ''' The code is built as digits: 2 when the first character is H and 1 otherwise, then the last
    ''' character, then the middle one. "H01" gives "210" → 210, and "V12" gives "121" → 121. Val
    ''' stops at the first non-digit.
    ''' </summary>
    Public Function TornaCodicePosizione(ByVal sInst As String) As Integer

        Dim PrimoCar As String
        Dim Steppa As String
        Dim CodInst As Integer

        PrimoCar = Microsoft.VisualBasic.Left(sInst, 1)

        Steppa = "1"
        If PrimoCar = "H" Then
            Steppa = "2"
        End If

        CodInst = Val(Steppa & Microsoft.VisualBasic.Right(sInst, 1) & Mid(sInst, 2, 1))
        TornaCodicePosizione = CodInst

    End Function

    ''' <summary>
    ''' A letter that matches no case also gives DU_NONE, but NoMot stays False, so the field
    ''' positions do not shift.
    ''' </summary>
    Public Function TornaCodDrive(ByVal sDrive As String, ByRef NoMot As Boolean) As Integer

        Dim CodDrive As Integer

        NoMot = False

        ' A digit in the drive position means no drive letter: code 0, and the sizes start one
        ' position earlier.
        If IsNumeric(sDrive) Then
            CodDrive = DU_NONE
            NoMot = True
        Else
            Select Case sDrive
                Case "K"
                    CodDrive = DU_CONST_RPM
                Case "R"
                    CodDrive = DU_MINIMAX
                Case "V"
                    CodDrive = DU_MOTOR_ONLY
                Case "U"
                    CodDrive = DU_MONOFASE
                Case "E"
                    CodDrive = DU_EMOTRON 'non si usa
                Case "J"
                    CodDrive = DU_OJ 'non si usa
                Case "L"
                    CodDrive = DU_MOTOR_ONLY_UL
                Case "O"
                    CodDrive = DU_OJ_UL
                Case Else
                    CodDrive = DU_NONE
            End Select
        End If
        TornaCodDrive = CodDrive

    End Function

#Region "Rotative Calulations"
    ''' <summary>
    ''' Characters 1 and 2 are not read. Then come the material at 3-4, the four-digit diameter at
    ''' 5-8, the pitch at 9, and the sector count at 10. Frame material and frame type follow at 11
    ''' and 12, and the motor part after that. Only a non-numeric diameter makes this return False.
    ''' </summary>
    Public Function TornoValoriFissiRuota(ByVal sSigla As String, ByRef kMat As Integer, ByRef Dia_mm As Double, _
                     ByRef PassoForLib As Integer, ByRef NrSettori As Integer, ByRef kMatTel As Integer, ByRef TelTP As Integer, _
                      ByRef TipoTelaio As Integer, ByRef TipoRotore As Integer, ByRef sSiglaMot As String) As Boolean

        Dim iPosM As Integer
        Dim iPosP As Integer
        Dim iPosS As Integer
        Dim iPosK As Integer
        Dim iPosT As Integer
        Dim iPosTP As Integer
        Dim Sigla1 As String
        Dim istart As Integer
        Dim NumCaratterz As Integer

        istart = 0
        NumCaratterz = Len(sSigla)

        kMat = 0
        Dia_mm = 0
        PassoForLib = 0
        NrSettori = 0
        kMatTel = 0
        TelTP = 0
        TipoTelaio = 0
        TipoRotore = 0

        iPosM = 3
        iPosP = 5
        iPosS = 9
        iPosK = 10
        iPosT = 11
        iPosTP = 12 'TP telaio presso calastrello presso

        ' Example: characters 3 to 12 "AL1200N2TP" give MATROTA_AL, 1200, RPASSO_N, 2 sectors,
        ' MAT_TEL_ZN, frame type 1 with TelTP 1, and TipoRotore 1.
        Sigla1 = Mid(sSigla, iPosM, 2)
        kMat = TornaMateriale(Sigla1)

        Sigla1 = Mid(sSigla, iPosP, 4)
        If IsNumeric(Sigla1) Then
            Dia_mm = Val(Sigla1)
        Else
            TornoValoriFissiRuota = False
            Exit Function
        End If

        Sigla1 = Mid(sSigla, iPosS, 1)
        PassoForLib = TornakPassoRota(Sigla1)

        ' From 3600 mm the sector count takes two digits, so the frame fields and the motor part
        ' all start one character later.
        If Dia_mm >= 3600 Then
            istart = 1
        End If

        ' Val of a non-digit gives 0 sectors; that is not rejected here.
        Sigla1 = Mid(sSigla, iPosK, 1 + istart)
        NrSettori = Val(Sigla1) 'NrSettori: Values 1 to N not zero

        Sigla1 = Mid(sSigla, iPosT + istart, 1)
        kMatTel = TornakMatTel(Sigla1)

        Sigla1 = Mid(sSigla, iPosTP + istart, 1)
        TipoTelaio = TornaTipoTel(Sigla1, TelTP)

        ' One sector or fewer leaves TipoRotore at 0. More than one gives 1, or 2 when the frame
        ' letter is U or W.
        If NrSettori > 1 Then
            TipoRotore = 1
            If Sigla1 = "U" Or Sigla1 = "W" Then
                TipoRotore = 2
            End If
        End If

        NumCaratterz = Len(sSigla)
        ' When the designation ends right after the frame type, sSiglaMot is "" and the motor
        ' steps are skipped.
        sSiglaMot = Microsoft.VisualBasic.Right(sSigla, NumCaratterz - (iPosTP + istart))
        TornoValoriFissiRuota = True

    End Function

#End Region
    ''' <summary>
    ''' Removes every space by splicing out the first one until none is left, so "A B C" becomes "AB
    ''' C" and then "ABC". Other whitespace is kept.
    ''' </summary>
    Public Function ToglieSpazi(ByVal str As String) As String

        Dim NumCaratterz As Integer
        Dim posizione As Integer
        Dim SiglaPart1 As String
        Dim SiglaPart2 As String

        Do

            NumCaratterz = Len(str)
            posizione = InStr(str, " ")

            If posizione > 0 Then
                SiglaPart1 = Microsoft.VisualBasic.Left(str, posizione - 1)
                SiglaPart2 = Microsoft.VisualBasic.Right(str, NumCaratterz - posizione)
                str = SiglaPart1 & SiglaPart2
            End If

        Loop While posizione > 0

        ToglieSpazi = str

    End Function

    ''' <summary>
    ''' Layout: series letter at 1, material at 3-4, and the model from 5, two characters long or
    ''' four for E. Then come the temper letter, a four-digit length, the pitch letter and the
    ''' module digit, and the option tail follows. From the temper letter on, everything is two
    ''' positions later for E. It returns False for an unknown material, series or model, or a
    ''' non-digit module count.
    ''' </summary>
    Public Function TornoValoriFissi(ByVal sSigla As String, ByRef kMat As Integer, ByRef kMod As Integer, _
                    ByRef kSerie As Integer, ByRef LungExt As Double, ByRef kPasso As Integer, _
                    ByRef kTemp As Integer, ByRef nrModuli As Integer, ByRef sModel As String, ByRef sSiglaOpz As String) As Boolean

        'Function to retrieve the main information of the calculation of piastra

        Dim iPos As Integer
        Dim iPosL As Integer
        Dim iPosD As Integer
        Dim iPosS As Integer
        Dim iPosM As Integer
        Dim iPosT As Integer
        Dim iadd As Integer
        Dim NumCaratterz As Integer
        Dim Sigla1 As String
        Dim TipoSerie As String
        Dim TipoMateriale As String
        Dim Tempera As String
        Dim nrM As String
        Dim bRet As Boolean = True

        ' nrModuli and sModel are not reset here, so on failure they may keep the caller's values.
        kMat = 0
        kMod = 0
        kSerie = 0
        LungExt = 0
        kPasso = 0
        kTemp = 0
        iadd = 0

        TipoSerie = Microsoft.VisualBasic.Left(sSigla, 1)
        TipoMateriale = Mid(sSigla, 3, 2)
        Select Case TipoMateriale
            Case "AL"
                kMat = MATE_AL
            Case "AC"
                kMat = MATE_AC
            Case "AB"
                kMat = MATE_AB
            Case Else
                bRet = False
        End Select

        If bRet Then
            If TipoSerie = "E" Then
                iadd = 2
            End If
            iPos = 5
            iPosL = 12 + iadd
            iPosD = 8 + iadd
            iPosS = 2 + iadd
            iPosM = 7 + iadd
            iPosT = 13 + iadd

            ' Example "F-AL12N0600C2TVCSX2": model "12" (MOD_PLT12), temper N, length 600, pitch
            ' C, 2 modules and option tail "TVCSX2". iPosS is used as the model length, not as a
            ' position.
            Sigla1 = Mid(sSigla, iPos, iPosS)
            sModel = Sigla1
            nrM = Mid(sSigla, iPosL, 1)
            Tempera = Mid(sSigla, iPosM, 1)
            LungExt = Val(Mid(sSigla, iPosD, 4))

            kPasso = TornaPasso_PLT(nrM)
            kTemp = TornaTemp_PLT(Tempera)
            ' The series must be found before the model, because for B it depends on both the
            ' model text and the pitch.
            kSerie = TornakSerie_PLT(TipoSerie, Sigla1, kPasso)
            If kSerie > 0 Then
                kMod = CodModello_PLTCalcLib(TipoSerie, Sigla1)
                If kMod = 0 Then
                    bRet = False
                Else
                    ' A models above A07 (from "75" upwards) are priced as series Z with pitch R.
                    If TipoSerie = "A" AndAlso kMod > MOD_A07 Then
                        kPasso = PASSO_R
                        kSerie = SERIE_Z
                    End If
                    'nr.Moduli
                    Dim ModStr As String

                    ' A module digit of 0 is priced as one module, and the option tail is returned
                    ' only when the digit is numeric.
                    ModStr = Mid(sSigla, iPosT, 1)
                    If IsNumeric(ModStr) Then
                        nrModuli = Val(ModStr)
                        'some coolers are supplied in a single casing
                        If nrModuli = 0 Then
                            nrModuli = 1
                        End If
                        ' The tail is everything after the module digit. It is "" when the
                        ' designation ends there.
                        NumCaratterz = Len(sSigla) - (iPosT)
                        sSiglaOpz = Microsoft.VisualBasic.Right(sSigla, NumCaratterz)
                    Else
                        bRet = False
                    End If

                End If
            Else
                bRet = False
            End If
        End If

        TornoValoriFissi = bRet

    End Function

    ''' <summary>
    ''' Maps the plate pitch letter to its constant; unknown letters give 0, which TornoValoriFissi
    ''' passes on without rejecting.
    ''' </summary>
    Public Function TornaPasso_PLT(ByVal sPasso As String) As Integer
        Select Case sPasso
            Case "S"
                TornaPasso_PLT = PASSO_CCC
            Case "N"
                TornaPasso_PLT = PASSO_CC
            Case "C"
                TornaPasso_PLT = PASSO_C
            Case "M"
                TornaPasso_PLT = PASSO_M
            Case "L"
                TornaPasso_PLT = PASSO_L
            Case "W"
                TornaPasso_PLT = PASSO_LL
            Case "F"
                TornaPasso_PLT = PASSO_LLL
            Case "R"
                TornaPasso_PLT = PASSO_R
            Case "U"
                TornaPasso_PLT = PASSO_U
            Case "T"
                TornaPasso_PLT = PASSO_T
            Case "X"
                TornaPasso_PLT = PASSO_X
            Case Else
                TornaPasso_PLT = 0
        End Select

    End Function

    ''' <summary>
    ''' Temper letter to constant; Y gives 4 and unknown letters give 0.
    ''' </summary>
    Public Function TornaTemp_PLT(ByVal sTemp As String) As Integer
        Select Case sTemp
            Case "N"
                TornaTemp_PLT = TEMP_N
            Case "D"
                TornaTemp_PLT = TEMP_D
            Case "V"
                TornaTemp_PLT = TEMP_V
            Case "X"
                TornaTemp_PLT = TEMP_X
            Case "Y"
                TornaTemp_PLT = 4
            Case Else
                TornaTemp_PLT = 0
        End Select

    End Function

    ''' <summary>
    ''' B models 03 to 05 stay in series B. Model 06 becomes Z only with pitch L, LL or LLL, and
    ''' every other B model text becomes Z. An unknown series letter gives 0, which makes
    ''' TornoValoriFissi fail.
    ''' </summary>
    Public Function TornakSerie_PLT(ByVal strSerie As String, ByVal strMod As String, ByVal kPasso As Integer) As Integer

        Select Case strSerie
            Case "F"
                TornakSerie_PLT = SERIE_F
            Case "B"
                Select Case strMod
                    Case "03", "04", "05"
                        TornakSerie_PLT = SERIE_B
                    Case "06"
                        Select Case kPasso
                            Case PASSO_L, PASSO_LL, PASSO_LLL
                                TornakSerie_PLT = SERIE_Z
                            Case Else
                                TornakSerie_PLT = SERIE_B
                        End Select
                    Case Else
                        TornakSerie_PLT = SERIE_Z
                End Select
            Case "A"
                TornakSerie_PLT = SERIE_A
            Case "E"
                TornakSerie_PLT = SERIE_E
            Case Else
                TornakSerie_PLT = 0
        End Select

    End Function

    ''' <summary>
    ''' When no inner case matches, no assignment runs and the function returns its default 0, which
    ''' TornoValoriFissi treats as an unknown model. Series A shares the B model table.
    ''' </summary>
    Public Function CodModello_PLTCalcLib(ByVal sSerie As String, ByVal sMod As String) As Integer

        Select Case sSerie
            Case "F"
                Select Case sMod
                    Case "07"
                        CodModello_PLTCalcLib = MOD_PLT07
                    Case "08"
                        CodModello_PLTCalcLib = MOD_PLT08
                    Case "09"
                        CodModello_PLTCalcLib = MOD_PLT09
                    Case "10"
                        CodModello_PLTCalcLib = MOD_PLT10
                    Case "12"
                        CodModello_PLTCalcLib = MOD_PLT12
                    Case "14"
                        CodModello_PLTCalcLib = MOD_PLT14
                    Case "16"
                        CodModello_PLTCalcLib = MOD_PLT16
                    Case "18"
                        CodModello_PLTCalcLib = MOD_PLT18
                    Case "20"
                        CodModello_PLTCalcLib = MOD_PLT20
                    Case "24"
                        CodModello_PLTCalcLib = MOD_PLT24
                End Select

            ' Codes follow size order, so "75" falls between "07" and "08", and "85" between "08"
            ' and "09".
            Case "B", "A"
                Select Case sMod
                    Case "03"
                        CodModello_PLTCalcLib = MOD_B03
                    Case "04"
                        CodModello_PLTCalcLib = MOD_B04
                    Case "05"
                        CodModello_PLTCalcLib = MOD_B05
                    Case "06"
                        CodModello_PLTCalcLib = MOD_B06
                    Case "07"
                        CodModello_PLTCalcLib = MOD_B07
                    Case "75"
                        CodModello_PLTCalcLib = MOD_B75
                    Case "08"
                        CodModello_PLTCalcLib = MOD_B08
                    Case "85"
                        CodModello_PLTCalcLib = MOD_B85
                    Case "09"
                        CodModello_PLTCalcLib = MOD_B09
                    Case "10"
                        CodModello_PLTCalcLib = MOD_B10
                    Case "12"
                        CodModello_PLTCalcLib = MOD_B12
                    Case "14"
                        CodModello_PLTCalcLib = MOD_B14
                    Case "15"
                        CodModello_PLTCalcLib = MOD_B15
                    Case "16"
                        CodModello_PLTCalcLib = MOD_B16
                    Case "17"
                        CodModello_PLTCalcLib = MOD_B17
                    Case "18"
                        CodModello_PLTCalcLib = MOD_B18
                    Case "20"
                        CodModello_PLTCalcLib = MOD_B20
                    Case "24"
                        CodModello_PLTCalcLib = MOD_B24
                End Select
            ' Each E size accepts two texts that map to the same B code. The XM models map to
            ' larger B codes, above MOD_B12, which is what the rate helpers test for.
            Case "E"
                Select Case sMod
                    Case "0806", "0807"
                        CodModello_PLTCalcLib = MOD_B08
                    Case "0907", "0908"
                        CodModello_PLTCalcLib = MOD_B09
                    Case "1008", "1009"
                        CodModello_PLTCalcLib = MOD_B10
                    Case "1210", "1211"
                        CodModello_PLTCalcLib = MOD_B12
                    Case "12XM"
                        CodModello_PLTCalcLib = MOD_B16
                    Case "14XM"
                        CodModello_PLTCalcLib = MOD_B18
                    Case "16XM"
                        CodModello_PLTCalcLib = MOD_B20
                    Case "20XM"
                        CodModello_PLTCalcLib = MOD_B24
                End Select
            Case Else
                CodModello_PLTCalcLib = 0
        End Select

    End Function

End Module
