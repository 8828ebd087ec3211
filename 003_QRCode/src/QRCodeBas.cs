/*
 * Reads a small text file from the current directory and turns its contents into a QR code image
 * using the native QRCodeLib library. The file's name carries an identifier cut from the first
 * command-line argument. Its first line is the text to encode and a later line is the output base
 * name. Main always runs option 1, which writes a BMP through the fast generator and then converts
 * it to a JPEG. Options 3 and 4 encode fixed sample texts instead of reading the file.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic;

namespace QRCode
{
    internal sealed class QRCodeBas
    {
        /// <summary>
        /// Shared between LeeArchivo, which fills it, and QRCodeBar, which passes it to the native
        /// call by reference.
        /// </summary>
        public static string sCodigo;
        /// <summary>
        /// Holds the base name from the file; QRCodeBar appends ".bmp" to it in place.
        /// </summary>
        public static string sBMP;
        /// <summary>
        /// Set once in Main and used by LeeArchivo to build the input file name; an empty value
        /// gives "codbarqr.txt".
        /// </summary>
        private static string identificador;

        /// <summary>
        /// VBByRefStr lets the callee write into the space-filled buffer that DirActual passes.
        /// </summary>
        [DllImport("Kernel32", EntryPoint = "GetCurrentDirectoryA", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        public static extern int GetCurrentDirectory(int nBufferLength, [MarshalAs(UnmanagedType.VBByRefStr)] ref string lpBuffer);

        [DllImport("QRCodeLib.dll", EntryPoint = "FullQRCode", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        public static extern void FullQRCode(bool autoConfigurate, bool AutoFit, int backColor, int barColor, [MarshalAs(UnmanagedType.VBByRefStr)] ref string Texto, TQRCodeECLevel correctionLevel, TQRCodeEncoding encoding, short marginpixels, short moduleWidth, short Height, short Width, [MarshalAs(UnmanagedType.VBByRefStr)] ref string FileName);

        [DllImport("QRCodeLib.dll", EntryPoint = "FastQRCode", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        public static extern void FastQRCode([MarshalAs(UnmanagedType.VBByRefStr)] ref string Texto, [MarshalAs(UnmanagedType.VBByRefStr)] ref string FileName);

        [DllImport("QRCodeLib.dll", EntryPoint = "QRCodeLibVer", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
        public static extern string QRCodeLibVer();

        [STAThread]
        public static void Main()
        {
            string[] args = Environment.GetCommandLineArgs();
            if (args.Length > 1)
            {
                // The identifier comes only from the first argument; any further arguments are
                // ignored.
                identificador = GetIdentificador(args[1]);
            }
            else
            {
                identificador = "";
            }
            // The boolean result is discarded, so the process exit code does not reflect a failed
            // conversion.
            QRCodeBar(1);
        }

        public static bool QRCodeBar(short nOpc)
        {
            bool resultado = true;

            if (nOpc == 1 || nOpc == 2)
            {
                LeeArchivo();
                // Nothing is generated if either line is missing, and the method still returns
                // true.
                if (!string.IsNullOrEmpty(sCodigo) && !string.IsNullOrEmpty(sBMP))
                {
                    // The JPEG name is built before ".bmp" is appended, so a base name "salida"
                    // gives "salida.jpg" and "salida.bmp".
                    string sJPG = sBMP + ".jpg";
                    sBMP += ".bmp";
                    if (nOpc == 1)
                    {
                        FastQRCode(ref sCodigo, ref sBMP);
                        // A failure to load or convert the bitmap makes the method return false.
                        try
                        {
                            // The BMP is opened by its full path, while the JPEG path stays
                            // relative to the working directory. The using block releases the
                            // bitmap after saving.
                            using (Bitmap imagen = new Bitmap(DirActual() + "/" + sBMP))
                            {
                                imagen.Save(sJPG, ImageFormat.Jpeg);
                            }
                        }
                        catch (Exception)
                        {
                            resultado = false;
                        }
                    }
                    else
                    {
                        // Option 2 leaves only the BMP, with OLE color values for a cyan
                        // background and red bars.
                        FullQRCode(true, false, ColorTranslator.ToOle(Color.Cyan), ColorTranslator.ToOle(Color.Red), ref sCodigo, TQRCodeECLevel.LEVEL_M, TQRCodeEncoding.ceAUTO, 5, 5, 150, 200, ref sBMP);
                    }
                }
            }
            else if (nOpc == 3)
            {
                string texto = "0123456789";
                string archivo = "FastCode.jpg";
                FastQRCode(ref texto, ref archivo);
            }
            else if (nOpc == 4)
            {
                string texto = "ABCDEFGHIJKLMNOPQRSTUVWXYZ";
                string archivo = "FullCode.jpg";
                FullQRCode(true, false, ColorTranslator.ToOle(Color.Cyan), ColorTranslator.ToOle(Color.Red), ref texto, TQRCodeECLevel.LEVEL_M, TQRCodeEncoding.ceAUTO, 5, 5, 150, 200, ref archivo);
            }
            else
            {
                Interaction.MsgBox("Opción no válida!");
                resultado = false;
            }

            return resultado;
        }

        [MethodImpl(MethodImplOptions.NoInlining | MethodImplOptions.NoOptimization)]
        private static void LeeArchivo()
        {
            int numeroArchivo = FileSystem.FreeFile();
            string ruta = DirActual() + "\\codbarqr" + identificador + ".txt";
            int linea = 1;
            FileSystem.FileOpen(numeroArchivo, ruta, OpenMode.Input);
            while (!FileSystem.EOF(numeroArchivo))
            {
                string texto = FileSystem.LineInput(numeroArchivo);
                if (linea == 1)
                {
                    sCodigo = texto;
                }
                else
                {
                    sBMP = texto;
                }
                linea++;
            }
            FileSystem.FileClose(numeroArchivo);
        }

        private static string DirActual()
        {
            int longitud = 255;
            string buffer = Strings.Space(longitud);
            // The API's return value is the path length, which Left uses to cut off the unused
            // padding.
            longitud = GetCurrentDirectory(longitud, ref buffer);
            return Strings.Left(buffer, longitud);
        }

        public static string GetIdentificador(string identif)
        {
            // Drops the first 8 and last 4 characters: "abcdefgh42wxyz" (14 characters) gives
            // Substring(8, 2) = "42". Inputs of 12 characters or fewer yield "".
            if (identif.Length > 12)
            {
                int largo = identif.Length - 12;
                identif = identif.Substring(8, largo);
            }
            else
            {
                identif = "";
            }
            return identif;
        }

        /// <summary>
        /// These numeric values are what the native FullQRCode receives, so they must not be
        /// renumbered.
        /// </summary>
        public enum TQRCodeECLevel
        {
            LEVEL_L = 0,
            LEVEL_M = 1,
            LEVEL_Q = 2,
            LEVEL_H = 3
        }

        public enum TQRCodeEncoding
        {
            ceALPHA = 0,
            ceBYTE = 1,
            ceNUMERIC = 2,
            ceKANJI = 3,
            ceAUTO = 4
        }
    }

    /// <summary>
    /// The class has no members of its own; it only provides a COM ProgId and a public constructor.
    /// </summary>
    [ProgId("QRCodeClass_NET.QRCodeClass")]
    public class QRCodeClass
    {
        [DebuggerNonUserCode]
        public QRCodeClass()
        {
        }
    }
}
