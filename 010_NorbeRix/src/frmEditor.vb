' Declares the designer-managed part of the editor form: a TX Text Control editing surface, the
' library's companion bars, WinForms menus, tool strips and a context menu around it, a side panel
' with a combo box and buttons, and a tree with an image list, followed by a few private state
' fields. Every control field is declared WithEvents, so handler methods in the same partial class
' can attach through Handles clauses. Renaming, removing or retyping one of these fields breaks
' every Handles clause that names it. The DesignerGenerated attribute marks the class as owned by
' the Windows Forms designer, which rewrites the control declarations when the form layout is
' saved.
Imports System.IO
Imports TXTextControl

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmEditor
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' A ToolStripContainer gives four edge panels that can host tool strips and a central content
    ''' panel. The tool strips declared below can be docked, moved or hidden without resizing the
    ''' editing area by hand.
    ''' </summary>
    Friend WithEvents ToolStripContainer1 As System.Windows.Forms.ToolStripContainer
    ''' <summary>
    ''' The editing surface that the rest of the form drives. The ButtonBar, RulerBar and StatusBar
    ''' fields that follow are TX Text Control companion bars. They reflect and change the editor
    ''' only after it is linked to them through its own bar properties, so adding a new bar of these
    ''' types also needs that link.
    ''' </summary>
    Friend WithEvents _textControl As TXTextControl.TextControl
    Friend WithEvents ButtonBar1 As TXTextControl.ButtonBar
    ''' <summary>
    ''' Two ruler bars are declared. The numeric suffixes say nothing about which one is horizontal
    ''' and which is vertical, so check each bar's settings before wiring it to
    ''' mnuView_HorizontalRuler or mnuView_VerticalRuler.
    ''' </summary>
    Friend WithEvents RulerBar2 As TXTextControl.RulerBar
    Friend WithEvents StatusBar1 As TXTextControl.StatusBar
    Friend WithEvents RulerBar1 As TXTextControl.RulerBar
    ''' <summary>
    ''' The main tool strip carries quick buttons for New, Open, Save, Print, Print Preview, Cut,
    ''' Copy, Paste, Delete, Undo, Redo and Find. Each of these has a like-named menu item further
    ''' down, so a change to one command's behaviour usually has to be made in both handlers, or in
    ''' a method they share.
    ''' </summary>
    Friend WithEvents _toolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents toolStripNewFile As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolStripOpenFile As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolStripSave As System.Windows.Forms.ToolStripButton
    ''' <summary>
    ''' Separators only group items visually and raise no events worth handling. Their names follow
    ''' no single pattern (toolStripSeparatorN, menuItemN, toolStripMenuItemN), so a separator
    ''' cannot be told from a command by its name alone.
    ''' </summary>
    Friend WithEvents toolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents toolStripPrint As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolStripPrintPreview As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents toolStripCut As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolStripCopy As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolStripPaste As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolStripDelete As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents toolStripUndo As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolStripRedo As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolStripFind As System.Windows.Forms.ToolStripButton
    ''' <summary>
    ''' The top-level menu. Item names encode their place in the tree as Menu_Item_Subitem: Zoom,
    ''' BulletsAndNumbering and the Table Insert, Delete, Cells, Select and Split entries open
    ''' submenus, and the remaining items are leaf commands.
    ''' </summary>
    Friend WithEvents _menuStrip As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFile_New As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFile_Open As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuFile_Save As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFile_SaveAs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuItem6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuFile_PageSetup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFile_PrintPreview As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFile_Print As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuFile_Exit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEdit_Undo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEdit_Redo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuItem4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuEdit_Cut As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEdit_Copy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEdit_Paste As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuItem9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuEdit_Delete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEdit_SelectAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuItem13 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuEdit_Find As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEdit_Replace As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuView As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuView_PageLayout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuView_Draft As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuItem8 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' These View items are each paired by name with one of the bars declared above: the main tool
    ''' strip, the button bar, the status bar and the two rulers.
    ''' </summary>
    Friend WithEvents mnuView_Toolbar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuView_ButtonBar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuView_StatusBar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuView_HorizontalRuler As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuView_VerticalRuler As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuItem19 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' The zoom items differ only in the percentage in their names, which runs from 25 to 300, with
    ''' 100 as natural size.
    ''' </summary>
    Friend WithEvents mnuView_Zoom As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuView_Zoom_25 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuView_Zoom_50 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuView_Zoom_75 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuView_Zoom_100 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuView_Zoom_150 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuView_Zoom_200 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuView_Zoom_300 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuInsert As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuInsert_File As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuItem3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuInsert_Image As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuInsert_imgAsChar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuItem17 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents pageBreakToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuInsert_txtWrpBrk As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' The Format menu opens dialogs for character, paragraph, tab, image and style settings. It
    ''' also holds the numbering submenu, whose six list formats are shown next to the Attributes
    ''' and level items, and three color items for text, text background and document background.
    ''' </summary>
    Friend WithEvents mnuFormat As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFormat_Character As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFormat_Paragraph As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFormat_Tabs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFormat_BulletsAndNumbering As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFormat_BulletsAndNumbering_Attributes As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFormat_BulletsAndNumbering_IncreaseLevel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFormat_BulletsAndNumbering_DecreaseLevel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuItem28 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuFormat_BulletsAndNumbering_ArabicNumbers As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFormat_BulletsAndNumbering_CapitalLetters As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFormat_BulletsAndNumbering_Letters As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFormat_BulletsAndNumbering_RomanNumbers As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFormat_BulletsAndNumbering_SmallRomanNumbers As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFormat_BulletsAndNumbering_Bullets As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFormat_Styles As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFormat_Image As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuFormat_TextColor As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFormat_TextbackgroundColor As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFormat_DocumentBackgroundColor As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Table commands act on the table at the current input position or selection. The nested
    ''' Delete_Cells items give three ways to close the gap left by deleted cells: shift the
    ''' remaining cells left, remove the whole row, or remove the whole column.
    ''' </summary>
    Friend WithEvents mnuTable As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTable_Insert As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTable_Insert_Table As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuItem21 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuTable_Insert_ColumnToTheLeft As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTable_Insert_ColumnToTheRight As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuItem24 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuTable_Insert_RowAbove As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTable_Insert_RowBelow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTable_Delete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTable_Delete_Table As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTable_Delete_Column As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTable_Delete_Rows As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTable_Delete_Cells As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTable_Delete_Cells_shiftLeft As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTable_Delete_Cells_entireRow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTable_Delete_Cells_entireColumn As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTable_Select As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTable_Select_Table As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTable_Select_Row As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTable_Select_Column As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTable_Select_Cell As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTable_Merge_Cells As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTable_Split_Cells As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTable_Split As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTable_Split_Above As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTable_Split_Below As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTable_GridLines As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuTable_Properties As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' A ContextMenuStrip appears only for a control whose ContextMenuStrip property refers to it,
    ''' or when its Show method is called. Its Cut, Copy and Paste items duplicate commands already
    ''' on the Edit menu.
    ''' </summary>
    Friend WithEvents _contextMenu_Text As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents _mnuItem_contextMenu_Text_Cut As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _mnuItem_contextMenu_Text_Copy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _mnuItem_contextMenu_Text_Paste As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenu_Text_Character As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenu_Text_Paragraph As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' The panel groups a label, the ListaCampiRel combo box, three buttons and an info label.
    ''' These are plain WinForms controls with no link to the text control, so any text that ends up
    ''' in the document from the chosen item is written there by handler code.
    ''' </summary>
    Friend WithEvents PanelConfini As Panel
    Friend WithEvents Label1 As Label
    Friend WithEvents ListaCampiRel As ComboBox
    Friend WithEvents BtnInsertCampo As Button
    Friend WithEvents BtnConfRelConfini As Button
    Friend WithEvents BtnAnnulla As Button
    Friend WithEvents LblInfoCampo As Label
    ''' <summary>
    ''' A second tool strip, separate from _toolStrip, holds the font buttons. Because of this split
    ''' it can be docked, reordered or hidden apart from the main tool strip.
    ''' </summary>
    Friend WithEvents ToolStripFont As ToolStrip
    Friend WithEvents BtnFontFormat As ToolStripButton
    Friend WithEvents BtnFontColor As ToolStripButton
    Friend WithEvents BtnFontSfondo As ToolStripButton
    ''' <summary>
    ''' The tree takes its node icons from an ImageList only when its ImageList property refers to
    ''' that list. Nodes pick images by index or key, so reordering ImgListIndice changes which icon
    ''' each node shows unless keys are used.
    ''' </summary>
    Friend WithEvents TbIndice As ToolStrip
    Friend WithEvents PanelIndice As Panel
    Friend WithEvents TreeIndice As TreeView
    Friend WithEvents ImgListIndice As ImageList
    Friend WithEvents toolStripCreaPDF As ToolStripButton
    Friend WithEvents mnuFormat_TopBottom As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator9 As ToolStripSeparator
    Friend WithEvents mnuInsert_intestazione As ToolStripMenuItem
    Friend WithEvents mnuInsert_piepagina As ToolStripMenuItem
    ''' <summary>
    ''' These buttons sit beside menu items of the Insert menu (file, image, header, footer, text
    ''' frame) and most likely trigger the same actions. Keep each button and its menu item
    ''' consistent when either one changes.
    ''' </summary>
    Friend WithEvents BtnInsFile As ToolStripButton
    Friend WithEvents ToolStripSeparator10 As ToolStripSeparator
    Friend WithEvents BtnInsImg As ToolStripButton
    Friend WithEvents ToolStripSeparator11 As ToolStripSeparator
    Friend WithEvents BtnIntest As ToolStripButton
    Friend WithEvents BtnPiePg As ToolStripButton
    Friend WithEvents ToolStripSeparator12 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator13 As ToolStripSeparator
    Friend WithEvents mnuInsert_casellatesto As ToolStripMenuItem
    Friend WithEvents BtnCasTxt As ToolStripButton
    Friend WithEvents ToolStripSeparator14 As ToolStripSeparator

    ' variabile usata per memorizzare il nome del file da aprire all'avvio
    Private _OpenFile As String

    Private _TypeFile As Short

    Private _ThpResDir As String

    ' variabile da utilizzare per eliminare gli eventi lanciati dai controlli in caso di programmazione.
    Public NoEvents As Boolean

    ''' <summary>
    ''' Declared without bounds, so the array is Nothing until code assigns it or uses ReDim.
    ''' Reading Length or any element before that throws a NullReferenceException, and ReDim without
    ''' Preserve discards the entries already stored.
    ''' </summary>
    Private IndiceDoc() As Indice

    ' Lingua con la quale viene viene aperto l'editor.

    Dim _fileHandler As FileHandler
    ''' <summary>
    ''' A Dim at class level is Private. Unlike the controls above, this field is not WithEvents, so
    ''' it cannot be the target of a Handles clause; any events it raises must be attached with
    ''' AddHandler.
    ''' </summary>
    Dim _fileDragDrop As FileDragDropHandler

#Region "Custom Colors"

#End Region

#Region "graphical object Selection"
    ''' <summary>
    ''' Typed as the library's base frame class, so one field can refer to any frame-derived object,
    ''' such as an image or a text frame. Code that reads it must test the actual type before using
    ''' members that only a subclass has, and must allow for Nothing when no object is selected.
    ''' </summary>
    Dim _objSel As TXTextControl.FrameBase
#End Region

#Region "Normal Mode Return"

    ' Werden Eigenschaften per Addin gesetzt, wird die Fensterklasse
    ' nach Aufruf einer Eigenschaft auf den Normalmodus zurückgesetzt

#End Region
End Class
