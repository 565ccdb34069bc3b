' Runs each job of RecuBox's CalcBox once, on inputs of its own, and prints what comes back.
Module Program

    ''' <summary>
    ''' Used both as sInp(0) for the calculations and as the password argument of CalcPrezzo; the
    ''' last block repeats both calls with another password and prints what each returns.
    ''' </summary>
    Private Const MKT As String = "MASTER-PASSWORD"

    ' Inputs of a plate (dInp(0) = 1) or wheel calculation: 5000 m3/h each way, winter.
    Function Ingressi(ByVal piastre As Boolean) As Double()
        ' Indices 0 to 84, so 85 inputs; every index not set below stays 0.
        Dim d(84) As Double
        ' IIf returns an Object, converted here to 1 or 0; any value other than 1 makes it a wheel
        ' calculation.
        d(0) = IIf(piastre, 1, 0)
        d(1) = 5000 : d(2) = -5 : d(3) = 80
        d(7) = 5000 : d(8) = 22 : d(9) = 40
        d(4) = 5000 : d(5) = 32 : d(6) = 40
        d(10) = 5000 : d(11) = 26 : d(12) = 50
        d(19) = 1013
        If piastre Then
            d(14) = 250 : d(16) = 50
            d(21) = 2 : d(23) = 1 : d(26) = 1
        Else
            d(14) = 200 : d(16) = 70
            d(23) = 1 : d(28) = 1 : d(29) = 1 : d(34) = 1 : d(37) = 111
        End If
        d(72) = 1 : d(74) = 1
        For k = 75 To 84 : d(k) = 1 : Next
        Return d
    End Function

    Sub Mostra(ByVal titolo As String, ByVal n As Integer, ByVal dOut(,) As Double, ByVal sOut(,) As String, ByVal t As Integer, ByVal p As Integer)
        Console.Write(titolo & ": " & n)
        ' Codes from 900 up are errors and 0 means no result, so row 0 is printed only for a count
        ' between 1 and 899.
        If n > 0 And n < 900 Then
            ' t and p pick the dOut columns: 4 and 28 are supply temperature and price for plates,
            ' 0 and 34 for wheels.
            Console.Write(" | " & sOut(0, 0) & " | supply " & Format(dOut(0, t), "0.0") & " C | price " & dOut(0, p) & " " & sOut(0, 1))
        End If
        Console.WriteLine()
    End Sub

    Sub Main()
        Dim box As New CalcBox
        Dim sInp() As String = {MKT, "0", "", ""}
        ' Both are indexed right after the first call, so CalcRecuInc must create and fill them
        ' through its arguments.
        Dim dOut(,) As Double = Nothing, sOut(,) As String = Nothing
        Dim d() As Double = Ingressi(True)

        Dim n As Integer = box.CalcRecuInc(sInp, d, dOut, sOut)
        Mostra("Plate selection", n, dOut, sOut, 4, 28)
        Dim codicePiastra As String = sOut(0, 0)

        ' A fresh input set, so nothing from the selection run carries over.
        d = Ingressi(True)
        ' Height (column 14) and total length (column 12) of the first unit: a dInp(25) above 0
        ' turns the call into a verification of the model whose nominal height equals dInp(24),
        ' e.g. 750 mm for a model named 75.
        d(24) = dOut(0, 14) : d(25) = dOut(0, 12)
        n = box.CalcRecuInc(sInp, d, dOut, sOut)
        Mostra("Verification of its first unit", n, dOut, sOut, 4, 28)

        d = Ingressi(True)
        ' Copies the values Ingressi sets at indices 5, 6, 11 and 12 into 2, 3, 8 and 9.
        d(2) = 32 : d(3) = 40 : d(8) = 26 : d(9) = 50
        d(52) = 1 : d(53) = 1 : d(54) = 27
        n = box.CalcRecuInc(sInp, d, dOut, sOut)
        Mostra("Evaporative, set-point 27 C", n, dOut, sOut, 4, 28)
        ' Column 58 holds the sprayed water; it is read only when exactly one result came back.
        If n = 1 Then Console.WriteLine("  sprayed water " & Format(dOut(0, 58), "0.0") & " kg/h")

        d = Ingressi(False)
        ' ReDim without Preserve drops the plate results; 31 rows, and 101 columns reach both the
        ' highest plate column, 100, and every wheel column up to 68.
        ReDim dOut(30, 100) : ReDim sOut(30, 10)
        n = box.CalcRecuInc(sInp, d, dOut, sOut)
        Mostra("Wheel selection", n, dOut, sOut, 0, 34)
        Dim codiceRuota As String = sOut(0, 0)

        Dim d_sc(21) As Double
        For k = 3 To 20 : d_sc(k) = 1 : Next
        d_sc(1) = 1 : d_sc(21) = 9999
        Dim cliente As String = "", valuta As String = "", nValuta As Integer, prezzo As Double
        For Each codice As String In New String() {codicePiastra, codiceRuota}
            n = box.CalcPrezzo(MKT, "", codice, d_sc, cliente, valuta, nValuta, prezzo)
            Console.WriteLine("Price of " & codice & ": " & n & " | " & prezzo)
        Next

        ' Calc_OACF_EATR hands its two results back through its last two arguments; EATR is
        ' printed as a percentage.
        Dim oacf, eatr As Double
        n = box.Calc_OACF_EATR(1500, 5000, 250, 10, 0, oacf, eatr)
        Console.WriteLine("OACF/EATR of a 1500 mm wheel at 250 Pa: " & n & " | OACF " & Format(oacf, "0.000") & " | EATR " & Format(eatr, "0.00") & " %")

        sInp(0) = "CUSTOMER-123"
        ' Same inputs as the first run but under the customer password; only the returned code is
        ' printed.
        n = box.CalcRecuInc(sInp, Ingressi(True), dOut, sOut)
        Console.WriteLine("Customer password, calculation: " & n)
        ' A fresh 22-entry array in place of d_sc.
        n = box.CalcPrezzo("CUSTOMER-123", "", codicePiastra, New Double(21) {}, cliente, valuta, nValuta, prezzo)
        Console.WriteLine("Customer password, price: " & n)
    End Sub

End Module
