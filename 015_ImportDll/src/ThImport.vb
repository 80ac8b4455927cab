' Designer half of the ThImport form: it frees the designer component container on disposal,
' declares the WithEvents controls that handlers attach to, and holds form-wide state such as
' format, instrument and CAD entity arrays. Those arrays get no initial values here, so they are
' Nothing until other code fills them.
Imports NorbeRix.ClassiThotEditor
Imports ConfigLib
Imports Language
Imports System.IO.Ports
Imports Newtonsoft.Json.Linq

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ThImport
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' The container is disposed only on an explicit Dispose call, when disposing is True,
            ' not during finalization.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Sitting in Finally, the base Dispose runs even if disposing the container throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Because these are WithEvents, Handles clauses bind to whatever control is assigned, and
    ''' reassigning a field moves the handlers with it.
    ''' </summary>
    Friend WithEvents BtnSaveProf As Button
    Friend WithEvents LblFormato As Label
    Friend WithEvents OPNoEndLine As CheckBox
    Friend WithEvents OpDescr As CheckBox
    Friend WithEvents LblOpForm As Label
    Friend WithEvents OpAgg2 As CheckBox
    Friend WithEvents OpAgg3 As CheckBox
    Friend WithEvents LblNessuna As Label
    Friend WithEvents OpAgg4 As CheckBox
    Friend WithEvents OpAgg5 As CheckBox
    Friend WithEvents OpAgg6 As CheckBox
    Friend WithEvents LblLogo As Label
    Friend WithEvents Label20 As Label
    Friend WithEvents TabImport As MenuTabControl
    Friend WithEvents OpAgg7 As CheckBox
    Friend WithEvents ListMarche As ComboBox
    Friend WithEvents Label1 As Label
    Friend WithEvents BtnProcGuid As Button
    Friend WithEvents Label2 As Label
    Friend WithEvents BtnCfgDir As Button

#Region "Declarations"
    Dim Libretto As LibrettoMisureTot
    Dim ElencoFormati() As Formati
    Dim FormatoAttivo As Short
    Dim ElencoStrumenti() As Strumento
    Dim EntCAD() As EntitaCAD
    Dim StrEstr() As String
    Dim Interrompi As Boolean
    Dim Secondi As Short
    Dim nrf As Integer
    Dim OnLoadForm As Boolean
#End Region

End Class
