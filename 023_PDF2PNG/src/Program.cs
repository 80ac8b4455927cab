/*
 * Renders the first page of a PDF to a PNG with Spire.Pdf and reports the result through the exit
 * code: 0 after saving, 1 for a missing or non-PDF input or any exception. Without arguments
 * nothing is converted.
 */
using System;
using System.Windows.Forms;

using System.IO;
using Spire.Pdf;

namespace PDF2PNG
{
    class Program
    {
        /// Arguments
        /// args[0] = Input PDF path
        /// args[1] = PNG output path
        /// args[2] = Image resolution (DPI)
        static void Main(string[] args)
        {
            Cursor.Current = Cursors.WaitCursor;
            Application.UseWaitCursor = true;

            if (args != null && args.Length >= 1)
            {
                string output = "";
                string input = args[0];
                if (args.Length >= 2) { output = args[1]; }
                // Default resolution, used for both axes when no third argument is given.
                int dpi = 200;
                if (args.Length >= 3) { dpi = Convert.ToInt32(args[2]); }

                try
                {
                    // ToUpper makes the extension test case-insensitive, so ".pdf" and ".Pdf" both
                    // pass.
                    if (File.Exists(input) && Path.GetExtension(input).ToUpper() == ".PDF")
                    {
                        // Without an output argument the PNG goes beside the input, so "doc.pdf"
                        // becomes "doc.PNG".
                        if (output.Length == 0) { output = Path.ChangeExtension(input, ".PNG"); }
                        // Removing an existing output first means a later failure leaves no stale
                        // PNG behind.
                        if (File.Exists(output)) { File.Delete(output); }
                        System.Drawing.Image image;
                        PdfDocument doc = new PdfDocument();
                        doc.LoadFromFile(input);
                        image = doc.SaveAsImage(0, dpi, dpi);  // Page index starts at 0
                        image.Save(output, System.Drawing.Imaging.ImageFormat.Png); 
                        image.Dispose();
                        doc.Dispose();

                        Environment.ExitCode = 0;
                    }
                    else
                    {
                        Environment.ExitCode = 1;
                    }
                }
                catch
                {
                    Environment.ExitCode = 1;
                }

            }
        }
    }
}
