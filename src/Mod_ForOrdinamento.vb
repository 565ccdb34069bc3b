''' <summary>
''' moduleo di ordinamento di array.
''' </summary>
''' <remarks></remarks>
Module Mod_ForOrdinamento
    ''' <summary>
    ''' struttura dati che contiene coppia valore/indice
    ''' </summary>
    ''' <remarks></remarks>
    Public Structure VALORIORDINATI
        ''' <summary>
        ''' indice associato 
        ''' </summary>
        ''' <remarks></remarks>
        Dim Indice As Integer
        ''' <summary>
        ''' valore da ordinare
        ''' </summary>
        ''' <remarks></remarks>
        Dim Valore As Double
        Dim ValoreStr As String
    End Structure

    ''' <summary>
    ''' overload di CreaOrdine che opera su valori numeric
    ''' </summary>
    ''' <param name="dOut"></param>
    ''' <param name="IndiceCampo"></param>
    ''' <param name="NumRis"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreaOrdine(ByVal dOut(,) As Double, ByVal IndiceCampo As Integer, ByVal NumRis As Integer) As VALORIORDINATI()
        ' Insertion sort over the first NumRis rows of column IndiceCampo. It returns the row
        ' indexes in ascending order of value. Each new value goes before the first stored value
        ' that is greater or equal, so among equal values the later row comes first. With NumRis =
        ' 0 the loop never runs and the result is Nothing.
        Try
            Dim ValoriOrd() As VALORIORDINATI = Nothing
            For indice = 0 To NumRis - 1
                Dim val As Double = dOut(indice, IndiceCampo)
                If ValoriOrd Is Nothing Then
                    ReDim Preserve ValoriOrd(0)
                    ValoriOrd(0).Indice = indice
                    ValoriOrd(0).Valore = val
                Else
                    Dim Trovato As Boolean = False
                    For ii = 0 To UBound(ValoriOrd)
                        If val <= ValoriOrd(ii).Valore Then
                            ' ReDim Preserve below allocates a new array, so VO keeps the old
                            ' order and the shift reads from it without overwriting itself.
                            ' Example: stored 2, 5, 9 and a new 5 found at ii = 1 gives 2, 5
                            ' (new), 5, 9.
                            Dim VO() As VALORIORDINATI = ValoriOrd
                            ReDim Preserve ValoriOrd(UBound(ValoriOrd) + 1)
                            For n = 0 To UBound(ValoriOrd)
                                If n < ii Then
                                    ValoriOrd(n).Indice = VO(n).Indice
                                    ValoriOrd(n).Valore = VO(n).Valore
                                End If
                                If n = ii Then
                                    ValoriOrd(n).Indice = indice
                                    ValoriOrd(n).Valore = val
                                End If
                                If n > ii Then
                                    ValoriOrd(n).Indice = VO(n - 1).Indice
                                    ValoriOrd(n).Valore = VO(n - 1).Valore
                                End If
                            Next
                            Trovato = True
                            Exit For
                        End If
                    Next
                    ' No stored value is greater or equal, so this is the largest so far and goes
                    ' at the end.
                    If Trovato = False Then
                        ReDim Preserve ValoriOrd(UBound(ValoriOrd) + 1)
                        ValoriOrd(UBound(ValoriOrd)).Indice = indice
                        ValoriOrd(UBound(ValoriOrd)).Valore = val
                    End If
                End If
            Next
            Return ValoriOrd
        Catch ex As Exception
            ' Any failure, such as IndiceCampo beyond the columns of dOut, shows the message and
            ' returns Nothing.
            MsgBox(Err.Description)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' overload di CreaOrdine che opera su valori string
    ''' </summary>
    ''' <param name="sOut"></param>
    ''' <param name="IndiceCampo"></param>
    ''' <param name="NumRis"></param>
    ''' <returns></returns>
    ''' <remarks>Field da indicizzare come stringhe</remarks>
    Private Function CreaOrdine(ByVal sOut(,) As String, ByVal IndiceCampo As Integer, ByVal NumRis As Integer) As VALORIORDINATI()
        ' Same insertion as the numeric overload, done on ValoreStr. The string comparison follows
        ' the project's Option Compare setting.
        Try
            Dim ValoriOrd() As VALORIORDINATI = Nothing
            For indice = 0 To NumRis - 1
                Dim val As String = sOut(indice, IndiceCampo)
                If ValoriOrd Is Nothing Then
                    ReDim Preserve ValoriOrd(0)
                    ValoriOrd(0).Indice = indice
                    ValoriOrd(0).ValoreStr = val
                Else
                    Dim Trovato As Boolean = False
                    For ii = 0 To UBound(ValoriOrd)
                        If val <= ValoriOrd(ii).ValoreStr Then
                            Dim VO() As VALORIORDINATI = ValoriOrd
                            ReDim Preserve ValoriOrd(UBound(ValoriOrd) + 1)
                            For n = 0 To UBound(ValoriOrd)
                                If n < ii Then
                                    ValoriOrd(n).Indice = VO(n).Indice
                                    ValoriOrd(n).ValoreStr = VO(n).ValoreStr
                                End If
                                If n = ii Then
                                    ValoriOrd(n).Indice = indice
                                    ValoriOrd(n).ValoreStr = val
                                End If
                                If n > ii Then
                                    ValoriOrd(n).Indice = VO(n - 1).Indice
                                    ValoriOrd(n).ValoreStr = VO(n - 1).ValoreStr
                                End If
                            Next
                            Trovato = True
                            Exit For
                        End If
                    Next
                    If Trovato = False Then
                        ReDim Preserve ValoriOrd(UBound(ValoriOrd) + 1)
                        ValoriOrd(UBound(ValoriOrd)).Indice = indice
                        ValoriOrd(UBound(ValoriOrd)).ValoreStr = val
                    End If
                End If
            Next
            Return ValoriOrd
        Catch ex As Exception
            MsgBox(Err.Description)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' funzione di oridinamento array di stringhe su un campo che le contiene
    ''' </summary>
    ''' <param name="dOut(,)"></param>
    ''' <param name="sOut(,)"></param>
    ''' <param name="IndiceCampo">indice colonna che va ordinata</param>
    ''' <param name="NumRis"></param>
    ''' <param name="RisultatiUtili">numero risultati trovati</param>
    ''' <param name="CampoDaOrdinareStringa">se true i valori da ordinare sono stringhe e cerca in sOut</param>
    ''' <remarks>
    ''' data la Data Source di una select i cmapi double si ordinano con dOut mentre quelli stringa si ordinano su sOut
    ''' per cui se si vuole ordinaer un campo stringa cambiare CampoDaOrdinareStringa a true
    ''' </remarks>
    Public Sub Ordina(ByRef dOut(,) As Double, _
                               ByRef sOut(,) As String, _
                               ByVal IndiceCampo As Integer, _
                               ByVal NumRis As Integer, _
                               ByRef RisultatiUtili As Integer, _
                               Optional ByVal CampoDaOrdinareStringa As Boolean = False _
                               )

        ' Both tables are reordered with the same index list, so each row of dOut stays paired
        ' with its row of sOut whichever table supplied the key.
        Try
            Dim RisultatiDouble As Integer = 100
            Dim RisultatiString As Integer = 6
            ' Stays NumRis unless the write-back loop below stops at its cap.
            RisultatiUtili = NumRis
            ' With no rows there is nothing to order, and CreaOrdine would return Nothing.
            If NumRis = 0 Then Exit Sub
            Dim VOCreati() As VALORIORDINATI = Nothing
            Dim tembufDoubl(,) As Double
            Dim tembufStr(,) As String
            If CampoDaOrdinareStringa = True Then
                VOCreati = CreaOrdine(sOut, IndiceCampo, NumRis)
            Else
                VOCreati = CreaOrdine(dOut, IndiceCampo, NumRis)
            End If
            ' Columns 0 to 100 of dOut and 0 to 6 of sOut are copied. Both tables therefore need
            ' at least NumRis rows and those column counts, otherwise the copy fails into the
            ' message.
            ReDim tembufDoubl(NumRis - 1, RisultatiDouble)
            For indx = 0 To NumRis - 1
                For indice = 0 To RisultatiDouble
                    tembufDoubl(indx, indice) = dOut(indx, indice)
                Next
            Next
            ReDim tembufStr(NumRis - 1, RisultatiString)
            For indx = 0 To NumRis - 1
                For indice = 0 To RisultatiString
                    tembufStr(indx, indice) = sOut(indx, indice)
                Next
            Next
            ' Rows are written back from the copies, not in place, because a source row may
            ' already have been overwritten.
            For iii = 0 To UBound(VOCreati)
                For indice = 0 To RisultatiDouble
                    dOut(iii, indice) = tembufDoubl(VOCreati(iii).Indice, indice)
                Next
                For indice = 0 To RisultatiString
                    sOut(iii, indice) = tembufStr(VOCreati(iii).Indice, indice)
                Next
                ' Writing stops after row 100. Example: NumRis = 150 sorts rows 0 to 100, sets
                ' RisultatiUtili to 100, and rows 101 to 149 keep their previous content.
                If iii > 99 Then
                    RisultatiUtili = iii
                    Exit For
                End If

            Next
        Catch ex As Exception
            MsgBox(Err.Description)
        End Try
    End Sub
    ''' <summary>
    ''' assegna l codice paese in base a impostazioni sistema
    ''' </summary>
    ''' <param name="CodAHRI"></param>
    ''' <remarks>codice numerico paese in base a COD_FOR_AHRI e impostazione paese windows</remarks>
    Public Sub AssettaCoutry(ByRef CodAHRI As Integer)
        Try
            ' Starts from 0, so a missing key or a failed registry read, whose error is ignored,
            ' leaves no country code.
            CodAHRI = 0
            Dim Ki As String = "Control Panel\International"
            Dim Kv As String = "iCountry"
            Dim valiCountry As Object = My.Computer.Registry.GetValue("HKEY_CURRENT_USER" & "\" & Ki, Kv, Nothing)
            Ki = "Control Panel\International\Geo"
            Kv = "Nation"
            Dim valCodiCountry As Object = My.Computer.Registry.GetValue("HKEY_CURRENT_USER" & "\" & Ki, Kv, Nothing)
            ' Either value being present is enough to call TornaCodCountry. A missing one arrives
            ' as Nothing and matches no pair.
            If valiCountry IsNot Nothing Or valCodiCountry IsNot Nothing Then
                CodAHRI = TornaCodCountry(valiCountry, valCodiCountry)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' data sigla e codiceGeo torna il codice paese per query ADHORI
    ''' e quindi il codice del produrttore
    ''' </summary>
    ''' <param name="StriCountry"></param>
    ''' <param name="strIdePosGeo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function TornaCodCountry(ByVal StriCountry As String, ByVal strIdePosGeo As String) As Integer
        ' Returns COD_FOR_AHRI only when both strings match one of the two pairs exactly. Every
        ' other combination, Nothing included, gives 0.
        Dim CodAHRICountry As Integer = 0
        If StriCountry = "1" AndAlso strIdePosGeo = "244" Then
            CodAHRICountry = COD_FOR_AHRI
        End If
        If StriCountry = "2" AndAlso strIdePosGeo = "39" Then
            CodAHRICountry = COD_FOR_AHRI
        End If
        Return CodAHRICountry
    End Function
End Module
