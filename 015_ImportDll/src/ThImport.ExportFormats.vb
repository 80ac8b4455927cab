' Writes the points held in ListOut to a text file in one of several surveying-instrument exchange
' layouts, with one function per layout. Each function opens the target path with a StreamWriter
' that overwrites any existing file and may write header lines. It then walks ListOut in order,
' splits each comma-separated entry with estrai into the shared StrEstr array, and rebuilds the
' entry as one or more output records. In most layouts OpInvertXY swaps fields 1 and 2 on output
' and OpDescr decides whether field 4 is written, while OpAgg1 changes the scale factor or adds
' GPS lines in some layouts. The class-level counter nrf is set at the start and raised as records
' are written, and what it counts differs by layout.
Imports System.IO
Imports System.Text
Partial Public Class ThImport
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Writes a job header and then one "08KI" record per ListOut entry, 84 characters long when
    ''' every field fits its 16-character column (4 + 16 × 5). It returns False after showing a
    ''' warning, without creating the file, when the job name box is empty, and returns True
    ''' otherwise.
    ''' </summary>
    Private Function Esporta_Sokkia_SDR33(FileStrum As String) As Boolean

        Dim stri As String, stri2 As String
        Dim idx As Short
        Dim Stringa As String

        ' The job name is trimmed and cut to 16 characters because the 10NM record gives it a
        ' 16-character column. For example, "Rilievo" (7 characters) is followed by 9 spaces and
        ' then "121111".
        Stringa = TxtNomeJob.Text.Trim
        If Stringa = "" Then
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Inserire il nome del lavoro", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        If Stringa.Length > 16 Then
            Stringa = Stringa.Substring(0, 16)
        End If


        ' The file is opened only after the job name has been validated, so a rejected call leaves
        ' any existing file untouched.
        Using writerStrum As StreamWriter = New StreamWriter(FileStrum, False, Encoding.Default)
            writerStrum.WriteLine("00NMSDR33 V04-04.02     00-000-00 00:00 211111")
            writerStrum.WriteLine("10NM" & Stringa & Space(16 - Len(Stringa)) & "121111")
            ' Starting at 2 accounts for the two header lines, so after the loop nrf equals the
            ' number of lines in the file (2 + entries).
            nrf = 2
            For idx = 1 To ListOut.Items.Count
                stri = ListOut.Items.Item(idx - 1).ToString
                ' estrai fills StrEstr from the comma-separated entry, and indexes 0 to 4 are read
                ' below, so each entry is expected to carry five fields.
                estrai(",", stri, 5)
                ' The description is forced to exactly 16 characters, by truncating or
                ' right-padding it. When OpDescr is unchecked it becomes 16 blanks, so the record
                ' keeps the same length either way.
                If StrEstr(4).Length > 16 Then
                    StrEstr(4) = StrEstr(4).Substring(0, 16)
                Else
                    StrEstr(4) = StrEstr(4) & Space(16 - Len(StrEstr(4)))
                End If
                If Not OpDescr.Checked Then
                    StrEstr(4) = Space(16)
                End If

                If Not OpInvertXY.Checked Then
                    ' The identifier is right-aligned in 16 columns, and the coordinates are
                    ' left-aligned in 16 each. For example, "12" becomes 14 spaces then "12", and
                    ' "100.5" becomes "100.5" plus 11 spaces. The description is written in lower
                    ' case.
                    stri = "08KI" & Space(16 - Len(StrEstr(0))) & StrEstr(0)
                    stri2 = StrEstr(1) & Space(16 - Len(StrEstr(1)))
                    stri = stri & stri2
                    stri2 = StrEstr(2) & Space(16 - Len(StrEstr(2)))
                    stri = stri & stri2
                    stri2 = StrEstr(3) & Space(16 - Len(StrEstr(3)))
                    stri = stri & stri2
                    stri = stri & StrEstr(4).ToLower
                Else
                    ' Same record with fields 1 and 2 exchanged: field 2 fills the first
                    ' coordinate column and field 1 the second, while field 3 stays third.
                    stri = "08KI" & Space(16 - Len(StrEstr(0))) & StrEstr(0)
                    stri2 = StrEstr(2) & Space(16 - Len(StrEstr(2))) 'X
                    stri = stri & stri2

                    stri2 = StrEstr(1) & Space(16 - Len(StrEstr(1)))
                    stri = stri & stri2

                    stri2 = StrEstr(3) & Space(16 - Len(StrEstr(3)))
                    stri = stri & stri2
                    stri = stri & StrEstr(4).ToLower
                End If
                writerStrum.WriteLine(stri)
                nrf = nrf + 1
            Next idx
        End Using
        Return True

    End Function

    ''' <summary>
    ''' Same flow as the SDR33 export but with a different header and narrower columns. Each record
    ''' is "08KI", a 4-character identifier, three 10-character coordinates and a 16-character
    ''' description, 54 characters in all. It returns False on an empty job name.
    ''' </summary>
    Private Function Esporta_Sokkia_SDR2x(FileStrum As String) As Boolean

        Dim stri As String, stri2 As String
        Dim idx As Short
        Dim Stringa As String

        Stringa = TxtNomeJob.Text.Trim
        If Stringa = "" Then
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Inserire il nome del lavoro", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        If Stringa.Length > 16 Then
            Stringa = Stringa.Substring(0, 16)
        End If


        Using writerStrum As StreamWriter = New StreamWriter(FileStrum, False, Encoding.Default)
            writerStrum.WriteLine("00EDSDR2x     V04                       211111")
            writerStrum.WriteLine("10NM" & Stringa & Space(16 - Len(Stringa)) & "121111")
            nrf = 2
            For idx = 1 To ListOut.Items.Count
                stri = ListOut.Items.Item(idx - 1).ToString
                estrai(",", stri, 5)
                ' Each field is cut to its column width before padding: the identifier to 4 and
                ' the coordinates to 10. Truncation keeps the leftmost characters, so "123456"
                ' becomes "1234" and "1234567.8901" becomes "1234567.89".
                If StrEstr(0).Length > 4 Then
                    StrEstr(0) = StrEstr(0).Substring(0, 4)
                End If
                If StrEstr(1).Length > 10 Then
                    StrEstr(1) = StrEstr(1).Substring(0, 10)
                End If
                If StrEstr(2).Length > 10 Then
                    StrEstr(2) = StrEstr(2).Substring(0, 10)
                End If
                If StrEstr(3).Length > 10 Then
                    StrEstr(3) = StrEstr(3).Substring(0, 10)
                End If

                If StrEstr(4).Length > 16 Then
                    StrEstr(4) = StrEstr(4).Substring(0, 16)
                Else
                    StrEstr(4) = StrEstr(4) & Space(16 - Len(StrEstr(4)))
                End If
                If Not OpDescr.Checked Then
                    StrEstr(4) = Space(16)
                End If

                If Not OpInvertXY.Checked Then
                    ' The identifier is right-aligned in 4 columns, so "7" becomes three spaces
                    ' followed by "7".
                    stri = "08KI" & Space(4 - Len(StrEstr(0))) & StrEstr(0)
                    stri2 = StrEstr(1) & Space(10 - Len(StrEstr(1)))
                    stri = stri & stri2
                    stri2 = StrEstr(2) & Space(10 - Len(StrEstr(2)))
                    stri = stri & stri2
                    stri2 = StrEstr(3) & Space(10 - Len(StrEstr(3)))
                    stri = stri & stri2
                    stri = stri & StrEstr(4).ToLower
                Else
                    stri = "08KI" & Space(4 - Len(StrEstr(0))) & StrEstr(0)
                    stri2 = StrEstr(2) & Space(10 - Len(StrEstr(2))) 'X
                    stri = stri & stri2

                    stri2 = StrEstr(1) & Space(10 - Len(StrEstr(1)))
                    stri = stri & stri2

                    stri2 = StrEstr(3) & Space(10 - Len(StrEstr(3)))
                    stri = stri & stri2
                    stri = stri & StrEstr(4).ToLower
                End If
                writerStrum.WriteLine(stri)
                ' nrf started at 2 for the headers, so it again ends at 2 + entries.
                nrf = nrf + 1
            Next idx
        End Using
        Return True

    End Function

    ''' <summary>
    ''' Writes one GSI record per entry with no header, built from 8-character data words. OpAgg1
    ''' picks the factor handed to NumberForLeica: 1000 when unchecked and 10000000 when checked.
    ''' nrf starts at 0 and counts records.
    ''' </summary>
    Private Function Esporta_LeicaGSI8(FileStrum As String) As Boolean

        Dim stri As String
        Dim strix As String
        Dim idx As Integer
        Dim Ifatt As Integer
        Dim idxB As Short


        ' idxB is the running record number, starting at 1, that fills the 4-character block after
        ' "11".
        idxB = 0
        nrf = 0
        If Not OpAgg1.Checked Then
            Ifatt = 1000
        Else
            Ifatt = 10000000
        End If

        Using writerStrum As StreamWriter = New StreamWriter(FileStrum, False, Encoding.Default)
            For idx = 1 To ListOut.Items.Count
                stri = ListOut.Items.Item(idx - 1).ToString
                estrai(",", stri, 5)
                idxB = idxB + 1

                ' The identifier is forced to exactly 8 characters: a longer one keeps its first
                ' 8, and a shorter one is left-padded with zeros, so "A12" becomes "00000A12". The
                ' description goes through the same step, so "PALO" becomes "0000PALO".
                If Len(StrEstr(0)) >= 8 Then
                    StrEstr(0) = Strings.Left(StrEstr(0), 8)
                Else
                    StrEstr(0) = New String("0"c, 8 - Len(StrEstr(0))) & StrEstr(0)
                End If

                If Len(StrEstr(4)) >= 8 Then
                    StrEstr(4) = Strings.Left(StrEstr(4), 8)
                Else
                    StrEstr(4) = New String("0"c, 8 - Len(StrEstr(4))) & StrEstr(4)
                End If

                ' Str gives a leading space for non-negative numbers, hence the Trim. Padding then
                ' turns 7 into "0007" and 123 into "0123". From 10000 on only the first four
                ' digits remain, so 12345 and 1234 both give "1234".
                strix = Trim(Str(idxB))
                If Len(strix) >= 4 Then
                    strix = Strings.Left(strix, 4)
                Else
                    strix = New String("0"c, 4 - Len(strix)) & strix
                End If

                StrEstr(1) = NumberForLeica(StrEstr(1), Ifatt) '"1000": divisore per passare dalla scala in mm a quella in m
                StrEstr(2) = NumberForLeica(StrEstr(2), Ifatt)
                StrEstr(3) = NumberForLeica(StrEstr(3), Ifatt)

                ' WordForLeica receives the value already scaled by NumberForLeica and fits it to
                ' the 8-character word width.
                StrEstr(1) = WordForLeica(StrEstr(1), 8)
                StrEstr(2) = WordForLeica(StrEstr(2), 8)
                StrEstr(3) = WordForLeica(StrEstr(3), 8)

                ' The record is "11", the number, "+" and the identifier, then words 81, 82 and 83
                ' each introduced by "..40". Word 71 with the description is added only when
                ' OpDescr is checked. For record 7 of point "A12", the line starts
                ' "110007+00000A12 81..40". Under OpInvertXY, field 2 goes in word 81 and field 1
                ' in word 82, while word 83 always carries field 3.
                If Not OpInvertXY.Checked Then
                    If OpDescr.Checked Then
                        stri = "11" & strix & "+" & StrEstr(0) & " 81..40" & StrEstr(1) & " 82..40" & StrEstr(2) & " 83..40" & StrEstr(3) & " 71....+" & StrEstr(4)
                    Else
                        stri = "11" & strix & "+" & StrEstr(0) & " 81..40" & StrEstr(1) & " 82..40" & StrEstr(2) & " 83..40" & StrEstr(3)
                    End If
                Else
                    If OpDescr.Checked Then
                        stri = "11" & strix & "+" & StrEstr(0) & " 81..40" & StrEstr(2) & " 82..40" & StrEstr(1) & " 83..40" & StrEstr(3) & " 71....+" & StrEstr(4)
                    Else
                        stri = "11" & strix & "+" & StrEstr(0) & " 81..40" & StrEstr(2) & " 82..40" & StrEstr(1) & " 83..40" & StrEstr(3)
                    End If
                End If

                writerStrum.WriteLine(stri)
                nrf = nrf + 1
            Next idx
        End Using
        Return True

    End Function

    ''' <summary>
    ''' Same as the GSI8 export but with 16-character words and a leading "*" on each record. OpAgg1
    ''' again selects factor 1000 or 10000000, and nrf counts records from 0.
    ''' </summary>
    Private Function Esporta_LeicaGSI16(FileStrum As String) As Boolean

        Dim stri As String
        Dim strix As String
        Dim idx As Integer
        Dim Ifatt As Integer
        Dim idxB As Short
        Dim StrInt As Boolean


        idxB = 0
        nrf = 0
        If Not OpAgg1.Checked Then
            Ifatt = 1000
            StrInt = False
        Else
            Ifatt = 10000000
            StrInt = True
        End If
        Using writerStrum As StreamWriter = New StreamWriter(FileStrum, False, Encoding.Default)
            For idx = 1 To ListOut.Items.Count
                stri = ListOut.Items.Item(idx - 1).ToString
                estrai(",", stri, 5)
                idxB = idxB + 1

                ' Sixteen-character zero padding, so "A12" becomes thirteen zeros followed by
                ' "A12". The description gets the same treatment.
                If Len(StrEstr(0)) >= 16 Then
                    StrEstr(0) = Strings.Left(StrEstr(0), 16)
                Else
                    StrEstr(0) = New String("0"c, 16 - Len(StrEstr(0))) & StrEstr(0)
                End If

                If Len(StrEstr(4)) >= 16 Then
                    StrEstr(4) = Strings.Left(StrEstr(4), 16)
                Else
                    StrEstr(4) = New String("0"c, 16 - Len(StrEstr(4))) & StrEstr(4)
                End If


                strix = Trim(Str(idxB))
                If Len(strix) >= 4 Then
                    strix = Strings.Left(strix, 4)
                Else
                    strix = New String("0"c, 4 - Len(strix)) & strix
                End If


                StrEstr(1) = NumberForLeica(StrEstr(1), Ifatt) '"1000": divisore per passare dalla scala in mm a quella in m
                StrEstr(2) = NumberForLeica(StrEstr(2), Ifatt)
                StrEstr(3) = NumberForLeica(StrEstr(3), Ifatt)

                StrEstr(1) = WordForLeica(StrEstr(1), 16)
                StrEstr(2) = WordForLeica(StrEstr(2), 16)
                StrEstr(3) = WordForLeica(StrEstr(3), 16)
                ' Both branches yield "*11", so here OpAgg1 changes only the factor set above.
                If StrInt Then
                    stri = "*11"
                Else
                    stri = "*11"
                End If

                If Not OpInvertXY.Checked Then
                    If OpDescr.Checked Then
                        stri = stri & strix & "+" & StrEstr(0) & " 81..40" & StrEstr(1) & " 82..40" & StrEstr(2) & " 83..40" & StrEstr(3) & " 71....+" & StrEstr(4)
                    Else
                        stri = stri & strix & "+" & StrEstr(0) & " 81..40" & StrEstr(1) & " 82..40" & StrEstr(2) & " 83..40" & StrEstr(3)
                    End If
                Else
                    If OpDescr.Checked Then
                        stri = stri & strix & "+" & StrEstr(0) & " 81..40" & StrEstr(2) & " 82..40" & StrEstr(1) & " 83..40" & StrEstr(3) & " 71....+" & StrEstr(4)
                    Else
                        stri = stri & strix & "+" & StrEstr(0) & " 81..40" & StrEstr(2) & " 82..40" & StrEstr(1) & " 83..40" & StrEstr(3)
                    End If
                End If


                writerStrum.WriteLine(stri)
                nrf = nrf + 1
            Next idx
        End Using
        Return True

    End Function

    ''' <summary>
    ''' A GSI16 variant that always uses factor 1000, without consulting OpAgg1. It puts "..10"
    ''' after the word codes instead of "..40", places word 71 with the description right after the
    ''' identifier rather than at the end, and ends each record with a space.
    ''' </summary>
    Private Function Esporta_SandingGSI16(FileStrum As String) As Boolean

        Dim stri As String
        Dim strix As String
        Dim idx As Integer
        Dim Ifatt As Integer
        Dim idxB As Short
        Dim StrInt As Boolean

        idxB = 0
        nrf = 0
        Ifatt = 1000
        StrInt = False

        Using writerStrum As StreamWriter = New StreamWriter(FileStrum, False, Encoding.Default)
            For idx = 1 To ListOut.Items.Count
                stri = ListOut.Items.Item(idx - 1).ToString
                estrai(",", stri, 5)
                idxB = idxB + 1

                If Len(StrEstr(0)) >= 16 Then
                    StrEstr(0) = Strings.Left(StrEstr(0), 16)
                Else
                    StrEstr(0) = New String("0"c, 16 - Len(StrEstr(0))) & StrEstr(0)
                End If

                If Len(StrEstr(4)) >= 16 Then
                    StrEstr(4) = Strings.Left(StrEstr(4), 16)
                Else
                    StrEstr(4) = New String("0"c, 16 - Len(StrEstr(4))) & StrEstr(4)
                End If


                strix = Trim(Str(idxB))
                If Len(strix) >= 4 Then
                    strix = Strings.Left(strix, 4)
                Else
                    strix = New String("0"c, 4 - Len(strix)) & strix
                End If

                StrEstr(1) = NumberForLeica(StrEstr(1), Ifatt) '"1000": divisore per passare dalla scala in mm a quella in m
                StrEstr(2) = NumberForLeica(StrEstr(2), Ifatt)
                StrEstr(3) = NumberForLeica(StrEstr(3), Ifatt)


                StrEstr(1) = WordForLeica(StrEstr(1), 16)
                StrEstr(2) = WordForLeica(StrEstr(2), 16)
                StrEstr(3) = WordForLeica(StrEstr(3), 16)
                If StrInt Then
                    stri = "*11"
                Else
                    stri = "*11"
                End If

                ' For record 3 of point "P5" with OpDescr checked, the line starts "*110003+" then
                ' the zero-padded identifier, then " 71....+" and the zero-padded description,
                ' before the coordinate words.
                If Not OpInvertXY.Checked Then
                    If OpDescr.Checked Then
                        stri = stri & strix & "+" & StrEstr(0) & " 71....+" & StrEstr(4) & " 81..10" & StrEstr(1) & " 82..10" & StrEstr(2) & " 83..10" & StrEstr(3) & " "
                    Else
                        stri = stri & strix & "+" & StrEstr(0) & " 81..10" & StrEstr(1) & " 82..10" & StrEstr(2) & " 83..10" & StrEstr(3) & " "
                    End If
                Else
                    If OpDescr.Checked Then
                        stri = stri & strix & "+" & StrEstr(0) & " 71....+" & StrEstr(4) & " 81..10" & StrEstr(2) & " 82..10" & StrEstr(1) & " 83..10" & StrEstr(3) & " "
                    Else
                        stri = stri & strix & "+" & StrEstr(0) & " 81..10" & StrEstr(2) & " 82..10" & StrEstr(1) & " 83..10" & StrEstr(3) & " "
                    End If
                End If


                writerStrum.WriteLine(stri)
                nrf = nrf + 1
            Next idx
        End Using
        Return True

    End Function

    ''' <summary>
    ''' Writes one plain comma-separated record per entry with no header. The identifier is cut to
    ''' 12 characters and the description to 15, and each record ends with a comma. For example:
    ''' "P1,100.0,200.0,5.0,muro,".
    ''' </summary>
    Private Function Esporta_PentaxR100_300(FileStrum As String) As Boolean
        'Pentax serie R100/300

        Dim str As String
        Dim idx As Integer

        nrf = 0
        Using writerStrum As StreamWriter = New StreamWriter(FileStrum, False, Encoding.Default)
            For idx = 1 To ListOut.Items.Count
                str = ListOut.Items.Item(idx - 1).ToString
                estrai(",", str, 5)

                ' Only the identifier and description are limited; the coordinate fields are
                ' copied exactly as they appear in the entry.
                If Len(StrEstr(0)) > 12 Then StrEstr(0) = Strings.Left(StrEstr(0), 12)
                If Len(StrEstr(4)) > 15 Then StrEstr(4) = Strings.Left(StrEstr(4), 15)

                If Not OpInvertXY.Checked Then
                    If OpDescr.Checked Then
                        str = StrEstr(0) & "," & StrEstr(1) & "," & StrEstr(2) & "," & StrEstr(3) & "," & StrEstr(4) & ","
                    Else
                        str = StrEstr(0) & "," & StrEstr(1) & "," & StrEstr(2) & "," & StrEstr(3) & ","
                    End If
                Else
                    If OpDescr.Checked Then
                        str = StrEstr(0) & "," & StrEstr(2) & "," & StrEstr(1) & "," & StrEstr(3) & "," & StrEstr(4) & ","
                    Else
                        str = StrEstr(0) & "," & StrEstr(2) & "," & StrEstr(1) & "," & StrEstr(3) & ","
                    End If
                End If


                writerStrum.WriteLine(str)
                nrf = nrf + 1
            Next idx
        End Using
        Return True

    End Function

    ''' <summary>
    ''' Writes label=value lines: four fixed header lines, then for each point "5=" with the
    ''' identifier, an optional "4=" with the description, "37=" and "38=" with fields 1 and 2
    ''' (swapped under OpInvertXY), and "39=" with field 3. nrf counts every line, headers included,
    ''' so n points give 4 + 5n lines with descriptions and 4 + 4n without.
    ''' </summary>
    Private Function Esporta_GeotronicsGEO(FileStrum As String) As Boolean

        Dim str As String

        nrf = 0
        Using writerStrum As StreamWriter = New StreamWriter(FileStrum, False, Encoding.Default)
            writerStrum.WriteLine("50=Drasanex")
            nrf = nrf + 1
            writerStrum.WriteLine("2=ST.1")
            nrf = nrf + 1

            ' The "3=" value is the constant "0.00", and the header lines carry no data taken from
            ' ListOut.
            writerStrum.WriteLine("3=" & "0.00")
            nrf = nrf + 1
            writerStrum.WriteLine("4=stazione")
            nrf = nrf + 1
            For idx As Integer = 1 To ListOut.Items.Count
                str = ListOut.Items.Item(idx - 1).ToString
                estrai(",", str, 5)
                writerStrum.WriteLine("5=" & StrEstr(0))
                nrf = nrf + 1
                If OpDescr.Checked Then
                    writerStrum.WriteLine("4=" & StrEstr(4))
                    nrf = nrf + 1
                End If
                If Not OpInvertXY.Checked Then
                    writerStrum.WriteLine("37=" & StrEstr(1))
                    nrf = nrf + 1
                    writerStrum.WriteLine("38=" & StrEstr(2))
                    nrf = nrf + 1
                Else
                    writerStrum.WriteLine("37=" & StrEstr(2))
                    nrf = nrf + 1
                    writerStrum.WriteLine("38=" & StrEstr(1))
                    nrf = nrf + 1
                End If
                writerStrum.WriteLine("39=" & StrEstr(3))
                nrf = nrf + 1
            Next idx
        End Using
        Return True

    End Function

    ''' <summary>
    ''' Same label=value layout as the Geotronics export, with two header lines and no description
    ''' lines even when OpDescr is checked. nrf ends at 2 + 4n for n points.
    ''' </summary>
    Private Function Esporta_Trimble3600(FileStrum As String) As Boolean

        Dim str As String

        nrf = 0
        Using writerStrum As StreamWriter = New StreamWriter(FileStrum, False, Encoding.Default)
            writerStrum.WriteLine("15=Drasanex")
            nrf = nrf + 1
            writerStrum.WriteLine("2=ST.1")
            nrf = nrf + 1
            For idx As Integer = 1 To ListOut.Items.Count
                str = ListOut.Items.Item(idx - 1).ToString
                estrai(",", str, 5)
                writerStrum.WriteLine("5=" & StrEstr(0))
                nrf = nrf + 1
                If Not OpInvertXY.Checked Then
                    writerStrum.WriteLine("37=" & StrEstr(1))
                    nrf = nrf + 1
                    writerStrum.WriteLine("38=" & StrEstr(2))
                    nrf = nrf + 1
                Else
                    writerStrum.WriteLine("37=" & StrEstr(2))
                    nrf = nrf + 1
                    writerStrum.WriteLine("38=" & StrEstr(1))
                    nrf = nrf + 1
                End If
                writerStrum.WriteLine("39=" & StrEstr(3))
                nrf = nrf + 1
            Next idx
        End Using
        Return True

    End Function

    ''' <summary>
    ''' The body matches the Pentax R100/300 export: the identifier is cut to 12 characters, the
    ''' description to 15, and the values are comma-separated with a trailing comma.
    ''' </summary>
    Private Function Esporta_NikonRaw(FileStrum As String) As Boolean
        'Nikon TotalStations

        Dim str As String
        Dim idx As Integer

        nrf = 0
        Using writerStrum As StreamWriter = New StreamWriter(FileStrum, False, Encoding.Default)
            For idx = 1 To ListOut.Items.Count
                str = ListOut.Items.Item(idx - 1).ToString
                estrai(",", str, 5)

                If Len(StrEstr(0)) > 12 Then StrEstr(0) = Strings.Left(StrEstr(0), 12)
                If Len(StrEstr(4)) > 15 Then StrEstr(4) = Strings.Left(StrEstr(4), 15)

                If Not OpInvertXY.Checked Then
                    If OpDescr.Checked Then
                        str = StrEstr(0) & "," & StrEstr(1) & "," & StrEstr(2) & "," & StrEstr(3) & "," & StrEstr(4) & ","
                    Else
                        str = StrEstr(0) & "," & StrEstr(1) & "," & StrEstr(2) & "," & StrEstr(3) & ","
                    End If
                Else
                    If OpDescr.Checked Then
                        str = StrEstr(0) & "," & StrEstr(2) & "," & StrEstr(1) & "," & StrEstr(3) & "," & StrEstr(4) & ","
                    Else
                        str = StrEstr(0) & "," & StrEstr(2) & "," & StrEstr(1) & "," & StrEstr(3) & ","
                    End If
                End If


                writerStrum.WriteLine(str)
                nrf = nrf + 1
            Next idx
        End Using
        Return True

    End Function

    ''' <summary>
    ''' Writes one fixed header line, then one "1,4,MG" record per entry holding the identifier,
    ''' description, three coordinates and a placeholder date and time. Without OpDescr the
    ''' description slot is left empty (",,"), so every record keeps the same number of fields. No
    ''' field is truncated here. nrf starts at 1 for the header and ends at 1 + entries.
    ''' </summary>
    Private Function Esporta_NikonMG(FileStrum As String) As Boolean
        'Nikon LC

        Dim Stringa As String
        Dim idx As Short


        Using writerStrum As StreamWriter = New StreamWriter(FileStrum, False, Encoding.Default)
            writerStrum.WriteLine("2,9,  ,NS002,                ")
            nrf = 1
            For idx = 1 To ListOut.Items.Count
                Stringa = ListOut.Items.Item(idx - 1).ToString
                estrai(",", Stringa, 5)
                If Not OpInvertXY.Checked Then
                    If Not OpDescr.Checked Then
                        Stringa = "1,4,MG," & StrEstr(0) & ",," & StrEstr(1) & "," & StrEstr(2) & "," & StrEstr(3) & ",0000-00-00,00:00:00"
                    Else
                        Stringa = "1,4,MG," & StrEstr(0) & "," & StrEstr(4) & "," & StrEstr(1) & "," & StrEstr(2) & "," & StrEstr(3) & ",0000-00-00,00:00:00"
                    End If
                Else
                    If Not OpDescr.Checked Then
                        Stringa = "1,4,MG," & StrEstr(0) & ",," & StrEstr(2) & "," & StrEstr(1) & "," & StrEstr(3) & ",0000-00-00,00:00:00"
                    Else
                        Stringa = "1,4,MG," & StrEstr(0) & "," & StrEstr(4) & "," & StrEstr(2) & "," & StrEstr(1) & "," & StrEstr(3) & ",0000-00-00,00:00:00"
                    End If
                End If


                writerStrum.WriteLine(Stringa)
                nrf = nrf + 1
            Next idx
        End Using
        Return True

    End Function

    ''' <summary>
    ''' Writes a JB header with the job name and the current date and time, a MO line with fixed
    ''' settings, and a "--" note line. Each entry then gives an SP line, or an EP line followed by
    ''' a GS line when its latitude is nonzero and OpAgg1 is checked. OpInvertXY and OpDescr are not
    ''' read here: field 2 always goes under N, field 1 under E, and the description is always
    ''' written.
    ''' </summary>
    Private Function Esporta_FieldGeniusRaw(FileStrum As String) As Boolean

        Dim str As String
        Dim i As Integer
        Dim lat As Double
        Dim lon As Double


        nrf = 0
        Using writerStrum As New StreamWriter(FileStrum, False, Encoding.Default)

            ' Commas and spaces in the job name become underscores because the JB record is
            ' comma-separated, so "Lotto 3, nord" becomes "Lotto_3__nord". An empty name falls
            ' back to the AppName setting, with "Drasanex" as its default.
            Dim nomeJob As String = TxtNomeJob.Text.Trim.Replace(",", "_").Replace(" ", "_")
            If nomeJob = "" Then nomeJob = ConfigLib.ConfigManager.GetSetting("AppName", "Drasanex")

            ' Now is read separately for the date and the time, using the MM-dd-yyyy and HH-mm-ss
            ' patterns.
            writerStrum.WriteLine("JB,NM" & nomeJob & ",DT" & Format(Now, "MM-dd-yyyy") & ",TM" & Format(Now, "HH-mm-ss"))
            writerStrum.WriteLine("MO,AD0,UN1,SF1.00000000,EC0,EO0.0,AU0")
            writerStrum.WriteLine("--" & ConfigLib.ConfigManager.GetSetting("AppName", "Drasanex"))

            For i = 1 To ListOut.Items.Count
                ' Each entry is split into eight fields: fields 5 and 6 hold latitude and
                ' longitude, and field 7 is copied after HT.
                str = ListOut.Items.Item(i - 1).ToString
                ' Val reads an empty or non-numeric latitude field as 0, so such a row is written
                ' as a single SP line.
                estrai(",", str, 8)

                ' Obtener datos GPS
                If Val(StrEstr(5)) <> 0 Then
                    ' Latitude and longitude are multiplied by 180/π, so they are expected in
                    ' radians. For example, 0.7854 becomes about 45 degrees, written with 12
                    ' decimals through MyOutFormat.
                    lat = Val(StrEstr(5))
                    lon = Val(StrEstr(6))
                    ' The EP time stamp is taken from the clock for each point, and the RN, RE,
                    ' RV, DH, DV, GM and CL values are fixed literals.
                    If OpAgg1.Checked Then
                        ' FieldGenius compattato con riga aggiuntiva GPS prima del punto Nord East Elevation
                        str = "EP,TM" & Format(Now, "HH-mm-ss") & ",LA" & MyOutFormat(lat * 180 / Math.PI, "0.000000000000", 0) & ",LN" & MyOutFormat(lon * 180 / Math.PI, "0.000000000000", 0) & ",HT" & StrEstr(7) & ",RN0.05,RE0.05,RV0.05,DH1.5,DV1.5,GM4,CL1"
                        writerStrum.WriteLine(str)
                        ' Commas in the description become underscores so that the trailing "--"
                        ' note cannot add fields to the record.
                        str = "GS,PN" & StrEstr(0) & ",N " & StrEstr(2) & ",E " & StrEstr(1) & ",EL" & StrEstr(3) & ",--" & StrEstr(4).Replace(",", "_")
                        writerStrum.WriteLine(str)
                    Else
                        str = "SP,PN" & StrEstr(0) & ",N " & StrEstr(2) & ",E " & StrEstr(1) & ",EL" & StrEstr(3) & ",--" & StrEstr(4).Replace(",", "_")
                        writerStrum.WriteLine(str)
                    End If
                Else
                    str = "SP,PN" & StrEstr(0) & ",N " & StrEstr(2) & ",E " & StrEstr(1) & ",EL" & StrEstr(3) & ",--" & StrEstr(4).Replace(",", "_")
                    writerStrum.WriteLine(str)
                End If
                ' nrf rises once per entry, even when an EP and a GS line are both written, so it
                ' can be lower than the number of point lines in the file.
                nrf = nrf + 1
            Next

        End Using

        Return True

    End Function


End Class
