' Reads a comma-separated instrument file line by line and fills the shared Libretto survey book
' with stations, their observations and, optionally, coordinate points. The first field of each
' line picks the record type: "A" opens a new station, "F"/"G" add a measured point to the latest
' station, and "C" adds an orientation reading to it. StazRil and Inquadr hold the last used index
' of LibStaz and LibXYZ, and Cont holds the last observation index of the current station, reset
' on every "A". The function returns True when at least one station or coordinate point was
' stored, and False on a read error or an empty result.
Option Strict Off
Option Explicit On

Imports Language.Lingue.ModGlobalTranslate

Partial Public Class ThImport
    Inherits System.Windows.Forms.Form

    Private Function Importa_Foif_RTS_300(ByVal FileStrum As String) As Boolean
        Dim NomeLibr As String
        Dim StazRil As Short
        Dim StazTrigIt As Short
        Dim StazTrigCol As Short
        Dim PuntiAllIt As Short
        Dim Cont As Short
        Dim Inquadr As Short
        Dim TestoLetto As String

        Dim EstremiLett As Boolean

        ' Every counter starts at zero and is incremented before use, so index 0 of each array
        ' stays as the empty slot and the first real record lands at index 1.
        StazRil = 0 : StazTrigIt = 0 : StazTrigCol = 0 : PuntiAllIt = 0 : Inquadr = 0

        ' Shrinking every list to a single element clears data left from any earlier import before
        ' this file is read.
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)
        ' Fallback title, kept only if the file has no lines at all.
        NomeLibr = "Foif RTS serie 300"
        EstremiLett = False

        Dim objReader As New System.IO.StreamReader(FileStrum, GetFileEncoding(FileStrum))
        Try
            Do While Not objReader.EndOfStream
                TestoLetto = objReader.ReadLine()
                estrai(",", TestoLetto, 15)
                ' Only the first line's leading field becomes the title, but that line is still
                ' processed by the Select Case below like any other.
                If EstremiLett = False Then
                    NomeLibr = StrEstr(0)
                    EstremiLett = True
                End If
                ' Upper-casing makes "a" and "A" equivalent; lines whose first field matches no
                ' case are skipped silently.
                Select Case StrEstr(0).ToUpper
                    Case = "A"
                        StazRil = StazRil + 1
                        Cont = 0
                        ' Growing LibStaz by one and resetting NomePtoRil to a single element
                        ' gives the new station an empty observation list whose slot 0 stays
                        ' unused, matching Cont = 0.
                        ReDim Preserve Libretto.LibStaz(StazRil)
                        ReDim Preserve Libretto.LibStaz(StazRil).NomePtoRil(Cont)
                        Libretto.LibStaz(StazRil).NomeStaz = StrEstr(1).Trim.ToUpper
                        ' Val returns 0 for empty or non-numeric text, so a missing height is
                        ' stored as 0 rather than raising an error.
                        Libretto.LibStaz(StazRil).HStaz = Val(StrEstr(5))
                        If Trim(StrEstr(13)) = "" Then
                            StrEstr(13) = "stazione"
                        End If
                        Libretto.LibStaz(StazRil).DescrStaz = StrEstr(13)
                        ' With OpAgg1 checked the station is also copied into LibXYZ, reading y
                        ' from field 2, x from field 3 and z from field 4.
                        If OpAgg1.Checked Then
                            'Aggiunta Punto Stazione alla spalletta XYZ per pulire DB ed evitare poi di controllarne l'esistenza o meno
                            Inquadr = Inquadr + 1
                            ReDim Preserve Libretto.LibXYZ(Inquadr)
                            Libretto.LibXYZ(Inquadr).NomePtoRil = StrEstr(1).Trim.ToUpper
                            Libretto.LibXYZ(Inquadr).PosPtoRil.y = Val(StrEstr(2))
                            Libretto.LibXYZ(Inquadr).PosPtoRil.x = Val(StrEstr(3))
                            Libretto.LibXYZ(Inquadr).PosPtoRil.z = Val(StrEstr(4))
                            Libretto.LibXYZ(Inquadr).DescrPtoRil = StrEstr(13).Trim
                            Libretto.LibXYZ(Inquadr).CodePtoRil = StrEstr(13).Trim.ToUpper
                        End If
                    Case = "F", "G"
                        Cont = Cont + 1
                        ' All seven parallel arrays are resized to the same length so that index
                        ' Cont refers to the same observation in each of them.
                        ReDim Preserve Libretto.LibStaz(StazRil).NomePtoRil(Cont)
                        ReDim Preserve Libretto.LibStaz(StazRil).AzimPtoRil(Cont)
                        ReDim Preserve Libretto.LibStaz(StazRil).ZenPtoRil(Cont)
                        ReDim Preserve Libretto.LibStaz(StazRil).HPrPtoRil(Cont)
                        ReDim Preserve Libretto.LibStaz(StazRil).DistPtoRil(Cont)
                        ReDim Preserve Libretto.LibStaz(StazRil).DescrPtoRil(Cont)
                        ReDim Preserve Libretto.LibStaz(StazRil).CodePtoRil(Cont)
                        ' A blank point name becomes "non_valido" so the stored name is never
                        ' empty.
                        If StrEstr(1).Trim = "" Then
                            StrEstr(1) = "non_valido"
                        End If
                        Libretto.LibStaz(StazRil).NomePtoRil(Cont) = StrEstr(1).Trim.ToUpper
                        Libretto.LibStaz(StazRil).HPrPtoRil(Cont) = Val(StrEstr(7))
                        ' Only an exactly empty field 19 becomes "nn"; a field holding just spaces
                        ' stays and is trimmed to an empty description.
                        If StrEstr(19) = "" Then
                            StrEstr(19) = "nn"
                        End If
                        Libretto.LibStaz(StazRil).DescrPtoRil(Cont) = StrEstr(19).Trim
                        Libretto.LibStaz(StazRil).CodePtoRil(Cont) = StrEstr(19).Trim.ToUpper
                        Libretto.LibStaz(StazRil).DistPtoRil(Cont) = Val(StrEstr(5))
                        Libretto.LibStaz(StazRil).AzimPtoRil(Cont) = Val(StrEstr(2))
                        Libretto.LibStaz(StazRil).AzimPtoRil(Cont) = Libretto.LibStaz(StazRil).AzimPtoRil(Cont) / 6480
                        Libretto.LibStaz(StazRil).ZenPtoRil(Cont) = Val(StrEstr(3))
                        Libretto.LibStaz(StazRil).ZenPtoRil(Cont) = Libretto.LibStaz(StazRil).ZenPtoRil(Cont) / 6480

                        ' Point coordinates come from fields 8, 9 and 10, mapped to y, x and z in
                        ' that order.
                        If OpAgg1.Checked Then
                            'Aggiunta Punto Rilievo alla spalletta XYZ per pulire DB ed evitare poi di controllarne l'esistenza o meno
                            Inquadr = Inquadr + 1
                            ReDim Preserve Libretto.LibXYZ(Inquadr)
                            Libretto.LibXYZ(Inquadr).NomePtoRil = StrEstr(1).Trim.ToUpper
                            Libretto.LibXYZ(Inquadr).PosPtoRil.y = Val(StrEstr(8))
                            Libretto.LibXYZ(Inquadr).PosPtoRil.x = Val(StrEstr(9))
                            Libretto.LibXYZ(Inquadr).PosPtoRil.z = Val(StrEstr(10))
                            Libretto.LibXYZ(Inquadr).DescrPtoRil = StrEstr(19)
                            Libretto.LibXYZ(Inquadr).CodePtoRil = StrEstr(19).ToUpper
                        End If
                    ' Orientation rows share the observation arrays with measured points but get a
                    ' fixed description and the code "NN", ignoring any description field.
                    Case = "C" 'orientamento
                        Cont = Cont + 1
                        ReDim Preserve Libretto.LibStaz(StazRil).NomePtoRil(Cont)
                        ReDim Preserve Libretto.LibStaz(StazRil).AzimPtoRil(Cont)
                        ReDim Preserve Libretto.LibStaz(StazRil).ZenPtoRil(Cont)
                        ReDim Preserve Libretto.LibStaz(StazRil).HPrPtoRil(Cont)
                        ReDim Preserve Libretto.LibStaz(StazRil).DistPtoRil(Cont)
                        ReDim Preserve Libretto.LibStaz(StazRil).DescrPtoRil(Cont)
                        ReDim Preserve Libretto.LibStaz(StazRil).CodePtoRil(Cont)
                        If StrEstr(1).Trim = "" Then
                            StrEstr(1) = "non_valido"
                        End If

                        Libretto.LibStaz(StazRil).NomePtoRil(Cont) = StrEstr(1).Trim.ToUpper
                        Libretto.LibStaz(StazRil).HPrPtoRil(Cont) = Val(StrEstr(7))

                        Libretto.LibStaz(StazRil).DescrPtoRil(Cont) = "Orientamento"
                        Libretto.LibStaz(StazRil).CodePtoRil(Cont) = "NN"

                        Libretto.LibStaz(StazRil).DistPtoRil(Cont) = Val(StrEstr(5))
                        Libretto.LibStaz(StazRil).AzimPtoRil(Cont) = Val(StrEstr(2))
                        Libretto.LibStaz(StazRil).AzimPtoRil(Cont) = Libretto.LibStaz(StazRil).AzimPtoRil(Cont) / 6480
                        Libretto.LibStaz(StazRil).ZenPtoRil(Cont) = Val(StrEstr(3))
                        Libretto.LibStaz(StazRil).ZenPtoRil(Cont) = Libretto.LibStaz(StazRil).ZenPtoRil(Cont) / 6480
                End Select
            Loop

        Catch ex As Exception
            ' On any exception, records stored before the failure stay in Libretto, while the
            ' title, notes and timestamp below are not set.
            MessageBox.Show(TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Importa_Foif_RTS_300 = False
            objReader.Close()
            Exit Function
        End Try

        ' Header data is written only after the whole file has been read without error.
        Libretto.Titolo = NomeLibr
        Libretto.Annotazioni = "Importazione Foif RTS serie 300"
        ' The timestamp is day/month/year with a 24-hour hours:minutes time.
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")
        objReader.Close()
        objReader.Dispose()

        ' StazTrigIt, StazTrigCol and PuntiAllIt are not changed while reading, so the outcome
        ' depends on whether any "A" row or, with OpAgg1 checked, any coordinate point was stored.
        If StazRil = 0 And
            StazTrigIt = 0 And
            StazTrigCol = 0 And
            PuntiAllIt = 0 And
            Inquadr = 0 Then

            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Importa_Foif_RTS_300 = False
        Else
            Importa_Foif_RTS_300 = True
        End If
    End Function

End Class
