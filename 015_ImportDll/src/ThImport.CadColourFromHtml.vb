' Translates an HTML-style hex colour string into an integer CAD palette index and stores it on
' one entry of the form's EntCAD entity array. The single method strips a fixed four-character
' prefix, parses the rest with ColorTranslator.FromHtml, formats the red, green and blue bytes as
' an "R;G;B" text key and looks that key up in a Select Case table. The only shared state it
' touches is EntCAD, so the entity at the given index must already exist before the call. Colours
' with no exact entry in the table receive index 8.
Imports StringSupport
Imports ImportDll.TX3DE
Imports ImportDll.DXFImport
Imports g3

Partial Public Class ThImport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sets EntCAD(idxEnt).Colore from HexColor, or leaves it untouched when the string is too
    ''' short. idxEnt must be a valid index into EntCAD. HexColor must not be Nothing, because its
    ''' Length is read before anything else. Nothing here catches an exception from FromHtml, so a
    ''' parse failure reaches the caller.
    ''' </summary>
    Private Sub AttribuisciColoreFromHTML(ByVal idxEnt As Short, ByVal HexColor As String)

        ' Strings of four characters or fewer skip the whole conversion. In that case Colore keeps
        ' whatever value it held before the call, and no default is written.
        If HexColor.Length >= 5 Then

            ' The first four characters are discarded whatever they contain, and only the
            ' remainder is treated as colour digits. For example, 0xFFFF8000 becomes FF8000.
            HexColor = HexColor.Substring(4)
            ' FromHtml reads hex digits only when the text starts with #, so the marker is put
            ' back. With six digits left, #FF8000 gives R=255, G=128, B=0.
            HexColor = "#" & HexColor

            Dim DrawingColor As Color
            ' Hex digits are read without regard to letter case. Any alpha value is irrelevant,
            ' because only R, G and B are used below. Text that FromHtml cannot read raises an
            ' exception at this point.
            DrawingColor = ColorTranslator.FromHtml(HexColor)

            ' Builds the lookup key from the three bytes in decimal, with no padding, separated by
            ' semicolons. For example, pure red yields 255;0;0. Trim leaves these strings
            ' unchanged, since a Byte formats without spaces.
            Dim ValueColor As String = DrawingColor.R.ToString().Trim() & ";" & DrawingColor.G.ToString().Trim() & ";" & DrawingColor.B.ToString().Trim()

            ' Matching is exact string equality, not nearest colour. A triple one unit away from a
            ' listed one, such as 254;0;0, does not round to 255;0;0 and instead falls through to
            ' Case Else.
            Select Case ValueColor
                ' Indices 0 to 7 take black, the six primary and secondary colours at full
                ' intensity, and white.
                Case "0;0;0" : EntCAD(idxEnt).Colore = 0
                Case "255;0;0" : EntCAD(idxEnt).Colore = 1
                Case "255;255;0" : EntCAD(idxEnt).Colore = 2
                Case "0;255;0" : EntCAD(idxEnt).Colore = 3
                Case "0;255;255" : EntCAD(idxEnt).Colore = 4
                Case "0;0;255" : EntCAD(idxEnt).Colore = 5
                Case "255;0;255" : EntCAD(idxEnt).Colore = 6
                Case "255;255;255" : EntCAD(idxEnt).Colore = 7
                ' The two greys 65;65;65 and 128;128;128 take indices 8 and 9. Index 8 is also the
                ' value Case Else assigns.
                Case "65;65;65" : EntCAD(idxEnt).Colore = 8
                Case "128;128;128" : EntCAD(idxEnt).Colore = 9
                ' The red block runs from 11 to 19. Index 11 is the palest tint, and after it pure
                ' and tinted reds alternate while the top component falls through 189, 129, 104
                ' and 79. For example, 14 is 129;0;0 and 15 is 129;86;86.
                Case "255;170;170" : EntCAD(idxEnt).Colore = 11
                Case "189;0;0" : EntCAD(idxEnt).Colore = 12
                Case "189;126;126" : EntCAD(idxEnt).Colore = 13
                Case "129;0;0" : EntCAD(idxEnt).Colore = 14
                Case "129;86;86" : EntCAD(idxEnt).Colore = 15
                Case "104;0;0" : EntCAD(idxEnt).Colore = 16
                Case "104;69;69" : EntCAD(idxEnt).Colore = 17
                Case "79;0;0" : EntCAD(idxEnt).Colore = 18
                Case "79;53;53" : EntCAD(idxEnt).Colore = 19
                ' Each later block of ten shares one hue. Even offsets hold the pure hue, with its
                ' largest component stepping down 255, 189, 129, 104, 79. Odd offsets hold the
                ' matching tint with the weaker components raised, e.g. 20 is 255;63;0 and 21 is
                ' 255;191;170.
                Case "255;63;0" : EntCAD(idxEnt).Colore = 20
                Case "255;191;170" : EntCAD(idxEnt).Colore = 21
                Case "189;46;0" : EntCAD(idxEnt).Colore = 22
                Case "189;141;126" : EntCAD(idxEnt).Colore = 23
                Case "129;31;0" : EntCAD(idxEnt).Colore = 24
                Case "129;96;86" : EntCAD(idxEnt).Colore = 25
                Case "104;25;0" : EntCAD(idxEnt).Colore = 26
                Case "104;78;69" : EntCAD(idxEnt).Colore = 27
                Case "79;19;0" : EntCAD(idxEnt).Colore = 28
                Case "79;59;53" : EntCAD(idxEnt).Colore = 29
                ' Index 30 is 255;127;0. The earlier example #FF8000 parses to 255;128;0, which
                ' differs by one in green and therefore does not match here.
                Case "255;127;0" : EntCAD(idxEnt).Colore = 30
                Case "255;212;170" : EntCAD(idxEnt).Colore = 31
                Case "189;94;0" : EntCAD(idxEnt).Colore = 32
                Case "189;157;126" : EntCAD(idxEnt).Colore = 33
                Case "129;64;0" : EntCAD(idxEnt).Colore = 34
                Case "129;107;86" : EntCAD(idxEnt).Colore = 35
                Case "104;52;0" : EntCAD(idxEnt).Colore = 36
                Case "104;86;69" : EntCAD(idxEnt).Colore = 37
                Case "79;39;0" : EntCAD(idxEnt).Colore = 38
                Case "79;66;53" : EntCAD(idxEnt).Colore = 39
                Case "255;191;0" : EntCAD(idxEnt).Colore = 40
                Case "255;234;170" : EntCAD(idxEnt).Colore = 41
                Case "189;141;0" : EntCAD(idxEnt).Colore = 42
                Case "189;173;126" : EntCAD(idxEnt).Colore = 43
                Case "129;96;0" : EntCAD(idxEnt).Colore = 44
                Case "129;118;86" : EntCAD(idxEnt).Colore = 45
                Case "104;78;0" : EntCAD(idxEnt).Colore = 46
                Case "104;95;69" : EntCAD(idxEnt).Colore = 47
                Case "79;59;0" : EntCAD(idxEnt).Colore = 48
                Case "79;73;53" : EntCAD(idxEnt).Colore = 49
                ' The full-intensity yellow 255;255;0 is already matched by index 2 above, so this
                ' yellow block begins with its tint at 51.
                Case "255;255;170" : EntCAD(idxEnt).Colore = 51
                Case "189;189;0" : EntCAD(idxEnt).Colore = 52
                Case "189;189;126" : EntCAD(idxEnt).Colore = 53
                Case "129;129;0" : EntCAD(idxEnt).Colore = 54
                Case "129;129;86" : EntCAD(idxEnt).Colore = 55
                Case "104;104;0" : EntCAD(idxEnt).Colore = 56
                Case "104;104;69" : EntCAD(idxEnt).Colore = 57
                Case "79;79;0" : EntCAD(idxEnt).Colore = 58
                Case "79;79;53" : EntCAD(idxEnt).Colore = 59
                Case "191;255;0" : EntCAD(idxEnt).Colore = 60
                Case "234;255;170" : EntCAD(idxEnt).Colore = 61
                Case "141;189;0" : EntCAD(idxEnt).Colore = 62
                Case "173;189;126" : EntCAD(idxEnt).Colore = 63
                Case "96;129;0" : EntCAD(idxEnt).Colore = 64
                Case "118;129;86" : EntCAD(idxEnt).Colore = 65
                Case "78;104;0" : EntCAD(idxEnt).Colore = 66
                Case "95;104;69" : EntCAD(idxEnt).Colore = 67
                Case "59;79;0" : EntCAD(idxEnt).Colore = 68
                Case "73;79;53" : EntCAD(idxEnt).Colore = 69
                Case "127;255;0" : EntCAD(idxEnt).Colore = 70
                Case "212;255;170" : EntCAD(idxEnt).Colore = 71
                Case "94;189;0" : EntCAD(idxEnt).Colore = 72
                Case "157;189;126" : EntCAD(idxEnt).Colore = 73
                Case "64;129;0" : EntCAD(idxEnt).Colore = 74
                Case "107;129;86" : EntCAD(idxEnt).Colore = 75
                Case "52;104;0" : EntCAD(idxEnt).Colore = 76
                Case "86;104;69" : EntCAD(idxEnt).Colore = 77
                Case "39;79;0" : EntCAD(idxEnt).Colore = 78
                Case "66;79;53" : EntCAD(idxEnt).Colore = 79
                Case "63;255;0" : EntCAD(idxEnt).Colore = 80
                Case "191;255;170" : EntCAD(idxEnt).Colore = 81
                Case "46;189;0" : EntCAD(idxEnt).Colore = 82
                Case "141;189;126" : EntCAD(idxEnt).Colore = 83
                Case "31;129;0" : EntCAD(idxEnt).Colore = 84
                Case "96;129;86" : EntCAD(idxEnt).Colore = 85
                Case "25;104;0" : EntCAD(idxEnt).Colore = 86
                Case "78;104;69" : EntCAD(idxEnt).Colore = 87
                Case "19;79;0" : EntCAD(idxEnt).Colore = 88
                Case "59;79;53" : EntCAD(idxEnt).Colore = 89
                ' Green begins with its tint at 91, like red and yellow. Cyan at 131, blue at 171
                ' and magenta at 211 follow the same shape, because their full-intensity forms sit
                ' at 4, 5 and 6.
                Case "170;255;170" : EntCAD(idxEnt).Colore = 91
                Case "0;189;0" : EntCAD(idxEnt).Colore = 92
                Case "126;189;126" : EntCAD(idxEnt).Colore = 93
                Case "0;129;0" : EntCAD(idxEnt).Colore = 94
                Case "86;129;86" : EntCAD(idxEnt).Colore = 95
                Case "0;104;0" : EntCAD(idxEnt).Colore = 96
                Case "69;104;69" : EntCAD(idxEnt).Colore = 97
                Case "0;79;0" : EntCAD(idxEnt).Colore = 98
                Case "53;79;53" : EntCAD(idxEnt).Colore = 99
                ' The blocks between the primaries move the hue in steps of roughly a quarter of
                ' the 0 to 255 range. For example, 100 is 0;255;63, 110 is 0;255;127 and 120 is
                ' 0;255;191, heading toward cyan.
                Case "0;255;63" : EntCAD(idxEnt).Colore = 100
                Case "170;255;191" : EntCAD(idxEnt).Colore = 101
                Case "0;189;46" : EntCAD(idxEnt).Colore = 102
                Case "126;189;141" : EntCAD(idxEnt).Colore = 103
                Case "0;129;31" : EntCAD(idxEnt).Colore = 104
                Case "86;129;96" : EntCAD(idxEnt).Colore = 105
                Case "0;104;25" : EntCAD(idxEnt).Colore = 106
                Case "69;104;78" : EntCAD(idxEnt).Colore = 107
                Case "0;79;19" : EntCAD(idxEnt).Colore = 108
                Case "53;79;59" : EntCAD(idxEnt).Colore = 109
                Case "0;255;127" : EntCAD(idxEnt).Colore = 110
                Case "170;255;212" : EntCAD(idxEnt).Colore = 111
                Case "0;189;94" : EntCAD(idxEnt).Colore = 112
                Case "126;189;157" : EntCAD(idxEnt).Colore = 113
                Case "0;129;64" : EntCAD(idxEnt).Colore = 114
                Case "86;129;107" : EntCAD(idxEnt).Colore = 115
                Case "0;104;52" : EntCAD(idxEnt).Colore = 116
                Case "69;104;86" : EntCAD(idxEnt).Colore = 117
                Case "0;79;39" : EntCAD(idxEnt).Colore = 118
                Case "53;79;66" : EntCAD(idxEnt).Colore = 119
                Case "0;255;191" : EntCAD(idxEnt).Colore = 120
                Case "170;255;234" : EntCAD(idxEnt).Colore = 121
                Case "0;189;141" : EntCAD(idxEnt).Colore = 122
                Case "126;189;173" : EntCAD(idxEnt).Colore = 123
                Case "0;129;96" : EntCAD(idxEnt).Colore = 124
                Case "86;129;118" : EntCAD(idxEnt).Colore = 125
                Case "0;104;78" : EntCAD(idxEnt).Colore = 126
                Case "69;104;95" : EntCAD(idxEnt).Colore = 127
                Case "0;79;59" : EntCAD(idxEnt).Colore = 128
                Case "53;79;73" : EntCAD(idxEnt).Colore = 129
                Case "170;255;255" : EntCAD(idxEnt).Colore = 131
                Case "0;189;189" : EntCAD(idxEnt).Colore = 132
                Case "126;189;189" : EntCAD(idxEnt).Colore = 133
                Case "0;129;129" : EntCAD(idxEnt).Colore = 134
                Case "86;129;129" : EntCAD(idxEnt).Colore = 135
                Case "0;104;104" : EntCAD(idxEnt).Colore = 136
                Case "69;104;104" : EntCAD(idxEnt).Colore = 137
                Case "0;79;79" : EntCAD(idxEnt).Colore = 138
                Case "53;79;79" : EntCAD(idxEnt).Colore = 139
                Case "0;191;255" : EntCAD(idxEnt).Colore = 140
                Case "170;234;255" : EntCAD(idxEnt).Colore = 141
                Case "0;141;189" : EntCAD(idxEnt).Colore = 142
                Case "126;173;189" : EntCAD(idxEnt).Colore = 143
                Case "0;96;129" : EntCAD(idxEnt).Colore = 144
                Case "86;118;129" : EntCAD(idxEnt).Colore = 145
                Case "0;78;104" : EntCAD(idxEnt).Colore = 146
                Case "69;95;104" : EntCAD(idxEnt).Colore = 147
                Case "0;59;79" : EntCAD(idxEnt).Colore = 148
                Case "53;73;79" : EntCAD(idxEnt).Colore = 149
                Case "0;127;255" : EntCAD(idxEnt).Colore = 150
                Case "170;212;255" : EntCAD(idxEnt).Colore = 151
                Case "0;94;189" : EntCAD(idxEnt).Colore = 152
                Case "126;157;189" : EntCAD(idxEnt).Colore = 153
                Case "0;64;129" : EntCAD(idxEnt).Colore = 154
                Case "86;107;129" : EntCAD(idxEnt).Colore = 155
                Case "0;52;104" : EntCAD(idxEnt).Colore = 156
                Case "69;86;104" : EntCAD(idxEnt).Colore = 157
                Case "0;39;79" : EntCAD(idxEnt).Colore = 158
                Case "53;66;79" : EntCAD(idxEnt).Colore = 159
                ' The blocks from 160 onward mirror the earlier orange-to-yellow ones with the
                ' channels swapped. For example, 160 is 0;63;255, just as 20 is 255;63;0.
                Case "0;63;255" : EntCAD(idxEnt).Colore = 160
                Case "170;191;255" : EntCAD(idxEnt).Colore = 161
                Case "0;46;189" : EntCAD(idxEnt).Colore = 162
                Case "126;141;189" : EntCAD(idxEnt).Colore = 163
                Case "0;31;129" : EntCAD(idxEnt).Colore = 164
                Case "86;96;129" : EntCAD(idxEnt).Colore = 165
                Case "0;25;104" : EntCAD(idxEnt).Colore = 166
                Case "69;78;104" : EntCAD(idxEnt).Colore = 167
                Case "0;19;79" : EntCAD(idxEnt).Colore = 168
                Case "53;59;79" : EntCAD(idxEnt).Colore = 169
                Case "170;170;255" : EntCAD(idxEnt).Colore = 171
                Case "0;0;189" : EntCAD(idxEnt).Colore = 172
                Case "126;126;189" : EntCAD(idxEnt).Colore = 173
                Case "0;0;129" : EntCAD(idxEnt).Colore = 174
                Case "86;86;129" : EntCAD(idxEnt).Colore = 175
                Case "0;0;104" : EntCAD(idxEnt).Colore = 176
                Case "69;69;104" : EntCAD(idxEnt).Colore = 177
                Case "0;0;79" : EntCAD(idxEnt).Colore = 178
                Case "53;53;79" : EntCAD(idxEnt).Colore = 179
                Case "63;0;255" : EntCAD(idxEnt).Colore = 180
                Case "191;170;255" : EntCAD(idxEnt).Colore = 181
                Case "46;0;189" : EntCAD(idxEnt).Colore = 182
                Case "141;126;189" : EntCAD(idxEnt).Colore = 183
                Case "31;0;129" : EntCAD(idxEnt).Colore = 184
                Case "96;86;129" : EntCAD(idxEnt).Colore = 185
                Case "25;0;104" : EntCAD(idxEnt).Colore = 186
                Case "78;69;104" : EntCAD(idxEnt).Colore = 187
                Case "19;0;79" : EntCAD(idxEnt).Colore = 188
                Case "59;53;79" : EntCAD(idxEnt).Colore = 189
                ' Violet hues continue the same stepping. Here the blue component stays at the
                ' block's top value while red rises from 127 at 190 to 191 at 200.
                Case "127;0;255" : EntCAD(idxEnt).Colore = 190
                Case "212;170;255" : EntCAD(idxEnt).Colore = 191
                Case "94;0;189" : EntCAD(idxEnt).Colore = 192
                Case "157;126;189" : EntCAD(idxEnt).Colore = 193
                Case "64;0;129" : EntCAD(idxEnt).Colore = 194
                Case "107;86;129" : EntCAD(idxEnt).Colore = 195
                Case "52;0;104" : EntCAD(idxEnt).Colore = 196
                Case "86;69;104" : EntCAD(idxEnt).Colore = 197
                Case "39;0;79" : EntCAD(idxEnt).Colore = 198
                Case "66;53;79" : EntCAD(idxEnt).Colore = 199
                Case "191;0;255" : EntCAD(idxEnt).Colore = 200
                Case "234;170;255" : EntCAD(idxEnt).Colore = 201
                Case "141;0;189" : EntCAD(idxEnt).Colore = 202
                Case "173;126;189" : EntCAD(idxEnt).Colore = 203
                Case "96;0;129" : EntCAD(idxEnt).Colore = 204
                Case "118;86;129" : EntCAD(idxEnt).Colore = 205
                Case "78;0;104" : EntCAD(idxEnt).Colore = 206
                Case "95;69;104" : EntCAD(idxEnt).Colore = 207
                Case "59;0;79" : EntCAD(idxEnt).Colore = 208 'era 247 ma in NBOUND è diversa la codifica
                Case "73;53;79" : EntCAD(idxEnt).Colore = 209 'era 247 ma in NBOUND è diversa la codifica
                ' The magenta block starts with its tint at 211. Its pure form 255;0;255 was
                ' matched by index 6.
                Case "255;170;255" : EntCAD(idxEnt).Colore = 211
                Case "189;0;189" : EntCAD(idxEnt).Colore = 212
                Case "189;126;189" : EntCAD(idxEnt).Colore = 213
                Case "129;0;129" : EntCAD(idxEnt).Colore = 214
                Case "129;86;129" : EntCAD(idxEnt).Colore = 215
                Case "104;0;104" : EntCAD(idxEnt).Colore = 216
                Case "104;69;104" : EntCAD(idxEnt).Colore = 217
                Case "79;0;79" : EntCAD(idxEnt).Colore = 218
                Case "79;53;79" : EntCAD(idxEnt).Colore = 219
                Case "255;0;191" : EntCAD(idxEnt).Colore = 220
                Case "255;170;234" : EntCAD(idxEnt).Colore = 221
                Case "189;0;141" : EntCAD(idxEnt).Colore = 222
                Case "189;126;173" : EntCAD(idxEnt).Colore = 223
                Case "129;0;96" : EntCAD(idxEnt).Colore = 224
                Case "129;86;118" : EntCAD(idxEnt).Colore = 225
                Case "104;0;78" : EntCAD(idxEnt).Colore = 226
                Case "104;69;95" : EntCAD(idxEnt).Colore = 227
                Case "79;0;59" : EntCAD(idxEnt).Colore = 228
                Case "79;53;73" : EntCAD(idxEnt).Colore = 229
                ' The hue then steps back from magenta toward red. Red stays at the top value
                ' while blue falls: 191 at 220, 127 at 230 and 63 at 240.
                Case "255;0;127" : EntCAD(idxEnt).Colore = 230
                Case "255;170;212" : EntCAD(idxEnt).Colore = 231
                Case "189;0;94" : EntCAD(idxEnt).Colore = 232
                Case "189;126;157" : EntCAD(idxEnt).Colore = 233
                Case "129;0;64" : EntCAD(idxEnt).Colore = 234
                Case "129;86;107" : EntCAD(idxEnt).Colore = 235
                Case "104;0;52" : EntCAD(idxEnt).Colore = 236
                Case "104;69;86" : EntCAD(idxEnt).Colore = 237
                Case "79;0;39" : EntCAD(idxEnt).Colore = 238
                Case "79;53;66" : EntCAD(idxEnt).Colore = 239
                Case "255;0;63" : EntCAD(idxEnt).Colore = 240
                Case "255;170;191" : EntCAD(idxEnt).Colore = 241
                Case "189;0;46" : EntCAD(idxEnt).Colore = 242
                Case "189;126;141" : EntCAD(idxEnt).Colore = 243
                Case "129;0;31" : EntCAD(idxEnt).Colore = 244
                Case "129;86;96" : EntCAD(idxEnt).Colore = 245
                Case "104;0;25" : EntCAD(idxEnt).Colore = 246
                Case "104;69;78" : EntCAD(idxEnt).Colore = 247
                Case "79;0;19" : EntCAD(idxEnt).Colore = 248
                Case "79;53;59" : EntCAD(idxEnt).Colore = 249
                ' Indices 250 to 254 form a separate grey ramp, apart from the greys at 8 and 9.
                ' So 128;128;128 yields 9, while 130;130;130 yields 253.
                Case "51;51;51" : EntCAD(idxEnt).Colore = 250
                Case "80;80;80" : EntCAD(idxEnt).Colore = 251
                Case "105;105;105" : EntCAD(idxEnt).Colore = 252
                Case "130;130;130" : EntCAD(idxEnt).Colore = 253
                ' Both 190;190;190 and 192;192;192 yield 254. This is the only index shared by two
                ' listed triples.
                Case "190;190;190" : EntCAD(idxEnt).Colore = 254
                Case "192;192;192" : EntCAD(idxEnt).Colore = 254
                ' Any unlisted triple lands here and gets 8, the same index as 65;65;65. For
                ' example, 255;128;0 from #FF8000 ends up here even though it is one unit away
                ' from index 30.
                Case Else : EntCAD(idxEnt).Colore = 8

            End Select

        End If

    End Sub

End Class
