' Maps the instrument label chosen in ListStrum to the command strings the form uses for that
' instrument. StringaComando returns several values through ByRef arguments: the command for a
' measurement (tipo = 1) or for the other request (any other tipo), an optional second command, a
' terminator string and a numeric TypeStrum code. ComandoStop returns the command that stops the
' selected instrument. Both methods read ListStrum.SelectedItem on every call and share no other
' state, so an instrument must be selected before either is called. With no matching label they
' show a warning and leave their ByRef arguments as passed, and "nn" is used throughout as the
' marker for no string.
Partial Public Class MeasurementForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Callers read Comando, Termina and TypeStrum after the call. SecCommand keeps whatever the
    ''' caller passed (default "nn") unless the chosen case writes it, so a variable reused across
    ''' calls can still hold the second command of an earlier call. Example: 'Geotronics GEO' with
    ''' tipo = 1 gives Comando "TG"+CR, SecCommand "RGN"+CR, Termina "nn" and TypeStrum 5.
    ''' </summary>
    Private Sub StringaComando(ByVal tipo As Short, ByRef Comando As String, ByRef Termina As String, ByRef TypeStrum As Short, Optional ByRef SecCommand As String = "nn")
        ' Convert.ToString turns a missing selection (Nothing) into a string without throwing, and
        ' that string matches no label, so an empty selection ends in Case Else.
        Dim ValoreCaso As String = Convert.ToString(ListStrum.SelectedItem) 'istruzione inserita per ottenere il valore string per poter aprire lo switch
        ' Labels are compared as plain strings, so each Case must match the ListStrum item text
        ' exactly; renaming a list entry without renaming its Case sends that instrument to Case
        ' Else.
        Select Case ValoreCaso 'caso da interrogare
            Case "Geotronics GEO"
                'il tipo indica se la stringa serve per fare misure (tipo = 1) o per fare l'esaurimento (tipo = 0)
                If tipo = 1 Then
                    ' For tipo = 1 this label returns two commands, Comando then SecCommand. The
                    ' Else branch returns only "RGN" as Comando, the same string as the second
                    ' command, and does not write SecCommand.
                    Comando = "TG" & vbCr
                    SecCommand = "RGN" & vbCr
                    TypeStrum = 5
                Else
                    Comando = "RGN" & vbCr
                    TypeStrum = 5
                End If
                Termina = "nn" 'la termina = 'nn' viene utilizzata quando il comando non termina con un invio
            Case "Geotronics serie 400/500/600"
                If tipo = 1 Then
                    ' Unlike the GEO case, both strings are packed into one Comando, each followed
                    ' by a carriage return, so this label produces no SecCommand.
                    Comando = "TG>" & vbCr & "RG" & vbCr
                    TypeStrum = 1
                Else
                    Comando = "RG" & vbCr
                    TypeStrum = 1
                End If
                Termina = "nn"
            Case "Spectra Precision Constructor" 'SMARTROVER
                If tipo = 1 Then
                    Comando = "TG" & vbCr
                    SecCommand = "RGN" & vbCr
                    TypeStrum = 5
                Else
                    Comando = "RGN" & vbCr
                    TypeStrum = 5
                End If
                Termina = "nn"
            Case "Geomax serie ZTS600"
                If tipo = 1 Then
                    ' These GET/M requests end with CR LF; tipo = 1 adds WI31 to the WI21/WI22
                    ' pair, and Leica TCR uses the same two strings.
                    Comando = "GET/M/WI21/WI22/WI31" & vbCrLf
                Else
                    Comando = "GET/M/WI21/WI22" & vbCrLf
                End If
                Termina = "nn"
                TypeStrum = 1
            Case "Sokkia SET C"
                If tipo = 1 Then
                    ' Chr(17) and Chr(0) are control characters built at run time. The four Sokkia
                    ' labels return the same commands and TypeStrum 1; only serie NET sets a
                    ' terminator other than "nn".
                    Comando = Chr(17) & vbCrLf
                Else
                    Comando = Chr(0) & vbCrLf
                End If
                Termina = "nn"
                TypeStrum = 1
            Case "Sokkia serie SET"
                If tipo = 1 Then
                    Comando = Chr(17) & vbCrLf
                Else
                    Comando = Chr(0) & vbCrLf
                End If
                Termina = "nn"
                TypeStrum = 1
            Case "Sokkia PowerSET"
                If tipo = 1 Then
                    Comando = Chr(17) & vbCrLf
                Else
                    Comando = Chr(0) & vbCrLf
                End If
                Termina = "nn"
                TypeStrum = 1
            Case "Sokkia serie NET"
                If tipo = 1 Then
                    Comando = Chr(17) & vbCrLf
                Else
                    Comando = Chr(0) & vbCrLf
                End If
                ' This Termina is the same string ComandoStop returns for every Sokkia label:
                ' Chr(18) plus CR LF.
                Termina = Chr(18) & vbCrLf
                TypeStrum = 1
            Case "South NTS 350 ver. 2"
                If tipo = 1 Then
                    ' The South style commands end with Chr(3), and every label in this group
                    ' shares the Termina string Chr(6) & "006" & Chr(3).
                    Comando = "Z34093" & Chr(3)
                Else
                    Comando = "C067" & Chr(3)
                End If
                Termina = Chr(6) & "006" & Chr(3)
                TypeStrum = 1
            Case "South NTS 350 ver. 1"
                If tipo = 1 Then
                    ' Version 1 is the only label whose Else branch writes SecCommand. It resets
                    ' the caller's variable to "nn", so a second command left from an earlier tipo
                    ' = 1 call is not handed back.
                    Comando = "Z32091" & Chr(3)
                    SecCommand = "C067" & Chr(3)
                Else
                    Comando = "Z10091" & Chr(3)
                    SecCommand = "nn"
                End If
                Termina = Chr(6) & "006" & Chr(3)
                TypeStrum = 6

            Case "South NTS 350 DEG"
                If tipo = 1 Then
                    ' The 'C067' / '<060' pair with Chr(3) repeats for several brands, which
                    ' differ only in TypeStrum: 3 for most of them and 7 for Topcon GTS xxx.
                    Comando = "C067" & Chr(3)
                Else
                    Comando = "<060" & Chr(3)
                End If
                Termina = Chr(6) & "006" & Chr(3)
                TypeStrum = 3
            Case "South NTS 320/660"
                If tipo = 1 Then
                    Comando = "Z32091" & Chr(3)
                Else
                    Comando = "Z10091" & Chr(3)
                End If
                Termina = Chr(6) & "006" & Chr(3)
                TypeStrum = 1
            Case "Foif rts ots"
                If tipo = 1 Then
                    Comando = "C067" & Chr(3)
                Else
                    Comando = "<060" & Chr(3)
                End If
                Termina = Chr(6) & "006" & Chr(3)
                TypeStrum = 3
            Case "Kolida KTS" 'simile a South NTS 350 l'ultima prova l'ho fatta con South NTS 350 ver. 2
                If tipo = 1 Then
                    Comando = "C067" & Chr(3)
                Else
                    Comando = "<060" & Chr(3)
                End If
                Termina = Chr(6) & "006" & Chr(3)
                TypeStrum = 3
            Case "Keytop GTS"
                If tipo = 1 Then
                    Comando = "C067" & Chr(3)
                Else
                    Comando = "<060" & Chr(3)
                End If
                Termina = Chr(6) & "006" & Chr(3)
                TypeStrum = 3
                '/////////////////////////////////// Leica /////////////////////////////////////
            Case "Leica TPS 3xx/4xx/7xx/1xxx"
                If tipo = 1 Then
                    ' The two Leica TPS labels return identical values, and tipo only chooses
                    ' between WI31 and WI21.
                    Comando = "GET/M/WI31" & vbCrLf
                Else
                    Comando = "GET/M/WI21" & vbCrLf
                End If
                Termina = "nn" 'indica che il comando non termina
                TypeStrum = 2
            Case "Leica TPS TCxxx"
                If tipo = 1 Then
                    Comando = "GET/M/WI31" & vbCrLf
                Else
                    Comando = "GET/M/WI21" & vbCrLf
                End If
                Termina = "nn"
                TypeStrum = 2
            Case "Leica TCR"
                If tipo = 1 Then
                    Comando = "GET/M/WI21/WI22/WI31" & vbCrLf
                Else
                    Comando = "GET/M/WI21/WI22" & vbCrLf
                End If
                Termina = "nn"
                TypeStrum = 1
                '/////////////////////////////////////////////////////////////////////////////
            Case "Nikon DTM xxx"
                Comando = ""
                Termina = "nn"
                TypeStrum = 1
            Case "Nikon DTM axx"
                If tipo = 1 Then
                    Comando = ""
                Else
                    Comando = ""
                End If
                Termina = "nn"
                TypeStrum = 1
            Case "Nikon serie NPL"
                Comando = ""
                Termina = "nn"
                TypeStrum = 2
            Case "Nikon D50/C100"
                Comando = ""
                Termina = "nn"
                TypeStrum = 2
            Case "Pentax R100/300" '/////////////////////////////////////////////////////////////////////////////
                If tipo = 1 Then
                    ' Pentax commands are single letters with no line ending; the three Pentax
                    ' labels differ only in TypeStrum (2, 2 and 8).
                    Comando = "a"
                Else
                    Comando = "e"
                End If
                Termina = "nn"
                TypeStrum = 2
                '///////////////////////////////////////////////////////////////////////////////
            Case "Pentax PTS/PCS"
                If tipo = 1 Then
                    Comando = "a" 'Prima c'era 1 e anche nello strum mi dava 1
                Else
                    Comando = "e"
                End If
                Termina = "nn" 'indica che il comando non termina
                TypeStrum = 2
            Case "Pentax PTS/PCS - 2"
                If tipo = 1 Then
                    Comando = "a"
                Else
                    Comando = "e"
                End If
                Termina = "nn" 'indica che il comando non termina
                TypeStrum = 8
            Case "Topcon GTS" 'simile a South NTS 350 l'ultima prova l'ho fatta con South NTS 350 ver. 2
                If tipo = 1 Then
                    Comando = "C067" & Chr(3)
                Else
                    Comando = "<060" & Chr(3)
                End If
                Termina = Chr(6) & "006" & Chr(3)
                TypeStrum = 3
            Case "Topcon GTS xxx"
                If tipo = 1 Then
                    Comando = "C067" & Chr(3)
                Else
                    Comando = "<060" & Chr(3)
                End If
                Termina = Chr(6) & "006" & Chr(3)
                ' Same strings as Topcon GTS; only TypeStrum 7 sets this label apart.
                TypeStrum = 7
            Case "Topcon GPT xxx"
                If tipo = 1 Then
                    Comando = "C067" & Chr(3)
                Else
                    Comando = "<060" & Chr(3)
                End If
                Termina = Chr(6) & "006" & Chr(3)
                TypeStrum = 3
            Case "Hi-Targhet ZTS"
                If tipo = 1 Then
                    Comando = "C067" & Chr(3)
                Else
                    Comando = "<060" & Chr(3)
                End If
                Termina = Chr(6) & "006" & Chr(3)
                TypeStrum = 3
            ' One Case serves two labels. Both get FMS or FMW with CR LF, the same pair as Zeiss
            ' Elta R45/55.
            Case "Trimble serie 3000", "Trimble Sx"
                If tipo = 1 Then
                    Comando = "FMS" & vbCrLf
                Else
                    Comando = "FMW" & vbCrLf
                End If
                Termina = "nn" 'indica che il comando non termina
                TypeStrum = 2
            Case "Trimble serie 5000"
                If tipo = 1 Then
                    ' Both Trimble serie 5000 labels repeat the Geotronics GEO strings and
                    ' TypeStrum 5, including the Else branch that leaves SecCommand untouched.
                    Comando = "TG" & vbCr
                    SecCommand = "RGN" & vbCr
                    TypeStrum = 5
                Else
                    Comando = "RGN" & vbCr
                    TypeStrum = 5
                End If
                Termina = "nn" 'la termina = 'nn' viene utilizzata quando il comando non termina con un invio
            Case "Trimble serie 5000 (2)"
                If tipo = 1 Then
                    Comando = "TG" & vbCr
                    SecCommand = "RGN" & vbCr
                    TypeStrum = 5
                Else
                    Comando = "RGN" & vbCr
                    TypeStrum = 5
                End If
                Termina = "nn" 'la termina = 'nn' viene utilizzata quando il comando non termina con un invio
            Case "Zeiss Elta R45/55"
                If tipo = 1 Then
                    Comando = "FMS" & vbCrLf
                Else
                    Comando = "FMW" & vbCrLf
                End If
                Termina = "nn" 'indica che il comando non termina
                TypeStrum = 2
            Case "Zeiss Elta R4/5/6"
                If tipo = 1 Then
                    ' Comando is the same ?M0 query for both values of tipo; only SecCommand
                    ' differs, ending in M01 for measurement and M02 otherwise.
                    Comando = "?M0" & vbCrLf
                    SecCommand = "SM0/ M01;" & vbCrLf
                Else
                    Comando = "?M0" & vbCrLf
                    SecCommand = "SM0/ M02;" & vbCrLf
                End If
                Termina = "nn" 'indica che il comando non termina
                TypeStrum = 4
            Case "Zeiss Elta 3"
                If tipo = 1 Then
                    ' Both branches give S14, so tipo makes no difference for this label.
                    Comando = "S14" & vbCrLf
                Else
                    Comando = "S14" & vbCrLf
                End If
                Termina = "nn" 'indica che il comando non termina
                TypeStrum = 1
            Case Else
                ' With no matching label the warning is shown and no ByRef argument is written, so
                ' the caller keeps the values it passed in.
                MessageBox.Show("Selezionare uno strumento dalla lista", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Select

    End Sub

    ''' <summary>
    ''' Returns the stop command through the ByRef Comando, with "nn" when there is none. Only the
    ''' Sokkia labels, Leica TCR and the Pentax labels get a real string.
    ''' </summary>
    Private Sub ComandoStop(ByRef Comando As String)
        Dim ValoreCaso As String = Convert.ToString(ListStrum.SelectedItem) 'istruzione inserita per ottenere il valore string per poter aprire lo switch
        Select Case ValoreCaso 'caso da interrogare
            Case "Geotronics GEO"
                Comando = "nn"
            Case "Sokkia SET C"
                ' Chr(18) plus CR LF is also the Termina value StringaComando sets for Sokkia
                ' serie NET.
                Comando = Chr(18) & vbCrLf
            Case "Sokkia serie SET"
                Comando = Chr(18) & vbCrLf
            Case "Sokkia PowerSET"
                Comando = Chr(18) & vbCrLf
            Case "Sokkia serie NET"
                Comando = Chr(18) & vbCrLf
            Case "South NTS 350 ver. 1"
                Comando = "nn"
            Case "South NTS 350 ver. 2"
                Comando = "nn"
            Case "South NTS 350 DEG"
                Comando = "nn"
            Case "South NTS 320/660"
                Comando = "nn"
            Case "Foif rts ots"
                Comando = "nn"
            Case "Kolida KTS"
                Comando = "nn"
            Case "Keytop GTS"
                Comando = "nn"
            Case "Leica TPS 3xx/4xx/7xx/1xxx"
                Comando = "nn"
            Case "Leica TPS TCxxx"
                Comando = "nn"
            Case "Leica TCR"
                ' Leica TCR is the only Leica label with a stop string, and it ends with CR LF.
                Comando = "c" & vbCrLf
            Case "Nikon DTM xxx"
                Comando = "nn"
            Case "Nikon DTM axx"
                Comando = "nn"
            Case "Nikon serie NPL"
                Comando = "nn"
            Case "Nikon D50/C100"
                Comando = "nn"
            Case "Pentax R100/300"
                ' Pentax stop strings are single characters sent with no line ending.
                Comando = "l"
            Case "Pentax PTS/PCS"
                Comando = "l"
            Case "Pentax PTS/PCS - 2"
                Comando = "1"
            Case "Topcon GTS"
                Comando = "nn"
            Case "Topcon GTS xxx"
                Comando = "nn"
            Case "Topcon GPT xxx"
                Comando = "nn"
            Case "Hi-Targhet ZTS"
                Comando = "nn"
            Case "Trimble serie 3000"
                Comando = "nn" 'indica che il comando non termina
            Case "Trimble serie 5000"
                Comando = "nn"
            Case "Trimble serie 5000 (2)"
                Comando = "nn"
            Case "Zeiss Elta R45/55"
                Comando = "nn" 'indica che il comando non termina
            Case "Zeiss Elta R4/5/6"
                Comando = "nn" 'indica che il comando non termina
            Case "Zeiss Elta 3"
                Comando = "nn" 'indica che il comando non termina
            Case Else
                ' As in StringaComando, an unmatched label only shows the warning and leaves
                ' Comando as the caller passed it.
                MessageBox.Show("Selezionare uno strumento dalla lista", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Select
    End Sub
End Class
