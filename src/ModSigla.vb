''' <summary>
''' Builds the product code string for a heat-recovery unit by joining fixed-order segments: series,
''' group, material, model, temperature range, zero-padded length, step and version, then accessory
''' tokens, an optional by-pass segment, and a series/parallel and test suffix.
''' TornaSiglaRecuperatore is the entry point: it first corrects the total length for the by-pass
''' type and splits it per unit, then calls SiglaRecuperatore, SiglaAccessori and Sigla_ByPass and
''' concatenates their results. Every lower-level function maps one integer code from ModConst to a
''' letter or digit token through a Select Case, and returns an empty string for a value its table
''' does not list. The by-pass branch chains position, shaft-characteristic and description lookups,
''' where shaft data go from section, diameter and protrusion to a letter, then to an SDS index,
''' then back to a letter. No state is kept between calls apart from reading
''' ModInterfaccia.dataInp.TestH2O.
''' </summary>
Module ModSigla
    ''' <summary>
    ''' ModCalc and NumRec do not enter the result; the length segment is only L_Tot padded to four
    ''' characters.
    ''' </summary>
    Function Sigla_LungExt(ModCalc As Integer, NumRec As Integer, L_Tot As Double) As String
        Sigla_LungExt = Stringa_QuattroChar(L_Tot)
    End Function
    ''' <summary>
    ''' Left-pads by magnitude, not by string length: 7 gives "0007", 85 gives "0085", 850 gives
    ''' "0850", and 1500 or more is returned as the plain number text.
    ''' </summary>
    Function Stringa_QuattroChar(Valo As Double) As String
        If Valo < 10 Then
            Stringa_QuattroChar = "000" & Valo
        ElseIf Valo < 100 Then
            Stringa_QuattroChar = "00" & Valo
        ElseIf Valo < 1000 Then
            Stringa_QuattroChar = "0" & Valo
        Else
            Stringa_QuattroChar = Valo
        End If
    End Function

    ''' <summary>
    ''' Three-character form of the same padding: 5 gives "005", 45 gives "045", and 100 or more is
    ''' returned unchanged, so 1200 stays "1200".
    ''' </summary>
    Function Stringa_TreChar(Valo As Double) As String
        If Valo < 10 Then
            Stringa_TreChar = "00" & Valo
        ElseIf Valo < 100 Then
            Stringa_TreChar = "0" & Valo
        Else
            Stringa_TreChar = Valo
        End If
    End Function

    ''' <summary>
    ''' Entry point: all parameters are ByVal, so the length, by-pass code and shaft position
    ''' corrected here stay local. The result is the trimmed unit, accessory and by-pass text
    ''' followed by the optional " &lt;P|S|X&gt;&lt;count&gt;" and " T" suffixes.
    ''' </summary>
    Public Function TornaSiglaRecuperatore( _
    ByVal ModDoppio As Integer, _
    ByVal ModCalc As Integer, _
    ByVal k_serie As Integer, _
    ByVal k_gruppo As Integer, _
    ByVal k_mate As Integer, _
    ByVal k_model As Integer, _
    ByVal k_temp As Integer, _
    ByVal L_Tot As Double, _
    ByVal k_passo As Integer, _
    ByVal Nmoduli As Integer, _
    ByVal NumApparecchi As Integer, _
    ByVal OpzTV As Integer, _
    ByVal OpzXS As Integer, _
    ByVal OpzRF As Integer, _
    ByVal StrFianco As String, _
    ByVal OpzCD As Integer, _
    ByVal OpzCS As Integer, _
    ByVal OpzNS As Integer, _
    ByVal OpzSC As Integer, _
    ByVal CodByPass As Integer, _
    ByVal LB As Double, _
    ByVal PosAlb As Integer, _
    ByVal SezAlb As Integer, _
    ByVal SporgAlb As Integer, _
    ByVal DiaAlb As Integer, _
    ByVal kMatBP As Integer, _
    ByVal Fia As Double, _
    ByVal taglio As Double) As String

        Dim RecuperatoreDescri As String = ""
        Dim AccessoriDescri As String = ""
        Dim ByPassDescri As String = ""
        Dim SerieOParallelo As String = ""
        Dim SiglaOpe As String
        Dim SingoloLung As Double = 0.0


        ' For BF the side width and the by-pass length are subtracted from the total before it is
        ' split, e.g. 2000 - (50 + 300) = 1650.
        If CodByPass = ModConst.BF_BP Then
            L_Tot = L_Tot - (Fia + LB)
        End If

        ' For BY the by-pass length comes off first and the remainder is halved, e.g. (2000 - 300)
        ' / 2 = 850; this happens before the split across units below.
        If CodByPass = ModConst.BY_BP Then
            L_Tot = (L_Tot - LB) / 2
        End If

        ' Per-unit length, e.g. 1650 over 2 units gives 825.
        SingoloLung = L_Tot / NumApparecchi

        ' With two units in series the per-unit length is doubled, so 825 becomes 1650 again.
        If ModCalc = ModConst.DUE_SERIE Then
            SingoloLung = SingoloLung * 2
        End If

        ' Mod 2 on a Double is used as a Boolean: any non-zero remainder sends the length through
        ' Round_PerDifetto. 1650 Mod 2 = 0 leaves it as is, while 825 Mod 2 = 1 and 850.5 Mod 2 =
        ' 0.5 both trigger the rounding.
        If SingoloLung Mod 2 Then  ' difetto o eccesso?  valore modificato mod.ver.23
            SingoloLung = Round_PerDifetto(SingoloLung)
        End If

        ' The rounded per-unit length, not the total, goes into the code's length segment.
        RecuperatoreDescri = SiglaRecuperatore(ModCalc, NumApparecchi, k_serie, k_gruppo, k_mate, k_model, k_temp, SingoloLung, k_passo, Nmoduli, taglio)
        AccessoriDescri = SiglaAccessori(OpzTV, OpzXS, OpzRF, StrFianco, OpzCD, OpzCS, OpzNS, OpzSC, k_serie)

        ' By-pass processing runs only for codes above NO_BP. With several units, BC, BE and BZ
        ' are first replaced by BP, BD and BS, so later steps, including the series/parallel
        ' check, see the replaced code.
        If CodByPass > ModConst.NO_BP Then
            If NumApparecchi > 1 Then
                'modifica del 12.03
                If CodByPass = ModConst.BC_BP Then
                    ' BC turns into BP with the shaft at POS_PB; the BP check just below sets the
                    ' same position again for any BP code.
                    CodByPass = ModConst.BP_BP
                    PosAlb = ModConst.POS_PB
                End If
                If CodByPass = ModConst.BE_BP Then
                    CodByPass = ModConst.BD_BP
                End If
                If CodByPass = ModConst.BZ_BP Then
                    CodByPass = ModConst.BS_BP
                End If
                'fine modifica
                If CodByPass = ModConst.BP_BP Then
                    'by-pass prioritario
                    'devo forzare il posizionamento del perno di by-pass
                    PosAlb = ModConst.POS_PB
                End If
            End If
            ' Only codes up to BK_BP get a by-pass segment. BF and BY give no text, so their only
            ' effect is the length correction above.
            If CodByPass < ModConst.BK_BP + 1 Then
                Select Case CodByPass
                    Case ModConst.BF_BP, ModConst.BY_BP  'solo BF
                        ByPassDescri = ""
                    Case Else
                        ByPassDescri = Sigla_ByPass(k_serie, ModDoppio, CodByPass, LB, PosAlb, SezAlb, SporgAlb, DiaAlb, kMatBP)
                End Select
            End If
        End If

        ' The unit segment starts with the series letter, and every accessory and by-pass token
        ' starts with a space, so the parts join directly.
        SiglaOpe = RecuperatoreDescri & AccessoriDescri & ByPassDescri

        ' Only with more than one unit: a code above BS_BP other than BF takes its letter from
        ' ModCalc (P for single or parallel, S for two in series, X otherwise), and any other code
        ' gets X. E.g. 2 units in series gives " S2".
        If NumApparecchi > 1 Then
            If CodByPass > ModConst.BS_BP And CodByPass <> ModConst.BF_BP Then
                Select Case ModCalc
                    Case ModConst.SINGOLO
                        ' This inner check always holds here, because the enclosing If already
                        ' requires more than one unit.
                        If NumApparecchi > 1 Then
                            SerieOParallelo = "P"
                        End If
                    Case ModConst.PARALLELO
                        SerieOParallelo = "P"
                    Case ModConst.DUE_SERIE
                        SerieOParallelo = "S"
                    Case Else
                        SerieOParallelo = "X"
                End Select
            Else
                SerieOParallelo = "X"
            End If
            SerieOParallelo = " " & SerieOParallelo & NumApparecchi
        End If


        ' The test flag adds " T" even for a single unit, and then the result ends in " T" with no
        ' count before it.
        If ModInterfaccia.dataInp.TestH2O = 1 Then
            SerieOParallelo = SerieOParallelo & " T"
        End If

        ' Trim removes leading and trailing spaces left by empty segments, for example when the
        ' side string or the SC code is empty.
        TornaSiglaRecuperatore = Trim(SiglaOpe) & SerieOParallelo
    End Function

    ''' <summary>
    ''' Segments are joined as "&lt;serie&gt;&lt;gruppo&gt; &lt;materiale&gt; &lt;modello&gt;
    ''' &lt;temp&gt; &lt;lunghezza&gt; &lt;passo&gt; &lt;versione&gt;", with series and group
    ''' adjacent and all others separated by single spaces. A code outside a table leaves an empty
    ''' segment but keeps its spaces.
    ''' </summary>
    Function SiglaRecuperatore(ByVal ModCalc As Integer, ByVal NumRec As Integer, ByVal k_serie As Integer, ByVal k_gruppo As Integer, ByVal k_mate As Integer, ByVal k_model As Integer, ByVal k_temp As Integer, ByVal L_Tot As Double, ByVal k_passo As Integer, ByVal Nmoduli As Integer, taglio As Double) As String
        Dim SiglaDaTornare As String = ""
        ' Series B models above MOD_B06 with step R are coded as series A: the model is looked up
        ' in the A table, and the step letter is forced to that of PASSO_C.
        If k_serie = ModConst.SERIE_B And k_model > ModConst.MOD_B06 And k_passo = ModConst.PASSO_R Then
            SiglaDaTornare = SiglaSerie(ModConst.SERIE_A)
            SiglaDaTornare = SiglaDaTornare & SiglaGruppo(k_gruppo)
            SiglaDaTornare = SiglaDaTornare & " " & SiglaMateriale(k_mate)
            SiglaDaTornare = SiglaDaTornare & " " & SiglaModello(ModConst.SERIE_A, k_mate, k_model, taglio)
            SiglaDaTornare = SiglaDaTornare & " " & SiglaCampoTemp(k_temp)
            SiglaDaTornare = SiglaDaTornare & " " & Sigla_LungExt(ModCalc, NumRec, L_Tot)
            SiglaDaTornare = SiglaDaTornare & " " & Sigla_Passo(ModConst.PASSO_C)
        Else
            SiglaDaTornare = SiglaSerie(k_serie)
            SiglaDaTornare = SiglaDaTornare & SiglaGruppo(k_gruppo)
            SiglaDaTornare = SiglaDaTornare & " " & SiglaMateriale(k_mate)
            SiglaDaTornare = SiglaDaTornare & " " & SiglaModello(k_serie, k_mate, k_model, taglio)
            SiglaDaTornare = SiglaDaTornare & " " & SiglaCampoTemp(k_temp)
            SiglaDaTornare = SiglaDaTornare & " " & Sigla_LungExt(ModCalc, NumRec, L_Tot)
            SiglaDaTornare = SiglaDaTornare & " " & Sigla_Passo(k_passo)
        End If
        ' The version token always follows a space, and the optional Z suffix goes directly after
        ' it with no space.
        SiglaDaTornare = SiglaDaTornare & " " & SiglaVersione(Nmoduli)
        ' Z is added only for series B outside step R and only for models B07 and B14. A B07 or
        ' B14 with step R is left unchanged because it fails the step test, even though it was
        ' recoded as series A above.
        If k_serie = ModConst.SERIE_B And k_passo <> ModConst.PASSO_R AndAlso
           (k_model = ModConst.MOD_B07 Or k_model = ModConst.MOD_B14) Then
            SiglaDaTornare = SiglaDaTornare & "Z"
        End If

        SiglaRecuperatore = SiglaDaTornare
    End Function

    ''' <summary>
    ''' Tokens are added in a fixed order: TV, XS, RF, side, CD, CS, NS, SC. Each starts with a
    ''' space, so the result begins with a space, e.g. " TV AZ CD SC".
    ''' </summary>
    Function SiglaAccessori(ByVal OpzTV As Integer, ByVal OpzXS As Integer, ByVal OpzRF As Integer, ByVal StrFianco As String, ByVal OpzCD As Integer, ByVal OpzCS As Integer, ByVal OpzNS As Integer, ByVal OpzSC As Integer, ByVal k_serie As Integer) As String
        Dim AccessoriDaTornare As String = ""
        Dim SiglaSC As String = TornaCodiceSC(k_serie, OpzSC)

        If OpzTV = ModConst.OP_SI Then
            AccessoriDaTornare = " TV"
        End If
        If OpzXS = ModConst.OP_SI Then
            AccessoriDaTornare = AccessoriDaTornare & " XS"
        End If
        If OpzRF = ModConst.OP_SI Then
            AccessoriDaTornare = AccessoriDaTornare & " RF"
        End If
        ' The side string is always appended, even when empty, which leaves a lone space that the
        ' caller's Trim or later tokens absorb.
        AccessoriDaTornare = AccessoriDaTornare & " " & StrFianco

        ' Sides AZ and AR switch CD on no matter what was requested. OpzCD is ByVal, so the
        ' caller's flag does not change.
        If StrFianco = "AZ" Then
            OpzCD = ModConst.OP_SI
        End If
        If StrFianco = "AR" Then
            OpzCD = ModConst.OP_SI
        End If

        ' Side AE suppresses CD even when it is requested.
        If OpzCD = ModConst.OP_SI And StrFianco <> "AE" Then
            AccessoriDaTornare = AccessoriDaTornare & " CD"
        End If

        If OpzCS = ModConst.OP_SI Then
            AccessoriDaTornare = AccessoriDaTornare & " CS"
        End If
        If OpzNS = ModConst.OP_SI Then
            AccessoriDaTornare = AccessoriDaTornare & " NS"
        End If

        ' Appended last, already with its leading space, or nothing when TornaCodiceSC finds no
        ' match.
        AccessoriDaTornare = AccessoriDaTornare & SiglaSC

        SiglaAccessori = AccessoriDaTornare
    End Function

    ''' <summary>
    ''' Options 1–3 and 4–6 give the same codes in pairs (SC, DC, SV). Option 0 gives SM for series
    ''' F and SC for every other series, and any value outside 0–6 gives an empty string.
    ''' </summary>
    Function TornaCodiceSC(ByVal k_serie As Integer, ByVal OpzSC As Integer) As String
        Dim SiglaSC As String = ""

        Select Case OpzSC
            Case 0
                If k_serie = ModConst.SERIE_F Then
                    SiglaSC = " SM"
                Else
                    SiglaSC = " SC"
                End If
            Case 1, 4
                SiglaSC = " SC"
            Case 2, 5
                SiglaSC = " DC"
            Case 3, 6
                SiglaSC = " SV"
        End Select

        TornaCodiceSC = SiglaSC
    End Function

    'ver 26.1
    Public Function Sigla_ByPass(ByVal k_serie As Integer,
                                 ByVal ModDoppio As Integer,
                                 ByVal CodByPass As Integer,
                                 ByVal LB As Double,
                                 ByVal PosAlb As Integer,
                                 ByVal SezAlb As Integer,
                                 ByVal SporgAlb As Integer,
                                 ByVal DiaAlb As Integer,
                                 ByVal kMatBP As Integer) As String


        ' With ModDoppio 1 and a by-pass material above ALL_VERNICIATO, shaft positions F and G
        ' become I, and H and C become L. This happens before the position letter is looked up.
        If ModDoppio = 1 AndAlso kMatBP > ModConst.ALL_VERNICIATO Then
            'Saggio dei supporti in pvc
            'gennaio 2023
            If PosAlb = ModConst.POS_PF Or PosAlb = ModConst.POS_PG Then
                PosAlb = ModConst.POS_PI
            End If
            If PosAlb = ModConst.POS_PH Or PosAlb = ModConst.POS_PC Then
                PosAlb = ModConst.POS_PL
            End If
        End If

        Dim ByPassDaTornare As String
        Dim StrPosAlb As String
        Dim StrCarByPass As String

        Select Case CodByPass
            Case ModConst.NO_BP
                ByPassDaTornare = ""
            ' S and Z by-passes have no shaft: the position and characteristic letters are
            ' replaced by "00". Material 0 is passed instead of kMatBP, so the material letter
            ' does not follow kMatBP.
            Case ModConst.BS_BP, ModConst.BZ_BP
                ByPassDaTornare = "00"
                StrCarByPass = DescriByPass(CodByPass, 0, LB)
                ByPassDaTornare = ByPassDaTornare & StrCarByPass

            ' Other codes build "<position><shaft characteristic><description>", e.g. position B
            ' with characteristic C and description "VP085" gives "BCVP085".
            Case Else
                StrPosAlb = TornoStrPosPerno(PosAlb)
                ByPassDaTornare = StrPosAlb
                StrCarByPass = TornoStrCarPerno(SezAlb, SporgAlb, DiaAlb)

                'modifica gennaio 2020
                If k_serie = SERIE_E Then
                    ' For series E the shaft characteristic letter is replaced: lettera_B for
                    ' unprotected painted aluminium (ALL_NOPP), lettera_P for every other
                    ' material.
                    If kMatBP = ModConst.ALL_NOPP Then
                        'alluminio verniciato senza protettivo
                        StrCarByPass = lettera_B
                    Else
                        StrCarByPass = lettera_P
                    End If
                End If

                ByPassDaTornare = ByPassDaTornare & StrCarByPass
                StrCarByPass = DescriByPass(CodByPass, kMatBP, LB)
                ByPassDaTornare = ByPassDaTornare & StrCarByPass
        End Select

        ' The leading space separates the by-pass segment from the accessory tokens when the
        ' caller concatenates them.
        Sigla_ByPass = " " & ByPassDaTornare

    End Function

    ''' <summary>
    ''' Gives "&lt;material letter&gt;&lt;type letter&gt;&lt;three-digit length&gt;". For example,
    ''' BP with ALL_VERNICIATO and LB 85 gives "V" &amp; "P" &amp; "085" = "VP085".
    ''' </summary>
    Public Function DescriByPass(CodByPass As Integer, kMatBP As Integer, LB As Double) As String
        Dim dBypass As String = ""
        Dim LunByPass As String = ""

        ' An unlisted by-pass code leaves the type letter empty, so only the material letter and
        ' the length remain.
        Select Case CodByPass
            Case ModConst.BS_BP
                dBypass = "S"
            Case ModConst.BP_BP
                dBypass = "P"
            Case ModConst.BC_BP
                dBypass = "C"
            Case ModConst.BZ_BP 'revisione del 10-4-020
                dBypass = "Z"
            Case ModConst.BD_BP
                dBypass = "D"
            Case ModConst.BE_BP
                dBypass = "E"
            Case ModConst.BN_BP
                dBypass = "N"
            Case ModConst.BA_BP
                dBypass = "A"
            Case ModConst.BB_BP
                dBypass = "B"
            Case ModConst.BR_BP
                dBypass = "R"
            Case ModConst.BI_BP
                dBypass = "I"
            Case ModConst.BG_BP
                dBypass = "G"
            Case ModConst.BT_BP
                dBypass = "T"
            Case ModConst.BH_BP
                dBypass = "H"
            Case ModConst.BK_BP
                dBypass = "K"
        End Select

        ' The material letter is built with a leading space that the Trim below removes. Unlisted
        ' materials fall back to B, like plain ALLUMINIO.
        Select Case kMatBP
            Case ModConst.ALLUMINIO
                dBypass = " B" & dBypass
            Case ModConst.ALL_VERNICIATO
                dBypass = " V" & dBypass
            Case ModConst.ALL_NOPP
                dBypass = " F" & dBypass
            Case ModConst.ALL_VERNICIATO_NOPP
                dBypass = " Z" & dBypass
            Case Else
                dBypass = " B" & dBypass
        End Select

        ' Lengths of 100 or more keep their own width, so the description is not always five
        ' characters.
        LunByPass = Stringa_TreChar(LB)
        DescriByPass = Trim(dBypass) & LunByPass
    End Function

    Public Function TornoStrPosPerno(ByVal PosPerno As Integer) As String
        Dim StrPosPerno As String
        Select Case PosPerno
            Case ModConst.POS_PA
                StrPosPerno = lettera_A
            Case ModConst.POS_PB
                StrPosPerno = lettera_B
            Case ModConst.POS_PC
                StrPosPerno = lettera_C
            Case ModConst.POS_PD
                StrPosPerno = lettera_D
            Case ModConst.POS_PE
                StrPosPerno = lettera_E
            Case ModConst.POS_PF
                StrPosPerno = lettera_F
            Case ModConst.POS_PG
                StrPosPerno = lettera_G
            Case ModConst.POS_PH
                StrPosPerno = lettera_H
            Case ModConst.POS_PI
                StrPosPerno = "I"
            Case ModConst.POS_PL
                StrPosPerno = "L"
            Case Else
                StrPosPerno = "A"
        End Select
        TornoStrPosPerno = StrPosPerno
    End Function

    ''' <summary>
    ''' Goes from section, protrusion and diameter to a letter, through the SDS index and back to a
    ''' letter again. Note the argument order: the callee takes diameter before protrusion. An index
    ''' outside the list gives an empty string.
    ''' </summary>
    Public Function TornoStrCarPerno(ByVal SezAlb As Integer, ByVal SporgAlb As Integer, ByVal DiaAlb As Integer) As String
        Dim StrCarAlb As String
        Dim indexCarAlb As Integer
        StrCarAlb = ""
        indexCarAlb = TornoIndex_CarAlbero(SezAlb, DiaAlb, SporgAlb)
        Select Case indexCarAlb
            Case ModConst.SDS_PA
                StrCarAlb = lettera_A
            Case ModConst.SDS_PB
                StrCarAlb = lettera_B
            Case ModConst.SDS_PC
                StrCarAlb = lettera_C
            Case ModConst.SDS_PD
                StrCarAlb = lettera_D
            Case ModConst.SDS_PE
                StrCarAlb = lettera_E
            Case ModConst.SDS_PF
                StrCarAlb = lettera_F
            Case ModConst.SDS_PG
                StrCarAlb = lettera_G
            Case ModConst.SDS_PH
                StrCarAlb = lettera_H
            Case ModConst.SDS_PM
                StrCarAlb = lettera_M
            Case ModConst.SDS_PL
                StrCarAlb = lettera_L
            Case ModConst.SDS_PN
                StrCarAlb = lettera_N
            Case ModConst.SDS_PO
                StrCarAlb = lettera_O
            Case ModConst.SDS_PP
                StrCarAlb = lettera_P
        End Select
        TornoStrCarPerno = StrCarAlb
    End Function

    ''' <summary>
    ''' Inverse of the letter table in TornoStrCarPerno. A letter it does not list, such as the
    ''' literal "I" or "L" from TornaSporgAlberoT12 or an empty string, matches no case and gives
    ''' the Integer default 0.
    ''' </summary>
    Public Function TornoIndex_CarAlbero(ByVal sezAlbero As Integer, ByVal kDiaAlbero As Integer, ByVal kSporgAlbero As Integer) As Integer
        Select Case CaratteristicheAlbero(sezAlbero, kDiaAlbero, kSporgAlbero)
            Case lettera_A
                TornoIndex_CarAlbero = ModConst.SDS_PA
            Case lettera_B
                TornoIndex_CarAlbero = ModConst.SDS_PB
            Case lettera_C
                TornoIndex_CarAlbero = ModConst.SDS_PC
            Case lettera_D
                TornoIndex_CarAlbero = ModConst.SDS_PD
            Case lettera_E
                TornoIndex_CarAlbero = ModConst.SDS_PE
            Case lettera_F
                TornoIndex_CarAlbero = ModConst.SDS_PF
            Case lettera_G
                TornoIndex_CarAlbero = ModConst.SDS_PG
            Case lettera_H
                TornoIndex_CarAlbero = ModConst.SDS_PH
            Case lettera_M
                TornoIndex_CarAlbero = ModConst.SDS_PM
            Case lettera_L
                TornoIndex_CarAlbero = ModConst.SDS_PL
            Case lettera_N
                TornoIndex_CarAlbero = ModConst.SDS_PN
            Case lettera_O
                TornoIndex_CarAlbero = ModConst.SDS_PO
            Case lettera_P
                TornoIndex_CarAlbero = ModConst.SDS_PP
        End Select
    End Function

    ''' <summary>
    ''' Square shafts take their letter from protrusion, round shafts from protrusion using a table
    ''' chosen by diameter, and any other section gives an empty string.
    ''' </summary>
    Public Function CaratteristicheAlbero(ByVal sezAlbero As Integer,
                                          ByVal kDiaAlbero As Integer,
                                          ByVal kSporgAlbero As Integer) As String

        Dim CarAlb As String = ""

        Select Case sezAlbero
            Case ModConst.P_QUADRO
                CarAlb = TornaSporgAlberoQuadro(kSporgAlbero)
                ' An 8 mm square shaft always gives lettera_P, whatever letter its protrusion
                ' gave.
                If kDiaAlbero = ModConst.DIA_08 Then CarAlb = lettera_P
            Case ModConst.P_TONDO
                ' Only diameter 12 uses the T12 table; every other round diameter goes to T16.
                If kDiaAlbero = ModConst.DIA_12 Then
                    CarAlb = TornaSporgAlberoT12(kSporgAlbero)
                Else
                    CarAlb = TornaSporgAlberoT16(kSporgAlbero)
                End If
        End Select
        CaratteristicheAlbero = CarAlb
    End Function

    ''' <summary>
    ''' The square table has no entry for SPORG_P90, so that protrusion gives an empty string here,
    ''' unlike in the T12 table.
    ''' </summary>
    Function TornaSporgAlberoQuadro(ByVal kSporgAlbero As Integer) As String
        Dim SiglaDaTornare As String = ""
        Select Case kSporgAlbero
            Case ModConst.SPORG_P60
                SiglaDaTornare = lettera_A
            Case ModConst.SPORG_P100
                SiglaDaTornare = lettera_B
            Case ModConst.SPORG_P150
                SiglaDaTornare = lettera_C
            Case ModConst.SPORG_P200
                SiglaDaTornare = lettera_D
            Case ModConst.SPORG_P250
                SiglaDaTornare = lettera_E
        End Select
        TornaSporgAlberoQuadro = SiglaDaTornare
    End Function

    Function TornaSporgAlberoT12(ByVal kSporgAlbero As Integer) As String
        Dim SiglaDaTornare As String = ""
        Select Case kSporgAlbero
            Case ModConst.SPORG_P60
                SiglaDaTornare = lettera_F
            Case ModConst.SPORG_P90
                SiglaDaTornare = lettera_N
            Case ModConst.SPORG_P100
                SiglaDaTornare = lettera_G
            Case ModConst.SPORG_P150
                SiglaDaTornare = lettera_H
            Case ModConst.SPORG_P200
                SiglaDaTornare = "I"
            Case ModConst.SPORG_P250
                SiglaDaTornare = "L"
        End Select
        TornaSporgAlberoT12 = SiglaDaTornare
    End Function

    Function TornaSporgAlberoT16(ByVal kSporgAlbero As Integer) As String
        Dim SiglaDaTornare As String = ""
        If kSporgAlbero = ModConst.SPORG_P100 Then
            SiglaDaTornare = lettera_M
        Else
            SiglaDaTornare = lettera_M
        End If
        TornaSporgAlberoT16 = SiglaDaTornare
    End Function

    ''' <summary>
    ''' Series D and L have letters here, but SiglaModello has no model table for them, so their
    ''' model segment is empty.
    ''' </summary>
    Function SiglaSerie(ByVal k_serie As Integer) As String
        Dim SiglaDaTornare As String = ""
        Select Case k_serie
            Case ModConst.SERIE_F
                SiglaDaTornare = lettera_F
            Case ModConst.SERIE_B
                SiglaDaTornare = lettera_B
            Case ModConst.SERIE_D
                SiglaDaTornare = lettera_D
            Case ModConst.SERIE_A
                SiglaDaTornare = lettera_A
            Case ModConst.SERIE_L
                SiglaDaTornare = lettera_L
            Case ModConst.SERIE_E
                SiglaDaTornare = lettera_E
        End Select
        SiglaSerie = SiglaDaTornare
    End Function

    ''' <summary>
    ''' A module count of zero or less gives version "1"; positive counts are written as they are,
    ''' e.g. 3 gives "3".
    ''' </summary>
    Function SiglaVersione(ByVal NumModuli As Integer) As String
        Dim SiglaDaTornare As String = "1"
        If NumModuli > 0 Then
            SiglaDaTornare = NumModuli
        End If
        SiglaVersione = SiglaDaTornare
    End Function

    ''' <summary>
    ''' Several group codes share one letter (for example the Germany and Switzerland NEW codes both
    ''' give lettera_G), so the letter alone cannot identify the group. An unlisted group gives an
    ''' empty string.
    ''' </summary>
    Function SiglaGruppo(ByVal k_gruppo As Integer) As String
        Dim SiglaDaTornare As String = ""
        Select Case k_gruppo
            Case ModConst.GR_ITALIA
                SiglaDaTornare = lettera_I
            Case ModConst.GR_INGHILTERRA
                SiglaDaTornare = lettera_U
            Case ModConst.GR_CANADA
                SiglaDaTornare = lettera_C
            Case ModConst.GR_GERMANIA
                SiglaDaTornare = lettera_G
            Case ModConst.GR_AUSTRIA
                SiglaDaTornare = lettera_A
            Case ModConst.GR_SVIZZERA
                SiglaDaTornare = lettera_H
            Case ModConst.GR_FRANCIA_PD, ModConst.GR_FRANCIA_SOLVIRIA
                SiglaDaTornare = lettera_F
            Case ModConst.GR_DANIMARCA, ModConst.GR_DANIMARCA_EURO
                SiglaDaTornare = lettera_K
            Case ModConst.GR_NORVEGIA_AGENTE, ModConst.GR_NORVEGIA_CLIENTI, ModConst.GR_NORVEGIA_EURO
                SiglaDaTornare = lettera_N
            Case ModConst.GR_SVEZIA_AGENTE, ModConst.GR_SVEZIA_CLIENTI, ModConst.GR_SVEZIA_EURO
                SiglaDaTornare = lettera_S
            Case ModConst.GR_FINLANDIA
                SiglaDaTornare = lettera_D
            Case ModConst.GR_OLANDA
                SiglaDaTornare = lettera_O
            Case ModConst.GR_SPAGNA
                SiglaDaTornare = lettera_E
            Case ModConst.GR_GERMANIA_NEW, ModConst.GR_SVIZZERA_NEW
                SiglaDaTornare = lettera_G
            Case ModConst.GR_CANADA_EURO
                SiglaDaTornare = lettera_C
            Case ModConst.GR_POLONIA
                SiglaDaTornare = lettera_W
            Case ModConst.GR_TURCHIA
                SiglaDaTornare = lettera_T
            Case ModConst.GR_NEW_ENGLAND
                SiglaDaTornare = lettera_M
            Case ModConst.GR_IRELAND
                SiglaDaTornare = lettera_R
            Case ModConst.GR_TURCHIA_NEW
                SiglaDaTornare = lettera_Q
            Case ModConst.GR_RUSSIA
                SiglaDaTornare = lettera_Z
        End Select
        SiglaGruppo = SiglaDaTornare
    End Function

    ''' <summary>
    ''' Two-character material token built from single-character constants; an unlisted material
    ''' gives an empty string.
    ''' </summary>
    Function SiglaMateriale(ByVal k_mate As Integer) As String
        Dim SiglaDaTornare As String = ""
        Select Case k_mate
            Case ModConst.MATE_AL
                SiglaDaTornare = UN_A & UN_L
            Case ModConst.MATE_AC
                SiglaDaTornare = UN_A & UN_C
            Case ModConst.MATE_AB
                SiglaDaTornare = UN_A & UN_B
        End Select
        SiglaMateriale = SiglaDaTornare
    End Function

    ''' <summary>
    ''' Chooses the model table by series. Only series E uses the cut value, and any series without
    ''' a table gives an empty model segment.
    ''' </summary>
    Function SiglaModello(ByVal k_serie As Integer, ByVal k_mate As Integer, ByVal k_model As Integer, taglio As Double) As String
        Dim SottoSiglaModello As String = ""
        Select Case k_serie
            Case ModConst.SERIE_F
                SottoSiglaModello = SiglaModelloF(k_model)
            Case ModConst.SERIE_B
                SottoSiglaModello = SiglaModelloB(k_model)
            Case ModConst.SERIE_A
                SottoSiglaModello = SiglaModelloA(k_model)
            Case ModConst.SERIE_E
                SottoSiglaModello = SiglaModelloE(k_model, taglio)
        End Select
        SiglaModello = SottoSiglaModello
    End Function

    ''' <summary>
    ''' Each model maps to a two-character size token built from digit constants; an unlisted model
    ''' gives an empty string.
    ''' </summary>
    Function SiglaModelloF(ByVal k_model As Integer) As String
        Dim SottoSiglaModello As String = ""
        Select Case k_model
            Case ModConst.MOD_F04
                SottoSiglaModello = UN_0 & UN_4
            Case ModConst.MOD_F05
                SottoSiglaModello = UN_0 & UN_5
            Case ModConst.MOD_F06
                SottoSiglaModello = UN_0 & UN_6
            Case ModConst.MOD_F07
                SottoSiglaModello = UN_0 & UN_7
            Case ModConst.MOD_F08
                SottoSiglaModello = UN_0 & UN_8
            Case ModConst.MOD_F09
                SottoSiglaModello = UN_0 & UN_9
            Case ModConst.MOD_F10
                SottoSiglaModello = UN_1 & UN_0
            Case ModConst.MOD_F12
                SottoSiglaModello = UN_1 & UN_2
            Case ModConst.MOD_F14
                SottoSiglaModello = UN_1 & UN_4
            Case ModConst.MOD_F16
                SottoSiglaModello = UN_1 & UN_6
            Case ModConst.MOD_F18
                SottoSiglaModello = UN_1 & UN_8
            Case ModConst.MOD_F20
                SottoSiglaModello = UN_2 & UN_0
            Case ModConst.MOD_F24
                SottoSiglaModello = UN_2 & UN_4
        End Select
        SiglaModelloF = SottoSiglaModello
    End Function

    ''' <summary>
    ''' Same two-character scheme as the F table, with extra entries such as B75 and B85; an
    ''' unlisted model gives an empty string.
    ''' </summary>
    Function SiglaModelloB(ByVal k_model As Integer) As String
        Dim SottoSiglaModello As String = ""
        Select Case k_model
            Case ModConst.MOD_B01
                SottoSiglaModello = UN_0 & UN_1
            Case ModConst.MOD_B02
                SottoSiglaModello = UN_0 & UN_2
            Case ModConst.MOD_B03
                SottoSiglaModello = UN_0 & UN_3
            Case ModConst.MOD_B04
                SottoSiglaModello = UN_0 & UN_4
            Case ModConst.MOD_B05
                SottoSiglaModello = UN_0 & UN_5
            Case ModConst.MOD_B06
                SottoSiglaModello = UN_0 & UN_6
            Case ModConst.MOD_B07
                SottoSiglaModello = UN_0 & UN_7
            Case ModConst.MOD_B75
                SottoSiglaModello = UN_7 & UN_5
            Case ModConst.MOD_B08
                SottoSiglaModello = UN_0 & UN_8
            Case ModConst.MOD_B85
                SottoSiglaModello = UN_8 & UN_5
            Case ModConst.MOD_B09
                SottoSiglaModello = UN_0 & UN_9
            Case ModConst.MOD_B10
                SottoSiglaModello = UN_1 & UN_0
            Case ModConst.MOD_B12
                SottoSiglaModello = UN_1 & UN_2
            Case ModConst.MOD_B14
                SottoSiglaModello = UN_1 & UN_4
            Case ModConst.MOD_B15
                SottoSiglaModello = UN_1 & UN_5
            Case ModConst.MOD_B16
                SottoSiglaModello = UN_1 & UN_6
            Case ModConst.MOD_B17
                SottoSiglaModello = UN_1 & UN_7
            Case ModConst.MOD_B18
                SottoSiglaModello = UN_1 & UN_8
            Case ModConst.MOD_B20
                SottoSiglaModello = UN_2 & UN_0
            Case ModConst.MOD_B24
                SottoSiglaModello = UN_2 & UN_4
        End Select
        SiglaModelloB = SottoSiglaModello
    End Function

    ''' <summary>
    ''' This table is also used for series B models recoded as series A by SiglaRecuperatore. It
    ''' only matches if the B model value appears among the A cases.
    ''' </summary>
    Function SiglaModelloA(ByVal k_model As Integer) As String
        Dim SottoSiglaModello As String = ""
        Select Case k_model
            Case ModConst.MOD_A03
                SottoSiglaModello = UN_0 & UN_3
            Case ModConst.MOD_A04
                SottoSiglaModello = UN_0 & UN_4
            Case ModConst.MOD_A05
                SottoSiglaModello = UN_0 & UN_5
            Case ModConst.MOD_A06
                SottoSiglaModello = UN_0 & UN_6
            Case ModConst.MOD_A07
                SottoSiglaModello = UN_0 & UN_7
            Case ModConst.MOD_A75
                SottoSiglaModello = UN_7 & UN_5
            Case ModConst.MOD_A08
                SottoSiglaModello = UN_0 & UN_8
            Case ModConst.MOD_A85
                SottoSiglaModello = UN_8 & UN_5
            Case ModConst.MOD_A09
                SottoSiglaModello = UN_0 & UN_9
            Case ModConst.MOD_A10
                SottoSiglaModello = UN_1 & UN_0
            Case ModConst.MOD_A12
                SottoSiglaModello = UN_1 & UN_2
            Case ModConst.MOD_A14
                SottoSiglaModello = UN_1 & UN_4
            Case ModConst.MOD_A15
                SottoSiglaModello = UN_1 & UN_5
            Case ModConst.MOD_A16
                SottoSiglaModello = UN_1 & UN_6
            Case ModConst.MOD_A17
                SottoSiglaModello = UN_1 & UN_7
            Case ModConst.MOD_A18
                SottoSiglaModello = UN_1 & UN_8
            Case ModConst.MOD_A20
                SottoSiglaModello = UN_2 & UN_0
            Case ModConst.MOD_A24
                SottoSiglaModello = UN_2 & UN_4
        End Select
        SiglaModelloA = SottoSiglaModello
    End Function

    ''' <summary>
    ''' Series E reuses the MOD_B constants and gives a four-character token, a two-digit model
    ''' followed by a two-digit inner size, or two digits plus "XM" for the largest models.
    ''' </summary>
    Function SiglaModelloE(ByVal k_model As Integer, ByVal taglio As Double) As String
        Dim SottoSiglaModello As String = ""
        Select Case k_model
            Case ModConst.MOD_B07
                SottoSiglaModello = UN_0 & UN_7 & UN_0 & UN_6
            Case ModConst.MOD_B08
                ' The threshold is strict: a cut of 200 takes the Else branch, so MOD_B10 gives
                ' digits 1,0,0,9 at 200 and 1,0,0,8 at 250.
                If taglio > 200 Then
                    SottoSiglaModello = UN_0 & UN_8 & UN_0 & UN_6
                Else
                    SottoSiglaModello = UN_0 & UN_8 & UN_0 & UN_7
                End If
            Case ModConst.MOD_B09
                If taglio > 200 Then
                    SottoSiglaModello = UN_0 & UN_9 & UN_0 & UN_7
                Else
                    SottoSiglaModello = UN_0 & UN_9 & UN_0 & UN_8
                End If

            Case ModConst.MOD_B10
                If taglio > 200 Then
                    SottoSiglaModello = UN_1 & UN_0 & UN_0 & UN_8
                Else
                    SottoSiglaModello = UN_1 & UN_0 & UN_0 & UN_9
                End If
            Case ModConst.MOD_B12
                If taglio > 200 Then
                    SottoSiglaModello = UN_1 & UN_2 & UN_1 & UN_0
                Else
                    SottoSiglaModello = UN_1 & UN_2 & UN_1 & UN_1
                End If
            Case ModConst.MOD_B14
                SottoSiglaModello = UN_1 & UN_4 & UN_1 & UN_3
            Case ModConst.MOD_B16
                ' Sizes 16 to 24 reuse a smaller model's two digits followed by "XM": 16 gives
                ' 12XM, 18 gives 14XM, 20 gives 16XM and 24 gives 20XM.
                SottoSiglaModello = UN_1 & UN_2 & "XM"
            Case ModConst.MOD_B18
                SottoSiglaModello = UN_1 & UN_4 & "XM"
            Case ModConst.MOD_B20
                SottoSiglaModello = UN_1 & UN_6 & "XM"
            Case ModConst.MOD_B24
                SottoSiglaModello = UN_2 & UN_0 & "XM"
        End Select
        SiglaModelloE = SottoSiglaModello
    End Function

    ''' <summary>
    ''' The multiple-step codes map to letters that do not repeat the step name (CC to lettera_N,
    ''' CCC to lettera_S, LL to lettera_W, LLL to lettera_F). The later steps use literal letters,
    ''' and any unlisted step gives an empty string.
    ''' </summary>
    Function Sigla_Passo(ByVal P As Integer) As String
        Dim SottoSiglaPasso As String = ""
        Select Case P
            Case ModConst.PASSO_C
                SottoSiglaPasso = lettera_C
            Case ModConst.PASSO_M
                SottoSiglaPasso = lettera_M
            Case ModConst.PASSO_L
                SottoSiglaPasso = lettera_L
            Case ModConst.PASSO_CC
                SottoSiglaPasso = lettera_N
            Case ModConst.PASSO_CCC
                SottoSiglaPasso = lettera_S
            Case ModConst.PASSO_LL
                SottoSiglaPasso = lettera_W
            Case ModConst.PASSO_LLL
                SottoSiglaPasso = lettera_F
            Case ModConst.PASSO_R
                SottoSiglaPasso = "R"
            Case ModConst.PASSO_U
                SottoSiglaPasso = "U"
            Case ModConst.PASSO_T
                SottoSiglaPasso = "T"
            Case ModConst.PASSO_X
                SottoSiglaPasso = "X"
            Case ModConst.PASSO_E
                SottoSiglaPasso = "E"
        End Select
        Sigla_Passo = SottoSiglaPasso
    End Function

    ''' <summary>
    ''' Maps the temperature-range code to one letter, with X written as a literal. An unlisted
    ''' range gives an empty string but keeps its space separators in the code.
    ''' </summary>
    Function SiglaCampoTemp(ByVal k_temp As Integer) As String
        Dim SiglaCT As String = ""
        Select Case k_temp
            Case ModConst.TEMP_N
                SiglaCT = lettera_N
            Case ModConst.TEMP_D
                SiglaCT = lettera_D
            Case ModConst.TEMP_V
                SiglaCT = lettera_V
            Case ModConst.TEMP_X
                SiglaCT = "X"
        End Select
        SiglaCampoTemp = SiglaCT
    End Function

End Module
