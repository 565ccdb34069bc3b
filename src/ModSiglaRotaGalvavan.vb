' Builds a model code by reading one row of a numeric matrix and turning each of its 20 columns
' into a short text fragment. The main function picks the row, walks columns 0 to 19 in order and
' appends each fragment to a fixed prefix. Private helpers map a coded number to letters, with "X"
' for any unknown code. Separators are added only by the main function, so the column order fixes
' the layout of the result.
Imports System.Math

Module ModSiglaRotaGalvavan

    ''' <summary>
    ''' kCalc selects the row of Mtx. The row must have at least 20 columns, because indexes 0 to 19
    ''' are read without a bounds check. Example: a row starting 1, 2, 2, 4 yields "RRU-K-E4-"
    ''' before column 4 is added.
    ''' </summary>
    Function TornaSiglaRotaGalvavan(kCalc As Integer, Mtx(,) As Double) As String
        ' calcola la sigla del modello secondo la codifica Galvavan
        Dim k As Integer
        Dim Riga As String
        Dim c1 As String = "-"
        Dim c2 As String = "/"
        Riga = ""
        ' The function's return variable doubles as the accumulator, so every fragment is appended
        ' after this fixed prefix.
        TornaSiglaRotaGalvavan = "RR"
        For k = 0 To 19


            Select Case k

                Case 0 'HT
                    Riga = Torna_HT(Mtx(kCalc, k)) & c1

                Case 1 'WT
                    Riga = Torna_WT(Mtx(kCalc, k)) & c1

                Case 2  'T
                    ' This fragment has no separator, so it runs straight into the typology value
                    ' that follows. Any value other than 2 gives "B".
                    Riga = "B"
                    If CInt(Mtx(kCalc, k)) = 2 Then Riga = "E"

                Case 3 'Typology
                    ' Columns 3 to 8 are appended as the Double's default text form, so 5 becomes
                    ' "5" and 2.5 becomes "2.5".
                    Riga = Mtx(kCalc, k) & c1

                Case 4 'Othes
                    Riga = Mtx(kCalc, k) & c2

                Case 5 'OtherDev

                    Riga = Mtx(kCalc, k) & c2

                Case 6 'OtherDev

                    Riga = Mtx(kCalc, k) & c1

                Case 7
                    Riga = Mtx(kCalc, k) & c1

                Case 8
                    Riga = "E" & Mtx(kCalc, k) & c2

                Case 9
                    ' A code outside 48..57 gives an empty fragment, and only the separator is
                    ' appended.
                    Riga = TornaNumeroToChAscii(Mtx(kCalc, k)) & c1

                Case 10

                    ' No separator follows, so this fragment joins directly with the digit from
                    ' column 11.
                    Riga = Torna_IN(Mtx(kCalc, k))

                Case 11
                    Riga = TornaNumeroToChAscii(Mtx(kCalc, k)) & c1

                Case 12
                    Riga = Torna_PS(Mtx(kCalc, k)) & c1

                Case 13
                    Riga = "S" & TornaNumeroToChAscii(Mtx(kCalc, k)) & c1

                Case 14
                    Riga = "R" & TornaNumeroToChAscii(Mtx(kCalc, k)) & c1

                Case 15
                    Riga = "T" & TornaNumeroToChAscii(Mtx(kCalc, k)) & c1

                Case 16
                    ' Columns 16 and 17 form one drive pair, such as "DG" plus "C" followed by
                    ' "-", which gives "DGC-". Column 16 supplies the "D" and its letter, and
                    ' column 17 adds only one character.
                    Riga = Torna_Drive(0, Mtx(kCalc, k))

                Case 17
                    Riga = Torna_Drive(1, Mtx(kCalc, k)) & c1

                Case 18
                    ' The cabling pair is the tail of the code, and column 19 adds no trailing
                    ' separator. For example, 2 and 1 give "CPG".
                    Riga = Torna_Cabling(0, Mtx(kCalc, k))

                Case 19
                    Riga = Torna_Cabling(1, Mtx(kCalc, k))

            End Select

            TornaSiglaRotaGalvavan = TornaSiglaRotaGalvavan & Riga

        Next

    End Function
    ''' <summary>
    ''' Treats the value as a character code: 48..57 map to the digits "0".."9". The Double is
    ''' compared exactly, so 49.0 matches but 49.4 returns "".
    ''' </summary>
    Private Function TornaNumeroToChAscii(k As Double) As String
        Dim Riga As String = ""

        Select Case k
            Case 48
                Riga = "0"
            Case 49
                Riga = "1"
            Case 50
                Riga = "2"
            Case 51
                Riga = "3"
            Case 52
                Riga = "4"
            Case 53
                Riga = "5"
            Case 54
                Riga = "6"
            Case 55
                Riga = "7"
            Case 56
                Riga = "8"
            Case 57
                Riga = "9"

        End Select

        TornaNumeroToChAscii = Riga

    End Function

    Private Function Torna_Cabling(kChiama As Integer, k As Double) As String
        'Cabling Input ('C0','C1','CP','CL') - (cabling board type/option to select configuration of cabling board), specifying how cables can be allocated to let components receive proper signal from safety board.
        Dim Riga As String = ""

        If kChiama = 0 Then 'Cabling Input
            Riga = "C"
            ' An unknown code replaces the whole fragment with "X" instead of appending to "C", so
            ' the result is "X" and not "CX".
            Select Case CInt(k)
                Case 0
                    Riga = Riga & "0"
                Case 1
                    Riga = Riga & "1"
                Case 2
                    Riga = Riga & "P"
                Case 3
                    Riga = Riga & "L"
                Case Else
                    Riga = "X"
            End Select
        Else
            ' For the second call Riga starts empty, so the result is a single character: "0", "G"
            ' or "X".
            Select Case CInt(k)
                Case 0
                    Riga = Riga & "0"
                Case 1
                    Riga = Riga & "G"
                Case Else
                    Riga = "X"
            End Select

        End If
        Torna_Cabling = Riga
    End Function
    Private Function Torna_Drive(kChiama As Integer, k As Double) As String
        'Drive Input ('D0','DG','DS') - (drive board type/option to select configuration of drive board), specifying how doors can be allocated to let components (condenser, evaps) to receive proper power supply.
        Dim Riga As String = ""

        ' As in Torna_Cabling, an unknown code gives "X" in place of the leading "D".
        If kChiama = 0 Then 'Drive Input
            Riga = "D"
            Select Case CInt(k)
                Case 0
                    Riga = Riga & "0"
                Case 1
                    Riga = Riga & "G"
                Case 2
                    Riga = Riga & "S"
                Case Else
                    Riga = "X"
            End Select
        Else
            ' For the second call the result is one character: "0", "C", "V", "R", "O", or "X".
            Select Case CInt(k)
                Case 0
                    Riga = Riga & "0"
                Case 1
                    Riga = Riga & "C"
                Case 2
                    Riga = Riga & "V"
                Case 3
                    Riga = Riga & "R"
                Case 4
                    Riga = Riga & "O"
                Case Else
                    Riga = "X"
            End Select

        End If
        Torna_Drive = Riga

    End Function
    Private Function Torna_PS(k As Double) As String

        Dim Riga As String = ""

        ' CInt rounds to the nearest integer, with halves going to even, so 1.6 gives "PS" and 2.5
        ' gives "PS" as well.
        Select Case CInt(k)
            Case Is = 1
                Riga = "PN"
            Case Is = 2
                Riga = "PS"
            Case Is = 3
                Riga = "PL"

            Case Else
                Riga = "X"
        End Select

        Torna_PS = Riga

    End Function

    Private Function Torna_IN(k As Double) As String

        Dim Riga As String = "I"

        ' An unknown code gives "X" in place of the leading "I", not "IX".
        Select Case CInt(k)

            Case Is = 1
                Riga = Riga & "A"
            Case Is = 2
                Riga = Riga & "B"
            Case Is = 3
                Riga = Riga & "C"
            Case Is = 4
                Riga = Riga & "D"
            Case Is = 5
                Riga = Riga & "E"
            Case Is = 6
                Riga = Riga & "F"
            Case Is = 7
                Riga = Riga & "G"
            Case Is = 8
                Riga = Riga & "H"

            Case Else
                Riga = "X"
        End Select

        Torna_IN = Riga

    End Function
    Private Function Torna_WT(k As Double) As String

        Dim Riga As String = ""

        ' Codes 1 to 4 map to one letter each. Any other code, including 0, gives "X".
        Select Case CInt(k)
            Case Is = 1
                Riga = "P"
            Case Is = 2
                Riga = "K"
            Case Is = 3
                Riga = "E"
            Case Is = 4
                Riga = "N"

            Case Else
                Riga = "X"
        End Select

        Torna_WT = Riga

    End Function
    Private Function Torna_HT(k As Double) As String

        Dim Riga As String = ""

        ' Codes 1 to 3 map to "U", "S" and "T", and any other code gives "X".
        Select Case CInt(k)
            Case Is = 1
                Riga = "U"
            Case Is = 2
                Riga = "S"
            Case Is = 3
                Riga = "T"
            Case Else
                Riga = "X"
        End Select

        Torna_HT = Riga

    End Function


End Module
