' Designer-side part of a Windows Forms window that releases its components on disposal and
' declares state for a SQLite connection, three map overlays, a marker and an array of
' PuntoArchivio items.
Imports System.Data.SQLite
Imports GMap.NET
Imports GMap.NET.WindowsForms
Imports GMap.NET.WindowsForms.Markers
Imports MappeN


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frm_arch
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally makes MyBase.Dispose run even if disposing the components throws.
        Try
            ' components stays Nothing when the designer added none, and managed objects are
            ' touched only on a disposing call, not during finalization.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' The three coordinate fields start at 0 until assigned.
    ''' </summary>
    Private _coordinateX As Double
    Private _coordinateY As Double
    Private _coordinateZ As Double

    Dim ThpResDir As String
    Dim ThpTempDir As String
    Dim KeyGoog As String
    Dim KeyBing As String
    Dim FileMdb As String

    Dim NoAgg As Boolean
    Dim NomeModif As String
    Dim objconn As SQLiteConnection
    Private OnLoading As Boolean
    Dim PuntiMappa() As PuntoArchivio
    Private OverlayLocalita As GMapOverlay
    Private OverlayPunti As GMapOverlay
    Private OverlaySelezioni As GMapOverlay
    Private MarkerLocalitaCorrente As GMarkerGoogle

End Class
