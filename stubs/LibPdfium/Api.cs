// Stands in for the LibPdfium managed binding of PDFium, which no registry here serves.
// Written from its callers in AdvancedOcr.FindImagesInPDF: Init loads the native libpdfium.so
// that OcrBinaryDeployment unpacked, PdfToImage renders every page through PDFium's C API.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace LibPdfium
{
    internal static class Api
    {
        /// <summary>Pages are rendered at this many pixels per inch.</summary>
        public const int Dpi = 300;

        private static readonly object Gate = new object();
        private static bool initialised;

        /// <summary>
        /// Loads folder/x64/libpdfium.so ("x64": any 64-bit process) and initialises PDFium, once
        /// per process.
        /// </summary>
        public static void Init(string folder)
        {
            lock (Gate)
            {
                if (initialised) return;
                var library = Path.Combine(folder, "x64", "libpdfium.so");
                // RTLD_NOW | RTLD_GLOBAL: later DllImport("libpdfium.so") calls resolve to it.
                if (dlopen(library, 2 | 0x100) == IntPtr.Zero)
                    throw new DllNotFoundException(library + ": " + Marshal.PtrToStringAnsi(dlerror()));
                InitLibrary();
                initialised = true;
            }
        }

        // The first PDFium call sits in its own method, so it binds only after dlopen has run.
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static void InitLibrary()
        {
            FPDF_InitLibrary();
        }

        /// <summary>
        /// Renders every page of the PDF at <see cref="Dpi"/> onto a white Bitmap, in page order.
        /// The caller's identification string is not used by this stand-in.
        /// </summary>
        public static IEnumerable<Image> PdfToImage(string path, string caller)
        {
            var pages = new List<Image>();
            // PDFium is not thread-safe: one document at a time.
            lock (Gate)
            {
                if (!initialised) throw new InvalidOperationException("Api.Init has not loaded PDFium.");
                var document = FPDF_LoadDocument(path, null);
                if (document == IntPtr.Zero)
                    throw new FileLoadException("PDFium cannot open the PDF (error " + FPDF_GetLastError() + ").", path);
                try
                {
                    int count = FPDF_GetPageCount(document);
                    for (int i = 0; i < count; i++)
                        pages.Add(RenderPage(document, i));
                }
                finally
                {
                    FPDF_CloseDocument(document);
                }
            }
            return pages;
        }

        private static Bitmap RenderPage(IntPtr document, int index)
        {
            var page = FPDF_LoadPage(document, index);
            if (page == IntPtr.Zero)
                throw new FileLoadException("PDFium cannot load page " + (index + 1) + " (error " + FPDF_GetLastError() + ").");
            try
            {
                // Page sizes are in points, 72 to the inch.
                int width = Math.Max(1, (int)Math.Round(FPDF_GetPageWidth(page) * Dpi / 72));
                int height = Math.Max(1, (int)Math.Round(FPDF_GetPageHeight(page) * Dpi / 72));
                var bitmap = new Bitmap(width, height, PixelFormat.Format32bppArgb);
                bitmap.SetResolution(Dpi, Dpi);
                var bits = bitmap.LockBits(new Rectangle(0, 0, width, height), ImageLockMode.WriteOnly, PixelFormat.Format32bppArgb);
                try
                {
                    // Format32bppArgb lies in memory as B, G, R, A: PDFium's FPDFBitmap_BGRA (4).
                    var target = FPDFBitmap_CreateEx(width, height, 4, bits.Scan0, bits.Stride);
                    FPDFBitmap_FillRect(target, 0, 0, width, height, 0xFFFFFFFF);
                    // FPDF_ANNOT: annotations are drawn too.
                    FPDF_RenderPageBitmap(target, page, 0, 0, width, height, 0, 0x01);
                    FPDFBitmap_Destroy(target);
                }
                finally
                {
                    bitmap.UnlockBits(bits);
                }
                return bitmap;
            }
            finally
            {
                FPDF_ClosePage(page);
            }
        }

        [DllImport("libdl.so.2")] private static extern IntPtr dlopen(string file, int mode);
        [DllImport("libdl.so.2")] private static extern IntPtr dlerror();

        private const string Pdfium = "libpdfium.so";
        [DllImport(Pdfium)] private static extern void FPDF_InitLibrary();
        [DllImport(Pdfium)] private static extern ulong FPDF_GetLastError();
        [DllImport(Pdfium, CharSet = CharSet.Ansi)] private static extern IntPtr FPDF_LoadDocument(string path, string password);
        [DllImport(Pdfium)] private static extern void FPDF_CloseDocument(IntPtr document);
        [DllImport(Pdfium)] private static extern int FPDF_GetPageCount(IntPtr document);
        [DllImport(Pdfium)] private static extern IntPtr FPDF_LoadPage(IntPtr document, int index);
        [DllImport(Pdfium)] private static extern void FPDF_ClosePage(IntPtr page);
        [DllImport(Pdfium)] private static extern double FPDF_GetPageWidth(IntPtr page);
        [DllImport(Pdfium)] private static extern double FPDF_GetPageHeight(IntPtr page);
        [DllImport(Pdfium)] private static extern IntPtr FPDFBitmap_CreateEx(int width, int height, int format, IntPtr buffer, int stride);
        [DllImport(Pdfium)] private static extern void FPDFBitmap_FillRect(IntPtr bitmap, int left, int top, int width, int height, uint color);
        [DllImport(Pdfium)] private static extern void FPDFBitmap_Destroy(IntPtr bitmap);
        [DllImport(Pdfium)] private static extern void FPDF_RenderPageBitmap(IntPtr bitmap, IntPtr page, int startX, int startY, int sizeX, int sizeY, int rotate, int flags);
    }
}
