Imports System.Threading
Imports System.IO
Imports System.IO.Ports
Imports System.IO.Stream
Imports System.Runtime.Serialization.Formatters.Binary


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class MeasurementForm
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' The container is disposed only on an explicit Dispose call, never from the finalizer
            ' path. It stays Nothing when no component has been added to it.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' MyBase.Dispose sits in Finally so the form's own window handle and controls are
            ' still released even if disposing the component container throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' These two buttons are Private WithEvents, so unlike the Friend controls they cannot be
    ''' reached from elsewhere in the assembly.
    ''' </summary>
    Private WithEvents btn_mis_ang As Button
    Private WithEvents btn_mis_tot As Button
    Friend WithEvents PictureBox3 As PictureBox
    Friend WithEvents PictureBox2 As PictureBox
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents txt_sx As TextBox
    Friend WithEvents txt_indietro As TextBox
    Friend WithEvents txt_avanti As TextBox
    Friend WithEvents pic_punto As PictureBox
    Friend WithEvents txt_dx As TextBox
    Friend WithEvents OpImg As CheckBox
    Friend WithEvents ListStaz As ComboBox
    Friend WithEvents OpMisAuto As CheckBox
    Friend WithEvents TabDebug As TabPage
    Friend WithEvents Label26 As Label
    Friend WithEvents TxtDebug As TextBox
    ''' <summary>
    ''' These three members are Public, so code outside this assembly can read or replace them, not
    ''' just this project.
    ''' </summary>
    Public WithEvents LblNomeLib As Label
    Public WithEvents BtnHelp As Button
    Public WithEvents OpAggPtoLibMis As CheckBox
    Friend WithEvents OpSaveFile As CheckBox

    '<summary>
    'Proprietà per definire la modalità Tablet o Desktop
    '</summary>
    '<summary>
    'Proprietà per attivare lo sblocco del RIFIUTO (la mira può essere bloccata dopo veri tentativi standard)
    '</summary>
    '<summary>
    'Proprietà per Forzare le stazioni e punti della libreria
    '</summary>
    '<summary>
    'Proprietà per rendere visibile il pulsante per "aggiungere" il profilo della Mira alla LIBRERIA (da settare false)
    '</summary>
    '<summary>
    'Proprietà che ha il nome per la Libreria ricevuto dal programma![ES. Libreria  xxxxxxx.mdb]
    '</summary>
    '<summary>
    'Proprietà che ha il valore del Titolo da visualizzare sulla Form ricevuto dal programma
    '</summary>
    '<summary>
    'Proprietà per Nascondere le immagini
    '</summary>


    '<summary>
    'Proprietà che indica la directory dov'è installato THP
    '</summary>

    ''' <summary>
    ''' The array is Nothing until assigned, so callers must check it before taking its Length or
    ''' indexing it.
    ''' </summary>
    Public ListaNomiStaz() As String

    Public NomePto As String
    Public DescrPto As String
    Public CodePto As String

    Public NomeStaz As String

    ''' <summary>
    ''' Single holds about seven significant digits, so larger readings lose decimals. A distance of
    ''' 1234.5678 is stored as 1234.5677490234375 and shows as 1234.568.
    ''' </summary>
    Public AzimutPass As Single

    Public ZenitPass As Single
    Public DistPass As Single

    Public H_PrismaPass As Single
    Public H_StazPass As Single
    Public SiPuntoLibPass As Boolean

    ' <summary>
    '''     Dichiaro la Seriale in modo da aggiungere gli eventi agli oggetti dopo il Load
    ''' </summary>

    ' <summary>
    '''    Dichiaro le Variabili
    ''' </summary>
    Dim Secondi As Integer
    Dim TempoAttesa As Integer
    Dim Interrompi As Boolean

    ''' <summary>
    ''' This array is Nothing until something assigns it, so any code indexing it must run after
    ''' that assignment.
    ''' </summary>
    Dim StrEstr() As String


End Class
