Imports MappeInternet
Imports System.Math
Imports Language.Language
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices.Marshal
Imports System.Windows.Forms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmEditNuv
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base Dispose run even if disposing the components container
        ' throws, so the form's own handle is still released.
        Try
            ' Components are disposed only when disposing is True. On the finalizer path (False),
            ' other managed objects may already be finalized and must not be touched.
            If disposing AndAlso components IsNot Nothing Then
                ' Disposing the container also disposes every component that was added to it.
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Because these controls are declared WithEvents, any Handles clauses bound to them are
    ''' attached to whatever control the field holds, and assigning a new control to a field moves
    ''' those handlers to it.
    ''' </summary>
    Friend WithEvents LblTrasp As Label
    Friend WithEvents LblMax As Label
    Friend WithEvents LblMin As Label
    Friend WithEvents BarTraspSovr As TrackBar
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents BtnAnnullaSel As ToolStripButton
    Friend WithEvents BtnRipristinaNuv As ToolStripButton
    Friend WithEvents BtnCancSel As ToolStripButton
    Friend WithEvents BtnInvertiSel As ToolStripButton
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents BtnGridOnOff As ToolStripButton
    Friend WithEvents BtnSfondoOnOff As ToolStripButton

    ''' <summary>
    ''' The public arrays are declared without bounds, so they stay Nothing until something assigns
    ''' them. The X and Y bounds are Double, while the Z bounds and the arrays themselves are
    ''' Single.
    ''' </summary>
    Public Nxs() As Single
    Public Nys() As Single
    Public Nzs() As Single
    Public NcolorOrig() As Color
    Public NNump As Integer
    Public NMaxX As Double
    Public NMinX As Double
    Public NMaxY As Double
    Public NMinY As Double
    Public NMaxZ As Single
    Public NMinZ As Single
    ''' <summary>
    ''' Like any String field, this is Nothing until it is set.
    ''' </summary>
    Public FileNewCloud As String

    'Variabili private
    Private NuvOutBG1() As NuvOutGraf
    ''' <summary>
    ''' The fields below form three groups of the same shape, each with a NuvOutGraf array, a Double
    ''' array and a Boolean flag. Every array starts out as Nothing.
    ''' </summary>
    Private DistPtoBG1() As Double
    Private EndBG1 As Boolean

    Private NuvOutBG2() As NuvOutGraf
    Private DistPtoBG2() As Double
    Private EndBG2 As Boolean

    Private NuvOutBG3() As NuvOutGraf
    Private DistPtoBG3() As Double
    Private EndBG3 As Boolean

    Private NOutIntelli As Boolean
    Private QualNuv As Short
    Private NPassoPti As Short
    Private NTipoColor As Short
    Private NPixSize As Short
    Private NuvMultiProc As Boolean
    Private PassoGraf3D As Integer
    Private NPixProsp As Boolean
    Private PFlag() As Byte
    Private NTraspXRay As Short
    Private NColorLayer As Color

    Private OrigVista3DX As Double
    Private OrigVista3DY As Double
    Private OrigVista3DZ As Double
    Private DistPtoVis As Double
    Private FattScreen3D As Double
    Private FinX3D As Short
    Private FinY3D As Short
    Private MinX3D As Double
    Private MinY3D As Double
    Private MaxX3D As Double
    Private MaxY3D As Double
    Private CoPtOss As Co3D
    ''' <summary>
    ''' These angles are Short, the same type as AngVertMem and AngOrizMem further down, so values
    ''' can be copied between the two pairs without any conversion.
    ''' </summary>
    Private AngVert As Short
    Private AngOriz As Short
    Private v_point As Co3D
    Private BufferBitmap3D As Bitmap
    Private BufferGraphic3D As Graphics
    Private PZoom As PointF
    Private AngVertMem As Short
    Private AngOrizMem As Short
    Private minX_din As Double
    Private maxX_din As Double
    Private minY_din As Double
    Private maxY_din As Double
    Private NFattZoom As Short
    ''' <summary>
    ''' Both WZCenterX and WZCenterY are declared as Double on this one line.
    ''' </summary>
    Private WZCenterX, WZCenterY As Double
    Private MouseStop As Boolean
    Private BufferBitmapTemp As Bitmap
    Private BufferGraphicTemp As Graphics
    Private Teta As Double
    Private VarCmdS As Short
    Private VarCmd As String
    Private SelFin As Boolean
    Private SelCircle As Boolean
    Private P1Click As Co2D
    Private P2Click As Co2D
    Private PoliSel() As Co2D
    ''' <summary>
    ''' Nps is a Short, so any count kept in it cannot go above 32767.
    ''' </summary>
    Private Nps As Short
    Private bordo As Short
    Private OnLoading As Boolean
    Private dpiScale As Single

End Class
