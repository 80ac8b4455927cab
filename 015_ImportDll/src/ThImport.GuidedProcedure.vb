' Translates the active import format into a guided-procedure number stored in NumProcGuidata and
' closes the form, or keeps the form open and shows a warning when the format has no guided
' procedure.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.IO
Imports Microsoft.VisualBasic.FileIO
Imports Newtonsoft.Json
Imports MediaDevices
Imports Language.Lingue.ModGlobalTranslate

Partial Public Class ThImport
    Inherits System.Windows.Forms.Form

#Region "Gestione della procedura guidata"
    ''' <summary>
    ''' Matches the exact NomeFormato of ElencoFormati(FormatoAttivo), so several format names can
    ''' share one number, e.g. both SurvX PD variants give 5.
    ''' </summary>
    Private Sub ProceduraGuidataImportazione()

        Select Case ElencoFormati(FormatoAttivo).NomeFormato
            Case "Geomax XPad formato raw", "Leica GeoForce formato raw"
                NumProcGuidata = 1
                ' The number is assigned before Close, so it is already set when the form closes.
                Me.Close()
            Case "Obsato Cube-a file PD"
                NumProcGuidata = 2
                Me.Close()
            Case "Obsato TPS R15 / R1Plus / R2Plus S", "Obsato TPS R25 / R2Plus L", "Obsato TPS R20"
                NumProcGuidata = 3
                Me.Close()
            Case "GEC Software TPad"
                NumProcGuidata = 4
                Me.Close()
            Case "Kolida SurvX file PD", "Ruide SurvX file PD"
                NumProcGuidata = 5
                Me.Close()
            Case "Tersus GNSS controller Nuwa"
                NumProcGuidata = 6
                Me.Close()
            Case "Foif SurPad file PD"
                NumProcGuidata = 7
                Me.Close()
            Case "CHCNAV LandStar file DB"
                NumProcGuidata = 8
                Me.Close()
            ' Any unmatched name, even one differing only in spelling, leaves NumProcGuidata
            ' unchanged; the untranslated format name is appended inside the translated message.
            Case Else
                MessageBox.Show(TradGlob.Traduci("Procedura guidata non supportata per il formato dati configurato (", striLingua, "TabMsg") & ElencoFormati(FormatoAttivo).NomeFormato & ")", TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)

        End Select


    End Sub
#End Region
End Class
