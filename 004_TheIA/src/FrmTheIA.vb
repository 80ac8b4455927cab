' Holds the designer-managed part of the main form class: a Dispose override that releases the
' designer component container, toolbar buttons and a label declared WithEvents, and the private
' state the rest of the form works with. That state covers a GMap overlay, paired Bitmap and
' Graphics buffers, screen coordinates with minimum and maximum bounds, zoom values, and lists of
' ImgRilievo and PuntoRilievo items. No field is initialised here, so each starts at its type's
' default (Nothing, 0 or False).
Imports GMap.NET
Imports GMap.NET.Projections
Imports GMap.NET.WindowsForms
Imports GMap.NET.WindowsForms.Markers
Imports System.Math
Imports System.Web
Imports System.Windows.Forms.ListView

Imports TheIA.Ocr
Imports TheIA.Utility

Imports TheIA.TheiaSDK

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmTheIA
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally makes the base Form disposal run even if disposing the component container
        ' throws.
        Try
            ' When disposing is False the call comes from finalization, so managed components are
            ' left untouched; components stays Nothing if the designer created none.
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
    ''' WithEvents lets Handles clauses elsewhere in the partial class bind to these controls'
    ''' events.
    ''' </summary>
    Friend WithEvents BtnExpGrid As ToolStripButton
    Friend WithEvents BtnExpMappa As ToolStripButton
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents BtnAnalisiIperdet As ToolStripButton
    Friend WithEvents BtnAnalisiImg As ToolStripButton
    Friend WithEvents LblTitLib As Label

#Region "Private Decl"
    Private _theiaManager As TheiaManager

    Private KGoog As String
    Private KBing As String
    Private ThpTempDir As String

    Private TitLib As String

    Private OverlayPunti As GMap.NET.WindowsForms.GMapOverlay

    Private OnLoading As Boolean

    Private BufferBitmapImg As Bitmap
    Private BufferGraphicImg As Graphics
    Private BufferBmpTmp As Bitmap
    Private BufferGrTmp As Graphics

    Private PicX As Integer
    Private PicY As Integer
    Private FattScr As Single
    Private FattZoom As Int16

    Private MinPicX As Single
    Private MinPicY As Single
    Private MaxPicX As Single
    Private MaxPicY As Single

    Private MinPicX_din As Single
    Private MinPicY_din As Single
    Private MaxPicX_din As Single
    Private MaxPicY_din As Single

    Private PZoom As PointF

    Private WZCenterX As Single
    Private WZCenterY As Single

    Private IndexSel As Integer
    Private PanDin As Boolean

    Private VarCmdP As String

    Private ImageListRil As List(Of ImgRilievo)
    Private PointListRil As List(Of PuntoRilievo)

    Private Interrompi As Boolean

    Private FormatoCoordinate As Int16

    Private snapshotViewer As SnapshotViewerForm
    Private tooltipTemp As ToolTip
    Private CursorTrash As Cursor

#End Region

End Class
