''' <summary>
''' Shared helpers: air properties, pressure and flows, currencies and versions.
''' </summary>
Module ModServ

    ''' <summary>
    ''' Density of standard air, kg/m3 (20 °C, 1013.25 mbar).
    ''' </summary>
    Public Const GST As Double = 1.204

    Function min_D(ByVal a As Double, ByVal b As Double) As Double
        min_D = Math.Min(a, b)
    End Function

    Function Round_PerDifetto(ByVal Valo As Double) As Double
        Round_PerDifetto = Math.Floor(Valo)
    End Function

    ''' <summary>
    ''' Ambient pressure from dInp(19) in mbar or, when that is 0, from the altitude dInp(20).
    ''' Returns the pressure in mmHg and stores it in dataInp.iPmmHg.
    ''' </summary>
    Function SetPressAmb(ByRef Pamb_mbar As Double, ByRef Z_altitudine As Double) As Double
        If dataInp.Patm > 0 Then
            Pamb_mbar = dataInp.Patm
            Z_altitudine = (1 - (Pamb_mbar / 1013.25) ^ (1 / 5.25588)) / 0.0000225577
        Else
            Z_altitudine = dataInp.Altitudine
            Pamb_mbar = 1013.25 * (1 - 0.0000225577 * Z_altitudine) ^ 5.25588
            dataInp.Patm = Pamb_mbar
        End If
        dataInp.iPmmHg = Pamb_mbar * 760 / 1013.25
        SetPressAmb = dataInp.iPmmHg
    End Function

    ''' <summary>
    ''' Flows of the first or the second calculation. With dInp(13) = 1 they are actual flows at
    ''' pressure P (mmHg) and inlet temperature, and are brought to standard air.
    ''' </summary>
    Sub AdeguoPortataStd(ByVal kCalc As Integer, ByVal P As Double, ByRef Qar As Double, ByRef Qae As Double)
        Dim Tr, Te As Double
        If kCalc = SECONDO_CALCOLO Then
            Qar = dataInp.SecondPortataAriaRinnovo
            Qae = dataInp.SecondPortataAriaEspulsa
            Tr = dataInp.SecondTempAriaRinnovoIN
            Te = dataInp.SecondTempAriaEspulsaIN
        Else
            Qar = dataInp.PortataAriaRinnovoStd
            Qae = dataInp.PortataAriaEspulsaStd
            Tr = dataInp.TempAriaRinnovoIN
            Te = dataInp.TempAriaEspulsaIN
        End If
        If dataInp.TipoPortata = 1 Then
            Qar = Qar * (P / 760) * 293.15 / (273.15 + Tr)
            Qae = Qae * (P / 760) * 293.15 / (273.15 + Te)
        End If
    End Sub

    ''' <summary>
    ''' Saturation pressure of water vapour in atm (Magnus formula, over water and over ice).
    ''' </summary>
    Function B_PressioneVapore(ByVal T As Double) As Double
        If T >= 0 Then
            B_PressioneVapore = 611.2 * Math.Exp(17.62 * T / (243.12 + T)) / 101325
        Else
            B_PressioneVapore = 611.2 * Math.Exp(22.46 * T / (272.62 + T)) / 101325
        End If
    End Function

    ''' <summary>
    ''' Humidity ratio, kg/kg, from pressure in atm, temperature and relative humidity as 0..1.
    ''' </summary>
    Function B_Calc_X(ByVal P_atm As Double, ByVal T As Double, ByVal UR As Double) As Double
        Dim Pv As Double
        Pv = UR * B_PressioneVapore(T)
        B_Calc_X = 0.622 * Pv / (P_atm - Pv)
    End Function

    ''' <summary>
    ''' Rate from euro to the currency of the commercial group.
    ''' </summary>
    Function CambioDallEuro(ByVal kGruppo As Integer) As Double
        Select Case kGruppo
            Case GR_INGHILTERRA, GR_IRELAND
                CambioDallEuro = 0.86
            Case GR_SVIZZERA
                CambioDallEuro = 0.94
            Case GR_DANIMARCA
                CambioDallEuro = 7.46
            Case GR_NORVEGIA_AGENTE, GR_NORVEGIA_CLIENTI
                CambioDallEuro = 11.5
            Case GR_SVEZIA_AGENTE, GR_SVEZIA_CLIENTI
                CambioDallEuro = 11.2
            Case GR_CANADA
                CambioDallEuro = 1.47
            Case GR_NEW_ENGLAND
                CambioDallEuro = 1.08
            Case GR_POLONIA
                CambioDallEuro = 4.3
            Case Else
                CambioDallEuro = 1
        End Select
    End Function

    ''' <summary>
    ''' Currency name shown with the results, by commercial group.
    ''' </summary>
    Function NomeValuta(ByVal kValuta As Integer) As String
        NomeValuta = NomeValutaCPQ(kValuta)
        If NomeValuta = "EUR" Then NomeValuta = "EURO"
    End Function

    ''' <summary>
    ''' ISO code of the group's currency, as the configurator wants it.
    ''' </summary>
    Function NomeValutaCPQ(ByVal kValuta As Integer) As String
        Select Case kValuta
            Case GR_INGHILTERRA, GR_IRELAND
                NomeValutaCPQ = "GBP"
            Case GR_SVIZZERA
                NomeValutaCPQ = "CHF"
            Case GR_DANIMARCA
                NomeValutaCPQ = "DKK"
            Case GR_NORVEGIA_AGENTE, GR_NORVEGIA_CLIENTI
                NomeValutaCPQ = "NOK"
            Case GR_SVEZIA_AGENTE, GR_SVEZIA_CLIENTI
                NomeValutaCPQ = "SEK"
            Case GR_CANADA
                NomeValutaCPQ = "CAD"
            Case GR_NEW_ENGLAND
                NomeValutaCPQ = "USD"
            Case GR_POLONIA
                NomeValutaCPQ = "PLN"
            Case Else
                NomeValutaCPQ = "EUR"
        End Select
    End Function

    ''' <summary>
    ''' Version of RecuBox (0), of the wheel library (1) or of the plate library (2).
    ''' </summary>
    Function Definisci_VersioniDll(ByVal k As Integer) As String
        Select Case k
            Case 1
                Definisci_VersioniDll = GetType(ModRotaLib).Assembly.GetName().Version.ToString()
            Case 2
                Definisci_VersioniDll = GetType(PLT_CALCLib.Piastre).Assembly.GetName().Version.ToString()
            Case Else
                Definisci_VersioniDll = GetType(CalcBox).Assembly.GetName().Version.ToString()
        End Select
    End Function

End Module
