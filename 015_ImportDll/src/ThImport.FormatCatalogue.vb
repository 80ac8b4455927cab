Imports Language.Lingue
Imports Commons
Imports TVGL
Imports VTDGLOBALS

Partial Public Class ThImport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the import-format table in ElencoFormati slots 1 to 95, one slot per format, then
    ''' sorts it and fills the list. Five slots (47, 69, 72, 75, 81) are filled only in some
    ''' editions, chosen by VerPers. The whole table is rebuilt on every call.
    ''' </summary>
    Private Sub CaricaFormati()
        ' i is only the counter of the reset loop. Short covers 1 to 95 with a wide margin, so
        ' raising the table bound to a few hundred slots would not need a wider type.
        Dim i As Short
        ' ReDim without Preserve throws away any earlier table, so each call rebuilds the
        ' catalogue from nothing. The bound 95 gives slots 0 to 95, and slot 0 is never filled
        ' here. A new format needs slot 96, with this bound and the reset loop limit raised to
        ' match. Otherwise its first assignment throws IndexOutOfRangeException.
        ReDim ElencoFormati(95)
        ' Every used slot is reset before any entry is written. Fields an entry does not assign
        ' therefore read as empty strings, which is what lets an entry set, for example, only
        ' OpAgg3 and leave the other switches blank. OpEsp, Tipo and id are not reset here, so
        ' they keep the values ReDim gave them until an entry sets them.
        For i = 1 To 95
            ' Each string field is overwritten here whatever ReDim left in it. An entry that never
            ' touches a field therefore ends with the same value as one that assigns ""
            ' explicitly, as slots 90, 93 and 94 do for some OpAgg fields.
            ElencoFormati(i).NomeFormato = ""
            ElencoFormati(i).Filter = ""
            ElencoFormati(i).DirHelp = ""
            ElencoFormati(i).FileEsempio = ""
            ElencoFormati(i).OpAgg1 = ""
            ElencoFormati(i).OpAgg2 = ""
            ElencoFormati(i).OpAgg3 = ""
            ElencoFormati(i).OpAgg4 = ""
            ElencoFormati(i).OpAgg5 = ""
            ElencoFormati(i).OpAgg6 = ""
            ElencoFormati(i).OpAgg7 = ""
            ' ProceduraGuidata starts False for every slot, and only the entries below that set it
            ' to True turn it on.
            ElencoFormati(i).ProceduraGuidata = False
        Next i
        ' Every entry writes its fields in the same order: name, filter, help path, sample file,
        ' switches, OpEsp, Tipo, id and, for some, ProceduraGuidata. The fields are independent,
        ' so that order has no meaning. Names, filters, help paths and sample names are stored as
        ' literal text. Only the switch labels go through TradGlob.TraduciDaMemoria.
        ElencoFormati(1).NomeFormato = "Carlson SurvCE formato rw5"
        ' Filter uses the FileDialog.Filter layout, where description and pattern alternate and
        ' are separated by "|". The number of parts must stay even, or assigning the string to a
        ' file dialog throws ArgumentException. Every entry ends with an all-files pair as its
        ' last choice.
        ElencoFormati(1).Filter = "Carlson SurvCE rw5 (*.rw5)|*.rw5|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ' Assigning "" repeats what the reset loop already stored. Only seven entries give DirHelp
        ' a path: slots 7, 8, 27, 46, 58, 60 and 63. Each of those paths starts with "\Strumenti".
        ElencoFormati(1).DirHelp = ""
        ' Sample file names are shared between entries. survce.rw5 is also named by slot 73, and
        ' fielgeniusraw.raw by slots 2, 14 and 74. Renaming or removing a sample file affects
        ' every entry that names it.
        ElencoFormati(1).FileEsempio = "survce.rw5"
        ' The switch labels are stored as TradGlob.TraduciDaMemoria returns them when this method
        ' runs. They are not looked up again afterwards unless the method runs again.
        ElencoFormati(1).OpAgg1 = TradGlob.TraduciDaMemoria("Esporta Lat Lon se disponibili")
        ' "Esporta coordinate calcolate" appears in this entry alone. Slot 2 otherwise offers the
        ' same four switches as this entry. Because it leaves this one out, each of its remaining
        ' switches sits one position lower.
        ElencoFormati(1).OpAgg2 = TradGlob.TraduciDaMemoria("Esporta coordinate calcolate")
        ' Two wordings run through the table, "Importa punti XYZ del controller" and "Importa
        ' punti XYZ dello strumento", and each entry uses at most one of them. Slot 73 passes a
        ' third, shorter text. Each of these is a separate string passed to TraduciDaMemoria, so
        ' changing one wording does not reach the others.
        ElencoFormati(1).OpAgg3 = TradGlob.TraduciDaMemoria("Importa punti XYZ del controller")
        ElencoFormati(1).OpAgg4 = TradGlob.TraduciDaMemoria("Elimina punti GPS doppi")
        ' The same switch text sits in different OpAgg slots from one entry to another. "Elimina
        ' punti GPS doppi" is OpAgg4 here, OpAgg3 in slot 2 and OpAgg1 in slot 7. Slot numbers are
        ' per entry, not fixed per option.
        ElencoFormati(1).OpAgg5 = TradGlob.TraduciDaMemoria("Coordinate del punto a terra (h. ant. = 0)")
        ' Across this table OpEsp takes only the values 0, 1 and 2, and Tipo takes 0, 1 and, for
        ' slot 23 alone, 2.
        ElencoFormati(1).OpEsp = 0
        ' No entry pairs a nonzero OpEsp with Tipo 0. Every entry with OpEsp 1 or 2 has Tipo 1,
        ' except slot 23, which has OpEsp 1 and Tipo 2. Tipo 1 also appears with OpEsp 0, as here
        ' and in slots 2, 4, 14, 30, 49, 53, 54, 73, 74, 86 and 95.
        ElencoFormati(1).Tipo = 1
        ' id copies the slot number for every entry except slot 95, so it still identifies the
        ' format after its position in the array changes.
        ElencoFormati(1).id = 1
        ' The filter text of this entry is repeated character for character by slot 74. Editing
        ' one of the two does not change the other.
        ElencoFormati(2).NomeFormato = "MicroSurvey FieldGenius formato raw"
        ElencoFormati(2).Filter = "MicroSurvey FieldGenius (*.raw)|*.raw|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(2).DirHelp = ""
        ElencoFormati(2).FileEsempio = "fielgeniusraw.raw"
        ElencoFormati(2).OpAgg1 = TradGlob.TraduciDaMemoria("Esporta Lat Lon se disponibili")
        ElencoFormati(2).OpAgg2 = TradGlob.TraduciDaMemoria("Importa punti XYZ del controller")
        ElencoFormati(2).OpAgg3 = TradGlob.TraduciDaMemoria("Elimina punti GPS doppi")
        ElencoFormati(2).OpAgg4 = TradGlob.TraduciDaMemoria("Coordinate del punto a terra (h. ant. = 0)")
        ElencoFormati(2).OpEsp = 0
        ElencoFormati(2).Tipo = 1
        ElencoFormati(2).id = 2
        ElencoFormati(3).NomeFormato = "Geomax XPad formato raw"
        ElencoFormati(3).Filter = "Geomax XPad raw (*.raw)|*.raw|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(3).DirHelp = ""
        ElencoFormati(3).FileEsempio = "xpadraw.raw"
        ' Every entry with OpEsp 2 (slots 3, 47, 64, 72 and 81) also sets ProceduraGuidata to
        ' True.
        ElencoFormati(3).OpEsp = 2
        ElencoFormati(3).Tipo = 1
        ElencoFormati(3).id = 3
        ' The reverse does not hold. Slots 4, 66, 68, 69, 70, 75 and 85 set ProceduraGuidata to
        ' True while keeping OpEsp 0. Twelve entries set it in all, and none of those twelve
        ' assigns any OpAgg switch. Their switch fields therefore keep the empty strings from the
        ' reset loop.
        ElencoFormati(3).ProceduraGuidata = True
        ElencoFormati(4).NomeFormato = "Leica GeoForce formato raw"
        ElencoFormati(4).Filter = "Leica GeoForce raw (*.raw)|*.raw|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(4).DirHelp = ""
        ' The sample file xpadraw.raw is also named by slot 3, and both entries take the .raw
        ' pattern as their first filter choice. Renaming that file affects both entries.
        ElencoFormati(4).FileEsempio = "xpadraw.raw"
        ElencoFormati(4).OpEsp = 0
        ElencoFormati(4).Tipo = 1
        ElencoFormati(4).id = 4
        ElencoFormati(4).ProceduraGuidata = True
        ' Slots 5 and 6 carry the same filter text, the same two switches, OpEsp 1 and Tipo 1.
        ' Among their fields, only the name, the sample file and id tell them apart.
        ElencoFormati(5).NomeFormato = "Leica GSI codifica a 8 caratteri"
        ElencoFormati(5).Filter = "Leica GSI (*.gsi)|*.gsi|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(5).DirHelp = ""
        ElencoFormati(5).FileEsempio = "leicagsi8.gsi"
        ' "Doppia precisione" is set only in slots 5, 6 and 82. In all three it is OpAgg1, with
        ' "Importa punti XYZ dello strumento" as OpAgg2, so those positions match across the three
        ' entries.
        ElencoFormati(5).OpAgg1 = TradGlob.TraduciDaMemoria("Doppia precisione")
        ElencoFormati(5).OpAgg2 = TradGlob.TraduciDaMemoria("Importa punti XYZ dello strumento")
        ' Fourteen entries set OpEsp to 1: slots 5, 6, 9, 11, 12, 16, 20, 21, 23, 35, 50, 51, 82
        ' and 83. None of them sets ProceduraGuidata.
        ElencoFormati(5).OpEsp = 1
        ElencoFormati(5).Tipo = 1
        ElencoFormati(5).id = 5
        ElencoFormati(6).NomeFormato = "Leica GSI codifica a 16 caratteri"
        ElencoFormati(6).Filter = "Leica GSI (*.gsi)|*.gsi|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(6).DirHelp = ""
        ElencoFormati(6).FileEsempio = "leicagsi16.gsi"
        ElencoFormati(6).OpAgg1 = TradGlob.TraduciDaMemoria("Doppia precisione")
        ElencoFormati(6).OpAgg2 = TradGlob.TraduciDaMemoria("Importa punti XYZ dello strumento")
        ElencoFormati(6).OpEsp = 1
        ElencoFormati(6).Tipo = 1
        ElencoFormati(6).id = 6
        ElencoFormati(7).NomeFormato = "Leica Geo Office (LGO) con file formato (.cst)"
        ElencoFormati(7).Filter = "Leica formato esportazione (*.cst)|*.cst|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ' This entry has a help path but no sample file. DirHelp and FileEsempio vary
        ' independently of each other: slots 58, 60 and 63 fill both, while slots 7, 8, 27 and 46
        ' leave the sample empty.
        ElencoFormati(7).DirHelp = "\Strumenti\Leica\LGO"
        ElencoFormati(7).FileEsempio = ""
        ElencoFormati(7).OpAgg1 = TradGlob.TraduciDaMemoria("Elimina punti GPS doppi")
        ElencoFormati(7).OpAgg2 = TradGlob.TraduciDaMemoria("Importa punti XYZ dello strumento")
        ElencoFormati(7).OpAgg3 = TradGlob.TraduciDaMemoria("Coordinate del punto a terra (h. ant. = 0)")
        ElencoFormati(7).OpEsp = 0
        ElencoFormati(7).Tipo = 0
        ElencoFormati(7).id = 7
        ' Slot 8 sets no sample file and no switch. Its filter text is identical to the GSI filter
        ' of slot 5, so it is told apart only by its name, its help path and id.
        ElencoFormati(8).NomeFormato = "Leica serie Viva (istruzioni)"
        ElencoFormati(8).Filter = "Leica GSI (*.gsi)|*.gsi|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(8).DirHelp = "\Strumenti\Leica\Viva"
        ElencoFormati(8).FileEsempio = ""
        ElencoFormati(8).OpEsp = 0
        ElencoFormati(8).Tipo = 0
        ElencoFormati(8).id = 8
        ElencoFormati(9).NomeFormato = "Nikon Raw Data Format (estensione raw)"
        ElencoFormati(9).Filter = "Nikon raw data format (*.raw)|*.raw|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(9).DirHelp = ""
        ElencoFormati(9).FileEsempio = "nikonraw.raw"
        ElencoFormati(9).OpAgg1 = TradGlob.TraduciDaMemoria("Importa punti XYZ dello strumento")
        ElencoFormati(9).OpEsp = 1
        ElencoFormati(9).Tipo = 1
        ElencoFormati(9).id = 9
        ElencoFormati(10).NomeFormato = "Nikon Raw Data Format serie Nivo (estensione raw)"
        ElencoFormati(10).Filter = "Nikon raw data format (*.raw)|*.raw|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(10).DirHelp = ""
        ElencoFormati(10).FileEsempio = "nikonrawnivo.raw"
        ElencoFormati(10).OpEsp = 0
        ElencoFormati(10).Tipo = 0
        ElencoFormati(10).id = 10
        ElencoFormati(11).NomeFormato = "Sokkia formato SDR33 sdr"
        ElencoFormati(11).Filter = "Sokkia SDR33 (*.sdr)|*.sdr|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(11).DirHelp = ""
        ElencoFormati(11).FileEsempio = "sokkiasdr33.sdr"
        ElencoFormati(11).OpAgg1 = TradGlob.TraduciDaMemoria("Importa punti XYZ dello strumento")
        ElencoFormati(11).OpEsp = 1
        ElencoFormati(11).Tipo = 1
        ElencoFormati(11).id = 11
        ElencoFormati(12).NomeFormato = "Sokkia formato SDR2x sdr"
        ElencoFormati(12).Filter = "Sokkia SDR2x (*.sdr)|*.sdr|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(12).DirHelp = ""
        ElencoFormati(12).FileEsempio = "sokkiasdr2x.sdr"
        ' Here OpEsp 1 comes with no switch at all. The same holds for slots 16, 23, 50 and 51, so
        ' whether OpEsp is nonzero does not depend on whether any OpAgg field is filled.
        ElencoFormati(12).OpEsp = 1
        ElencoFormati(12).Tipo = 1
        ElencoFormati(12).id = 12
        ElencoFormati(13).NomeFormato = "Trimble formato dc versione 6/10"
        ElencoFormati(13).Filter = "Trimble dc (*.dc)|*.dc|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(13).DirHelp = ""
        ElencoFormati(13).FileEsempio = "trimbledc.dc"
        ' "Collega punti intersezione" appears only in this entry, as OpAgg1.
        ElencoFormati(13).OpAgg1 = TradGlob.TraduciDaMemoria("Collega punti intersezione")
        ElencoFormati(13).OpAgg2 = TradGlob.TraduciDaMemoria("Importa punti XYZ del controller")
        ElencoFormati(13).OpAgg3 = TradGlob.TraduciDaMemoria("Elimina punti GPS doppi")
        ElencoFormati(13).OpEsp = 0
        ElencoFormati(13).Tipo = 0
        ElencoFormati(13).id = 13
        ElencoFormati(14).NomeFormato = "Navcom FieldGenius Controller formato raw"
        ElencoFormati(14).Filter = "FieldGenius Controller (*.raw)|*.raw|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(14).DirHelp = ""
        ElencoFormati(14).FileEsempio = "fielgeniusraw.raw"
        ElencoFormati(14).OpAgg1 = TradGlob.TraduciDaMemoria("Esporta Lat Lon se disponibili")
        ElencoFormati(14).OpAgg2 = TradGlob.TraduciDaMemoria("Importa punti XYZ del controller")
        ElencoFormati(14).OpEsp = 0
        ElencoFormati(14).Tipo = 1
        ElencoFormati(14).id = 14
        ElencoFormati(15).NomeFormato = "Zeiss (Trimble) formato M5"
        ElencoFormati(15).Filter = "Zeiss M5 (*.zei)|*.zei|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(15).DirHelp = ""
        ElencoFormati(15).FileEsempio = "trimblem5.zei"
        ElencoFormati(15).OpAgg1 = TradGlob.TraduciDaMemoria("Importa punti XYZ dello strumento")
        ElencoFormati(15).OpEsp = 0
        ElencoFormati(15).Tipo = 0
        ElencoFormati(15).id = 15
        ElencoFormati(16).NomeFormato = "Pentax R100/300 (scarico diretto)"
        ElencoFormati(16).Filter = "Pentax R100/300 (*.raw)|*.raw|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(16).DirHelp = ""
        ElencoFormati(16).FileEsempio = "pentaxr100_300.raw"
        ElencoFormati(16).OpEsp = 1
        ElencoFormati(16).Tipo = 1
        ElencoFormati(16).id = 16
        ElencoFormati(17).NomeFormato = "Pentax R100/300 (file txt)"
        ' The first pair of this filter and the text-file pair both use *.txt, so either choice
        ' lists the same files. The same applies to every entry whose own pattern is *.txt, such
        ' as slots 18, 19, 22 and 25.
        ElencoFormati(17).Filter = "Pentax R100/300 (*.txt)|*.txt|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(17).DirHelp = ""
        ElencoFormati(17).FileEsempio = "pentaxr300.txt"
        ElencoFormati(17).OpEsp = 0
        ElencoFormati(17).Tipo = 0
        ElencoFormati(17).id = 17
        ElencoFormati(18).NomeFormato = "Foif RTS/OTS (prima serie)"
        ElencoFormati(18).Filter = "Foif RTS/OTS (*.txt)|*.txt|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(18).DirHelp = ""
        ElencoFormati(18).FileEsempio = "foifrtsots.txt"
        ElencoFormati(18).OpEsp = 0
        ElencoFormati(18).Tipo = 0
        ElencoFormati(18).id = 18
        ElencoFormati(19).NomeFormato = "Foif RTS/OTS (seconda serie)"
        ElencoFormati(19).Filter = "Foif RTS/OTS (*.txt)|*.txt|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(19).DirHelp = ""
        ElencoFormati(19).FileEsempio = "foifrtsots2.txt"
        ElencoFormati(19).OpEsp = 0
        ElencoFormati(19).Tipo = 0
        ElencoFormati(19).id = 19
        ElencoFormati(20).NomeFormato = "Obsato formato GSI"
        ElencoFormati(20).Filter = "Obsato gsi (*.gsi)|*.gsi|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(20).DirHelp = ""
        ElencoFormati(20).FileEsempio = "stonexgsi.gsi"
        ElencoFormati(20).OpAgg1 = TradGlob.TraduciDaMemoria("Importa punti XYZ dello strumento")
        ' This label is not passed through TradGlob.TraduciDaMemoria, unlike the other non-empty
        ' switch labels. It is stored exactly as written whatever the language.
        ElencoFormati(20).OpAgg2 = "Angoli in precisione singola"
        ElencoFormati(20).OpEsp = 1
        ElencoFormati(20).Tipo = 1
        ElencoFormati(20).id = 20
        ElencoFormati(21).NomeFormato = "Trimble, Geodat, Geotronics GEO"
        ElencoFormati(21).Filter = "Geotronics GEO (*.geo)|*.geo|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(21).DirHelp = ""
        ElencoFormati(21).FileEsempio = "geotronicsgeo.geo"
        ' "Descrizione dopo punto" appears in this entry alone, as OpAgg1, with the instrument XYZ
        ' switch in OpAgg2.
        ElencoFormati(21).OpAgg1 = TradGlob.TraduciDaMemoria("Descrizione dopo punto")
        ElencoFormati(21).OpAgg2 = TradGlob.TraduciDaMemoria("Importa punti XYZ dello strumento")
        ElencoFormati(21).OpEsp = 1
        ElencoFormati(21).Tipo = 1
        ElencoFormati(21).id = 21
        ElencoFormati(22).NomeFormato = "Topcon GTS 500/700/800"
        ElencoFormati(22).Filter = "Topcon GTS 700 (*.txt)|*.txt|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(22).DirHelp = ""
        ElencoFormati(22).FileEsempio = "topcongts7.txt"
        ElencoFormati(22).OpEsp = 0
        ElencoFormati(22).Tipo = 0
        ElencoFormati(22).id = 22
        ElencoFormati(23).NomeFormato = "Nikon DTM 500/700"
        ElencoFormati(23).Filter = "Nikon DTM 500/700 (*.txt)|*.txt|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(23).DirHelp = ""
        ElencoFormati(23).FileEsempio = "nikonout.txt"
        ElencoFormati(23).OpEsp = 1
        ' Slot 23 is the only entry with Tipo 2.
        ElencoFormati(23).Tipo = 2
        ElencoFormati(23).id = 23
        ElencoFormati(24).NomeFormato = "PF Cad GPS Kit (estensione pgp)"
        ElencoFormati(24).Filter = "PFCad GPS Kit (*.pgp)|*.pgp|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(24).DirHelp = ""
        ElencoFormati(24).FileEsempio = "pfcadpgp.pgp"
        ElencoFormati(24).OpEsp = 0
        ElencoFormati(24).Tipo = 0
        ElencoFormati(24).id = 24
        ' The ";" here is ordinary text inside the display name. Only in Filter patterns does ";"
        ' separate masks.
        ElencoFormati(25).NomeFormato = "Trimble 3300 ; Zeiss Elta R45/55"
        ElencoFormati(25).Filter = "Trimble 3300 (*.txt)|*.txt|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(25).DirHelp = ""
        ElencoFormati(25).FileEsempio = "trimblezeiss.txt"
        ElencoFormati(25).OpEsp = 0
        ElencoFormati(25).Tipo = 0
        ElencoFormati(25).id = 25
        ElencoFormati(26).NomeFormato = "Topcon GTS formato lbc (estensione lbc)"
        ElencoFormati(26).Filter = "Topcon GTS lbc (*.lbc)|*.lbc|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(26).DirHelp = ""
        ElencoFormati(26).FileEsempio = "topconlbc.lbc"
        ElencoFormati(26).OpEsp = 0
        ElencoFormati(26).Tipo = 0
        ElencoFormati(26).id = 26
        ' The leading space is part of the name. A comparison by name, whether character by
        ' character or culture-aware, places a space before letters, so this entry lands ahead of
        ' the lettered names. Trimming the space changes its position.
        ElencoFormati(27).NomeFormato = " Altri formati"
        ' This filter has only two pairs, text files and all files. It offers no format-specific
        ' pattern, so text files are the first choice.
        ElencoFormati(27).Filter = "File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ' Unlike the other non-empty DirHelp values, which name folders, this one names an .rtf
        ' file.
        ElencoFormati(27).DirHelp = "\Strumenti\altri.rtf"
        ElencoFormati(27).FileEsempio = ""
        ElencoFormati(27).OpEsp = 0
        ElencoFormati(27).Tipo = 0
        ElencoFormati(27).id = 27
        ElencoFormati(28).NomeFormato = "Topcon Geotop formato mm2"
        ElencoFormati(28).Filter = "Topcon Geotop mm2 (*.mm2)|*.mm2|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(28).DirHelp = ""
        ElencoFormati(28).FileEsempio = "geotopmm2.mm2"
        ElencoFormati(28).OpEsp = 0
        ElencoFormati(28).Tipo = 0
        ElencoFormati(28).id = 28
        ElencoFormati(29).NomeFormato = "Nikon DTM formato fld"
        ElencoFormati(29).Filter = "Nikon DTM fld (*.fld)|*.fld|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(29).DirHelp = ""
        ElencoFormati(29).FileEsempio = "nikondtmfld.fld"
        ElencoFormati(29).OpEsp = 0
        ElencoFormati(29).Tipo = 0
        ElencoFormati(29).id = 29
        ElencoFormati(30).NomeFormato = "Topcon Geopro formato mm3"
        ElencoFormati(30).Filter = "Topcon Geopro mm3 (*.mm3)|*.mm3|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(30).DirHelp = ""
        ElencoFormati(30).FileEsempio = "topconmm3.mm3"
        ' The two switches and their positions here are the same as in slot 95. Both entries also
        ' set Tipo 1 with OpEsp 0.
        ElencoFormati(30).OpAgg1 = TradGlob.TraduciDaMemoria("Importa punti XYZ del controller")
        ElencoFormati(30).OpAgg2 = TradGlob.TraduciDaMemoria("Elimina punti GPS doppi")
        ElencoFormati(30).OpEsp = 0
        ElencoFormati(30).Tipo = 1
        ElencoFormati(30).id = 30
        ElencoFormati(31).NomeFormato = "Keytop GPS formato stl"
        ElencoFormati(31).Filter = "Keytop GPS (*.stl)|*.stl|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(31).DirHelp = ""
        ElencoFormati(31).FileEsempio = "keytopstl.stl"
        ElencoFormati(31).OpEsp = 0
        ElencoFormati(31).Tipo = 0
        ElencoFormati(31).id = 31
        ElencoFormati(32).NomeFormato = "Zeiss Elta Psion formato ovd"
        ElencoFormati(32).Filter = "Zeiss Psion ovd (*.ovd)|*.ovd|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(32).DirHelp = ""
        ElencoFormati(32).FileEsempio = "eltapsion.ovd"
        ElencoFormati(32).OpEsp = 0
        ElencoFormati(32).Tipo = 0
        ElencoFormati(32).id = 32
        ElencoFormati(33).NomeFormato = "Nikon Registra formato PRE"
        ElencoFormati(33).Filter = "Nikon Registra pre (*.pre)|*.pre|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(33).DirHelp = ""
        ElencoFormati(33).FileEsempio = "nikonregpre.pre"
        ElencoFormati(33).OpEsp = 0
        ElencoFormati(33).Tipo = 0
        ElencoFormati(33).id = 33
        ElencoFormati(34).NomeFormato = "Leica GSI serie TCR 800/TCA/TCM"
        ElencoFormati(34).Filter = "Leica GSI (*.gsi)|*.gsi|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(34).DirHelp = ""
        ElencoFormati(34).FileEsempio = "gsitcr800.gsi"
        ' The sample gsitcr800.gsi is also named by slot 84.
        ElencoFormati(34).OpAgg1 = TradGlob.TraduciDaMemoria("Importa punti XYZ dello strumento")
        ElencoFormati(34).OpEsp = 0
        ElencoFormati(34).Tipo = 0
        ElencoFormati(34).id = 34
        ElencoFormati(35).NomeFormato = "Nikon DTM formato MG"
        ElencoFormati(35).Filter = "Nikon DTM MG (*.txt)|*.txt|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(35).DirHelp = ""
        ElencoFormati(35).FileEsempio = "nikonmg.txt"
        ElencoFormati(35).OpAgg1 = TradGlob.TraduciDaMemoria("Importa punti XYZ dello strumento")
        ElencoFormati(35).OpEsp = 1
        ElencoFormati(35).Tipo = 1
        ElencoFormati(35).id = 35
        ElencoFormati(36).NomeFormato = "Topcon GPT/GTS standard"
        ElencoFormati(36).Filter = "Topcon GPT/GTS (*.txt)|*.txt|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(36).DirHelp = ""
        ElencoFormati(36).FileEsempio = "topcongpt.txt"
        ElencoFormati(36).OpAgg1 = TradGlob.TraduciDaMemoria("Importa punti XYZ dello strumento")
        ElencoFormati(36).OpEsp = 0
        ElencoFormati(36).Tipo = 0
        ElencoFormati(36).id = 36
        ElencoFormati(37).NomeFormato = "Pentax formato R115N"
        ElencoFormati(37).Filter = "Pentax formato R115N (*.aux)|*.aux|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(37).DirHelp = ""
        ElencoFormati(37).FileEsempio = "pentaxr1xx.aux"
        ElencoFormati(37).OpEsp = 0
        ElencoFormati(37).Tipo = 0
        ElencoFormati(37).id = 37
        ElencoFormati(38).NomeFormato = "Pentax formato SQC"
        ElencoFormati(38).Filter = "Pentax formato SQC (*.txt)|*.txt|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(38).DirHelp = ""
        ElencoFormati(38).FileEsempio = "pentaxsqc.txt"
        ElencoFormati(38).OpEsp = 0
        ElencoFormati(38).Tipo = 0
        ElencoFormati(38).id = 38
        ElencoFormati(39).NomeFormato = "Sokkia Psion ReDa II"
        ElencoFormati(39).Filter = "Sokkia ReDa (*.dat)|*.dat|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(39).DirHelp = ""
        ElencoFormati(39).FileEsempio = "sokkiareda2.dat"
        ElencoFormati(39).OpEsp = 0
        ElencoFormati(39).Tipo = 0
        ElencoFormati(39).id = 39
        ElencoFormati(40).NomeFormato = "Sokkia formato SRG"
        ElencoFormati(40).Filter = "Sokkia SRG (*.srg)|*.srg|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(40).DirHelp = ""
        ElencoFormati(40).FileEsempio = "sokkiasrg.srg"
        ElencoFormati(40).OpEsp = 0
        ElencoFormati(40).Tipo = 0
        ElencoFormati(40).id = 40
        ElencoFormati(41).NomeFormato = "Zeiss (Trimble) formato R5"
        ElencoFormati(41).Filter = "Zeiss R5 (*.txt)|*.txt|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(41).DirHelp = ""
        ElencoFormati(41).FileEsempio = "zeissr5.txt"
        ElencoFormati(41).OpEsp = 0
        ElencoFormati(41).Tipo = 0
        ElencoFormati(41).id = 41
        ElencoFormati(42).NomeFormato = "Pentax Serie 800"
        ElencoFormati(42).Filter = "Pentax serie 800 (*.txt)|*.txt|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(42).DirHelp = ""
        ElencoFormati(42).FileEsempio = "pentax800.txt"
        ElencoFormati(42).OpEsp = 0
        ElencoFormati(42).Tipo = 0
        ElencoFormati(42).id = 42
        ElencoFormati(43).NomeFormato = "Topcon FC100 Controller formato txt (Hyper+)"
        ElencoFormati(43).Filter = "Topcon FC100 (*.txt)|*.txt|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(43).DirHelp = ""
        ElencoFormati(43).FileEsempio = "topconfc100.txt"
        ElencoFormati(43).OpAgg1 = TradGlob.TraduciDaMemoria("Elimina punti GPS doppi")
        ElencoFormati(43).OpEsp = 0
        ElencoFormati(43).Tipo = 0
        ElencoFormati(43).id = 43
        ElencoFormati(44).NomeFormato = "Promark3 GPS (Fabbrini)"
        ElencoFormati(44).Filter = "Promark3 GPS (*.txt)|*.txt|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(44).DirHelp = ""
        ElencoFormati(44).FileEsempio = "promark3_ver.txt"
        ElencoFormati(44).OpEsp = 0
        ElencoFormati(44).Tipo = 0
        ElencoFormati(44).id = 44
        ElencoFormati(45).NomeFormato = "Sokkia GPS controller SDR+ (txt)"
        ElencoFormati(45).Filter = "Sokkia GPS (*.txt)|*.txt|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(45).DirHelp = ""
        ElencoFormati(45).FileEsempio = "sokkiagpssdr.txt"
        ElencoFormati(45).OpEsp = 0
        ElencoFormati(45).Tipo = 0
        ElencoFormati(45).id = 45
        ElencoFormati(46).NomeFormato = "Leica system 900/1200/Leica Viva con file formato (.cst)"
        ElencoFormati(46).Filter = "Leica formato esportazione (*.cst)|*.cst|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(46).DirHelp = "\Strumenti\Leica\1200"
        ElencoFormati(46).FileEsempio = ""
        ElencoFormati(46).OpAgg1 = TradGlob.TraduciDaMemoria("Elimina punti GPS doppi")
        ElencoFormati(46).OpAgg2 = TradGlob.TraduciDaMemoria("Importa punti XYZ dello strumento")
        ' The text passed here, "Coordinate punto a terra (h. ant.=0)", is worded differently from
        ' the "Coordinate del punto a terra (h. ant. = 0)" used by slots 1, 2 and 7.
        ' TraduciDaMemoria therefore receives two separate strings for this switch.
        ElencoFormati(46).OpAgg3 = TradGlob.TraduciDaMemoria("Coordinate punto a terra (h. ant.=0)")
        ElencoFormati(46).OpEsp = 0
        ElencoFormati(46).Tipo = 0
        ElencoFormati(46).id = 46
        ' Slots 47, 72 and 81 are filled only in the NoPers, Obsato and Dev editions. In any other
        ' edition they keep the empty name, filter and switches from the reset loop, and their
        ' OpEsp, Tipo and id stay as ReDim left them. Or does not short-circuit, so all three
        ' comparisons are evaluated, but with plain enum comparisons the result is the same as
        ' OrElse.
        If VerPers = PersonalVer.NoPers Or VerPers = PersonalVer.Obsato Or VerPers = PersonalVer.Dev Then
            ElencoFormati(47).NomeFormato = "Obsato TPS R15 / R1Plus / R2Plus S"
            ' Within one pattern, ";" separates several masks, so this single choice matches both
            ' .r15 and .dat files.
            ElencoFormati(47).Filter = "Obsato R15 / R1Plus / R2Plus (*.r15)|*.r15;*.dat|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
            ElencoFormati(47).DirHelp = ""
            ' The sample stonexr2.dat is also named by slot 72. Both sit inside the same edition
            ' test, so either both are filled or neither is.
            ElencoFormati(47).FileEsempio = "stonexr2.dat"
            ElencoFormati(47).OpEsp = 2
            ElencoFormati(47).Tipo = 1
            ElencoFormati(47).id = 47
            ElencoFormati(47).ProceduraGuidata = True
        End If
        ElencoFormati(48).NomeFormato = "Tripod Data System formato raw (Promark, Navcom)"
        ElencoFormati(48).Filter = "TDS raw (*.raw)|*.raw|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(48).DirHelp = ""
        ElencoFormati(48).FileEsempio = "tds.raw"
        ' "Elimina punti GPS doppi" is OpAgg1 here, while the other entries that offer it use
        ' other OpAgg slots. Its position is fixed only per entry.
        ElencoFormati(48).OpAgg1 = TradGlob.TraduciDaMemoria("Elimina punti GPS doppi")
        ElencoFormati(48).OpEsp = 0
        ElencoFormati(48).Tipo = 0
        ElencoFormati(48).id = 48
        ElencoFormati(49).NomeFormato = "Leica HEXML (estensione xml)"
        ElencoFormati(49).Filter = "Leica Xexml (*.xml)|*.xml|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(49).DirHelp = ""
        ElencoFormati(49).FileEsempio = "leicahexml.xml"
        ' "Importa sistema di riferimento" is set only here, as OpAgg1, and in slot 54, as OpAgg3.
        ElencoFormati(49).OpAgg1 = TradGlob.TraduciDaMemoria("Importa sistema di riferimento")
        ElencoFormati(49).OpAgg2 = TradGlob.TraduciDaMemoria("Importa punti XYZ del controller")
        ElencoFormati(49).OpAgg3 = TradGlob.TraduciDaMemoria("Esporta Lat Lon se disponibili")
        ElencoFormati(49).OpAgg4 = TradGlob.TraduciDaMemoria("Elimina punti GPS doppi")
        ' "Importa entità CAD" is OpAgg5 in slots 49, 53, 54 and 86, and OpAgg1 in slot 65.
        ElencoFormati(49).OpAgg5 = TradGlob.TraduciDaMemoria("Importa entità CAD")
        ' Slots 49 and 54 are the only entries that fill OpAgg6. Both put "Associa immagini ai
        ' punti" there.
        ElencoFormati(49).OpAgg6 = TradGlob.TraduciDaMemoria("Associa immagini ai punti")
        ElencoFormati(49).OpEsp = 0
        ElencoFormati(49).Tipo = 1
        ElencoFormati(49).id = 49
        ElencoFormati(50).NomeFormato = "Trimble serie 3600 (CU 600)"
        ElencoFormati(50).Filter = "Trimble 3600 (*.geo)|*.geo|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(50).DirHelp = ""
        ElencoFormati(50).FileEsempio = "geotronicsgeo.geo"
        ElencoFormati(50).OpEsp = 1
        ElencoFormati(50).Tipo = 1
        ElencoFormati(50).id = 50
        ElencoFormati(51).NomeFormato = "Sanding formato GSI"
        ElencoFormati(51).Filter = "Sanding gsi (*.gsi)|*.gsi|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(51).DirHelp = ""
        ElencoFormati(51).FileEsempio = "stonexgsi.gsi"
        ElencoFormati(51).OpEsp = 1
        ElencoFormati(51).Tipo = 1
        ElencoFormati(51).id = 51
        ElencoFormati(52).NomeFormato = "Trimble GPS formato SDR"
        ElencoFormati(52).Filter = "Trimble GPS SDR (*.sdr)|*.sdr|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(52).DirHelp = ""
        ' The sample sokkiasdr33.sdr is named by slots 11, 52 and 79.
        ElencoFormati(52).FileEsempio = "sokkiasdr33.sdr"
        ElencoFormati(52).OpEsp = 0
        ElencoFormati(52).Tipo = 0
        ElencoFormati(52).id = 52
        ElencoFormati(53).NomeFormato = "Land XML (basi, stazioni, punti e grafica)"
        ElencoFormati(53).Filter = "Land xml (*.xml)|*.xml|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(53).DirHelp = ""
        ' The sample leicahexml.xml is shared by slots 49, 53 and 86.
        ElencoFormati(53).FileEsempio = "leicahexml.xml"
        ' OpAgg1 is set empty, so this entry's switches occupy slots 2 to 5.
        ElencoFormati(53).OpAgg1 = ""
        ' "Importa punti locali XYZ" is set only in slots 53 and 86. Both entries assign the same
        ' four switch texts to the same positions 2 to 5 and name the same sample file.
        ElencoFormati(53).OpAgg2 = TradGlob.TraduciDaMemoria("Importa punti locali XYZ")
        ElencoFormati(53).OpAgg3 = TradGlob.TraduciDaMemoria("Esporta Lat Lon se disponibili")
        ElencoFormati(53).OpAgg4 = TradGlob.TraduciDaMemoria("Elimina punti GPS doppi")
        ElencoFormati(53).OpAgg5 = TradGlob.TraduciDaMemoria("Importa entità CAD")
        ElencoFormati(53).OpEsp = 0
        ElencoFormati(53).Tipo = 1
        ElencoFormati(53).id = 53
        ElencoFormati(54).NomeFormato = "Trimble JobXML (misure e coordinate)"
        ElencoFormati(54).Filter = "Trimble xml (*.jxl)|*.jxl|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(54).DirHelp = ""
        ElencoFormati(54).FileEsempio = "trimblejobxml.jxl"
        ' This is the only entry that fills all seven OpAgg fields. Without the reset of OpAgg7 in
        ' the loop above, every other entry's OpAgg7 would keep whatever ReDim left there.
        ElencoFormati(54).OpAgg1 = TradGlob.TraduciDaMemoria("Importa misure rilevate")
        ElencoFormati(54).OpAgg2 = TradGlob.TraduciDaMemoria("Importa punti XYZ del controller")
        ElencoFormati(54).OpAgg3 = TradGlob.TraduciDaMemoria("Importa sistema di riferimento")
        ElencoFormati(54).OpAgg4 = TradGlob.TraduciDaMemoria("Esporta Lat Lon se disponibili")
        ElencoFormati(54).OpAgg5 = TradGlob.TraduciDaMemoria("Importa entità CAD")
        ElencoFormati(54).OpAgg6 = TradGlob.TraduciDaMemoria("Associa immagini ai punti")
        ElencoFormati(54).OpAgg7 = TradGlob.TraduciDaMemoria("Elimina punti GPS doppi")
        ElencoFormati(54).OpEsp = 0
        ElencoFormati(54).Tipo = 1
        ElencoFormati(54).id = 54
        ElencoFormati(55).NomeFormato = "HI Targhet csv (HI Road)"
        ElencoFormati(55).Filter = "Hi Targhet csv (*.csv)|*.csv|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(55).DirHelp = ""
        ElencoFormati(55).FileEsempio = ""
        ElencoFormati(55).OpAgg1 = TradGlob.TraduciDaMemoria("Importa punti XYZ dello strumento")
        ElencoFormati(55).OpEsp = 0
        ElencoFormati(55).Tipo = 0
        ElencoFormati(55).id = 55
        ElencoFormati(56).NomeFormato = "Nikon DTM serie 700 (diretto)"
        ElencoFormati(56).Filter = "Nikon DTM 700 (*.txt)|*.txt|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(56).DirHelp = ""
        ElencoFormati(56).FileEsempio = "dtm750.txt"
        ElencoFormati(56).OpAgg1 = TradGlob.TraduciDaMemoria("Importa punti XYZ dello strumento")
        ElencoFormati(56).OpEsp = 0
        ElencoFormati(56).Tipo = 0
        ElencoFormati(56).id = 56
        ElencoFormati(57).NomeFormato = "Foif RTS serie 100"
        ElencoFormati(57).Filter = "Foif RTS 100 (*.dat)|*.dat|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(57).DirHelp = ""
        ElencoFormati(57).FileEsempio = "foifrts100.dat"
        ElencoFormati(57).OpAgg1 = TradGlob.TraduciDaMemoria("Importa punti XYZ dello strumento")
        ElencoFormati(57).OpEsp = 0
        ElencoFormati(57).Tipo = 0
        ElencoFormati(57).id = 57
        ElencoFormati(58).NomeFormato = "Geomax ZGP GPS file txt (file formato frt)"
        ElencoFormati(58).Filter = "Geoamx ZGP GPS (*.txt)|*.txt|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(58).DirHelp = "\Strumenti\Geomax\ZGP"
        ElencoFormati(58).FileEsempio = "geomax_zgp.txt"
        ' "Importa punti Lat. Long." appears only in this entry.
        ElencoFormati(58).OpAgg1 = TradGlob.TraduciDaMemoria("Importa punti Lat. Long.")
        ElencoFormati(58).OpEsp = 0
        ElencoFormati(58).Tipo = 0
        ElencoFormati(58).id = 58
        ElencoFormati(59).NomeFormato = "Kolida SurvX formato csv"
        ElencoFormati(59).Filter = "Kolida SurvX csv (*.csv)|*.csv|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(59).DirHelp = ""
        ElencoFormati(59).FileEsempio = "kolida_survx.csv"
        ElencoFormati(59).OpAgg1 = TradGlob.TraduciDaMemoria("Importa punti XYZ dello strumento")
        ElencoFormati(59).OpEsp = 0
        ElencoFormati(59).Tipo = 0
        ElencoFormati(59).id = 59
        ElencoFormati(60).NomeFormato = "Geomax Zoom TPS (file formato frt)"
        ElencoFormati(60).Filter = "Geoamx Zoom TPS (*.asc)|*.asc|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(60).DirHelp = "\Strumenti\Geomax\Zoom"
        ElencoFormati(60).FileEsempio = "geomax_zoom.asc"
        ElencoFormati(60).OpAgg1 = TradGlob.TraduciDaMemoria("Importa punti XYZ dello strumento")
        ElencoFormati(60).OpEsp = 0
        ElencoFormati(60).Tipo = 0
        ElencoFormati(60).id = 60
        ElencoFormati(61).NomeFormato = "Keytop GTS formato txt"
        ElencoFormati(61).Filter = "Keytop GTS txt (*.txt)|*.txt|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(61).DirHelp = ""
        ElencoFormati(61).FileEsempio = "keytop_gts.txt"
        ElencoFormati(61).OpEsp = 0
        ElencoFormati(61).Tipo = 0
        ElencoFormati(61).id = 61
        ElencoFormati(62).NomeFormato = "Foif SurPad formato csv"
        ElencoFormati(62).Filter = "Foif SurPad csv (*.csv)|*.csv|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(62).DirHelp = ""
        ' The sample kolida_survx.csv is also named by slot 59.
        ElencoFormati(62).FileEsempio = "kolida_survx.csv"
        ElencoFormati(62).OpAgg1 = TradGlob.TraduciDaMemoria("Importa punti XYZ dello strumento")
        ElencoFormati(62).OpEsp = 0
        ElencoFormati(62).Tipo = 0
        ElencoFormati(62).id = 62
        ElencoFormati(63).NomeFormato = "Leica TPS/TCR (file formato frt)"
        ElencoFormati(63).Filter = "Leica TPS/TCR (*.asc)|*.asc|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(63).DirHelp = "\Strumenti\Leica\TPS"
        ' The sample geomax_zoom.asc is also named by slot 60. Both entries take *.asc as their
        ' first pattern.
        ElencoFormati(63).FileEsempio = "geomax_zoom.asc"
        ElencoFormati(63).OpAgg1 = TradGlob.TraduciDaMemoria("Importa punti XYZ dello strumento")
        ElencoFormati(63).OpEsp = 0
        ElencoFormati(63).Tipo = 0
        ElencoFormati(63).id = 63
        ElencoFormati(64).NomeFormato = "Obsato Cube-a file PD"
        ' This filter has two pairs only, the format's own pattern and all files, with no separate
        ' text-file choice. Several later entries use the same two-pair form, among them slots 65
        ' to 70, 80, 83, 85 and 88 to 94.
        ElencoFormati(64).Filter = "Obsato Cube-a (*.pd)|*.pd|Tutti i file (*.*)|*.*"
        ElencoFormati(64).DirHelp = ""
        ElencoFormati(64).FileEsempio = ""
        ElencoFormati(64).OpEsp = 2
        ElencoFormati(64).Tipo = 1
        ElencoFormati(64).id = 64
        ElencoFormati(64).ProceduraGuidata = True
        ElencoFormati(65).NomeFormato = "Google Earth KML"
        ElencoFormati(65).Filter = "Google Earth kml (*.kml)|*.kml|Tutti i file (*.*)|*.*"
        ElencoFormati(65).DirHelp = ""
        ' prova.kml is the only sample file named for the KML entry. Its single switch, in OpAgg1,
        ' is the CAD import label that other entries place in OpAgg5.
        ElencoFormati(65).FileEsempio = "prova.kml"
        ElencoFormati(65).OpAgg1 = TradGlob.TraduciDaMemoria("Importa entità CAD")
        ElencoFormati(65).OpEsp = 0
        ElencoFormati(65).Tipo = 0
        ElencoFormati(65).id = 65
        ElencoFormati(66).NomeFormato = "Kolida SurvX file PD"
        ElencoFormati(66).Filter = "Kolida SurvX (*.pd)|*.pd|Tutti i file (*.*)|*.*"
        ElencoFormati(66).DirHelp = ""
        ElencoFormati(66).FileEsempio = ""
        ElencoFormati(66).OpEsp = 0
        ElencoFormati(66).Tipo = 0
        ElencoFormati(66).id = 66
        ElencoFormati(66).ProceduraGuidata = True
        ElencoFormati(67).NomeFormato = "Sokkia SET formato SCR2"
        ElencoFormati(67).Filter = "Sokkia SCR2 (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(67).DirHelp = ""
        ElencoFormati(67).FileEsempio = "sokkia_scr2.txt"
        ElencoFormati(67).OpEsp = 0
        ElencoFormati(67).Tipo = 0
        ElencoFormati(67).id = 67
        ElencoFormati(68).NomeFormato = "Foif SurPad file PD"
        ElencoFormati(68).Filter = "Foif SurPad (*.pd)|*.pd|Tutti i file (*.*)|*.*"
        ElencoFormati(68).DirHelp = ""
        ElencoFormati(68).FileEsempio = ""
        ElencoFormati(68).OpEsp = 0
        ElencoFormati(68).Tipo = 0
        ElencoFormati(68).id = 68
        ElencoFormati(68).ProceduraGuidata = True
        ' This edition test is not the one used for the Obsato TPS slots: TS takes the place of
        ' Dev. Slots 69 and 75 use this test, and outside these editions they stay empty.
        If VerPers = PersonalVer.NoPers Or VerPers = PersonalVer.Obsato Or VerPers = PersonalVer.TS Then
            ' This slot is filled only under the NoPers, Obsato or TS editions, and like the other
            ' guided entries it sets no switch or sample file.
            ElencoFormati(69).NomeFormato = "Tersus GNSS controller Nuwa"
            ElencoFormati(69).Filter = "Tersus Nuwa (*.tw)|*.tw|Tutti i file (*.*)|*.*"
            ElencoFormati(69).DirHelp = ""
            ElencoFormati(69).FileEsempio = ""
            ElencoFormati(69).OpEsp = 0
            ElencoFormati(69).Tipo = 0
            ElencoFormati(69).id = 69
            ElencoFormati(69).ProceduraGuidata = True
        End If
        ElencoFormati(70).NomeFormato = "Ruide SurvX file PD"
        ElencoFormati(70).Filter = "Ruide SurvX file PD (*.pd)|*.pd|Tutti i file (*.*)|*.*"
        ElencoFormati(70).DirHelp = ""
        ElencoFormati(70).FileEsempio = ""
        ElencoFormati(70).OpEsp = 0
        ElencoFormati(70).Tipo = 0
        ElencoFormati(70).id = 70
        ElencoFormati(70).ProceduraGuidata = True
        ElencoFormati(71).NomeFormato = "Foif RTS serie 300"
        ElencoFormati(71).Filter = "Foif RTS 300 (*.mes)|*.mes|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(71).DirHelp = ""
        ElencoFormati(71).FileEsempio = "foifrts300.mes"
        ElencoFormati(71).OpAgg1 = TradGlob.TraduciDaMemoria("Importa punti XYZ dello strumento")
        ElencoFormati(71).OpEsp = 0
        ElencoFormati(71).Tipo = 0
        ElencoFormati(71).id = 71
        ' Same edition test as slot 47; outside these editions slot 72 stays empty.
        If VerPers = PersonalVer.NoPers Or VerPers = PersonalVer.Obsato Or VerPers = PersonalVer.Dev Then
            ElencoFormati(72).NomeFormato = "Obsato TPS R25 / R2Plus L"
            ' The pattern lists .r25 and .mes under one choice, while the description shows no
            ' extension in parentheses.
            ElencoFormati(72).Filter = "Obsato TPS R25 / R2Plus L|*.r25;*.mes|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
            ElencoFormati(72).DirHelp = ""
            ElencoFormati(72).FileEsempio = "stonexr2.dat"
            ElencoFormati(72).OpEsp = 2
            ElencoFormati(72).Tipo = 1
            ElencoFormati(72).id = 72
            ElencoFormati(72).ProceduraGuidata = True
        End If
        ElencoFormati(73).NomeFormato = "Obsato TPS R35 / R2Plus W (SurvCE)"
        ElencoFormati(73).Filter = "Obsato R35 / R2Plus W rw5 (*.rw5)|*.rw5|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(73).DirHelp = ""
        ElencoFormati(73).FileEsempio = "survce.rw5"
        ' Only OpAgg3 is set. OpAgg1 and OpAgg2 stay empty from the reset loop, so this switch
        ' keeps position 3 instead of moving to the first slot.
        ElencoFormati(73).OpAgg3 = TradGlob.TraduciDaMemoria("Importa punti XYZ")
        ' The label set on OpAgg3 above, "Importa punti XYZ", is a shorter text than the
        ' controller and instrument XYZ labels used elsewhere. It reaches TraduciDaMemoria as a
        ' string of its own.
        ElencoFormati(73).OpEsp = 0
        ElencoFormati(73).Tipo = 1
        ElencoFormati(73).id = 73
        ElencoFormati(74).NomeFormato = "Obsato TPS R35 / R2Plus W (FieldGenius)"
        ElencoFormati(74).Filter = "MicroSurvey FieldGenius (*.raw)|*.raw|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(74).DirHelp = ""
        ElencoFormati(74).FileEsempio = "fielgeniusraw.raw"
        ' Only OpAgg2 is set, so OpAgg1 stays empty from the reset loop and this switch keeps
        ' position 2.
        ElencoFormati(74).OpAgg2 = TradGlob.TraduciDaMemoria("Importa punti XYZ dello strumento")
        ElencoFormati(74).OpEsp = 0
        ElencoFormati(74).Tipo = 1
        ElencoFormati(74).id = 74
        ' Same edition test as slot 69; outside these editions slot 75 stays empty.
        If VerPers = PersonalVer.NoPers Or VerPers = PersonalVer.Obsato Or VerPers = PersonalVer.TS Then
            ElencoFormati(75).NomeFormato = "GEC Software TPad"
            ElencoFormati(75).Filter = "Gec Software TPad (*.tpddb)|*.tpddb|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
            ElencoFormati(75).DirHelp = ""
            ElencoFormati(75).FileEsempio = ""
            ElencoFormati(75).OpEsp = 0
            ElencoFormati(75).Tipo = 0
            ElencoFormati(75).id = 75
            ElencoFormati(75).ProceduraGuidata = True
        End If
        ElencoFormati(76).NomeFormato = "South serie NTS"
        ElencoFormati(76).Filter = "South NTS (*.txt)|*.txt|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(76).DirHelp = ""
        ' The sample topcongts7.txt is named by slots 22, 76, 77 and 87.
        ElencoFormati(76).FileEsempio = "topcongts7.txt"
        ElencoFormati(76).OpEsp = 0
        ElencoFormati(76).Tipo = 0
        ElencoFormati(76).id = 76
        ElencoFormati(77).NomeFormato = "South serie N"
        ElencoFormati(77).Filter = "South N (*.txt)|*.txt|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(77).DirHelp = ""
        ElencoFormati(77).FileEsempio = "topcongts7.txt"
        ElencoFormati(77).OpEsp = 0
        ElencoFormati(77).Tipo = 0
        ElencoFormati(77).id = 77
        ElencoFormati(78).NomeFormato = "Kolida CTS formato txt"
        ElencoFormati(78).Filter = "Kolida CTS txt (*.txt)|*.txt|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(78).DirHelp = ""
        ' The sample keytop_gts.txt is also named by slot 61.
        ElencoFormati(78).FileEsempio = "keytop_gts.txt"
        ElencoFormati(78).OpEsp = 0
        ElencoFormati(78).Tipo = 0
        ElencoFormati(78).id = 78
        ElencoFormati(79).NomeFormato = "Kolida KTS formato txt"
        ElencoFormati(79).Filter = "Kolida KTS txt (*.txt)|*.txt|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(79).DirHelp = ""
        ElencoFormati(79).FileEsempio = "sokkiasdr33.sdr"
        ElencoFormati(79).OpAgg1 = TradGlob.TraduciDaMemoria("Importa punti XYZ dello strumento")
        ElencoFormati(79).OpEsp = 0
        ElencoFormati(79).Tipo = 0
        ElencoFormati(79).id = 79
        ElencoFormati(80).NomeFormato = "Alpha-Geo SurPro file SD"
        ElencoFormati(80).Filter = "Alpha-Geo SurPro file SD (*.sd)|*.sd|Tutti i file (*.*)|*.*"
        ElencoFormati(80).DirHelp = ""
        ElencoFormati(80).FileEsempio = ""
        ' The pair "Importa punti elaborati dal controller" and "Elimina misure GPS doppie" recurs
        ' as OpAgg1 and OpAgg2 in slots 80, 88, 89, 91, 92 and 93. Slot 90 keeps only the first of
        ' the two. "Elimina misure GPS doppie" is a different string from "Elimina punti GPS
        ' doppi".
        ElencoFormati(80).OpAgg1 = TradGlob.TraduciDaMemoria("Importa punti elaborati dal controller")
        ElencoFormati(80).OpAgg2 = TradGlob.TraduciDaMemoria("Elimina misure GPS doppie")
        ElencoFormati(80).OpEsp = 0
        ElencoFormati(80).Tipo = 0
        ElencoFormati(80).id = 80
        ' Same edition test as slots 47 and 72; outside these editions slot 81 stays empty.
        If VerPers = PersonalVer.NoPers Or VerPers = PersonalVer.Obsato Or VerPers = PersonalVer.Dev Then
            ElencoFormati(81).NomeFormato = "Obsato TPS R20"
            ElencoFormati(81).Filter = "Obsato TPS R20|*.r20|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
            ElencoFormati(81).DirHelp = ""
            ' stonexr20.r20 is named only by this entry.
            ElencoFormati(81).FileEsempio = "stonexr20.r20"
            ElencoFormati(81).OpEsp = 2
            ElencoFormati(81).Tipo = 1
            ElencoFormati(81).id = 81
            ElencoFormati(81).ProceduraGuidata = True
        End If
        ElencoFormati(82).NomeFormato = "Galileo serie TS formato GSI"
        ElencoFormati(82).Filter = "Galileo GSI (*.gsi)|*.gsi|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(82).DirHelp = ""
        ' This entry names slot 6's sample file and matches slot 6 in its two switches, OpEsp 1
        ' and Tipo 1. Its filter differs only in the description text.
        ElencoFormati(82).FileEsempio = "leicagsi16.gsi"
        ElencoFormati(82).OpAgg1 = TradGlob.TraduciDaMemoria("Doppia precisione")
        ElencoFormati(82).OpAgg2 = TradGlob.TraduciDaMemoria("Importa punti XYZ dello strumento")
        ElencoFormati(82).OpEsp = 1
        ElencoFormati(82).Tipo = 1
        ElencoFormati(82).id = 82
        ElencoFormati(83).NomeFormato = "Ruide Raw Data Format (estensione txt)"
        ElencoFormati(83).Filter = "Ruide raw data (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(83).DirHelp = ""
        ElencoFormati(83).FileEsempio = "nikonraw.raw"
        ElencoFormati(83).OpAgg1 = TradGlob.TraduciDaMemoria("Importa punti XYZ dello strumento")
        ElencoFormati(83).OpEsp = 1
        ElencoFormati(83).Tipo = 1
        ElencoFormati(83).id = 83
        ElencoFormati(84).NomeFormato = "Leica/Wild file wld"
        ElencoFormati(84).Filter = "Leica/Wild wld (*.wld)|*.wld|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(84).DirHelp = ""
        ElencoFormati(84).FileEsempio = "gsitcr800.gsi"
        ElencoFormati(84).OpAgg1 = TradGlob.TraduciDaMemoria("Importa punti XYZ dello strumento")
        ElencoFormati(84).OpEsp = 0
        ElencoFormati(84).Tipo = 0
        ElencoFormati(84).id = 84
        ElencoFormati(85).NomeFormato = "CHCNAV LandStar file DB"
        ElencoFormati(85).Filter = "Kolida SurvX (*.db)|*.db|Tutti i file (*.*)|*.*"
        ElencoFormati(85).DirHelp = ""
        ElencoFormati(85).FileEsempio = ""
        ElencoFormati(85).OpEsp = 0
        ElencoFormati(85).Tipo = 0
        ElencoFormati(85).id = 85
        ElencoFormati(85).ProceduraGuidata = True
        ElencoFormati(86).NomeFormato = "Sanding SmartRTK xml"
        ElencoFormati(86).Filter = "SmartRTK xml (*.xml)|*.xml|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(86).DirHelp = ""
        ElencoFormati(86).FileEsempio = "leicahexml.xml"
        ' As in the Land XML entry, OpAgg1 is empty and the switches occupy slots 2 to 5.
        ElencoFormati(86).OpAgg1 = ""
        ' Slots 53 and 86 match in switch texts, switch positions and sample file. They differ in
        ' name, filter and id.
        ElencoFormati(86).OpAgg2 = TradGlob.TraduciDaMemoria("Importa punti locali XYZ")
        ElencoFormati(86).OpAgg3 = TradGlob.TraduciDaMemoria("Esporta Lat Lon se disponibili")
        ElencoFormati(86).OpAgg4 = TradGlob.TraduciDaMemoria("Elimina punti GPS doppi")
        ElencoFormati(86).OpAgg5 = TradGlob.TraduciDaMemoria("Importa entità CAD")
        ElencoFormati(86).OpEsp = 0
        ElencoFormati(86).Tipo = 1
        ElencoFormati(86).id = 86
        ElencoFormati(87).NomeFormato = "Galileo serie TS formato TXT"
        ElencoFormati(87).Filter = "Galileo TXT (*.txt)|*.txt|File di testo txt (*.txt)|*.txt|Tutti i file (*.*)|*.*"
        ElencoFormati(87).DirHelp = ""
        ElencoFormati(87).FileEsempio = "topcongts7.txt"
        ElencoFormati(87).OpEsp = 0
        ElencoFormati(87).Tipo = 0
        ElencoFormati(87).id = 87
        ElencoFormati(88).NomeFormato = "Alpha-Geo SurPro 6.x file PD"
        ElencoFormati(88).Filter = "Alpha-Geo SurPro file PD (*.pd)|*.pd|Tutti i file (*.*)|*.*"
        ElencoFormati(88).DirHelp = ""
        ElencoFormati(88).FileEsempio = ""
        ElencoFormati(88).OpAgg1 = TradGlob.TraduciDaMemoria("Importa punti elaborati dal controller")
        ElencoFormati(88).OpAgg2 = TradGlob.TraduciDaMemoria("Elimina misure GPS doppie")
        ElencoFormati(88).OpEsp = 0
        ElencoFormati(88).Tipo = 0
        ElencoFormati(88).id = 88
        ElencoFormati(89).NomeFormato = "e-Survey Surpad file PD"
        ElencoFormati(89).Filter = "e-Survey Surpad file PD (*.pd)|*.pd|Tutti i file (*.*)|*.*"
        ElencoFormati(89).DirHelp = ""
        ElencoFormati(89).FileEsempio = ""
        ElencoFormati(89).OpAgg1 = TradGlob.TraduciDaMemoria("Importa punti elaborati dal controller")
        ElencoFormati(89).OpAgg2 = TradGlob.TraduciDaMemoria("Elimina misure GPS doppie")
        ElencoFormati(89).OpEsp = 0
        ElencoFormati(89).Tipo = 0
        ElencoFormati(89).id = 89
        ElencoFormati(90).NomeFormato = "Analist ProTrack file anls"
        ElencoFormati(90).Filter = "ProTrack file anls (*.anls)|*.anls|Tutti i file (*.*)|*.*"
        ElencoFormati(90).DirHelp = ""
        ElencoFormati(90).FileEsempio = ""
        ElencoFormati(90).OpAgg1 = TradGlob.TraduciDaMemoria("Importa punti elaborati dal controller")
        ' Assigning "" here stores the same value the reset loop already stored. Removing this
        ' line would leave the entry unchanged.
        ElencoFormati(90).OpAgg2 = ""
        ElencoFormati(90).OpEsp = 0
        ElencoFormati(90).Tipo = 0
        ElencoFormati(90).id = 90
        ElencoFormati(91).NomeFormato = "Kolida KSurvey file .data"
        ElencoFormati(91).Filter = "Kolida KSurvey file data (*.data)|*.data|Tutti i file (*.*)|*.*"
        ElencoFormati(91).DirHelp = ""
        ElencoFormati(91).FileEsempio = ""
        ElencoFormati(91).OpAgg1 = TradGlob.TraduciDaMemoria("Importa punti elaborati dal controller")
        ElencoFormati(91).OpAgg2 = TradGlob.TraduciDaMemoria("Elimina misure GPS doppie")
        ' "Associa immagini ai punti" is OpAgg3 in slots 91 and 92 and OpAgg6 in slots 49 and 54.
        ElencoFormati(91).OpAgg3 = TradGlob.TraduciDaMemoria("Associa immagini ai punti")
        ElencoFormati(91).OpEsp = 0
        ElencoFormati(91).Tipo = 0
        ElencoFormati(91).id = 91
        ElencoFormati(92).NomeFormato = "Sanding ArcSurv file .data"
        ElencoFormati(92).Filter = "Sanding ArcSurv file data (*.data)|*.data|Tutti i file (*.*)|*.*"
        ElencoFormati(92).DirHelp = ""
        ElencoFormati(92).FileEsempio = ""
        ElencoFormati(92).OpAgg1 = TradGlob.TraduciDaMemoria("Importa punti elaborati dal controller")
        ElencoFormati(92).OpAgg2 = TradGlob.TraduciDaMemoria("Elimina misure GPS doppie")
        ElencoFormati(92).OpAgg3 = TradGlob.TraduciDaMemoria("Associa immagini ai punti")
        ElencoFormati(92).OpEsp = 0
        ElencoFormati(92).Tipo = 0
        ElencoFormati(92).id = 92
        ElencoFormati(93).NomeFormato = "Topcon MagNet xml (estensione .mxl)"
        ElencoFormati(93).Filter = "MagNet xml (*.mxl)|*.mxl|Tutti i file (*.*)|*.*"
        ElencoFormati(93).DirHelp = ""
        ElencoFormati(93).FileEsempio = ""
        ElencoFormati(93).OpAgg1 = TradGlob.TraduciDaMemoria("Importa punti elaborati dal controller")
        ElencoFormati(93).OpAgg2 = TradGlob.TraduciDaMemoria("Elimina misure GPS doppie")
        ElencoFormati(93).OpAgg3 = ""
        ElencoFormati(93).OpEsp = 0
        ElencoFormati(93).Tipo = 0
        ElencoFormati(93).id = 93
        ElencoFormati(94).NomeFormato = "e-Survey E3L file .mes"
        ElencoFormati(94).Filter = "e-Survey mes (*.mes)|*.mes|Tutti i file (*.*)|*.*"
        ElencoFormati(94).DirHelp = ""
        ElencoFormati(94).FileEsempio = ""
        ' Slot 94 sets no switch. The explicit empty OpAgg1 to OpAgg3 give the same result as the
        ' reset loop, and OpAgg4 to OpAgg7 keep the reset values.
        ElencoFormati(94).OpAgg1 = ""
        ElencoFormati(94).OpAgg2 = ""
        ElencoFormati(94).OpAgg3 = ""
        ElencoFormati(94).OpEsp = 0
        ElencoFormati(94).Tipo = 0
        ElencoFormati(94).id = 94
        ElencoFormati(95).NomeFormato = "Microgeo ReVo mm3"
        ' No Filter string in the table passes through TraduciDaMemoria, so the dialog labels stay
        ' as written whatever the language. In this entry the text-file and all-files labels are
        ' in English, while the other entries use Italian.
        ElencoFormati(95).Filter = "Microgeo ReVo mm3 (*.mm3)|*.mm3|Txt file (*.txt)|*.txt|All file (*.*)|*.*"
        ElencoFormati(95).DirHelp = ""
        ElencoFormati(95).FileEsempio = "topconmm3.mm3"
        ElencoFormati(95).OpAgg1 = TradGlob.TraduciDaMemoria("Importa punti XYZ del controller")
        ElencoFormati(95).OpAgg2 = TradGlob.TraduciDaMemoria("Elimina punti GPS doppi")
        ElencoFormati(95).OpEsp = 0
        ElencoFormati(95).Tipo = 1
        ' id is 30 here, the same value the Topcon Geopro mm3 entry in slot 30 carries, so after
        ' this method id does not pick out a single entry. Anything that looks a format up by id
        ' will meet both mm3 entries. This entry also names the same sample file and the same two
        ' import switches as slot 30.
        ElencoFormati(95).id = 30

        ' The sort runs only after every slot is filled, including the edition-specific ones, so
        ' all entries take part in it. It also runs before PopolaListaFormati, so the list is
        ' built from the sorted array. Once sorted, an entry's position in ElencoFormati need not
        ' match its id.
        OrdinaFormati()
        ' The list is built once per call of this method. Calling CaricaFormati again rebuilds the
        ' array and then repeats both the sort and this fill.
        PopolaListaFormati("tutte")
    End Sub

End Class
