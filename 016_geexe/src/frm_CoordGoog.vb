' Lets the user place this form over the Google Earth render window and read the latitude,
' longitude and terrain altitude under the form's top-left corner. The three mouse handlers move
' the form by dragging, and they share the drag flag and the cursor offset. The read button maps
' the form's position into Google Earth's -1..1 screen coordinates and queries the terrain. It
' shows the result in degrees, minutes and seconds by passing it through RadToDeg and then
' InputToDisp, and it stores decimal degrees in the properties. The export and close buttons set
' Annulla and hide the form, so its properties can still be read afterwards.
Imports System.Runtime.InteropServices

Public Class frm_CoordGoog
#Region "Declaration"

    Private _Annulla As Boolean
    Private _Latitudine As Double
    Private _Longitudine As Double
    Private _Quota As Double
    Private GEapp As EARTHLib.ApplicationGE
    Private GoogleAvviato As Boolean
    Private drag As Boolean
    Private mousex As Integer
    Private mousey As Integer

    ''' <summary>
    ''' GetWindowRect fills a Win32 RECT of left, top, right, bottom. Marshalled into a Rectangle, X
    ''' and Y hold left and top, while Width and Height hold the right and bottom edges, not sizes.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="GetWindowRect")> _
    Public Shared Function GetWindowRectangle(ByVal Handle As IntPtr, ByRef Rectangle As Rectangle) As Boolean
    End Function

#End Region

#Region "Properties"
    Property Annulla() As Boolean
        Get
            Return _Annulla
        End Get
        Set(ByVal value As Boolean)
            _Annulla = value
        End Set
    End Property


    Property Latitudine() As Double
        Get
            Return _Latitudine
        End Get
        Set(ByVal value As Double)
            _Latitudine = value
        End Set
    End Property


    Property Longitudine() As Double
        Get
            Return _Longitudine
        End Get
        Set(ByVal value As Double)
            _Longitudine = value
        End Set
    End Property


    Property Quota() As Double
        Get
            Return _Quota
        End Get
        Set(ByVal value As Double)
            _Quota = value
        End Set
    End Property

#End Region

#Region "Control Function"

    Private Sub frm_CoordGoog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' AppActivate throws when no window titled Google Earth exists; that error is ignored here
        ' and in the other handlers.
        Try
            'porta in primo piano Google Earth
            AppActivate("Google Earth")
        Catch ex As Exception

        End Try

    End Sub

    Private Sub frm_CoordGoog_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        'sposta la window

        drag = True
        ' The cursor's offset from the form's top-left corner is kept so that MouseMove moves the
        ' form without making it jump to the cursor.
        mousex = Cursor.Position.X - Me.Left
        mousey = Cursor.Position.Y - Me.Top

        Try
            'porta in primo piano Google Earth
            AppActivate("Google Earth")
        Catch ex As Exception

        End Try

    End Sub

    Private Sub frm_CoordGoog_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        'sposta la window

        If drag Then
            ' Example: an offset of 20,10 with the cursor at 300,200 puts the form at Left 280,
            ' Top 190.
            Me.Top = Cursor.Position.Y - mousey
            Me.Left = Cursor.Position.X - mousex
        End If

    End Sub

    Private Sub frm_CoordGoog_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        'sposta la window

        drag = False

        'porta in primo piano Google Earth
        Try
            AppActivate("Google Earth")
        Catch ex As Exception

        End Try

    End Sub

#End Region

#Region "Function"

    Private Sub LeggiCoordinate()
        ' Scopo dela sub: legge le coordinate geografiche del punto centrale e della quota slm
        ' usando modalità di scansione della form
        Dim lat As Double
        Dim [long] As Double
        Dim Quota As Double
        Dim Str1 As String = ""
        Dim tmpRect As New Rectangle
        Dim CX, CY As Double

        Try
            ' A new Google Earth COM object is created for each read, and it is set to Nothing
            ' after a read that raises no error.
            GEapp = New EARTHLib.ApplicationGE
            If GEapp.IsInitialized Then
                GetWindowRectangle(GEapp.GetRenderHwnd, tmpRect)
                ' Width minus X is the render window's pixel width, because Width holds the right
                ' edge. The form's left edge maps to -1 at the window's left and +1 at its right;
                ' for example, left 100, right 900 and the form at 500 give 2*400/800-1 = 0.
                CX = 2 * (Me.Left - tmpRect.X) / (tmpRect.Width - tmpRect.X) - 1
                ' Y is flipped so that the top edge gives +1 and the bottom gives -1, because
                ' screen Y grows downward.
                CY = 1 - 2 * (Me.Top - tmpRect.Y) / (tmpRect.Height - tmpRect.Y)
                ' The terrain point is queried three times with the same coordinates, once for
                ' each field.
                lat = GEapp.GetPointOnTerrainFromScreenCoords(CX, CY).Latitude
                [long] = GEapp.GetPointOnTerrainFromScreenCoords(CX, CY).Longitude
                Quota = GEapp.GetPointOnTerrainFromScreenCoords(CX, CY).Altitude
                'converte in gradi sessadecimali
                Str1 = Str(RadToDeg((lat * Math.PI) / 180))
                LblLat.Text = InputToDisp(Str1)
                Str1 = Str(RadToDeg(([long] * Math.PI) / 180))
                LblLong.Text = InputToDisp(Str1)
                ' Format can use a comma as the decimal separator under some cultures; replacing
                ' it keeps a dot, as in the other labels.
                LblQuota.Text = Format(Quota, "0.000").Replace(",", ".")
                ' The properties hold decimal degrees, not the packed values shown in the labels.
                ' Me.Quota is needed because the local Quota hides the property.
                Latitudine = lat
                Longitudine = [long]
                Me.Quota = Quota
            Else
                ' When Google Earth is not ready, the labels and properties are left unchanged.
                MessageBox.Show("Attendere l'avvio completo di Google Earth", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

            GEapp = Nothing



        Catch ex As Exception
            MessageBox.Show("Impossibile leggere le coordinate" & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try


    End Sub

    Private Sub BtnReadCoord_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnReadCoord.Click
        'restituisce le coordinate GPS del punto centrale

        LeggiCoordinate()

        Try
            'porta in primo piano Google Earth
            AppActivate("Google Earth")
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Returns degrees, minutes and seconds packed into one number. For example, 45.5125° in
    ''' radians gives 45 degrees, 30.75 minutes and 45 seconds, which builds "45.3045000000", so Val
    ''' returns 45.3045. The sign is removed first and restored at the end, so Int works on the
    ''' magnitude.
    ''' </summary>
    Private Function RadToDeg(ByVal Vaz As Double) As Double
        ' Scopo della funzione: effettua la conversione da RAD a GRADI sessagesimali

        Dim Valore As Double, StrMin As String, StrSec As String
        Dim Gradi As Int16, minuti As Int16, secondi As Double, Stri1 As String
        Dim Negativo As Boolean

        'Gestione dei segni
        If Vaz < 0 Then
            Negativo = True
            Vaz *= -1
        End If
        Vaz = Vaz * 180 / Math.PI
        Gradi = Int(Vaz)
        Valore = (Vaz - Gradi) * 60
        minuti = Int(Valore)
        secondi = (Valore - minuti) * 60
        ' Format can give a comma under some cultures; after the comma is replaced, the whole part
        ' (1 when the fraction rounds up) goes to the seconds, and Mid keeps the six digits.
        Stri1 = Format(CSng(secondi - Int(secondi)), "0.000000").Replace(",", ".")
        secondi = Int(secondi) + Int(Val(Stri1))
        Stri1 = Mid(Stri1, 3)
        ' These carries apply when rounding the fraction pushed the seconds to 60, and then the
        ' minutes to 60.
        If secondi >= 60 Then
            minuti += 1
            secondi -= 60
        End If
        If minuti >= 60 Then
            Gradi += 1
            minuti = minuti - 60
        End If
        StrMin = Trim(Str(minuti))
        StrSec = Trim(Str(secondi))
        ' Minutes and seconds are padded to two digits so that their positions after the dot stay
        ' fixed for InputToDisp; Val still drops any trailing zeros.
        If Len(StrMin) = 1 Then StrMin = "0" & StrMin
        If Len(StrSec) = 1 Then StrSec = "0" & StrSec
        StrSec = StrSec & Stri1
        Vaz = Val(Trim(Str(Gradi)) & "." & StrMin & StrSec)
        'ripristina il segno
        If Negativo Then Vaz = Vaz * -1
        RadToDeg = Vaz


    End Function

    ''' <summary>
    ''' Splits a packed D.MMSSffff string into D°MM'SS.ffff"; a leading minus stays with the
    ''' degrees.
    ''' </summary>
    Private Function InputToDisp(ByVal Stri As String) As String
        ' Scopo della funzione: formatta il valore assoluto nella stringa Stri secondo il formato:
        ' gradi decimali °,,,'gradi sessagesimali',gradi sessagesimali".gradi sessagesimali-frazioni "
        Dim Stri2 As String, pos As Integer
        Dim Grad As String, Min As String, Sec As String

        'effettua i controlli
        Stri = Trim(Stri)
        If Stri = "" Then Stri = "0"

        'sostituisce la virgola con il punto
        Stri = Replace(Stri, ",", ".")
        'inserisce lo zero in testa al punto
        If Strings.Left(Stri, 1) = "." Then Stri = "0" & Stri

        'suddivide gradi decimali e sessagesimali
        pos = InStr(Stri, ".")
        ' A string with no dot holds whole degrees only.
        If pos = 0 Then
            Stri2 = Stri & "°00'00.0000"""
        ElseIf pos = 1 Then
            Stri2 = "0°00'00.0000"""
        Else
            Grad = Strings.Left(Stri, pos - 1)
            If pos + 1 > Len(Stri) Then
                ' solo gradi decimali
                'cancella il punto
                Stri = Replace(Stri, ".", "")
                Stri2 = Stri & "°00'00.0000"""
            Else
                'gradi , minuti e frazioni di minuti
                Stri = Mid(Stri, pos + 1)
                pos = Len(Stri)
                ' The digits after the dot are MMSS followed by the fraction, but Val has dropped
                ' trailing zeros, so short lengths are padded back. One digit "3" means 30
                ' minutes, three digits "304" mean 30 minutes 40 seconds, and four digits "3045"
                ' give 45.0000 seconds.
                Select Case pos
                    Case 1
                        Min = Stri & "0"
                        Sec = "00.0000"
                    Case 2
                        Min = Stri
                        Sec = "00.0000"
                    Case 3
                        Min = Strings.Left(Stri, 2)
                        Stri = Mid(Stri, 3)
                        Sec = Stri & "0.0000"
                    Case 4
                        Min = Strings.Left(Stri, 2)
                        Stri = Mid(Stri, 3)
                        Sec = Stri & ".0000"
                    Case Else
                        Min = Strings.Left(Stri, 2)
                        Stri = Mid(Stri, 3)
                        ' With more than four digits, "304512" for example gives 30 minutes and
                        ' 45.12 seconds.
                        Sec = Strings.Left(Stri, 2) & "." & Mid(Stri, 3)
                End Select
                Stri2 = Grad & "°" & Min & "'" & Sec & """"
            End If
        End If

        InputToDisp = Stri2

    End Function

    Private Sub BtnEsporta_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnEsporta.Click

        ' An empty latitude label means no read has succeeded yet, so export is refused and the
        ' form stays visible.
        If LblLat.Text.Trim = "" Then
            MessageBox.Show("Prima leggere le coordinate", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' Annulla set to False together with Hide marks the coordinate properties as the result.
        ' Hiding the form keeps the instance and its properties alive.
        Annulla = False

        Me.Hide()

    End Sub

    Private Sub BtnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnClose.Click

        ' Annulla set to True marks the dialog as cancelled; the properties keep any values from
        ' an earlier read.
        Annulla = True

        Me.Hide()

    End Sub

#End Region

End Class
