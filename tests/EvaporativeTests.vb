''' <summary>
''' Runs the plate calculation with the evaporative step on a summer case and checks its return
''' codes and output rows. Estate builds the inputs from Helpers' plate case: d(52) turns the step
''' on, d(53)=1 makes d(54) a set point for the fresh air outlet, and d(53)=0 makes it a sprayed
''' water quantity.
''' </summary>
Public Class EvaporativeTests

    ' Summer plate case: fresh air 32 °C 40 %, exhaust 26 °C 50 %, equal flows.
    Private Function Estate(ByVal tipo As Integer, ByVal valore As Double) As Double()
        Dim d() As Double = Piastra()
        ' The summer values that Piastra keeps at indices 5, 6, 11 and 12 go into the main fresh
        ' and exhaust inputs at 2, 3, 8 and 9.
        d(2) = 32 : d(3) = 40 : d(8) = 26 : d(9) = 50
        d(52) = 1 : d(53) = tipo : d(54) = valore
        Return d
    End Function

    <Fact>
    Sub SetPoint_ThatCanBeMet_CoolsBelowTheDryPlate()
        Dim dOut(,) As Double = Nothing, sOut(,) As String = Nothing
        Dim d() As Double = Estate(1, 27)
        ' The same inputs without the step give the dry plate outlet that the evaporative result
        ' must beat.
        d(52) = 0
        Calcola(d, dOut, sOut)
        Dim secco As Double = dOut(0, OUTTempAriaRinnovo)
        d(52) = 1
        Assert.Equal(1, Calcola(d, dOut, sOut))
        Assert.True(dOut(0, OUTTempAriaRinnovo) < 32)
        Assert.True(dOut(0, OUTTempAriaRinnovo) < secco)
        Assert.True(dOut(0, OUTOUTH2O_Spruzzata) > 0)
        Assert.True(dOut(0, OUTTempAriaEspulsa) > 0)
    End Sub

    <Fact>
    Sub SetPoint_OutOfReach_GivesTheLimit()
        Dim dOut(,) As Double = Nothing, sOut(,) As String = Nothing
        Assert.Equal(Err_SETPOINT_MIN, Calcola(Estate(1, 15), dOut, sOut))
        ' After the 15 °C failure, row 0 holds the coldest reachable outlet. The test takes the
        ' limit as that value plus 0.1 and expects a set point 0.05 above it to pass and one 0.05
        ' below it to fail.
        Dim limite As Double = dOut(0, OUTTempAriaRinnovo) + 0.1
        Assert.Equal(1, Calcola(Estate(1, limite + 0.05), dOut, sOut))
        Assert.Equal(Err_SETPOINT_MIN, Calcola(Estate(1, limite - 0.05), dOut, sOut))
        Assert.Equal(Err_SETPOINT_MAX, Calcola(Estate(1, 31.9), dOut, sOut))
        Assert.True(dOut(0, OUTTempAriaRinnovo) < 31.9)
    End Sub

    <Fact>
    Sub Water_OutOfRange()
        Dim dOut(,) As Double = Nothing, sOut(,) As String = Nothing
        Assert.Equal(1, Calcola(Estate(0, 30), dOut, sOut))
        Assert.Equal(30, dOut(0, OUTOUTH2O_Spruzzata))
        ' Too much water is refused but still appears in the output row.
        Assert.Equal(Err_H2O_Max, Calcola(Estate(0, 5000), dOut, sOut))
        Assert.Equal(5000, dOut(0, OUTOUTH2O_Spruzzata))
        Assert.Equal(Err_H2O_Min, Calcola(Estate(0, 0.1), dOut, sOut))
    End Sub

End Class
