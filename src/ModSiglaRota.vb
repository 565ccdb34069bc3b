''' <summary>
''' modulo che contine le funzioni per la creazione di siglatura rota
''' </summary>
''' <remarks></remarks>
Module ModSiglaRota
    ''' <summary>
    ''' funzione che data la tipologia torbante la corretta siglatura
    ''' + + - - - - - -DIVIDERE IN CASO FINALY1 E FINALY2 con siglatura semplice - - - - - - - - - - - - - - +
    '''|dimensione: 500-2500|2800-3500|3800-4200 posizione motore|posizione flusso|tipo motore|ev power belt|
    '''+ + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + + +
    ''' </summary>
    ''' <param name="k_gruppo">iidice gruppo ruote R E S</param>
    ''' <param name="k_mate">iidice materiale ruota</param>
    ''' <param name="Dia">diamatro ruota</param>
    ''' <param name="k_passo">indice del paso ruota 1 2 3 4 </param>
    ''' <param name="kTel">indice tipo tlaio</param>
    ''' <param name="Mate_Tel">indice tipo telaio 0 zn 1 tv 2 ix 3 alu 4 - 1</param>
    ''' <param name="Tel_TP">indice tipo telaio 0 no TP 1  TP </param>
    ''' <param name="kDrive">indice drive</param>
    ''' <param name="AltExt">altezza ex</param>
    ''' <param name="LargExt">larghezza ruota</param>
    ''' <param name="PosInst">indice instalzione orizzionatale o verticale</param>
    ''' <param name="PosMot"></param>
    ''' <param name="PosFlussi"></param>
    ''' <param name="kCablaggio"></param>
    ''' <param name="kPurge">indice ventola</param>
    ''' <param name="Power_Belt">indice del power belt 0 no 1 si</param>
    ''' <param name="NumRecu">numero rucubox se maggiore di 1 ritorna con 2 x XXX  esenpio 2 x RAStap T   2 =  indice numero recu NumRrcu</param>
    ''' <param name="OpzSectorized">definisce la ruota IU US o US montata </param>
    ''' <returns>stringa sigla in base ai parametri</returns>
    ''' <remarks></remarks>
    Public Function TornaSiglaRota(ByVal k_gruppo As Integer, ByVal k_mate As Integer, _
                                   ByVal Dia As Double, ByVal k_passo As Integer, ByVal kTel As Integer, _
                                   ByVal Mate_Tel As Integer, ByVal Tel_TP As Integer, ByVal kDrive As Integer, ByVal AltExt As Double, _
                                   ByVal LargExt As Double, ByVal PosInst As Integer, ByVal PosMot As Integer, ByVal PosFlussi As Integer, _
                                   ByVal kCablaggio As Integer, ByVal kPurge As Integer, ByVal Power_Belt As Integer, ByVal NumRecu As Integer, _
                                   ByVal OpzSectorized As Integer, ByVal ModoCalcolo As Integer, ByRef NumSettori As Integer) As String

        ' Builds "R" followed by up to twelve segments in fixed order. Segments 0 and 6 attach
        ' with no space; the rest get a leading space even when empty.
        Dim strNomeRota As String = ""
        Dim strTotRota As String = ""

        Dim offset As Integer = 11

        ' With offset 11 the loop covers segments 0 to 11. Without a frame it ends at 6, so drive,
        ' sizes, motor position, wiring and belt are left out.
        If kTel = NO_TELAIO Then offset = 6

        strTotRota = "R"
        ' Example without frame, with AL, pitch N, whole rotor, Dia 1200, frame material ZN and no
        ' TP: "R" + group + " AL " + four-char diameter + " N 1 TN". Frame material T and frame
        ' type N stay joined.
        For i = 0 To offset
            Dim input_sigla As Integer = 1
            Select Case i
                Case 0
                    strNomeRota = ModSigla.SiglaGruppo(k_gruppo)
                    input_sigla = 0
                Case 1
                    strNomeRota = SiglaMateriale(k_mate, Dia)
                Case 2
                    strNomeRota = ModSigla.Stringa_QuattroChar(Dia)
                Case 3
                    strNomeRota = SiglaPasso(k_passo)
                Case 4
                    ' Also sets NumSettori for the caller.
                    strNomeRota = TornaSettoriRuota(OpzSectorized, Dia, NumSettori)
                Case 5
                    strNomeRota = SiglaMatTelaio(Tel_TP, Mate_Tel, Dia)
                Case 6
                    strNomeRota = SiglaTipoTelaio(OpzSectorized, Tel_TP, kTel, Dia)
                    input_sigla = 0
                Case 7
                    strNomeRota = SiglaDrive(kDrive)
                Case 8
                    strNomeRota = TornaDimensioni(AltExt, LargExt)
                Case 9
                    strNomeRota = TornaPosMotore_Flussi(PosInst, PosMot, PosFlussi, kPurge)
                Case 10
                    strNomeRota = TornaMotoreCablato(kDrive, kCablaggio)
                Case 11
                    strNomeRota = TornaPowerBelt(Power_Belt)
            End Select
            If input_sigla = 1 Then
                strNomeRota = " " & strNomeRota
            End If
            strTotRota = strTotRota & strNomeRota
        Next
        ' The "2 x " prefix appears for any calculation mode other than SINGOLO, or when NumRecu
        ' is exactly 2. A larger NumRecu alone adds nothing.
        If ModoCalcolo <> SINGOLO Or NumRecu = 2 Then
            strTotRota = "2 x " & strTotRota
        End If
        TornaSiglaRota = strTotRota
    End Function
    ''' <summary>
    ''' data of indice power belt torna sigla dell'opz pp
    ''' </summary>
    ''' <param name="kPower">indice power belt </param>
    ''' <returns>sigla per provvedimento</returns>
    ''' <remarks></remarks>
    Private Function TornaPowerBelt(ByVal kPower As Integer) As String
        Dim strPower As String = ""
        Select Case kPower
            Case POWER_PP
                strPower = "PP"
            Case POWER_VB
                strPower = "VB"
            Case POWER_PB
                strPower = "PB"
            Case Else
                strPower = ""
        End Select
        Return strPower


    End Function

    ''' <summary>
    ''' data indice cablaggio torna sigla xyz(1)jojo(2)
    ''' </summary>
    ''' <param name="kDrive"></param>
    ''' <param name="opzCab">indice si o no cavi cablati</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function TornaMotoreCablato(ByVal kDrive As Integer, ByVal opzCab As Integer) As String
        Dim tormote As String = ""
        ' Wiring adds a segment only when opzCab = 1. Converter and MINIMAX drives give "RC";
        ' every other drive, DU_NONE included, gives "MC".
        If opzCab = 1 Then
            Select Case kDrive
                Case DU_MINIMAX, DU_EMOTRON, DU_OJ, DU_OJ_UL
                    tormote = "RC"
                Case Else
                    tormote = "MC"
            End Select
        End If
        Return tormote
    End Function
    ''' <summary>
    ''' data posizione motore e flussi torna un indice che definisce lo schiebile delle 
    ''' posizioni del motore rispetto al flusso dei cmapioni
    ''' 00 motore sinistra flussi in alto
    ''' 01 motore sinistra flussi in basso
    ''' 10 motore a destra flusso in alto 
    ''' 11 motore a grstra flusso in basso
    ''' </summary>
    ''' <param name="Inst">posizione istallazione H orizzontale V verticale </param>
    ''' <param name="PosMot">posizione motore a destra o a sinistra</param>
    ''' <param name="PosFlussi">posizione flusso</param>
    ''' <returns>torna un intero indcante la schiera xy definita</returns>
    ''' <remarks></remarks>
    Private Function TornaPosMotore_Flussi(ByVal Inst As Integer, ByVal PosMot As Integer, ByVal PosFlussi As Integer, ByVal purge As Integer) As String

        Dim rtrn As String = ""
        ' Vertical is the default; only Inst = 2 gives "H".
        rtrn = "V"
        If Inst = 2 Then
            rtrn = "H"
        End If
        ' Numerazione per flussi contrapposti
        '    X-0 motore sinistra Y
        '    X-1 motore destra Y
        '    0-Y flussi in basso Y
        '    1-Y flussi in alto  Y
        ' in caso di purge !=0
        ' definisco unn erie di indici pur mantenendo la EXT-UX (X sono i purge 1 2 3 4)
        '     EXT-0U motore a sinistra e flusso spostato in 4 posizioni e fisso a destra 
        '     EXT-1U moteore a destra e flusso spostato in 4 posizioni e fisso a sinistra
        '        0-Purge


        Dim iFlussi As Integer = PosFlussi
        ' Without purge, flow position 1 is written as 0 and 5 as 9. With purge the raw position
        ' is kept.
        If purge = 0 Then
            Select Case PosFlussi
                Case 1
                    iFlussi = 0
                Case 5
                    iFlussi = 9
                Case Else
                    iFlussi = PosFlussi
            End Select
        End If
        ' Numbers are appended without padding. Inst 2, PosMot 1, PosFlussi 5, purge 0 gives
        ' "H19"; with purge 2 it gives "H15". Values of 10 or more lengthen the segment.
        rtrn = rtrn & PosMot & iFlussi
        Return rtrn

    End Function
    ''' <summary>
    ''' funzione che date le coppie larghezza in formato double torna la stringa corrispondente es 0245-1200
    ''' </summary>
    ''' <param name="Alt">altezza del recu buox</param>
    ''' <param name="Larg">larghezza del recuperoatore</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function TornaDimensioni(ByVal Alt As Double, ByVal Larg As Double) As String


        Dim rtrn As String = ""
        Dim strlarg As String = ""
        ' A height or width of zero or less is written as "0000", so the two-part form with the
        ' dash is always kept.
        If Alt > 0 Then
            rtrn = ModSigla.Stringa_QuattroChar(Alt)
        Else
            rtrn = "0000"
        End If
        rtrn = rtrn & "-"
        If Larg > 0 Then
            strlarg = ModSigla.Stringa_QuattroChar(Larg)
        Else
            strlarg = "0000"
        End If
        rtrn = rtrn & strlarg

        Return rtrn

    End Function
    ''' <summary>
    ''' funzione che data la tipologia di drive torna la stringa corrispondente
    ''' </summary>
    ''' <param name="kDrive">indice del drive per ora definito da puntatore intero</param>
    ''' <returns>stringa corrispondente al drive</returns>
    ''' <remarks></remarks>
    Private Function SiglaDrive(ByVal kDrive As Integer) As String

        Dim strfunc As String = ""
        ' An unknown drive index gives "X" rather than failing.
        Select Case kDrive
            Case Mod_RotaConst.DU_NONE
                strfunc = "N"
            Case Mod_RotaConst.DU_CONST_RPM
                strfunc = "K"
            Case Mod_RotaConst.DU_MINIMAX
                strfunc = "R"
            Case Mod_RotaConst.DU_MOTOR_ONLY
                strfunc = "V"
            Case Mod_RotaConst.DU_MONOFASE
                strfunc = "U"
            Case Mod_RotaConst.DU_EMOTRON
                strfunc = "E"
            Case Mod_RotaConst.DU_OJ
                strfunc = "J"
            Case Mod_RotaConst.DU_MOTOR_ONLY_UL
                strfunc = "L"
            Case Mod_RotaConst.DU_OJ_UL
                strfunc = "O"
            Case Else ' ALTRO
                strfunc = "X"
        End Select


        Return strfunc

    End Function
    ''' <summary>
    ''' funzione che data la presenza di telaio e il tipo torna il codice corrispondente
    ''' </summary>
    ''' <param name="OpzSet">puntatore che ritorba ala la presenza del telaio</param>
    ''' <param name="OpzTP">Opzione Telaio per il trtrattamento primario</param>
    ''' <param name="kTel">puntatore che ritorna il tipo di telaio</param>
    ''' <param name="Dia">diametro della ruota da passare</param>
    ''' <returns>stringa indicante il tipo di telaio</returns>
    ''' <remarks></remarks>
    Private Function SiglaTipoTelaio(ByVal OpzSet As Integer, ByVal OpzTP As Integer, ByVal kTel As Integer, ByVal Dia As Double) As String
        Dim strfunc As String = ""

        ' Up to DIA_MAX_RECU the letter depends on frame type, sector option and TP. Above it,
        ' only the diameter counts.
        If Dia <= DIA_MAX_RECU Then
            Select Case kTel
                Case NO_TELAIO
                    strfunc = "N"
                Case TELAIO_STD, TELAIO_TD
                    Select Case OpzSet
                        ' Whole rotor and unassembled sectors (OpzSet 1 or less) share P with TP
                        ' and R without. Mounted sectors use W and U.
                        Case Is <= ROTOR_SETT_NOMONTATO
                            If OpzTP = 1 Then
                                strfunc = "P"
                            Else
                                strfunc = "R"
                            End If

                        Case ROTOR_SETT_MONTATO
                            If OpzTP = 1 Then
                                strfunc = "W"
                            Else
                                strfunc = "U"
                            End If

                        Case Else
                            strfunc = "R"
                    End Select
                Case Else
                    strfunc = "X"
            End Select
        Else


            ' Above DIA_MAX_RECU, up to 3200 gives "E" and above gives "A", even when kTel is
            ' NO_TELAIO.
            If Dia <= 3200 Then
                strfunc = "E"
            ElseIf Dia > 3200 Then
                strfunc = "A"
            Else
                strfunc = "S"
            End If
        End If

        Return strfunc

    End Function
    ''' <summary>
    ''' torna il codice del materiale del Telaio
    ''' </summary>
    ''' <param name="OpzTP">0 se non c e trattamento rpimazio nessuno</param>
    ''' <param name="kMatTel">indice materilae telaio (ZN IX TV  ALU)</param>
    ''' <param name="Dia">indica il diametro della ruota</param>
    ''' <returns>codice telaio</returns>
    ''' <remarks></remarks>
    Private Function SiglaMatTelaio(ByVal OpzTP As Integer, ByVal kMatTel As Integer, ByVal Dia As Double) As String
        Dim strfunc As String = ""
        Select Case kMatTel
            Case MAT_TEL_ZN
                strfunc = "T"
                ' The TP letter applies only above DIA_MAX_RECU. IX and ALU frames ignore TP.
                If Dia > DIA_MAX_RECU And OpzTP = 1 Then
                    strfunc = "P"
                End If
            Case MAT_TEL_TV
                strfunc = "V"
                If Dia > DIA_MAX_RECU And OpzTP = 1 Then
                    strfunc = "K"
                End If
            Case MAT_TEL_IX
                strfunc = "I"

            Case MAT_TEL_ALU
                strfunc = "Z"
            Case Else
                strfunc = "X"
        End Select
        Return strfunc
    End Function
    ''' <summary>
    ''' torna gruvcice del materiale  
    ''' </summary>
    ''' <param name="kmat">puntatore al matrif</param>
    ''' <param name="Dia">diametro rotore</param>
    ''' <returns>sigla materiale</returns>
    ''' <remarks></remarks>
    Private Function SiglaMateriale(ByVal kmat As Integer, _
                                    ByVal Dia As Double) As String
        Dim strfunc As String = ""

        Select Case kmat
            Case MATROTA_AL
                strfunc = "AL"
            Case MATROTA_AT
                strfunc = "AT"
            Case MATROTA_AR
                strfunc = "AR"
                ' AR above DIA_MAX_RECU is coded as AZ. Other materials keep their code at any
                ' diameter.
                If Dia > DIA_MAX_RECU Then
                    strfunc = "AZ"
                End If
            Case MATROTA_AZ
                strfunc = "AZ"
            Case MATROTA_AC
                strfunc = "AC"
            Case MATROTA_AH
                strfunc = "AH"
            Case Else
                strfunc = "XX"
        End Select
        Return strfunc
    End Function
    ''' <summary>
    ''' data indice passi torna il codice
    ''' </summary>
    ''' <param name="kPasso">indice dei passi (normale, lave, corta,media, quadrata</param>
    ''' <returns>sigla passo</returns>
    ''' <remarks></remarks>
    Private Function SiglaPasso(ByVal kPasso As Integer) As String
        Dim strfunc As String = ""
        Select Case kPasso
            Case RPASSO_N
                strfunc = "N"
            Case RPASSO_C
                strfunc = "C"
            Case RPASSO_E
                strfunc = "E"
            Case RPASSO_M
                strfunc = "M"
            Case RPASSO_L
                strfunc = "L"
            Case Else
                ' An unknown pitch gives two characters, unlike the one-letter pitch codes.
                strfunc = "XX"
        End Select
        Return strfunc
    End Function
    ''' <summary>
    ''' Returns the sector count as text for the code, and also through NumSettori. Above
    ''' DIA_MAX_RECU the count depends only on diameter: 2600 gives 6, 3000 gives 8, 4000 gives 12.
    ''' </summary>
    Private Function TornaSettoriRuota(ByVal OpzSet As Integer, ByVal Dia As Double, ByRef NumSettori As Integer) As String
        NumSettori = 1
        If Dia > DIA_MAX_RECU Then
            If Dia <= 2920 Then
                NumSettori = 6
            ElseIf Dia <= 3590 Then
                NumSettori = 8
            Else
                NumSettori = 12
            End If
        Else
            ' Up to DIA_MAX_RECU a whole rotor (OpzSet 0) stays at 1. Sectored rotors use 1 up to
            ' 1200, 4 up to 1951 and 6 above, so 1500 gives 4.
            If OpzSet >= ROTOR_SETT_NOMONTATO Then
                If Dia <= 1200 Then
                    NumSettori = 1
                ElseIf Dia <= 1951 Then
                    NumSettori = 4
                Else
                    NumSettori = 6
                End If
            End If
        End If
        Return NumSettori
    End Function
End Module
