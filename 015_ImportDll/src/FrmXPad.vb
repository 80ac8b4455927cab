' Windows Forms class FrmXPad that releases its designer components on disposal and keeps private
' arrays of CAD entities, strings and media file entries.
Imports MediaDevices
Imports NorbeRix
Imports ConfigLib

Imports Newtonsoft.Json
Imports System.Data.SQLite

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmXPad
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Components are released only on explicit disposal, not when disposing is False.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Runs in Finally so the base cleanup still happens if releasing components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form

    Private Libretto As LibrettoMisureTot
    Private EntCAD() As EntitaCAD
    Private StrEstr() As String
    Private ListLavoriXPad() As MediaFileInfo
    Private striLingua As String

End Class
