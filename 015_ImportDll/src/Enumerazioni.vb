' Enumerations the module's files use and no file declared (values as their callers imply).

''' <summary>Edition the host hands in ThImport.VerPers (0 = no personalisation).</summary>
Public Enum PersonalVer As Short
    NoPers = 0
    Obsato = 1
    Dev = 2
    TS = 3
End Enum

''' <summary>Theme colours read by FrmCfgDir.GetColorTheme.</summary>
Public Enum EnumClrTema As Short
    SfondoWin = 1
    Sfondotb = 2
    SfondoLbl = 3
    TextLbl = 4
    ClrTema = 5
    ClrTemaScuro = 6
    Scuro = 7
End Enum

''' <summary>Theme colours read by FrmSurvX.GetColorTheme.</summary>
Public Enum ThemeClr As Short
    BackGroundColor = 1
    ToolbarBackColor = 2
    ToolbarLabelBackColor = 3
    ToolbarLabelTextColor = 4
    HKomColor = 5
    MenuSelectionColor = 5
    MenuSelectionBorderColor = 6
    IconsColor = 7
End Enum

''' <summary>Theme colours read by FrmCube.GetColorTheme.</summary>
Public Enum ThemeColor As Short
    Generic = 1
    PrimoSfumato = 2
    TestoTitolo = 4
End Enum

''' <summary>Line types of the field book's CAD entities (as FrmCube.CambiaTipolineaCubeDrasanex maps them).</summary>
Public Enum EnumLineType As Short
    Line = 0
    Dotline = 3
    Dashline = 4
    Dashpointline = 5
End Enum

''' <summary>Kind of the last reference record read by Importa_Topcon_mm3.</summary>
Public Enum TipoRif As Short
    Staz
    All
    GPS
    Vett
    Inquadramento
End Enum
