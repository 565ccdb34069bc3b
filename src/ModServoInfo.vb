Imports System.Math

Module ModServoInfo

    ''' <summary>
    ''' Builds {"currency": "&lt;name&gt;", "certifications": "EUROVENT_AARE,TUV[,AHRI]"}.
    ''' Certifications are one comma-joined string, not a JSON array. Values are inserted unescaped,
    ''' so the currency name and StrAHRI must contain no quotes or backslashes.
    ''' </summary>
    Function TornaStringaCompostaRota(CodVAluta As Integer, StrAHRI As String) As String
        'Definisco la stringa dei servizi e costruisco la stringa json relativa e la restituisco
        Dim StrServizio As String = ""
        Dim StrCurrency As String = ""
        Dim StrUltimo As String
        Dim StrPartenza As String
        Dim StrIntermedio As String

        StrCurrency = ModServ.NomeValutaCPQ(CodVAluta)

        StrPartenza = "EUROVENT_AARE"
        StrServizio = StrServizio & StrPartenza
        StrIntermedio = ",TUV"
        StrServizio = StrServizio & StrIntermedio

        'Se la ditta è AHRI alla stringa dei servizi aggiungo AHRI
        If StrAHRI <> "" Then
            ' An empty StrAHRI adds nothing. TornaAHRI returns "" when UtenteUsa is 0, and "AHRI1"
            ' or "AHRI2" otherwise.
            StrIntermedio = "," & StrAHRI
            StrServizio = StrServizio & StrIntermedio
        End If


        StrUltimo = StrServizio

        TornaStringaCompostaRota = "{" & Chr(34) & "currency" & Chr(34) & ": " & Chr(34) & StrCurrency & Chr(34) & ", " & Chr(34) & "certifications" & Chr(34) & ": " & Chr(34) & StrUltimo & Chr(34) & "}"

    End Function

    ''' <summary>
    ''' Same JSON shape as TornaStringaCompostaRota. Entries come in a fixed order: EUROVENTT_AAHE,
    ''' TUV, HY_REC_P when TornaHY is true, then the AHRI code.
    ''' </summary>
    Function TornaStringaComposta(CodVAluta As Integer, Tel_TV As Integer, Fia As Integer, RangeTemp As Integer, StrAHRI As String) As String

        'AAHE used for dehumidifiers displayed in cpq that are AHRI-Euro certified
        'HY_REC_P used for HyRec certified

        'Definisco la stringa dei servizi e costruisco la stringa json relativa e la restituisco
        Dim StrServizio As String = ""
        Dim StrCurrency As String = ""
        Dim StrUltimo As String
        Dim StrPartenza As String
        Dim StrIntermedio As String

        StrCurrency = ModServ.NomeValutaCPQ(CodVAluta)

        StrPartenza = "EUROVENTT_AAHE"
        StrServizio = StrServizio & StrPartenza
        StrIntermedio = ",TUV"
        StrServizio = StrServizio & StrIntermedio

        'Se è HY metto HY_REC_P
        If TornaHY(Tel_TV, Fia, RangeTemp) Then
            StrIntermedio = ",HY_REC_P"
            StrServizio = StrServizio & StrIntermedio
        End If


        'Se la ditta è AHRI alla stringa dei servizi aggiungo AHRI
        If StrAHRI <> "" Then
            StrIntermedio = "," & StrAHRI
            StrServizio = StrServizio & StrIntermedio
        End If

        StrUltimo = StrServizio

        TornaStringaComposta = "{" & Chr(34) & "currency" & Chr(34) & ": " & Chr(34) & StrCurrency & Chr(34) & ", " & Chr(34) & "certifications" & Chr(34) & ": " & Chr(34) & StrUltimo & Chr(34) & "}"


    End Function
    Function TornaHY(Tel_TV As Integer, Fia As Integer, RangeTemp As Integer) As Boolean
        'ritorna hy = true solo se è installazione interna o fianco AZ, e intervallo temperatura TEMP_N
        Dim Risposta As Boolean = False
        Try

            ' True only when RangeTemp also equals TEMP_N. Any exception gives False.
            If Tel_TV = 1 Or Fia = k_FIANCO_AZ Then
                If RangeTemp = TEMP_N Then Risposta = True

            End If

            TornaHY = Risposta

        Catch ex As Exception
            TornaHY = False
        End Try


    End Function

    ''' <summary>
    ''' "AHRI2" is the default when UtenteUsa is non-zero. It becomes "AHRI1" only if the exhaust
    ''' and fresh-air inlet conditions of one calculation both pass Check_AHRI.
    ''' </summary>
    Function TornaAHRI() As String
        'Ritorna la sigla AHRI in funzione delle condizioni e della portata della macchina.
        Dim Risposta As String = ""
        Dim RispCD As Boolean = False
        Dim RispCR As Boolean = False
        Dim QD As Double
        Dim QR As Double

        If dataInp.UtenteUsa <> 0 Then

            Risposta = "AHRI2"

            ModServ.AdeguoPortataStd(PRIMO_CALCOLO, dataInp.iPmmHg, QD, QR)
            RispCD = Check_AHRI(dataInp.TempAriaEspulsaIN, dataInp.UmidRelEspulsaIN, QD, QR, dataInp.iPmmHg)

            If RispCD = True Then
                RispCR = Check_AHRI(dataInp.TempAriaRinnovoIN, dataInp.UmidRelRinnovoIN, QD, QR, dataInp.iPmmHg)
                ' This Else runs when the first fresh-air check fails or NoCalSecond is non-zero;
                ' AHRI1 then depends only on the second calculation. If the first exhaust check
                ' fails, the second calculation is skipped and "AHRI2" is kept.
                If RispCR = True And dataInp.NoCalSecond = 0 Then
                    Risposta = "AHRI1"
                Else

                    ' QD is passed as Qar, the numerator of the ratio, and QR as Qae.
                    ModServ.AdeguoPortataStd(SECONDO_CALCOLO, dataInp.iPmmHg, QD, QR)
                    RispCD = Check_AHRI(dataInp.SecondTempAriaEspulsaIN, dataInp.SecondUmidRelEspulsaIN, QD, QR, dataInp.iPmmHg)
                    If RispCD = True Then
                        RispCR = Check_AHRI(dataInp.SecondTempAriaRinnovoIN, dataInp.SecondUmidRelRinnovoIN, QD, QR, dataInp.iPmmHg)
                        If RispCR = True Then Risposta = "AHRI1"
                    End If
                End If

            End If
        End If

        TornaAHRI = Risposta

    End Function

    Function Check_AHRI(T As Double, UR As Double, Qar As Double, Qae As Double, Patm As Double) As Boolean
        Try
            'Check AHRI
            Check_AHRI = True
            '"AHRI1" è verificato se la macchina funziona a temperature comprese tra i seguenti valori estremi, tutti da verificare contemporaneamente:
            'On a DB/%UR psychrometric coordinates:
            '•	Minimum temperature: 1.67 °C – 35 °F
            '•	Maximum temperature: 48.9 °C – 120 °F
            '•	Maximum Humidity: 95 %
            'As well as the following values on a psychrometric chart built on the corresponding Patm:
            '•	Maximum WB: 26.7 °C – 80 °F
            '•	Minimum Humidity: 0.0014 kg/kg – 0.0014 lb/lb
            '•	Maximum Qar/Qae = 1.25 (Qar/Qae < 1.25)
            '•	Minimum Qar/Qae = 0.8 (Qar/Qae > 0.8)


            Dim X As Double = 0
            Dim WB As Double = 0
            Dim Ha As Double = 0
            Dim RosAR As Double = 0

            ' Dividing the mmHg pressure by 760 gives atmospheres, and UR/100 turns percent into a
            ' 0 to 1 fraction. WB is then searched for as the temperature whose enthalpy matches
            ' Ha.
            X = B_Calc_X(Patm / 760, T, UR / 100)
            Ha = B_EntalpiaX(T, X)
            WB = B_WBdaUR(Patm / 760, T, Ha)
            ' Dividing a Double by zero does not throw, so Qae = 0 is not caught. A positive Qar
            ' over 0 gives Infinity, which fails the ratio limit.
            RosAR = Qar / Qae

            ' Bounds are inclusive: T of exactly 1.67 or 48.9, UR of 95, and ratios of exactly 0.8
            ' or 1.25 all pass.
            If T < 1.67 Or T > 48.9 Or UR > 95 Or WB > 26.7 Or X < 0.0014 Or RosAR > 1.25 Or RosAR < 0.8 Then
                Check_AHRI = False
            Else
                Check_AHRI = True
            End If

        Catch ex As Exception
            Return False
        End Try


    End Function


    ''' <summary>
    ''' Steps down from DB; the step starts at (|DB| + 100) / 10 and shrinks tenfold each pass. For
    ''' DB = 20 the steps are 12, 1.2 and so on down to 0.00012, so the result lies within 0.00012.
    ''' This assumes enthalpy falls as the candidate falls.
    ''' </summary>
    Function B_WBdaUR(ByVal Pat As Double, ByVal DB As Double, ByVal HJ As Double) As Double
        'Calcolo della temperatura a bulbo umido per approssimazioni successive
        'Con 6 ripetizioni, ognuna con passo dieci volte piu piccolo

        'Definizione
        'DB=Temperatura a bulbo secco
        'HJ=Entalpia della miscela

        Dim geh As Double, Dpb As Double, ManS As Double, iJ As Integer, i2 As Integer
        B_WBdaUR = DB
        geh = Abs(DB) + 100
        For iJ = 1 To 6
            geh = geh * 0.1
            For i2 = 1 To 10
                B_WBdaUR = B_WBdaUR - geh
                Dpb = B_PressioneVapore(B_WBdaUR)
                ' Candidates whose vapour pressure reaches Pat are skipped, because B_XdaWB
                ' divides by Pat minus that pressure. Pat must be in the unit B_PressioneVapore
                ' returns.
                If Dpb < Pat Then
                    ManS = B_EntalpiaWB(Pat, DB, B_WBdaUR)
                    If ManS < HJ Then Exit For
                End If
            Next i2
            B_WBdaUR = B_WBdaUR + geh
        Next iJ
        ' Returns the point one final step below the last candidate that was not below HJ.
        B_WBdaUR = B_WBdaUR - geh

    End Function

    Function B_EntalpiaWB(ByVal Pat As Double, ByVal DB As Double, ByVal WB As Double) As Double

        'Entalpia della Miscela

        'DB = Temperatura a Bulbo secco
        'WB = Temperatura a Bulbo umido

        Dim TcX As Double, HAria As Double, HAcqua As Double

        TcX = B_XdaWB(Pat, DB, WB)
        HAria = B_EntalpiaAria(DB)
        HAcqua = B_EntalpiaAcqua(DB)
        B_EntalpiaWB = HAria + TcX * HAcqua

    End Function
    ''' <summary>
    ''' Example: TS = 20 and X = 0.01 give 0.24*20 + 0.01*(0.435*20 + 597.35) = 4.8 + 6.06 = 10.86.
    ''' </summary>
    Function B_EntalpiaX(ByVal TS As Double, ByVal X As Double) As Double

        'Fornisce l'entalpia della miscela dal TBS cd dalla umidita per 1 kg aria secca
        'TS=Temperatura a bulbo secco
        'X=Umidita specifica (TC)

        Dim HA As Double, HV As Double

        HA = B_EntalpiaAria(TS)
        HV = B_EntalpiaAcqua(TS)
        B_EntalpiaX = HA + X * HV

    End Function
    Function B_EntalpiaAria(ByVal TS As Double) As Double

        'Entalpia dell'aria Secca

        B_EntalpiaAria = 0.24 * TS
    End Function

    Function B_EntalpiaAcqua(ByVal T As Double) As Double

        'Entalpia dell'acqua

        B_EntalpiaAcqua = 0.435 * T + 597.35
    End Function

    Function B_XdaWB(ByVal Pat As Double, ByVal DB As Double, ByVal WB As Double) As Double

        'Determinazione Umidita assoluta X da Bulbo umido CASO CONDENSAZIONE

        'Pat=Pressione Atmosferica
        'DB=Temperatura a bulbo secco
        'WB=Temperatura a bulbo bagnato

        Dim Pvx As Double, Pvwb As Double, Tcx As Double, hAriaDb As Double, hH2Odb As Double, hAriaWB As Double
        Dim hH20WB As Double, TcBWB As Double

        Pvx = B_PressioneVapore(DB)
        Pvwb = B_PressioneVapore(WB)
        ' 0.622 is the molar-mass ratio of water vapour to dry air, so this is the saturation
        ' humidity ratio at WB.
        Tcx = 0.622 * Pvwb / (Pat - Pvwb)
        hAriaDb = B_EntalpiaAria(DB)
        hH2Odb = B_EntalpiaAcqua(DB)
        hAriaWB = B_EntalpiaAria(WB)
        hH20WB = B_EntalpiaAcqua(WB)
        TcBWB = 0.99967 * WB + 0.06451
        B_XdaWB = Tcx * (hH20WB - TcBWB) / (hH2Odb - TcBWB) - (hAriaDb - hAriaWB) / (hH2Odb - TcBWB)

    End Function


End Module
