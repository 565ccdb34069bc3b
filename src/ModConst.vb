''' <summary>
''' Codes shared by the order code, the price decoder and the plate calculation library. The
''' series, pitch, model, bypass and temperature values are the library's own codes.
''' </summary>
Module ModConst
    'Serie
    Public Const SERIE_F As Integer = 1
    ''' <summary>
    ''' Series codes are not consecutive (6 to 9 and 11 are unused); TempoConsegna gives 15 working
    ''' days for B and A, 20 for F and Z and 30 for any other, so D, L and E fall in the last case.
    ''' </summary>
    Public Const SERIE_B As Integer = 2
    ''' <summary>
    ''' RicalcoloEstate switches a series B result to this code when Is_SerieZ holds, so the second
    ''' calculation runs that unit as series Z.
    ''' </summary>
    Public Const SERIE_Z As Integer = 3
    Public Const SERIE_D As Integer = 4
    Public Const SERIE_L As Integer = 5
    Public Const SERIE_A As Integer = 10
    ''' <summary>
    ''' For series E, TornoModelloFissato takes a model's height from the B name of the same code,
    ''' not from the E name.
    ''' </summary>
    Public Const SERIE_E As Integer = 12

    'Materiale piastre
    Public Const MATE_AL As Integer = 1
    ''' <summary>
    ''' ControlloInput rejects a plate calculation whose material, series or pitch is 0, so 0 is
    ''' never a valid code here.
    ''' </summary>
    Public Const MATE_AC As Integer = 2
    Public Const MATE_AB As Integer = 3

    'Passo
    Public Const PASSO_C As Integer = 1
    ''' <summary>
    ''' Pitch codes do not follow size order: CCC (4) and CC (5) come after L (3), and LL and LLL
    ''' after them.
    ''' </summary>
    Public Const PASSO_M As Integer = 2
    Public Const PASSO_L As Integer = 3
    Public Const PASSO_CCC As Integer = 4
    Public Const PASSO_CC As Integer = 5
    Public Const PASSO_LL As Integer = 6
    Public Const PASSO_LLL As Integer = 7
    Public Const PASSO_R As Integer = 8
    Public Const PASSO_U As Integer = 9
    Public Const PASSO_X As Integer = 10
    Public Const PASSO_T As Integer = 11
    Public Const PASSO_E As Integer = 12

    'Campo temperatura
    Public Const TEMP_N As Integer = 0
    ''' <summary>
    ''' 0, the default of an unset Double field, is TEMP_N.
    ''' </summary>
    Public Const TEMP_D As Integer = 1
    Public Const TEMP_V As Integer = 2
    Public Const TEMP_X As Integer = 3

    'Modelli B e A (codici della libreria), E usa quelli di B
    Public Const MOD_B01 As Integer = 1
    ''' <summary>
    ''' B codes run 1 to 20 in order of height: B75 (8) sits between B07 and B08, B85 (10) between
    ''' B08 and B09. TornoModelloFissato scans codes 1 to MOD_B24 and turns a name size up to 30
    ''' into hundreds of mm and above 30 into tens, so 07 is 700 mm, 24 is 2400 mm and 75 is 750 mm.
    ''' </summary>
    Public Const MOD_B02 As Integer = 2
    Public Const MOD_B03 As Integer = 3
    Public Const MOD_B04 As Integer = 4
    Public Const MOD_B05 As Integer = 5
    Public Const MOD_B06 As Integer = 6
    Public Const MOD_B07 As Integer = 7
    Public Const MOD_B75 As Integer = 8
    Public Const MOD_B08 As Integer = 9
    Public Const MOD_B85 As Integer = 10
    Public Const MOD_B09 As Integer = 11
    Public Const MOD_B10 As Integer = 12
    Public Const MOD_B12 As Integer = 13
    Public Const MOD_B14 As Integer = 14
    Public Const MOD_B15 As Integer = 15
    Public Const MOD_B16 As Integer = 16
    Public Const MOD_B17 As Integer = 17
    Public Const MOD_B18 As Integer = 18
    ''' <summary>
    ''' Names skip 11, 13, 19 and 21 to 23, so a code is not the size: B20 is 19.
    ''' </summary>
    Public Const MOD_B20 As Integer = 19
    Public Const MOD_B24 As Integer = 20

    ''' <summary>
    ''' A codes equal the B codes of the same size, starting at 3 with no A01 or A02.
    ''' </summary>
    Public Const MOD_A03 As Integer = 3
    Public Const MOD_A04 As Integer = 4
    Public Const MOD_A05 As Integer = 5
    Public Const MOD_A06 As Integer = 6
    Public Const MOD_A07 As Integer = 7
    Public Const MOD_A75 As Integer = 8
    Public Const MOD_A08 As Integer = 9
    Public Const MOD_A85 As Integer = 10
    Public Const MOD_A09 As Integer = 11
    Public Const MOD_A10 As Integer = 12
    Public Const MOD_A12 As Integer = 13
    Public Const MOD_A14 As Integer = 14
    Public Const MOD_A15 As Integer = 15
    Public Const MOD_A16 As Integer = 16
    Public Const MOD_A17 As Integer = 17
    Public Const MOD_A18 As Integer = 18
    Public Const MOD_A20 As Integer = 19
    Public Const MOD_A24 As Integer = 20

    'Modelli F
    Public Const MOD_F04 As Integer = 1
    ''' <summary>
    ''' F codes run 1 to 13 on a numbering of their own (F04 is 1 while B04 is 4), so a model code
    ''' means a model only together with its series.
    ''' </summary>
    Public Const MOD_F05 As Integer = 2
    Public Const MOD_F06 As Integer = 3
    Public Const MOD_F07 As Integer = 4
    Public Const MOD_F08 As Integer = 5
    Public Const MOD_F09 As Integer = 6
    Public Const MOD_F10 As Integer = 7
    Public Const MOD_F12 As Integer = 8
    Public Const MOD_F14 As Integer = 9
    Public Const MOD_F16 As Integer = 10
    Public Const MOD_F18 As Integer = 11
    Public Const MOD_F20 As Integer = 12
    Public Const MOD_F24 As Integer = 13

    'Tipo by-pass
    Public Const NO_BP As Integer = 0
    ''' <summary>
    ''' Every bypass test in the plate helpers is TipoByPass &gt; NO_BP, so any nonzero code counts
    ''' as a bypass for the length check, actuators, torque and exhaust side. Codes 12 to 19 are
    ''' unused.
    ''' </summary>
    Public Const BS_BP As Integer = 1
    Public Const BP_BP As Integer = 2
    Public Const BC_BP As Integer = 3
    Public Const BZ_BP As Integer = 4
    Public Const BD_BP As Integer = 5
    Public Const BE_BP As Integer = 6
    Public Const BN_BP As Integer = 7
    Public Const BA_BP As Integer = 8
    Public Const BB_BP As Integer = 9
    Public Const BF_BP As Integer = 10
    Public Const BY_BP As Integer = 11
    Public Const BR_BP As Integer = 20
    Public Const BI_BP As Integer = 21
    Public Const BG_BP As Integer = 22
    Public Const BT_BP As Integer = 23
    Public Const BH_BP As Integer = 24
    Public Const BK_BP As Integer = 25

    'Materiale serranda
    Public Const ALLUMINIO As Integer = 0
    ''' <summary>
    ''' 0, aluminium, is what an unset field holds.
    ''' </summary>
    Public Const ALL_VERNICIATO As Integer = 1
    Public Const ALL_NOPP As Integer = 2
    Public Const ALL_VERNICIATO_NOPP As Integer = 3

    'Opzioni e modo di calcolo (dInp(17))
    Public Const OP_NO As Integer = 0
    ''' <summary>
    ''' Option fields are compared with OP_SI only, so any value but 1 means not asked. SINGOLO,
    ''' PARALLELO and DUE_SERIE share the values 0 to 2 but belong to the calculation mode.
    ''' </summary>
    Public Const OP_SI As Integer = 1
    Public Const SINGOLO As Integer = 0
    Public Const PARALLELO As Integer = 1
    Public Const DUE_SERIE As Integer = 2

    'Fianchi
    Public Const k_FIANCO_AZ As Integer = 1
    ''' <summary>
    ''' The order matters: FiancoDefinito tries AZ, AR, AE, AF in that order, and
    ''' AdeguoCodiceSigillatura tests iFianco &gt;= k_FIANCO_AE to catch both AE and AF; SiglaFianco
    ''' gives an empty string for any other value.
    ''' </summary>
    Public Const k_FIANCO_AR As Integer = 2
    Public Const k_FIANCO_AE As Integer = 3
    Public Const k_FIANCO_AF As Integer = 4

    'Albero serranda: posizione, sezione, diametro, sporgenza, combinazione
    Public Const POS_PA As Integer = 1
    ''' <summary>
    ''' 0 means no position; SceltaOpzioniAlbero then sets POS_PA.
    ''' </summary>
    Public Const POS_PB As Integer = 2
    Public Const POS_PC As Integer = 3
    Public Const POS_PD As Integer = 4
    Public Const POS_PE As Integer = 5
    Public Const POS_PF As Integer = 6
    Public Const POS_PG As Integer = 7
    Public Const POS_PH As Integer = 8
    Public Const POS_PI As Integer = 9
    Public Const POS_PL As Integer = 10

    ''' <summary>
    ''' Square section with DIA_12 and SPORG_P100 is the fallback SceltaOpzioniAlbero writes when a
    ''' combination gives no letter. Diameter and protrusion codes equal the number in their names.
    ''' </summary>
    Public Const P_QUADRO As Integer = 1
    Public Const P_TONDO As Integer = 2
    Public Const DIA_08 As Integer = 8
    Public Const DIA_12 As Integer = 12
    Public Const DIA_16 As Integer = 16

    Public Const SPORG_P60 As Integer = 60
    Public Const SPORG_P90 As Integer = 90
    Public Const SPORG_P100 As Integer = 100
    Public Const SPORG_P150 As Integer = 150
    Public Const SPORG_P200 As Integer = 200
    Public Const SPORG_P250 As Integer = 250

    ''' <summary>
    ''' Combination codes are not in letter order: M (9) comes before L (10), and there is no I.
    ''' </summary>
    Public Const SDS_PA As Integer = 1
    Public Const SDS_PB As Integer = 2
    Public Const SDS_PC As Integer = 3
    Public Const SDS_PD As Integer = 4
    Public Const SDS_PE As Integer = 5
    Public Const SDS_PF As Integer = 6
    Public Const SDS_PG As Integer = 7
    Public Const SDS_PH As Integer = 8
    Public Const SDS_PM As Integer = 9
    Public Const SDS_PL As Integer = 10
    Public Const SDS_PN As Integer = 11
    Public Const SDS_PO As Integer = 12
    Public Const SDS_PP As Integer = 13

    'Gruppi commerciali
    Public Const GR_ITALIA As Integer = 1
    ''' <summary>
    ''' Commercial group codes run 1 to 28 without gaps.
    ''' </summary>
    Public Const GR_INGHILTERRA As Integer = 2
    Public Const GR_CANADA As Integer = 3
    Public Const GR_GERMANIA As Integer = 4
    Public Const GR_AUSTRIA As Integer = 5
    Public Const GR_SVIZZERA As Integer = 6
    Public Const GR_FRANCIA_PD As Integer = 7
    Public Const GR_FRANCIA_SOLVIRIA As Integer = 8
    Public Const GR_DANIMARCA As Integer = 9
    Public Const GR_DANIMARCA_EURO As Integer = 10
    Public Const GR_NORVEGIA_AGENTE As Integer = 11
    Public Const GR_NORVEGIA_CLIENTI As Integer = 12
    Public Const GR_NORVEGIA_EURO As Integer = 13
    Public Const GR_SVEZIA_AGENTE As Integer = 14
    Public Const GR_SVEZIA_CLIENTI As Integer = 15
    Public Const GR_SVEZIA_EURO As Integer = 16
    Public Const GR_FINLANDIA As Integer = 17
    Public Const GR_OLANDA As Integer = 18
    Public Const GR_SPAGNA As Integer = 19
    Public Const GR_GERMANIA_NEW As Integer = 20
    Public Const GR_SVIZZERA_NEW As Integer = 21
    Public Const GR_CANADA_EURO As Integer = 22
    Public Const GR_POLONIA As Integer = 23
    Public Const GR_TURCHIA As Integer = 24
    Public Const GR_NEW_ENGLAND As Integer = 25
    Public Const GR_IRELAND As Integer = 26
    Public Const GR_TURCHIA_NEW As Integer = 27
    Public Const GR_RUSSIA As Integer = 28

    'Quote geometriche serie E, in ordine
    Public Const E_E As Integer = 1
    Public Const E_E4 As Integer = 2
    Public Const E_B1 As Integer = 3
    Public Const E_B As Integer = 4
    Public Const E_E3 As Integer = 5
    Public Const E_D As Integer = 6
    Public Const E_D1 As Integer = 7
    Public Const E_C As Integer = 8

    Public Const DELTA_50 As Integer = 50
    Public Const DELTA_100 As Integer = 100
    ''' <summary>
    ''' RicalcoloEstate passes LUNG_EXT with each result's total length and VERIFICA, so the second
    ''' calculation keeps the unit's length.
    ''' </summary>
    Public Const LUNG_EXT As Integer = 1

    ''' <summary>
    ''' Each letter constant holds its own letter; UN_A, UN_B, UN_C and UN_L hold the same strings
    ''' as lettera_A, lettera_B, lettera_C and lettera_L.
    ''' </summary>
    Public Const lettera_A As String = "A"
    Public Const lettera_B As String = "B"
    Public Const lettera_C As String = "C"
    Public Const lettera_D As String = "D"
    Public Const lettera_E As String = "E"
    Public Const lettera_F As String = "F"
    Public Const lettera_G As String = "G"
    Public Const lettera_H As String = "H"
    Public Const lettera_I As String = "I"
    Public Const lettera_J As String = "J"
    Public Const lettera_K As String = "K"
    Public Const lettera_L As String = "L"
    Public Const lettera_M As String = "M"
    Public Const lettera_N As String = "N"
    Public Const lettera_O As String = "O"
    Public Const lettera_P As String = "P"
    Public Const lettera_Q As String = "Q"
    Public Const lettera_R As String = "R"
    Public Const lettera_S As String = "S"
    Public Const lettera_T As String = "T"
    Public Const lettera_U As String = "U"
    Public Const lettera_V As String = "V"
    Public Const lettera_W As String = "W"
    Public Const lettera_X As String = "X"
    Public Const lettera_Y As String = "Y"
    Public Const lettera_Z As String = "Z"

    Public Const UN_0 As String = "0"
    Public Const UN_1 As String = "1"
    Public Const UN_2 As String = "2"
    Public Const UN_3 As String = "3"
    Public Const UN_4 As String = "4"
    Public Const UN_5 As String = "5"
    Public Const UN_6 As String = "6"
    Public Const UN_7 As String = "7"
    Public Const UN_8 As String = "8"
    Public Const UN_9 As String = "9"
    Public Const UN_A As String = "A"
    Public Const UN_B As String = "B"
    Public Const UN_C As String = "C"
    Public Const UN_L As String = "L"

End Module
