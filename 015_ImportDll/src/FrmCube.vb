' Holds the form's private state fields and overrides Dispose so that the form's component
' container is released before the base form tears itself down.
Option Explicit On
Option Strict On
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmCube
    Inherits System.Windows.Forms.Form

    'Richiesto da Progettazione Windows Form

    Private Libretto As LibrettoMisureTot
    Private EntCAD() As EntitaCAD
    Private StrEstr() As String
    Private ListLavoriCube() As MediaDevices.MediaFileInfo

    Const teta As Double = 0.0001

    Private _FileTHR As String
    Private _ThpTempDir As String
    Private _ElabAuto As Boolean
    Private _JobImgFolder As String
    Private _Modo As Short

    Private _FileCoord As String
    Private _FileKML As String

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Components are disposed only on an explicit Dispose call, not from a finalizer, and
            ' only when the container exists.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Sitting in Finally, the base Dispose still runs if disposing the components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
