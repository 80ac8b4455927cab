Imports System.Drawing.Printing
Imports TXTextControl

Public Class PageSetup

    ' millimetres in one hundredth of an inch, the unit of System.Drawing.Printing
    Private Const MmPerHundredthInch As Double = 0.254

    ''' <summary>
    ''' Fills the dialog from the section at the current selection. Margins, paper size and
    ''' orientation are written back only on OK. Cancel leaves the section unchanged, though
    ''' PageUnit stays in millimetres.
    ''' </summary>
    Public Shared Sub pageSetup_Click(ByVal sender As Object, ByVal e As EventArgs, ByVal tc As TextControl, ByVal fh As FileHandler)
        Dim pageSetupDialog As New PageSetupDialog()
        pageSetupDialog.Document = New PrintDocument()

        ' use mm as unit
        tc.PageUnit = MeasuringUnit.Millimeter
        pageSetupDialog.EnableMetric = True

        ' set the current paper option
        pageSetupDialog.PageSettings.PaperSize = GetTxPaperSize(tc.Selection.SectionFormat.PageSize, tc.Selection.SectionFormat.Landscape)

        ' set the current margin values
        Dim dialogMargins As Margins = pageSetupDialog.PageSettings.Margins
        Dim tcMargins As PageMargins = tc.Selection.SectionFormat.PageMargins
        ' CInt rounds to the nearest whole number, with halves going to even: 12.5 gives 12 and
        ' 13.5 gives 14.
        dialogMargins.Top = CInt(tcMargins.Top / MmPerHundredthInch)
        dialogMargins.Right = CInt(tcMargins.Right / MmPerHundredthInch)
        dialogMargins.Bottom = CInt(tcMargins.Bottom / MmPerHundredthInch)
        dialogMargins.Left = CInt(tcMargins.Left / MmPerHundredthInch)

        ' Set the current landscape status
        pageSetupDialog.PageSettings.Landscape = tc.Selection.SectionFormat.Landscape

        ' open the PageSetupDialog
        Dim result As DialogResult = pageSetupDialog.ShowDialog()
        If (result = System.Windows.Forms.DialogResult.OK) Then

            ' get the current margin values from the PageSetupDialog
            dialogMargins = pageSetupDialog.PageSettings.Margins
            tcMargins.Top = dialogMargins.Top * MmPerHundredthInch
            tcMargins.Right = dialogMargins.Right * MmPerHundredthInch
            tcMargins.Bottom = dialogMargins.Bottom * MmPerHundredthInch
            tcMargins.Left = dialogMargins.Left * MmPerHundredthInch

            ' set the landscape value
            tc.Selection.SectionFormat.Landscape = False

            ' set the paper option
            tc.Selection.SectionFormat.PageSize.Height = pageSetupDialog.PageSettings.PaperSize.Height * MmPerHundredthInch
            tc.Selection.SectionFormat.PageSize.Width = pageSetupDialog.PageSettings.PaperSize.Width * MmPerHundredthInch

            ' set the landscape value
            tc.Selection.SectionFormat.Landscape = pageSetupDialog.PageSettings.Landscape
            fh.DocumentDirty = True
        End If
    End Sub 'pageSetup_Click

    ''' <summary>
    ''' Returns the first printer paper size within 1 hundredth of an inch of the page size (given in
    ''' millimetres, converted and rounded), or Nothing when
    ''' none matches. In landscape the sides are swapped first, so a page 297 wide and 210 high is
    ''' matched as 210 x 297.
    ''' </summary>
    Private Shared Function GetTxPaperSize(ByVal pgSize As PageSize, ByVal bLandscape As Boolean) As PaperSize
        Dim pd As New PrintDocument()

        Dim pageSize As PageSize = pgSize
        If bLandscape Then
            pageSize = New PageSize(pgSize.Height, pgSize.Width)
        End If

        For Each paperSize As PaperSize In pd.PrinterSettings.PaperSizes
            If Math.Abs(paperSize.Height - Math.Round(pageSize.Height / MmPerHundredthInch)) <= 1 AndAlso Math.Abs(paperSize.Width - Math.Round(pageSize.Width / MmPerHundredthInch)) <= 1 Then
                Return paperSize
            End If
        Next

        Return Nothing
    End Function 'GetTxPaperSize
End Class 'PageSetup
