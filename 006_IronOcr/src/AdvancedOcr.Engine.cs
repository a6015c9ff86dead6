using System;
using System.Drawing;
using System.IO;
using Tesseract;

namespace IronOcr
{
    public partial class AdvancedOcr
    {
        private static readonly object LanguageDeployLock = new object();

        /// <summary>
        /// Unpacks Language beside the native libraries and returns a new engine for it, set up
        /// by this reader's settings. The engine's Process(Bitmap) prepares the image the same way.
        /// </summary>
        internal SettingsEngine ReadOcr(Bitmap image)
        {
            var path = AutoSetup.DeployPath;
            // Pages are read in parallel; one thread unpacks while the others wait for the file.
            lock (LanguageDeployLock)
            {
                Language.Deploy(path);
            }
            var engine = new SettingsEngine(Path.Combine(path, "tessdata"), Language.LanguageCode, this);
            engine.DefaultPageSegMode = InputImageType == InputTypes.Snippet ? PageSegMode.SparseText : PageSegMode.Auto;
            // Tesseract's own binarisation, used when the image reaches it in gray or colour.
            engine.SetVariable("thresholding_method", Strategy == OcrStrategy.Advanced ? 2 : 0);
            // Tesseract retries badly read lines inverted unless this is off.
            engine.SetVariable("tessedit_do_invert", DetectWhiteTextOnDarkBackgrounds);
            return engine;
        }

        /// <summary>Every barcode ZXing finds on the page.</summary>
        private ZXing.Result[] IronBarCodeScanner(Bitmap image)
        {
            var reader = new ZXing.BarcodeReader { AutoRotate = true };
            reader.Options.TryHarder = true;
            return reader.DecodeMultiple(image) ?? new ZXing.Result[0];
        }

        /// <summary>The image as Tesseract reads it, after this reader's image settings.</summary>
        internal Pix PrepareImage(Bitmap image)
        {
            var pix = PixConverter.ToPix(image);
            if (pix.Colormap != null)
                pix = Replace(pix, pix.ConvertTo8(0));
            if (ColorSpace == OcrColorSpace.GrayScale && pix.Depth == 32)
                pix = Replace(pix, pix.ConvertRGBToGray());
            if (DetectWhiteTextOnDarkBackgrounds && pix.Depth != 1 && Levels(pix, false) < 128)
                pix = Replace(pix, pix.Invert());
            if (EnhanceContrast && pix.Depth != 1)
                Levels(pix, true);
            float dpi = image.HorizontalResolution;
            float factor = Enlargement(image);
            if (factor != 1)
            {
                pix = Replace(pix, pix.Scale(factor, factor));
                dpi *= factor;
            }
            if (RotateAndStraighten)
                pix = Replace(pix, pix.Deskew());
            if ((ColorDepth == 1 || CleanBackgroundNoise) && pix.Depth == 32)
                pix = Replace(pix, pix.ConvertRGBToGray());
            // Both end in a 1-bit image; the despeckle normalises the background and thresholds
            // first, which Leptonica cannot do below about 30 pixels a side.
            if (CleanBackgroundNoise && pix.Depth == 8 && Math.Min(pix.Width, pix.Height) >= 30)
                pix = Replace(pix, pix.Despeckle(Pix.SEL_STR2, 2));
            else if (ColorDepth == 1 && pix.Depth == 8)
                pix = Replace(pix, Strategy == OcrStrategy.Advanced
                    ? pix.BinarizeSauvola(25, 0.35f, true)
                    : pix.BinarizeOtsuAdaptiveThreshold(Math.Max(16, pix.Width), Math.Max(16, pix.Height), 0, 0, 0.1f));
            // Without a stated resolution Tesseract estimates one from the text.
            if (dpi > 0)
                pix.XRes = pix.YRes = (int)Math.Round(dpi);
            return pix;
        }

        /// <summary>How many times PrepareImage enlarges the image for EnhanceResolution: to 300 dpi, at most 4.</summary>
        internal float Enlargement(Bitmap image)
        {
            float dpi = image.HorizontalResolution;
            return EnhanceResolution && dpi > 0 && dpi < 300 ? Math.Min(300 / dpi, 4) : 1;
        }

        private static Pix Replace(Pix old, Pix result)
        {
            if (!ReferenceEquals(old, result)) old.Dispose();
            return result;
        }

        /// <summary>
        /// Mean level (0 black to 255 white) of an 8 or 32 bit image, over its red, green and
        /// blue samples. With stretch, first maps the darkest sample to 0 and the lightest to 255.
        /// </summary>
        private static unsafe double Levels(Pix pix, bool stretch)
        {
            var data = pix.GetData();
            int samples = pix.Depth == 32 ? 4 : 1;
            int min = 255, max = 0;
            long sum = 0, count = 0;
            for (int pass = stretch ? 0 : 1; pass < 2; pass++)
            {
                for (int y = 0; y < pix.Height; y++)
                {
                    uint* line = (uint*)data.Data + y * data.WordsPerLine;
                    for (int i = 0; i < pix.Width * samples; i++)
                    {
                        // In 32-bit pixels the fourth byte is alpha.
                        if (samples == 4 && i % 4 == 3) continue;
                        int v = (int)PixData.GetDataByte(line, i);
                        if (pass == 0) { min = Math.Min(min, v); max = Math.Max(max, v); continue; }
                        if (stretch && max > min)
                        {
                            v = (v - min) * 255 / (max - min);
                            PixData.SetDataByte(line, i, (uint)v);
                        }
                        sum += v;
                        count++;
                    }
                }
            }
            return count == 0 ? 255 : (double)sum / count;
        }
    }

    /// <summary>A Tesseract engine whose Process(Bitmap) reads the image as the reader's settings prepare it.</summary>
    internal sealed class SettingsEngine : TesseractEngine
    {
        private readonly AdvancedOcr settings;

        internal SettingsEngine(string datapath, string language, AdvancedOcr settings)
            : base(datapath, language, EngineMode.Default)
        {
            this.settings = settings;
        }

        public Page Process(Bitmap image)
        {
            var pix = settings.PrepareImage(image);
            var page = Process(pix, (PageSegMode?)null);
            // Frees the prepared image when the page is disposed.
            new PageDisposalHandle(page, pix);
            return page;
        }
    }
}
