' Rewrites menu captions with translated text and declares a value-type record for index entries.
Partial Public Class frmEditor
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Items that are not ToolStripMenuItem, such as separators, are skipped, so only menu item
    ''' captions change.
    ''' </summary>
    Private Sub TraduciToolStripMenuItem(item As ToolStripItem)
        If TypeOf item Is ToolStripMenuItem Then
            With CType(item, ToolStripMenuItem)
                .Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(.Text)
                ' Recursing into each dropdown child translates nested submenus to any depth.
                For Each i As ToolStripItem In .DropDownItems
                    TraduciToolStripMenuItem(i)
                Next
            End With
        End If
    End Sub

    Private Structure Indice
        Public IdxPar As Integer
        Public Titolo As String
        Public Icon As Short
        Public Liv As Short
        Public TxtPos As Integer
        Public Problema As Boolean
    End Structure

End Class
