' The module-level state of RecuBox (dataInp, IPLTCalc, Sel_R) is shared: run tests one by one.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module Helpers

    Public Const MKT As String = "MASTER-PASSWORD"

    ''' <summary>
    ''' Plate inputs (layout of AssettoInputDaMatrice): series B, AL, pitch C, 5000 m3/h of
    ''' fresh air at -5 °C 80 % and of exhaust at 22 °C 40 %, 1013 mbar, DPmax 250 Pa,
    ''' efficiency at least 50 %, rates 1 and multiplier 1 for group ITALIA.
    ''' </summary>
    Function Piastra() As Double()
        Dim d(84) As Double
        d(0) = CALC_PIASTRE
        d(1) = 5000 : d(2) = -5 : d(3) = 80
        d(7) = 5000 : d(8) = 22 : d(9) = 40
        d(4) = 5000 : d(5) = 32 : d(6) = 40
        d(10) = 5000 : d(11) = 26 : d(12) = 50
        d(17) = SINGOLO : d(19) = 1013
        d(14) = 250 : d(16) = 50
        d(21) = SERIE_B : d(23) = MATE_AL : d(26) = PASSO_C
        d(72) = GR_ITALIA : d(74) = 1
        For k = 75 To 84 : d(k) = 1 : Next
        Return d
    End Function

    ''' <summary>
    ''' Wheel inputs: the same air, DPmax 200 Pa, at least 70 %, AL, pitch N, standard frame,
    ''' drive K.
    ''' </summary>
    Function Ruota() As Double()
        Dim d() As Double = Piastra()
        d(0) = 0
        d(14) = 200 : d(16) = 70
        d(21) = 0 : d(22) = 0 : d(23) = MATROTA_AL : d(26) = 0
        d(28) = RPASSO_N : d(29) = TELAIO_STD : d(34) = DU_CONST_RPM : d(37) = 111
        Return d
    End Function

    Function Calcola(ByVal d() As Double, ByRef dOut(,) As Double, ByRef sOut(,) As String, _
                     Optional ByVal sInp() As String = Nothing) As Integer
        If sInp Is Nothing Then sInp = New String() {MKT, "0", "", ""}
        If d(0) <> CALC_PIASTRE Then
            ReDim dOut(40, 100)
            ReDim sOut(40, 10)
        End If
        Return New CalcBox().CalcRecuInc(sInp, d, dOut, sOut)
    End Function

    ''' <summary>
    ''' Discount row in marketing mode with the group and the rates of the inputs d.
    ''' </summary>
    Function Sconti(ByVal d() As Double, ByVal piastre As Boolean) As Double()
        Dim s(21) As Double
        s(Cod_clie) = d(71) : s(CodGruppo) = d(72) : s(Multi) = 1
        For k = 0 To 9
            If piastre Then
                s(Sc_F_SL1 + k) = d(75 + k)
            ElseIf k < 6 Then
                s(Sc_WR_SL1 + k) = d(75 + k)
            End If
        Next
        s(InfoCalc) = 9999
        Return s
    End Function

    Function Prezzo(ByVal codice As String, ByVal d_sc() As Double, ByRef dPrice As Double, _
                    Optional ByVal password As String = MKT) As Integer
        Return New CalcBox().CalcPrezzo(password, "", codice, d_sc, "", "", 0, dPrice)
    End Function

End Module
