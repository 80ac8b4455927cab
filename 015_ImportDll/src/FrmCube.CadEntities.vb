' Cleans up the shared EntCAD entity array and writes it to a text file, and also offers a small
' number-formatting helper. MemorizzaFileCAD drops blank vertices and calls the two reordering
' routines, which put arc and polyline vertices into the order recorded in OrdineVertici. It then
' splits multi-arc entries into three-point entities appended to the array, and marks entities
' with too few vertices as Tipo 0. Those marked entities are skipped when the count and the
' records are written. The loops in MemorizzaFileCAD and the two reordering routines start at 1,
' so entities and vertices use index 1 and up and slot 0 is left out.
Partial Public Class FrmCube
    Inherits Form

#Region "Strutture"

#Region "Struttura entità CAD"
#End Region
#End Region

#Region "Conversione"

    ''' <summary>
    ''' Rewrites FileCAD completely, while EntCAD is changed in place, so a second call works on the
    ''' already cleaned and split data.
    ''' </summary>
    Private Sub MemorizzaFileCAD(ByVal FileCAD As String)
        Dim i As Integer
        Dim j As Short
        Dim k As Short
        Dim MaxCad As Int32
        Dim nVertTemp As Short
        Dim Temp() As String
        Dim OrdTemp() As Integer
        Dim NumVert As Short

        MaxCad = EntCAD.GetUpperBound(0)


        ' MaxCad grows as split arcs are appended, but this For reads its bound once, so appended
        ' entities are never revisited by the cleanup below, though they are still counted and
        ' written later.
        For i = 1 To MaxCad
            nVertTemp = 0
            ReDim Temp(EntCAD(i).Numv)
            ' Temp and OrdTemp get Numv+1 slots so the kept vertices can use slots 1 to Numv as
            ' ListPoint does.
            ReDim OrdTemp(EntCAD(i).Numv)
            For j = 1 To EntCAD(i).Numv
                ' Drops null or blank vertices while keeping their order. ListPoint and
                ' OrdineVertici are only rebuilt when at least one vertex was removed.
                If Not IsNothing(EntCAD(i).ListPoint(j)) AndAlso EntCAD(i).ListPoint(j).Trim <> "" Then
                    nVertTemp = nVertTemp + 1
                    Temp(nVertTemp) = EntCAD(i).ListPoint(j)
                    OrdTemp(nVertTemp) = EntCAD(i).OrdineVertici(j)
                End If
            Next

            If nVertTemp <> EntCAD(i).Numv Then
                ReDim EntCAD(i).ListPoint(nVertTemp)
                ' The ReDim zeroes every slot, which the ranking loop below uses as its starting
                ' count; for example, kept orders 4, 1, 7 become 1, 0, 2.
                ReDim EntCAD(i).OrdineVertici(nVertTemp)
                EntCAD(i).Numv = nVertTemp
                NumVert = nVertTemp
                For j = 1 To NumVert
                    EntCAD(i).ListPoint(j) = Temp(j)
                    ' A kept vertex's slot becomes its rank among the kept ones, so the slots
                    ' of the dropped vertices leave no gap.
                    For k = 1 To NumVert
                        If OrdTemp(k) < OrdTemp(j) Then EntCAD(i).OrdineVertici(j) += 1
                    Next
                Next
            End If
            'Sistemazione ordine vertici
            Select Case EntCAD(i).Tipo
                ' Types 1, 3, 51 and 52 need two vertices, 53 and 4 need three, and 10 needs one;
                ' a failing entity gets Tipo 0, which only keeps it out of the file and leaves it
                ' in the array.
                Case 1
                    If EntCAD(i).Numv < 2 Then EntCAD(i).Tipo = 0
                Case 3
                    If EntCAD(i).Numv < 2 Then EntCAD(i).Tipo = 0
                Case 4
                    ' Reordering runs before the count checks, so the first three vertices kept
                    ' below are the first three in recorded order.
                    Call SistemaOrdineVerticiArchi(i)

                    If EntCAD(i).Numv < 3 Then
                        EntCAD(i).Tipo = 0
                    ElseIf EntCAD(i).Numv > 3 Then
                        ' Lists of 6, 9, 12 or 15 vertices are taken as consecutive arcs of three
                        ' points, and each further triple becomes a new entity based on this one
                        ' and appended to EntCAD. For example, Numv 9 adds two entities holding
                        ' vertices 4 to 6 and 7 to 9. Any other count above 3 just loses the
                        ' vertices past the third.
                        Select Case EntCAD(i).Numv
                            Case 6
                                MaxCad = MaxCad + 1
                                ReDim Preserve EntCAD(MaxCad)

                                EntCAD(MaxCad) = EntCAD(i)
                                EntCAD(MaxCad).Numv = 3
                                ReDim EntCAD(MaxCad).ListPoint(3)
                                For k = 1 To 3
                                    EntCAD(MaxCad).ListPoint(k) = EntCAD(i).ListPoint(3 + k)
                                Next
                            Case 9
                                MaxCad = MaxCad + 1
                                ReDim Preserve EntCAD(MaxCad)

                                EntCAD(MaxCad) = EntCAD(i)
                                EntCAD(MaxCad).Numv = 3
                                ReDim EntCAD(MaxCad).ListPoint(3)
                                For k = 1 To 3
                                    EntCAD(MaxCad).ListPoint(k) = EntCAD(i).ListPoint(3 + k)
                                Next

                                MaxCad = MaxCad + 1
                                ReDim Preserve EntCAD(MaxCad)

                                EntCAD(MaxCad) = EntCAD(i)
                                EntCAD(MaxCad).Numv = 3
                                ReDim EntCAD(MaxCad).ListPoint(3)
                                For k = 1 To 3
                                    EntCAD(MaxCad).ListPoint(k) = EntCAD(i).ListPoint(6 + k)
                                Next
                            Case 12
                                MaxCad = MaxCad + 1
                                ReDim Preserve EntCAD(MaxCad)

                                EntCAD(MaxCad) = EntCAD(i)
                                EntCAD(MaxCad).Numv = 3
                                ReDim EntCAD(MaxCad).ListPoint(3)
                                For k = 1 To 3
                                    EntCAD(MaxCad).ListPoint(k) = EntCAD(i).ListPoint(3 + k)
                                Next

                                MaxCad = MaxCad + 1
                                ReDim Preserve EntCAD(MaxCad)

                                EntCAD(MaxCad) = EntCAD(i)
                                EntCAD(MaxCad).Numv = 3
                                ReDim EntCAD(MaxCad).ListPoint(3)
                                For k = 1 To 3
                                    EntCAD(MaxCad).ListPoint(k) = EntCAD(i).ListPoint(6 + k)
                                Next

                                MaxCad = MaxCad + 1
                                ReDim Preserve EntCAD(MaxCad)

                                EntCAD(MaxCad) = EntCAD(i)
                                EntCAD(MaxCad).Numv = 3
                                ReDim EntCAD(MaxCad).ListPoint(3)
                                For k = 1 To 3
                                    EntCAD(MaxCad).ListPoint(k) = EntCAD(i).ListPoint(9 + k)
                                Next
                            Case 15
                                MaxCad = MaxCad + 1
                                ReDim Preserve EntCAD(MaxCad)

                                EntCAD(MaxCad) = EntCAD(i)
                                EntCAD(MaxCad).Numv = 3
                                ReDim EntCAD(MaxCad).ListPoint(3)
                                For k = 1 To 3
                                    EntCAD(MaxCad).ListPoint(k) = EntCAD(i).ListPoint(3 + k)
                                Next

                                MaxCad = MaxCad + 1
                                ReDim Preserve EntCAD(MaxCad)

                                EntCAD(MaxCad) = EntCAD(i)
                                EntCAD(MaxCad).Numv = 3
                                ReDim EntCAD(MaxCad).ListPoint(3)
                                For k = 1 To 3
                                    EntCAD(MaxCad).ListPoint(k) = EntCAD(i).ListPoint(6 + k)
                                Next

                                MaxCad = MaxCad + 1
                                ReDim Preserve EntCAD(MaxCad)

                                EntCAD(MaxCad) = EntCAD(i)
                                EntCAD(MaxCad).Numv = 3
                                ReDim EntCAD(MaxCad).ListPoint(3)
                                For k = 1 To 3
                                    EntCAD(MaxCad).ListPoint(k) = EntCAD(i).ListPoint(9 + k)
                                Next

                                MaxCad = MaxCad + 1
                                ReDim Preserve EntCAD(MaxCad)

                                EntCAD(MaxCad) = EntCAD(i)
                                EntCAD(MaxCad).Numv = 3
                                ReDim EntCAD(MaxCad).ListPoint(3)
                                For k = 1 To 3
                                    EntCAD(MaxCad).ListPoint(k) = EntCAD(i).ListPoint(12 + k)
                                Next
                        End Select

                        ' The source entity keeps only its first arc; ReDim Preserve cuts
                        ' ListPoint to slots 0 to 3, while OrdineVertici keeps its old size.
                        EntCAD(i).Numv = 3
                        ReDim Preserve EntCAD(i).ListPoint(3)
                    End If
                Case 8
                    Call SistemaOrdineVerticiPolilinee(i)
                    ' A polyline left with two vertices is written as type 1, the type that needs
                    ' exactly that many above.
                    If EntCAD(i).Numv = 2 Then
                        EntCAD(i).Tipo = 1
                    End If
                    If EntCAD(i).Numv < 2 Then EntCAD(i).Tipo = 0
                Case 10
                    If EntCAD(i).Numv = 0 Then EntCAD(i).Tipo = 0
                Case 51
                    If EntCAD(i).Numv < 2 Then EntCAD(i).Tipo = 0
                Case 52
                    If EntCAD(i).Numv < 2 Then EntCAD(i).Tipo = 0
                Case 53
                    If EntCAD(i).Numv < 3 Then EntCAD(i).Tipo = 0
            End Select
        Next

        ' Counted over the whole grown array with the same Tipo test as the writing loop, so the
        ' first line of the file matches the number of records that follow, appended arcs
        ' included.
        Dim NumeroCadValidi As Integer = 0
        For i = 1 To EntCAD.GetUpperBound(0)
            If EntCAD(i).Tipo <> 0 Then NumeroCadValidi = NumeroCadValidi + 1
        Next

        ' Overwrites any existing file, using the system's default code page.
        Using w As New IO.StreamWriter(FileCAD, False, System.Text.Encoding.Default)
            w.WriteLine(NumeroCadValidi.ToString.Trim)

            For i = 1 To EntCAD.GetUpperBound(0)
                If EntCAD(i).Tipo <> 0 Then
                    ' One header line per entity starts with "ec", and its fields are separated by
                    ' Chr(1). Dato1 and Dato2 have commas turned into dots, so a comma-decimal
                    ' culture still writes a dot. Numv tells a reader how many vertex lines
                    ' follow, one ListPoint string per line.
                    w.WriteLine("ec" & Chr(1) & EntCAD(i).Tipo.ToString.Trim & Chr(1) & EntCAD(i).idEnt & Chr(1) & EntCAD(i).Layer & Chr(1) & EntCAD(i).Stri & Chr(1) & EntCAD(i).Colore.ToString.Trim & Chr(1) & EntCAD(i).TipoLinea.ToString.Trim & Chr(1) & EntCAD(i).Flag.ToString.Trim & Chr(1) & EntCAD(i).Dato1.ToString.Trim.Replace(",", ".") & Chr(1) & EntCAD(i).Dato2.ToString.Trim.Replace(",", ".") & Chr(1) & EntCAD(i).Numv.ToString.Trim & Chr(1) & EntCAD(i).LayerColor.ToString.Trim & Chr(1) & EntCAD(i).LayerTipoLin.ToString.Trim)
                    For j = 1 To EntCAD(i).Numv
                        w.WriteLine(EntCAD(i).ListPoint(j))
                    Next
                End If
            Next

            w.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Moves each vertex to slot OrdineVertici+1, reading the zero-based order as a one-based slot;
    ''' points A, B, C with orders 2, 0, 1 come out as B, C, A. Any order outside 0 to Numv-1 exits
    ''' at once and leaves ListPoint untouched. Array.Copy writes Numv+1 elements including slot 0,
    ''' so ListPoint needs at least that many slots.
    ''' </summary>
    Private Sub SistemaOrdineVerticiArchi(ByVal idxC As Integer)
        Dim ListTemp(EntCAD(idxC).Numv) As String
        With EntCAD(idxC)
            For w As Integer = 1 To .Numv
                If ((.OrdineVertici(w) >= .Numv) Or (.OrdineVertici(w) < 0)) Then Exit Sub
                ListTemp(.OrdineVertici(w) + 1) = .ListPoint(w)
            Next
        End With
        Array.Copy(ListTemp, EntCAD(idxC).ListPoint, ListTemp.Length)
    End Sub

    ''' <summary>
    ''' Places vertices exactly as the arc routine does, then reverses slots 1 to Numv; with orders
    ''' 2, 0, 1 for A, B, C the result is A, C, B.
    ''' </summary>
    Private Sub SistemaOrdineVerticiPolilinee(ByVal idxC As Integer)
        Dim ListTemp(EntCAD(idxC).Numv) As String
        With EntCAD(idxC)
            For w As Integer = 1 To .Numv
                If ((.OrdineVertici(w) >= .Numv) Or (.OrdineVertici(w) < 0)) Then Exit Sub
                ListTemp(.OrdineVertici(w) + 1) = .ListPoint(w)
            Next
        End With
        ' Starting at index 1 keeps the unused slot 0 out of the reversal.
        Array.Reverse(ListTemp, 1, ListTemp.Length - 1)
        Array.Copy(ListTemp, EntCAD(idxC).ListPoint, ListTemp.Length)
    End Sub

    ''' <summary>
    ''' Formats MyValue with the Format pattern MyDecimal, turns commas into dots, and right-pads
    ''' with spaces up to Campo characters. Campo 0, or a string already that long, comes back
    ''' unpadded and uncut. For example, 3.5 with "0.00" gives "3,50" under a comma-decimal culture,
    ''' then "3.50", and "3.50  " with Campo 6.
    ''' </summary>
    Private Function MyOutFormat(ByVal MyValue As Object, ByVal MyDecimal As String, Optional ByVal Campo As Integer = 0) As String
        Dim MyTestString As String
        MyTestString = Format(MyValue, MyDecimal)
        MyTestString = MyTestString.Replace(",", ".")

        If Campo <> 0 Then
            If MyTestString.Length < Campo Then
                Return MyTestString & Space(Campo - MyTestString.Length)
            End If
        End If

        Return MyTestString
    End Function
#End Region
End Class
