''' <summary>
''' Opens one of several modal editor windows, chosen by the Tipo code passed to VisualizzaEditor.
''' Most codes build a frmEditor and set which of its three side panels (Pregeo, Confini, Indice)
''' shows, along with its size, title, file and TypeFile. Codes 4, 5 and 7 use frmTxtEditor instead,
''' and code 9 uses frm_html. Every branch shows its form with ShowDialog and disposes it
''' afterwards, so the call blocks until the user closes the window. ThpResDir is copied into the
''' editor only by the three panel-bearing variants.
''' </summary>
Public Class ShowEditor
    Implements IDisposable


    ''' <summary>
    ''' Forwarded to the editor only for Tipo 3, 8 and 10, so it should be assigned before
    ''' VisualizzaEditor is called with those codes.
    ''' </summary>
    Public Property ThpResDir As String

    ''' <summary>
    ''' PosFin, FinW and FinH are read only when Tipo is 5. Left at their defaults, they give
    ''' location (0, 0) and a requested size of 0 by 0.
    ''' </summary>
    Public Sub VisualizzaEditor(ByVal FileName As String, ByVal Tipo As Short, Optional ByVal PosFin As Point = Nothing, Optional ByVal FinW As Integer = 0, Optional ByVal FinH As Integer = 0)
        ' Codes 1, 2 and 6 open the same plain frmEditor and differ only in TypeFile. Codes 3, 8
        ' and 10 open a 1160-pixel-wide editor with one side panel. A code outside 1 to 10 opens
        ' nothing.
        Select Case Tipo
            Case 1
                'Relazione Tecnica
                Dim frm As New frmEditor
                ' Tolgo Il Pannello che non serve per Relazione Tecnica nazionale
                With frm
                    ' Hiding all three toolbars and panels, plus the right tool-strip panel,
                    ' leaves only the central editor.
                    .TbPregeo.Visible = False
                    .PanelPregeo.Visible = False
                    .TbConfini.Visible = False
                    .PanelConfini.Visible = False
                    .TbIndice.Visible = False
                    .PanelIndice.Visible = False
                    .ToolStripContainer1.RightToolStripPanelVisible = False
                    .Width = 950
                    .Height = 650
                    .Text = ConfigLib.ConfigManager.GetSetting("AppName", "Drasanex") & " Editor"
                    ' OpenFile and TypeFile are assigned before ShowDialog, which returns only
                    ' after the window closes, so any later assignment could not reach the shown
                    ' form.
                    .OpenFile = FileName
                    .TypeFile = 1
                    .ShowDialog()
                    ' Forms shown with ShowDialog are not disposed when they close, hence the
                    ' explicit Dispose in every branch.
                    .Dispose()
                End With
            Case 2
                'Programma calcolo
                Dim frm As New frmEditor

                With frm
                    .TbPregeo.Visible = False
                    .PanelPregeo.Visible = False
                    .TbConfini.Visible = False
                    .PanelConfini.Visible = False
                    .TbIndice.Visible = False
                    .PanelIndice.Visible = False
                    .ToolStripContainer1.RightToolStripPanelVisible = False
                    .Width = 950
                    .Height = 650
                    .Text = ConfigLib.ConfigManager.GetSetting("AppName", "Drasanex") & " Editor"
                    .OpenFile = FileName
                    ' Same layout as Tipo 1; TypeFile 2 is also used by Tipo 10.
                    .TypeFile = 2
                    .ShowDialog()
                    .Dispose()
                End With

            Case 3
                'Relazione Tecnica Pregeo
                Dim frm As New frmEditor
                frm.TbConfini.Visible = False
                frm.PanelConfini.Visible = False
                frm.TbIndice.Visible = False
                frm.PanelIndice.Visible = False
                ' Stretch is set before PanelPregeo's height is copied from TbPregeo, and the
                ' right tool-strip panel is switched on here, unlike in the plain variants.
                frm.TbPregeo.Stretch = True
                frm.TbPregeo.Visible = True
                frm.ToolStripContainer1.RightToolStripPanelVisible = True
                frm.PanelPregeo.Visible = True
                frm.PanelPregeo.Height = frm.TbPregeo.Height
                ' This is 210 pixels wider than the plain editor, which leaves room for the side
                ' panel.
                frm.Width = 1160
                frm.Height = 650
                frm.Text = ConfigLib.ConfigManager.GetSetting("AppName", "Drasanex") & " Editor - Relazione Tecnica per Pregeo"
                frm.OpenFile = FileName
                frm.ThpResDir = Me.ThpResDir
                frm.TypeFile = 1
                frm.ShowDialog()
                frm.Dispose()

            Case 4
                Dim frm As New frmTxtEditor
                frm.FileLoad = FileName
                frm.ShowDialog()
                frm.Dispose()

            Case 5
                Dim frm As New frmTxtEditor
                frm.FileLoad = FileName
                ' A Manual start position makes Location take effect. For example, PosFin (100,
                ' 50), FinW 400 and FinH 300 place a 400 by 300 tool window with its top-left
                ' corner at screen point (100, 50).
                frm.StartPosition = FormStartPosition.Manual
                frm.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow
                frm.Location = PosFin
                frm.Width = FinW
                frm.Height = FinH
                frm.ShowDialog()
                frm.Dispose()

            Case 6
                'Estratto di mappa
                Dim frm As New frmEditor
                ' Tolgo Il Pannello che non serve per Relazione Tecnica nazionale
                With frm
                    .TbPregeo.Visible = False
                    .PanelPregeo.Visible = False
                    .TbConfini.Visible = False
                    .PanelConfini.Visible = False
                    .TbIndice.Visible = False
                    .PanelIndice.Visible = False
                    .ToolStripContainer1.RightToolStripPanelVisible = False
                    .Width = 950
                    .Height = 650
                    .Text = ConfigLib.ConfigManager.GetSetting("AppName", "Drasanex") & " Editor"
                    .OpenFile = FileName
                    ' Layout identical to Tipo 1; TypeFile 6 is shared with Tipo 8.
                    .TypeFile = 6
                    .ShowDialog()
                    .Dispose()
                End With
            Case 7
                Dim frm As New frmTxtEditor
                frm.FileLoad = FileName
                frm.StartPosition = FormStartPosition.Manual
                ' Opens maximised rather than at a given location or size.
                frm.WindowState = FormWindowState.Maximized
                frm.ShowDialog()
                frm.Dispose()
            Case 8
                'Relazione Tecnica Riconfinamento
                Dim frm As New frmEditor
                frm.TbPregeo.Visible = False
                frm.PanelPregeo.Visible = False
                frm.TbIndice.Visible = False
                frm.PanelIndice.Visible = False
                frm.ToolStripContainer1.RightToolStripPanelVisible = True
                ' Mirrors Tipo 3, with the Confini toolbar and panel in place of Pregeo's.
                frm.TbConfini.Visible = True
                frm.TbConfini.Stretch = True
                frm.PanelConfini.Visible = True
                frm.PanelConfini.Height = frm.TbConfini.Height
                frm.Width = 1160
                frm.Height = 650
                frm.Text = ConfigLib.ConfigManager.GetSetting("AppName", "Drasanex") & " Editor - Relazione Tecnica per riconfinamenti"
                frm.OpenFile = FileName
                frm.ThpResDir = Me.ThpResDir
                frm.TypeFile = 6
                frm.ShowDialog()
                frm.Dispose()
            Case 9
                ' frm_html receives the file through its constructor rather than through a
                ' property.
                Dim frm = New frm_html(FileName)
                frm.ShowDialog()
                frm.Dispose()
            Case 10
                'Rapporto
                Dim frm As New frmEditor
                frm.TbPregeo.Visible = False
                frm.PanelPregeo.Visible = False
                frm.TbConfini.Visible = False
                frm.PanelConfini.Visible = False
                frm.ToolStripContainer1.RightToolStripPanelVisible = True
                ' Mirrors Tipo 3 with the Indice toolbar and panel, and uses TypeFile 2 as Tipo 2
                ' does.
                frm.TbIndice.Visible = True
                frm.TbIndice.Stretch = True
                frm.PanelIndice.Visible = True
                frm.PanelIndice.Height = frm.TbIndice.Height
                frm.Width = 1160
                frm.Height = 650
                frm.Text = ConfigLib.ConfigManager.GetSetting("AppName", "Drasanex") & " Editor - Rapporto di elaborazione"
                frm.OpenFile = FileName
                frm.ThpResDir = Me.ThpResDir
                frm.TypeFile = 2
                frm.ShowDialog()
                frm.Dispose()

        End Select
    End Sub
#Region "IDisposable Support"
    Private disposedValue As Boolean ' Per rilevare chiamate ridondanti

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not disposedValue Then
        End If
        disposedValue = True
    End Sub


    ' Questo codice è aggiunto da Visual Basic per implementare in modo corretto il modello Disposable.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Non modificare questo codice. Inserire il codice di pulitura in Dispose(disposing As Boolean).
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
