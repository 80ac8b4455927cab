' Reads a comma-separated survey file, one record per line, into the shared Libretto structure,
' which is cleared first. A letter in the first field picks the record kind. A C line opens a
' station, and the E, D and L lines after it add readings to that station. B lines, and the
' station lines themselves, can also go to the separate coordinate list LibXYZ when OpAgg1 is
' checked. The function returns True when at least one station or coordinate point was stored.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.Math
Imports System.DBNull
Imports System.IO
Imports Palmari.FileSystem
Imports System
Imports MediaDevices
Imports System.Text
Imports Parsers
Imports Newtonsoft.Json
Imports ThCollection
Imports System.Windows.Forms
Imports System.Data.SQLite
Imports Language.Lingue
Imports System.ComponentModel
Imports ConfigLib
Imports NorbeRix
Imports EvreRia.EvreRia

Partial Public Class ThImport
    Inherits System.Windows.Forms.Form

#Region " WinForm Designer "

#End Region

    ''' <summary>
    ''' The returned Boolean tells the caller whether Libretto now holds usable data. On False, a
    ''' message box has already been shown.
    ''' </summary>
    Private Function Importa_Foif_RTS_100(FileStrum As String) As Boolean
        Dim NomeLib As String
        Dim J, X, Y, Z, contaStz, contaMan As Short
        Dim RecStrum As String
        Dim PrimaRigaLetta As Boolean = False
        Dim Il1 As StreamReader

        Dim codeFile As Encoding

        ' The reader is opened with whatever encoding GetFileEncoding returns for this file, so
        ' accented descriptions are decoded as that helper decides.
        codeFile = GetFileEncoding(FileStrum)

        contaStz = 0
        contaMan = 0

        ' Every list is cut back to the single slot 0. Because contaStz and contaMan start at 0
        ' and are raised before each use, real entries start at index 1 and slot 0 is never filled
        ' here.
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)

        ' This default title is kept only if the file has no lines. Otherwise the first field of
        ' the first line replaces it.
        NomeLib = "Foif RTS serie 100"
        Il1 = New StreamReader(FileStrum, codeFile)
        Try
            Do While Not (Il1.EndOfStream)
                RecStrum = Il1.ReadLine()
                ' Each line is passed to estrai with the comma separator, and the fields are then
                ' read from StrEstr by index.
                estrai(",", RecStrum, 15)

                ' The title comes from field 0 of the first line, whatever kind of record that
                ' line is.
                If Not PrimaRigaLetta Then
                    NomeLib = StrEstr(0)
                    PrimaRigaLetta = True
                End If

                ' The record letter is compared in upper case, so "c" and "C" are treated the
                ' same. Lines with any other letter are skipped.
                Select Case StrEstr(0).ToUpper
                    Case "C" ' stazionamento



                        ' With Short counters, going past 32767 stations raises an overflow, which
                        ' the Catch below reports as an import error.
                        contaStz = contaStz + 1

                        ' J counts the readings of the current station and restarts at 0 for each
                        ' C line. Readings therefore fill index 1 onward, and slot 0 of NomePtoRil
                        ' stays empty.
                        J = 0
                        ReDim Preserve Libretto.LibStaz(contaStz)
                        ReDim Preserve Libretto.LibStaz(contaStz).NomePtoRil(J)


                        Libretto.LibStaz(contaStz).NomeStaz = StrEstr(1).Trim.ToUpper
                        Libretto.LibStaz(contaStz).HStaz = Val(StrEstr(5))

                        ' A blank description becomes "stazione". When the station is also copied
                        ' below, its code becomes "STAZIONE".
                        If Trim(StrEstr(6)) = "" Then
                            StrEstr(6) = "stazione"
                        End If

                        Libretto.LibStaz(contaStz).DescrStaz = StrEstr(6)



                        ' When OpAgg1 is checked, the station's own coordinates are also stored as
                        ' a point in LibXYZ.
                        If OpAgg1.Checked Then
                            contaMan = contaMan + 1

                            ReDim Preserve Libretto.LibXYZ(contaMan)


                            Libretto.LibXYZ(contaMan).NomePtoRil = StrEstr(1).Trim.ToUpper
                            ' Field 2 goes to y and field 3 goes to x, so the file gives the
                            ' second coordinate before the first.
                            Libretto.LibXYZ(contaMan).PosPtoRil.y = Val(StrEstr(2))
                            Libretto.LibXYZ(contaMan).PosPtoRil.x = Val(StrEstr(3))
                            Libretto.LibXYZ(contaMan).PosPtoRil.z = Val(StrEstr(4))
                            Libretto.LibXYZ(contaMan).DescrPtoRil = StrEstr(6).Trim
                            Libretto.LibXYZ(contaMan).CodePtoRil = StrEstr(6).Trim.ToUpper
                        End If

                    Case "E" ' misura media su stazioni dello stesso cavalletto

                        ' E, D and L lines all add a reading to the station opened by the latest C
                        ' line. Every parallel array is grown to the same length J, so one index
                        ' addresses one reading across all seven arrays.
                        J = J + 1

                        ReDim Preserve Libretto.LibStaz(contaStz).NomePtoRil(J)
                        ReDim Preserve Libretto.LibStaz(contaStz).AzimPtoRil(J)
                        ReDim Preserve Libretto.LibStaz(contaStz).ZenPtoRil(J)
                        ReDim Preserve Libretto.LibStaz(contaStz).HPrPtoRil(J)
                        ReDim Preserve Libretto.LibStaz(contaStz).DistPtoRil(J)
                        ReDim Preserve Libretto.LibStaz(contaStz).DescrPtoRil(J)
                        ReDim Preserve Libretto.LibStaz(contaStz).CodePtoRil(J)

                        ' A blank point name is stored as "NON_VALIDO" after the ToUpper below.
                        If StrEstr(1).Trim = "" Then
                            StrEstr(1) = "non_valido"
                        End If

                        Libretto.LibStaz(contaStz).NomePtoRil(J) = StrEstr(1).Trim.ToUpper
                        Libretto.LibStaz(contaStz).HPrPtoRil(J) = Val(StrEstr(4))

                        ' Only an exactly empty field is replaced. A field of spaces passes this
                        ' test and is stored as an empty string after Trim.
                        If StrEstr(5) = "" Then
                            StrEstr(5) = "nn"
                        End If

                        Libretto.LibStaz(contaStz).DescrPtoRil(J) = StrEstr(5).Trim
                        Libretto.LibStaz(contaStz).CodePtoRil(J) = StrEstr(5).Trim.ToUpper
                        Libretto.LibStaz(contaStz).DistPtoRil(J) = Val(StrEstr(6))
                        Libretto.LibStaz(contaStz).AzimPtoRil(J) = Val(StrEstr(2))
                        ' The raw angle is divided by 6480. For example, a raw value of 648000 is
                        ' stored as 100. Val gives 0 for non-numeric text, so a bad field gives an
                        ' angle of 0.
                        Libretto.LibStaz(contaStz).AzimPtoRil(J) = Libretto.LibStaz(contaStz).AzimPtoRil(J) / 6480
                        Libretto.LibStaz(contaStz).ZenPtoRil(J) = Val(StrEstr(3))
                        Libretto.LibStaz(contaStz).ZenPtoRil(J) = Libretto.LibStaz(contaStz).ZenPtoRil(J) / 6480

                    Case "D" ' battuta su terreno

                        J = J + 1

                        ReDim Preserve Libretto.LibStaz(contaStz).NomePtoRil(J)
                        ReDim Preserve Libretto.LibStaz(contaStz).AzimPtoRil(J)
                        ReDim Preserve Libretto.LibStaz(contaStz).ZenPtoRil(J)
                        ReDim Preserve Libretto.LibStaz(contaStz).HPrPtoRil(J)
                        ReDim Preserve Libretto.LibStaz(contaStz).DistPtoRil(J)
                        ReDim Preserve Libretto.LibStaz(contaStz).DescrPtoRil(J)
                        ReDim Preserve Libretto.LibStaz(contaStz).CodePtoRil(J)

                        If StrEstr(1).Trim = "" Then
                            StrEstr(1) = "non_valido"
                        End If

                        Libretto.LibStaz(contaStz).NomePtoRil(J) = StrEstr(1).Trim.ToUpper
                        Libretto.LibStaz(contaStz).HPrPtoRil(J) = Val(StrEstr(4))

                        If StrEstr(5) = "" Then
                            StrEstr(5) = "nn"
                        End If

                        Libretto.LibStaz(contaStz).DescrPtoRil(J) = StrEstr(5).Trim
                        Libretto.LibStaz(contaStz).CodePtoRil(J) = StrEstr(5).Trim.ToUpper
                        ' A D reading has the same fields as an E reading, but no distance is
                        ' taken from the file. The distance is always stored as 0.
                        Libretto.LibStaz(contaStz).DistPtoRil(J) = 0
                        Libretto.LibStaz(contaStz).AzimPtoRil(J) = Val(StrEstr(2))
                        Libretto.LibStaz(contaStz).AzimPtoRil(J) = Libretto.LibStaz(contaStz).AzimPtoRil(J) / 6480
                        Libretto.LibStaz(contaStz).ZenPtoRil(J) = Val(StrEstr(3))
                        Libretto.LibStaz(contaStz).ZenPtoRil(J) = Libretto.LibStaz(contaStz).ZenPtoRil(J) / 6480
                    Case "B" ' ingombro
                        ' B lines are stored only when OpAgg1 is checked. Otherwise they are read
                        ' and dropped.
                        If OpAgg1.Checked Then
                            contaMan = contaMan + 1

                            ReDim Preserve Libretto.LibXYZ(contaMan)


                            Libretto.LibXYZ(contaMan).NomePtoRil = StrEstr(1).Trim.ToUpper
                            Libretto.LibXYZ(contaMan).PosPtoRil.y = Val(StrEstr(2))
                            Libretto.LibXYZ(contaMan).PosPtoRil.x = Val(StrEstr(3))
                            Libretto.LibXYZ(contaMan).PosPtoRil.z = Val(StrEstr(4))
                            ' Unlike the station branch, this description is not trimmed, so
                            ' surrounding spaces from the file are kept in both the description
                            ' and the code.
                            Libretto.LibXYZ(contaMan).DescrPtoRil = StrEstr(6)
                            Libretto.LibXYZ(contaMan).CodePtoRil = StrEstr(6).ToUpper

                        End If

                    ' L readings take the azimuth from field 5 and the height from field 6. The
                    ' description, code, distance and zenith are fixed values.
                    Case "L" ' distanza ed azimut facoltativi
                        J = J + 1

                        ReDim Preserve Libretto.LibStaz(contaStz).NomePtoRil(J)
                        ReDim Preserve Libretto.LibStaz(contaStz).AzimPtoRil(J)
                        ReDim Preserve Libretto.LibStaz(contaStz).ZenPtoRil(J)
                        ReDim Preserve Libretto.LibStaz(contaStz).HPrPtoRil(J)
                        ReDim Preserve Libretto.LibStaz(contaStz).DistPtoRil(J)
                        ReDim Preserve Libretto.LibStaz(contaStz).DescrPtoRil(J)
                        ReDim Preserve Libretto.LibStaz(contaStz).CodePtoRil(J)

                        If StrEstr(1).Trim = "" Then
                            StrEstr(1) = "non_valido"
                        End If

                        Libretto.LibStaz(contaStz).NomePtoRil(J) = StrEstr(1).Trim.ToUpper
                        Libretto.LibStaz(contaStz).HPrPtoRil(J) = Val(StrEstr(6))
                        Libretto.LibStaz(contaStz).DescrPtoRil(J) = "Orientamento"
                        Libretto.LibStaz(contaStz).CodePtoRil(J) = "NN"
                        Libretto.LibStaz(contaStz).DistPtoRil(J) = 0
                        Libretto.LibStaz(contaStz).AzimPtoRil(J) = Val(StrEstr(5))
                        Libretto.LibStaz(contaStz).AzimPtoRil(J) = Libretto.LibStaz(contaStz).AzimPtoRil(J) / 6480
                        ' The zenith is set to a fixed 100 in the same stored scale as the divided
                        ' E and D angles, not read from the file.
                        Libretto.LibStaz(contaStz).ZenPtoRil(J) = 100

                End Select
            Loop
        Catch ex As Exception
            ' On any exception, the reader is closed and False is returned. Libretto keeps
            ' whatever was filled before the failure, and the title, notes and timestamp below are
            ' not set.
            MessageBox.Show(ModGlobalTranslate.TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & ex.Message, ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)

            Il1.Close()
            Return False
        End Try
        ' The header fields are set only after the whole file has been read without error. DataOra
        ' records the import time as day/month/year hours:minutes.
        Libretto.Titolo = NomeLib
        Libretto.Annotazioni = "Importazione Foif RTS serie 100"
        Libretto.DataOra = Format(Now(), "dd/MM/yyyy HH:mm")
        Il1.Close()
        Il1.Dispose()

        ' The import is treated as failed only when no station and no coordinate point were
        ' counted. A file that has only E, D or L lines falls into this case too, because no C
        ' line ever raised contaStz.
        If contaStz = 0 And X = 0 And Y = 0 And Z = 0 And contaMan = 0 Then
            MessageBox.Show(ModGlobalTranslate.TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), ModGlobalTranslate.TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        Else
            Return True
        End If

    End Function


End Class
