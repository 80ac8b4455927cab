/*
 * Tests run PDF2PNG.exe under mono as a separate process and check its exit code and the PNG files
 * it writes. xUnit builds a new instance for each test, so every test gets its own temporary
 * directory from the constructor. Dispose deletes that directory recursively afterwards.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using Xunit;

namespace PDF2PNG.Tests
{
    public class Pdf2PngTests : IDisposable
    {
        /// <summary>
        /// The "N" format gives 32 hex digits with no hyphens, so each instance gets a distinct
        /// folder name.
        /// </summary>
        readonly string work = Path.Combine(Path.GetTempPath(), "pdf2png" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// PDF2PNG.exe and sample.pdf are both read from the test assembly's base directory.
        /// </summary>
        static readonly string bin = AppDomain.CurrentDomain.BaseDirectory;

        public Pdf2PngTests() { Directory.CreateDirectory(work); }
        public void Dispose() { Directory.Delete(work, true); }

        /// Runs PDF2PNG.exe as a program (it needs the X display the tests run under) and returns its exit code.
        static int Run(params string[] args)
        {
            // Each argument is wrapped in double quotes so that a path containing spaces stays one
            // argument.
            var psi = new ProcessStartInfo("mono", "\"" + Path.Combine(bin, "PDF2PNG.exe") + "\" " + string.Join(" ", Array.ConvertAll(args, a => "\"" + a + "\"")))
            { UseShellExecute = false };
            using (var p = Process.Start(psi)) { p.WaitForExit(); return p.ExitCode; }
        }

        [Fact]
        public void RendersPageOneAtTheGivenResolution()
        {
            // The sample page is 2 x 1 inch with a blue box 1/4 inch in from each side.
            string pdf = Path.Combine(work, "sample.pdf");
            File.Copy(Path.Combine(bin, "sample.pdf"), pdf);
            Assert.Equal(0, Run(pdf, Path.Combine(work, "a.png"), "100"));
            // With only the input given, the output goes beside the PDF with a .PNG extension. The
            // 400 x 200 size checked below for the 2 x 1 inch page means 200 pixels per inch.
            Assert.Equal(0, Run(pdf));
            using (var a = new Bitmap(Path.Combine(work, "a.png")))
            using (var b = new Bitmap(Path.ChangeExtension(pdf, ".PNG")))
            {
                Assert.Equal(new Size(200, 100), a.Size);
                Assert.Equal(new Size(400, 200), b.Size);
                // At 100 pixels per inch the box covers x 25 to 175 and y 25 to 75, so (100, 50)
                // is inside it and (10, 10) is in the white margin.
                Assert.Equal(Color.FromArgb(0, 0, 255).ToArgb(), a.GetPixel(100, 50).ToArgb());
                Assert.Equal(Color.White.ToArgb(), a.GetPixel(10, 10).ToArgb());
                // At 200 pixels per inch the margin is 50 pixels wide, so (40, 40) is white and
                // (60, 60) is blue.
                Assert.Equal(Color.White.ToArgb(), b.GetPixel(40, 40).ToArgb());
                Assert.Equal(Color.FromArgb(0, 0, 255).ToArgb(), b.GetPixel(60, 60).ToArgb());
            }
        }

        [Fact]
        public void FailsWithExitCodeOneOnAMissingOrNonPdfInput()
        {
            string png = Path.Combine(work, "out.png");
            Assert.Equal(1, Run(Path.Combine(work, "missing.pdf"), png));
            File.WriteAllText(Path.Combine(work, "text.txt"), "%PDF-1.4");
            Assert.Equal(1, Run(Path.Combine(work, "text.txt"), png));
            // A broken PDF: the stale output is deleted before the render fails.
            File.WriteAllText(Path.Combine(work, "broken.pdf"), "not a pdf");
            File.WriteAllText(png, "old");
            Assert.Equal(1, Run(Path.Combine(work, "broken.pdf"), png));
            Assert.False(File.Exists(png));
        }
    }
}
