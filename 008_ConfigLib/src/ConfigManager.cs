/*
 * Keeps application settings in a process-wide static string dictionary backed by a JSON file
 * under the user's local application data folder; the file's root object holds a single "Settings"
 * object of string values. InitializeConfig must run first: it creates the folder and file from
 * generated defaults when needed, falls back to a ".backup" copy or the defaults when the text
 * does not parse, and fills the dictionary. Reads go through GetSetting and GetSettingColor.
 * Writes either persist at once (SetSetting) or stay in memory until SaveFileSetting rotates the
 * file through ".tmp" and ".backup". The toolstrip layout methods serialize and restore strip
 * positions through that same in-memory dictionary, under a key built from a caller-supplied
 * prefix.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text.Json;
using System.Windows.Forms;
using Microsoft.VisualBasic.CompilerServices;

namespace ConfigLib
{
    public class ConfigManager
    {
        /// <summary>
        /// Shared by every static method and null until InitializeConfig or a setter creates it, so
        /// before that GetSetting returns the caller's default.
        /// </summary>
        private static Dictionary<string, string> ConfigData = null;
        /// <summary>
        /// Resolved once per process as local app data, then an application folder, then
        /// config.json; the ".tmp" and ".backup" files used by the save and recovery paths are this
        /// path with a suffix appended.
        /// </summary>
        private static readonly string ConfigFilePath = Path.Combine(
            Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
            "DrasanexN",
            "config.json"
        );

        /// <summary>
        /// Holds no state; every member is static, so creating an instance adds nothing.
        /// </summary>
        public ConfigManager()
        {
        }

        /// <summary>
        /// Replaces ConfigData with the contents of the file on disk. Any failure not absorbed by
        /// the inner recovery steps is rethrown wrapped, with the original exception kept as
        /// InnerException.
        /// </summary>
        public static void InitializeConfig()
        {
            // The default text is built before the file is checked, even when the file exists,
            // because three separate recovery paths below may need it; building it also reads the
            // registry.
            try
            {
                // Genera il JSON di default con la lingua determinata
                string defaultJson = GetDefaultConfigJson();

                // Crea la cartella per il configFilePath se non esiste
                string dirPath = Path.GetDirectoryName(ConfigFilePath);

                if (!string.IsNullOrWhiteSpace(dirPath) && !Directory.Exists(dirPath))
                {
                    // CreateDirectory also creates any missing parent folders along the path.
                    Directory.CreateDirectory(dirPath);
                }

                if (!File.Exists(ConfigFilePath))
                {
                    // On a first run the defaults are written here and read straight back below,
                    // so a fresh file goes through the same parse path as an existing one.
                    File.WriteAllText(ConfigFilePath, defaultJson);
                }

                string json = File.ReadAllText(ConfigFilePath);

                // Se il file è vuoto, scriviamo il default e ricarichiamo
                if (string.IsNullOrWhiteSpace(json))
                {
                    // A blank or whitespace-only file is overwritten with the defaults before
                    // parsing, so it never reaches the backup fallback.
                    File.WriteAllText(ConfigFilePath, defaultJson);
                    json = defaultJson;
                }

                // When the main file does not parse, recovery tries the backup file first if it
                // parses, copying it back over the main file. Otherwise it uses the defaults,
                // which also overwrite the main file. In both cases the unparsable main text is
                // replaced.
                JsonDocument doc = null;
                try
                {
                    doc = JsonDocument.Parse(json);
                }
                catch (Exception)
                {
                    string backupPath = ConfigFilePath + ".backup";
                    if (File.Exists(backupPath))
                    {
                        try
                        {
                            doc = JsonDocument.Parse(File.ReadAllText(backupPath));
                            // The copy runs only after the backup has parsed, so a backup that
                            // does not parse never replaces the main file; if the copy throws, the
                            // catch below switches doc to the defaults.
                            File.Copy(backupPath, ConfigFilePath, true);
                        }
                        catch (Exception)
                        {
                            File.WriteAllText(ConfigFilePath, defaultJson);
                            doc = JsonDocument.Parse(defaultJson);
                        }
                    }
                    else
                    {
                        File.WriteAllText(ConfigFilePath, defaultJson);
                        doc = JsonDocument.Parse(defaultJson);
                    }
                }

                // Carichiamo il dictionary dal JSON "Settings"
                ConfigData = new Dictionary<string, string>();

                // A root without "Settings" leaves ConfigData empty, so every getter falls back to
                // its caller default. Each value is read with GetString, so a non-string value
                // such as a number or boolean throws; the empty catch keeps the entries already
                // copied and skips the rest.
                if (doc.RootElement.TryGetProperty("Settings", out _))
                {
                    try
                    {
                        // Ottiene l'oggetto "Settings"
                        var settingsObj = doc.RootElement.GetProperty("Settings");

                        // Itera su ogni proprietà dell'oggetto
                        foreach (var item in settingsObj.EnumerateObject())
                        {
                            // The indexer assignment lets a repeated property name keep its last
                            // value instead of throwing on a duplicate key.
                            ConfigData[item.Name] = item.Value.GetString();
                        }
                    }
                    catch (Exception)
                    {
                    }
                }

                // The strings already copied into ConfigData do not depend on doc, so disposing it
                // here leaves them usable.
                doc.Dispose();
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("Error during configuration initialization: {0}", ex.Message), ex);
            }
        }

        /// <summary>
        /// Lookup is case-sensitive because ConfigData uses the default string comparer. A missing
        /// key and an uninitialized dictionary both yield defaultValue, while a stored null is
        /// returned as null rather than as the default.
        /// </summary>
        public static string GetSetting(string key, string defaultValue = null)
        {
            if (ConfigData != null && ConfigData.ContainsKey(key))
            {
                return ConfigData[key];
            }
            return defaultValue;
        }

        /// <summary>
        /// Expects "R, G, B" text: "67, 151, 29" is split on commas, trimmed and passed as
        /// Color.FromArgb(67, 151, 29). A missing value, a part count other than three, or a
        /// component that fails conversion or lies outside 0–255 gives Color.Black. defaultValue
        /// goes through the same parsing.
        /// </summary>
        public static Color GetSettingColor(string key, string defaultValue = null)
        {
            var value = (ConfigData != null && ConfigData.ContainsKey(key)) ? ConfigData[key] : defaultValue;

            if (value == null)
            {
                return Color.Black;
            }

            var rgb = value.Split(',');
            // Four parts, as in an alpha-prefixed value, are not read as ARGB and fall through to
            // black.
            if (rgb.Length == 3)
            {
                try
                {
                    return Color.FromArgb(Conversions.ToInteger(rgb[0].Trim()), Conversions.ToInteger(rgb[1].Trim()), Conversions.ToInteger(rgb[2].Trim()));
                }
                catch (Exception)
                {
                }
            }

            return Color.Black;
        }

        /// <summary>
        /// Updates memory and then rewrites the whole file with every entry, directly over
        /// config.json without the ".tmp"/".backup" rotation that SaveFileSetting uses. Call
        /// InitializeConfig first: otherwise the file ends up holding only the keys set since then.
        /// </summary>
        public static void SetSetting(string key, string value)
        {
            try
            {
                if (ConfigData == null)
                {
                    ConfigData = new Dictionary<string, string>();
                }
                ConfigData[key] = value;
                // Wrapping the dictionary under "Settings" reproduces the shape that
                // InitializeConfig reads back.
                var root = new Dictionary<string, object>
                {
                    { "Settings", ConfigData }
                };

                var options = new JsonSerializerOptions
                {
                    WriteIndented = true
                };
                string newJson = JsonSerializer.Serialize(root, options);
                File.WriteAllText(ConfigFilePath, newJson);
            }
            catch (Exception ex)
            {
                throw new Exception("Update configuration error: " + ex.Message, ex);
            }
        }

        /// <summary>
        /// Changes only the dictionary. The value is lost at process exit unless SaveFileSetting or
        /// SetSetting runs afterwards, since both serialize the whole dictionary.
        /// </summary>
        public static void SetSettingOnMemory(string key, string value)
        {
            try
            {
                if (ConfigData == null)
                {
                    ConfigData = new Dictionary<string, string>();
                }
                ConfigData[key] = value;
            }
            catch (Exception ex)
            {
                throw new Exception("Update configuration error: " + ex.Message, ex);
            }
        }

        /// <summary>
        /// Writes every in-memory entry in three steps. The new JSON goes to ".tmp", the current
        /// file is moved to ".backup" replacing any older backup, and then ".tmp" is moved into
        /// place as config.json.
        /// </summary>
        public static void SaveFileSetting()
        {
            try
            {
                if (ConfigData == null)
                {
                    ConfigData = new Dictionary<string, string>();
                }

                var root = new Dictionary<string, object>
                {
                    { "Settings", ConfigData }
                };

                var options = new JsonSerializerOptions
                {
                    WriteIndented = true
                };

                string newJson = JsonSerializer.Serialize(root, options);

                // Salva in un file temporaneo
                string tempPath = ConfigFilePath + ".tmp";
                File.WriteAllText(tempPath, newJson, System.Text.Encoding.UTF8);

                // Crea backup del file originale
                string backupPath = ConfigFilePath + ".backup";

                if (File.Exists(ConfigFilePath))
                {
                    if (File.Exists(backupPath))
                    {
                        // File.Move throws when the destination already exists, so the older
                        // backup is deleted before the current file takes its name.
                        File.Delete(backupPath);
                    }

                    File.Move(ConfigFilePath, backupPath);
                }

                File.Move(tempPath, ConfigFilePath);
            }
            catch (Exception ex)
            {
                string backupPath = ConfigFilePath + ".backup";

                // The backup is copied back only when config.json is missing, which happens when
                // the failure came after the first move; an earlier failure leaves config.json in
                // place, so nothing is copied. The exception is rethrown in either case.
                if (File.Exists(backupPath) && !File.Exists(ConfigFilePath))
                {
                    try
                    {
                        File.Copy(backupPath, ConfigFilePath, true);
                    }
                    catch (Exception)
                    {
                    }
                }

                throw new Exception("Errore salvataggio configurazione: " + ex.Message, ex);
            }
        }

        /// <summary>
        /// Genera il JSON di configurazione di default con la lingua appropriata
        /// </summary>
        private static string GetDefaultConfigJson()
        {
            // The language comes from the installer's registry value first; the system UI culture
            // decides only when that yields nothing.
            string language = GetLanguageFromInstaller();

            // Se non trovata nell'installer, usa la lingua di sistema
            if (string.IsNullOrEmpty(language))
            {
                // InstalledUICulture is the operating system's installed UI language, not the
                // current thread's culture. A three-letter code outside the four supported ones,
                // for example "DEU", falls back to "ENG".
                string systemLanguage = System.Globalization.CultureInfo.InstalledUICulture.ThreeLetterISOLanguageName.ToUpperInvariant();
                language = (systemLanguage == "ITA" || systemLanguage == "SPA" || systemLanguage == "ENG" || systemLanguage == "FRA")
                    ? systemLanguage : "ENG";
            }

            // Every default is a string, including booleans ("True"/"False") and numbers, because
            // ConfigData and the getters handle strings only. Color entries use the "R, G, B" form
            // that GetSettingColor parses. Entries written with four backslashes in the C# literal
            // store two backslash characters per separator.
            var defaultSettings = new Dictionary<string, string>
            {
                { "Language", language },
                { "VerPers", "0" },
                { "AppName", "Drasanex" },
                { "TemiGraf", "0" },
                { "ClrTema", "67, 151, 29" },
                { "ClrTemaScuro", "49, 111, 21" },
                { "ClrScuro", "40, 40, 40" },
                { "ClrSfondoWin", "215, 218, 221" },
                { "ClrSfondoTb", "34, 35, 38" },
                { "ClrSfondoLbl", "34, 35, 38" },
                { "ClrTextLbl", "255, 255, 255" },
                { "ClrRecGrid", "218, 218, 221" },
                { "PregeoTipo", "NAZ" },
                { "PregeoDir", "c:/pregeo" },
                { "PregeoVer", "10.60-G,APAG 2.15" },
                { "PregeoApagst", "1" },
                { "Tecnico-t1", "Cognome1|Nome1|Qualifica1|Prov1|Num1|Strum1|CF1|PEC1|SISUTE1|SISPWD1|FIRMA1|" },
                { "VerifInternet", "http://www.google.com" },
                { "orightm", "1" },
                { "memconfig", "NO" },
                { "resdir", "" },
                { "config_file", "" },
                { "NotePolilinee", "True" },
                { "CubeDirProj", "\\\\ObsatoCube\\\\Project" },
                { "TPadProj", "\\\\Android\\\\data\\\\it.gecsoftware.tpad\\\\Books" },
                { "CubeOpCoord", "True" },
                { "CubeOpDoppie", "True" },
                { "CubeOpCAD", "True" },
                { "CubeOpSR", "True" },
                { "CubeOpElabAuto", "False" },
                { "CubeOpImg", "True" },
                { "XPadDirProj", "\\\\X-PAD" },
                { "XPadOpCoord", "True" },
                { "XPadOpDoppie", "True" },
                { "XPadOpCAD", "True" },
                { "XPadOpSR", "True" },
                { "XPadOpImg", "True" },
                { "XPadOpElabAuto", "False" },
                { "XPadOpImpLL", "False" },
                { "ObsatoTpsDirProj", "FILE" },
                { "Mod_TPS_Obsato", "0" },
                { "ObsatoTPS_coord", "False" },
                { "ObsatoTPS_ElabAuto", "False" },
                { "SurvxDirProj", "\\\\SurPad\\\\Project" },
                { "SurvxOpCoord", "True" },
                { "SurvxOpDoppie", "True" },
                { "SurvxOpSR", "True" },
                { "SurvxOpImg", "True" },
                { "SurvxOpElabAuto", "False" },
                { "CubeInput", "\\\\ObsatoCube\\\\Input" },
                { "NuwaOpCoord", "False" },
                { "NuwaOpDoppie", "True" },
                { "NuwaOpElabAuto", "False" },
                { "NuwaDirProj", "\\\\TersusSurvey\\\\Projects" },
                { "SurvPadDirProj", "\\\\SurPad\\\\Project" },
                { "SurvPadOpCoord", "True" },
                { "SurvPadOpDoppie", "True" },
                { "SurvPadOpSR", "True" },
                { "SurvPadOpImg", "True" },
                { "SurvPadOpElabAuto", "False" },
                { "ObsatoR20Project", "Jobs" },
                { "CubeOpInter", "False" },
                { "LitchiDirMiss", "\\\\Android\\\\data\\\\com.aryuthere.visionplus\\\\files\\\\missions" },
                { "AutelDirMiss", "\\\\Android\\\\data\\\\com.autelrobotics.explorer\\\\files" },
                { "LandStarDirProj", "\\\\CHCNAV\\\\Projects" },
                { "LandStarOpCoord", "True" },
                { "LandStarOpDoppie", "False" },
                { "LandStarOpImg", "False" },
                { "LandStarOpElabAuto", "False" },
                { "HiSurveyDirProj", "\\\\ZHD\\\\Projet\\\\Road" },
                { "HiSurveyOpCoord", "True" },
                { "HiSurveyOpDoppie", "False" },
                { "HiSurveyOpImg", "False" },
                { "HiSurveyOpElabAuto", "False" },
                { "LandStarOpCAD", "False" },
                { "TipoMappaArch", "1" },
                { "TipoMappaPF", "1" },
                { "ServerWMSAE", "https://wms.cartografia.agenziaentrate.gov.it/inspire/wms/ows01.php" },
                { "VerServerWMS", "1.3.0" },
                { "WMSWidth", "2048" },
                { "WMSHeight", "2048" },
                { "CtLayerParticelle", "CP.CadastralParcel" },
                { "CtLayerFabbricati", "fabbricati" },
                { "CtLayerStrade", "strade" },
                { "CtLayerAcque", "acque" },
                { "CtLayerFogli", "CP.CadastralZoning" },
                { "CtLayerGraffe", "simbolo_graffa" },
                { "CtLayerMapp", "codice_plla" },
                { "CtLayerProvince", "province" },
                { "CtURLrendite", "https://sister.agenziaentrate.gov.it/CitizenVisure/index.do" },
                { "URLtinitaly", "http://tinitaly.pi.ingv.it/" },
                { "URLtinitaly_down10", "http://tinitaly.pi.ingv.it/Download_Area1_0.html" },
                { "URLtinitaly_down11", "http://tinitaly.pi.ingv.it/Download_Area1_1.html" },
                { "MpCoordFrom", "0" },
                { "MpLastLat", "42.616" },
                { "MpLastLon", "13.178" },
                { "ThNumAgg", "0" },
                { "RibbonH", "120" },
                { "RitoWinState", "Normal" },
                { "TipoMenuRibbon", "0" },
                { "RibbonFactX", "1" },
                { "RitoPosX", "6" },
                { "RitoPosY", "6" },
                { "RitoSizeW", "1500" },
                { "RitoSizeH", "800" },
                { "RasProiez3D", "True" },
                { "Educational", "False" },
                { "QuadratiniCont", "True" },
                { "UtenteDrasanex", "" },
                { "ChiaveAttivazione", "" }
            };
            // Uses the same "Settings" wrapper as the save methods, so a default file has the same
            // shape as a saved one.
            var rootJson = new Dictionary<string, object>
            {
                { "Settings", defaultSettings }
            };

            var jsonOptions = new JsonSerializerOptions
            {
                WriteIndented = true
            };

            return JsonSerializer.Serialize(rootJson, jsonOptions);
        }

        /// <summary>
        /// Legge la lingua dal Windows Registry settato dall'installer
        /// </summary>
        private static string GetLanguageFromInstaller()
        {
            // Any registry failure is swallowed and treated like an absent value, so building the
            // defaults never fails at this step.
            try
            {
                // Opens a subkey under HKEY_LOCAL_MACHINE in the process's registry view;
                // OpenSubKey returns null when the key is absent, which the check below handles.
                using (var drasanexKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\Example Software\\Drasanex"))
                {
                    if (drasanexKey != null)
                    {
                        var installerLang = drasanexKey.GetValue("InstallerLanguage") as string;

                        // Matching is case-insensitive through ToLowerInvariant. Any name outside
                        // the four cases falls out of the switch and reaches the null return.
                        if (!string.IsNullOrEmpty(installerLang))
                        {
                            // Converte il nome lungo in codice breve ISO
                            switch (installerLang.ToLowerInvariant())
                            {
                                case "italian": return "ITA";
                                case "english": return "ENG";
                                case "spanish": return "SPA";
                                case "french": return "FRA";
                            }
                        }
                    }
                }
            }
            catch (Exception)
            {
            }

            return null;
        }

        /// <summary>
        /// Captures every ToolStrip sitting directly in the four edge panels as one string under
        /// "&lt;prefix&gt;_ToolStrips", with entries joined by "||" and fields by "|". It updates
        /// memory only, so SaveFileSetting must run afterwards to keep it. Any exception discards
        /// the whole capture silently.
        /// </summary>
        public static void SaveToolStripLayout(ToolStripContainer container, string prefisso)
        {
            try
            {
                var allData = new List<string>();

                // --- 1. Top ---
                SaveToolStripPanelEx(container.TopToolStripPanel, "Top", allData);
                // --- 2. Bottom ---
                SaveToolStripPanelEx(container.BottomToolStripPanel, "Bottom", allData);

                // --- 3. Left ---
                SaveToolStripPanelEx(container.LeftToolStripPanel, "Left", allData);

                // --- 4. Right ---
                SaveToolStripPanelEx(container.RightToolStripPanel, "Right", allData);

                // Salvataggio finale
                string separatore = "||";
                // Two strips produce, for example,
                // "tsFile|Top|0|3|0|200|25|True||tsEdit|Top|1|3|25|150|25|True".
                string memData = string.Join(separatore, allData);
                ConfigManager.SetSettingOnMemory(prefisso + "_ToolStrips", memData);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Appends one entry per ToolStrip child of the panel, in the panel's control order; other
        /// control types are ignored.
        /// </summary>
        private static void SaveToolStripPanelEx(ToolStripPanel panel, string panelName, List<string> allData)
        {
            foreach (Control ctrl in panel.Controls)
            {
                ToolStrip ts = ctrl as ToolStrip;
                if (ts != null)
                {
                    // Calcola la riga (0 se non si trova)
                    int r = 0;
                    // Finds the row by scanning panel.Rows for the strip; a strip not listed in
                    // any row is recorded as row 0.
                    for (int i = 0; i <= panel.Rows.Count() - 1; i++)
                    {
                        if (panel.Rows[i].Controls.Contains(ts))
                        {
                            r = i; break;
                        }
                    }

                    // Struttura: Name | Panel | Riga | X | Y | W | H | Visible
                    string data = string.Format("{0}|{1}|{2}|{3}|{4}|{5}|{6}|{7}",
                                                ts.Name, panelName, r,
                                                ts.Location.X, ts.Location.Y,
                                                ts.Width, ts.Height,
                                                ts.Visible);
                    // ts.Visible also reflects the visibility of its parents, so a strip on a
                    // hidden form is recorded as "False".
                    allData.Add(data);
                }
            }
        }

        /// <summary>
        /// Restores a layout written by SaveToolStripLayout, reading it from ConfigData, so the
        /// settings must already be loaded or set in memory. An absent or empty entry returns
        /// before anything is suspended or moved.
        /// </summary>
        public static void LoadToolStripLayout(ToolStripContainer container, string prefisso)
        {
            try
            {
                string dataStr = GetSetting(prefisso + "_ToolStrips", "");
                if (string.IsNullOrEmpty(dataStr)) return;

                // Layout is suspended on the container and on all four panels, so moving strips
                // between panels does not trigger a layout pass after each change.
                container.SuspendLayout();
                container.TopToolStripPanel.SuspendLayout();
                container.BottomToolStripPanel.SuspendLayout();
                container.LeftToolStripPanel.SuspendLayout();
                container.RightToolStripPanel.SuspendLayout();

                // Strips are gathered from the four panels and the content panel, so a strip is
                // found by name wherever it currently sits; when two strips share a name, the one
                // collected last wins.
                var allStrips = new Dictionary<string, ToolStrip>();

                // 1. Raccogliamo i puntatori dappertutto per sicurezza
                CollectToolStrips(container.TopToolStripPanel, allStrips);
                CollectToolStrips(container.BottomToolStripPanel, allStrips);
                CollectToolStrips(container.LeftToolStripPanel, allStrips);
                CollectToolStrips(container.RightToolStripPanel, allStrips);
                CollectToolStrips(container.ContentPanel, allStrips);

                // RemoveEmptyEntries drops the empty pieces a trailing "||" would produce. Each
                // entry needs at least eight "|" fields and any extra fields are ignored; an entry
                // naming an unknown strip or panel is skipped.
                string[] items = dataStr.Split(new string[] { "||" }, StringSplitOptions.RemoveEmptyEntries);
                for (int i = 0; i <= items.Length - 1; i++)
                {
                    string entry = items[i];
                    if (!string.IsNullOrEmpty(entry))
                    {
                        string[] parts = entry.Split('|');
                        if (parts.Length >= 8)
                        {
                            string tsName = parts[0];
                            string targetPanel = parts[1];
                            // int.Parse and bool.Parse throw on malformed fields, which sends
                            // control to the catch below and leaves the remaining entries
                            // unapplied.
                            int row = int.Parse(parts[2]);
                            int x = int.Parse(parts[3]);
                            int y = int.Parse(parts[4]);
                            int w = int.Parse(parts[5]);
                            int h = int.Parse(parts[6]);
                            bool isVisible = bool.Parse(parts[7]);

                            if (allStrips.ContainsKey(tsName))
                            {
                                ToolStrip ts = allStrips[tsName];
                                ToolStripPanel destPanel = null;

                                // Selezione del pannello di destinazione
                                switch (targetPanel)
                                {
                                    case "Top": destPanel = container.TopToolStripPanel; break;
                                    case "Bottom": destPanel = container.BottomToolStripPanel; break;
                                    case "Left": destPanel = container.LeftToolStripPanel; break;
                                    case "Right": destPanel = container.RightToolStripPanel; break;
                                }

                                if (destPanel != null)
                                {
                                    // A. Se la ToolStrip ha già un genitore (es. 'ContentPanel'),
                                    // rimuoviamola esplicitamente per liberarla.
                                    if (ts.Parent != null && ts.Parent != destPanel)
                                    {
                                        // The strip leaves its current parent explicitly before it
                                        // joins the destination. A strip already in the
                                        // destination stays where it is and only gets its bounds
                                        // and visibility updated.
                                        ts.Parent.Controls.Remove(ts);
                                    }

                                    // B. Aggiunta diretta al pannello di destinazione.
                                    if (!destPanel.Controls.Contains(ts))
                                    {
                                        destPanel.Controls.Add(ts);
                                    }

                                    // C. Applichiamo posizione e dimensioni finali.
                                    ts.Location = new Point(x, y);
                                    ts.Size = new Size(w, h);
                                    // Visibility is applied after the strip sits in its
                                    // destination panel, with the saved bounds already set.
                                    ts.Visible = isVisible;
                                }
                            }
                        }
                    }
                }

                // 5. Ripristino layout contenitore
                container.TopToolStripPanel.ResumeLayout();
                container.BottomToolStripPanel.ResumeLayout();
                container.LeftToolStripPanel.ResumeLayout();
                container.RightToolStripPanel.ResumeLayout();
                // The panels resume before the container, the reverse of the suspend order, so the
                // container's final layout pass sees the panels already arranged.
                container.ResumeLayout();
            }
            catch (Exception)
            {
                container.ResumeLayout();
            }
        }

        /// <summary>
        /// Indexes only direct children that have a non-empty Name. Strips nested deeper, for
        /// example inside another container control, are not found, and names are compared
        /// case-sensitively.
        /// </summary>
        private static void CollectToolStrips(Control panel, Dictionary<string, ToolStrip> dict)
        {
            foreach (Control ctrl in panel.Controls)
            {
                ToolStrip ts = ctrl as ToolStrip;
                if (ts != null && !string.IsNullOrEmpty(ts.Name))
                {
                    dict[ts.Name] = ts;
                }
            }
        }
    }
}
