/*
 * Runs the built QRCode.exe under mono in a fresh temporary folder for each test, then checks what
 * it leaves there. Each test writes a codbarqr text file, runs the program and decodes the
 * resulting bitmap with ZXing. In these inputs the first line is the text to encode and the last
 * line names the image. An optional argument chooses which codbarqr file is read, and an empty
 * first line must produce no image at all.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using Xunit;
using ZXing;

namespace QRCode.Tests
{
    public class QRCodeTests
    {
        // The program as the build leaves it: QRCode.exe beside its config and the native stand-in.
        static readonly string Exe = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory,
            "..", "..", "..", "..", "src", "bin", new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory).Parent.Name, "net48", "QRCode.exe"));

        /// <summary>
        /// The folder name is a GUID without hyphens, so no two runs share output files. The
        /// folders are left in place after the test.
        /// </summary>
        static string NewFolder()
        {
            string dir = Path.Combine(Path.GetTempPath(), "qrtest-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            return dir;
        }

        static void Run(string dir, string args = "")
        {
            // The exe path is quoted so that spaces in it survive. The working directory is the
            // test folder, because the program reads its input and writes its images relative to
            // it, as the asserts below expect.
            var info = new ProcessStartInfo("mono", "\"" + Exe + "\" " + args) { WorkingDirectory = dir, UseShellExecute = false };
            // MONO_IOMAP=all makes mono resolve paths case-insensitively and accept backslashes.
            info.EnvironmentVariables["MONO_IOMAP"] = "all";
            using (var p = Process.Start(info))
            {
                // A run that hangs fails after 60 seconds instead of blocking the suite, and any
                // nonzero exit code fails the test as well.
                Assert.True(p.WaitForExit(60000));
                Assert.Equal(0, p.ExitCode);
            }
        }

        static string Decode(string bmp)
        {
            // When ZXing finds no code, the null-conditional yields null, so the caller's
            // Assert.Equal fails with a mismatch rather than a NullReferenceException.
            using (var image = new Bitmap(bmp))
                return new BarcodeReader().Decode(image)?.Text;
        }

        [Fact]
        public void WritesBmpAndJpgOfTheText()
        {
            string dir = NewFolder();
            // The '|' and '.' in the text must come back unchanged from the decoded image.
            File.WriteAllText(Path.Combine(dir, "codbarqr.txt"), "Factura A-123|1500.00\nlogo\n");
            Run(dir);
            Assert.Equal("Factura A-123|1500.00", Decode(Path.Combine(dir, "logo.bmp")));
            // The JPEG is not decoded; it only has to exist with a length above zero.
            Assert.True(new FileInfo(Path.Combine(dir, "logo.jpg")).Length > 0);
        }

        [Fact]
        public void ArgumentSelectsTheSuffixedFile()
        {
            string dir = NewFolder();
            File.WriteAllText(Path.Combine(dir, "codbarqr.txt"), "otro\nsinsufijo\n");
            // Both files are present, so the argument alone decides which one is read.
            File.WriteAllText(Path.Combine(dir, "codbarqr1234.txt"), "segundo texto\nprimera\nsufijo\n");
            Run(dir, "codbarqr1234.txt");
            Assert.Equal("segundo texto", Decode(Path.Combine(dir, "sufijo.bmp")));
            // No sinsufijo.bmp shows that codbarqr.txt was not processed as well.
            Assert.False(File.Exists(Path.Combine(dir, "sinsufijo.bmp")));
        }

        [Fact]
        public void EmptyLineWritesNoImage()
        {
            string dir = NewFolder();
            // The first line is empty, so nothing named vacio with any extension may appear.
            File.WriteAllText(Path.Combine(dir, "codbarqr.txt"), "\nvacio\n");
            Run(dir);
            Assert.Empty(Directory.GetFiles(dir, "vacio.*"));
        }
    }
}
