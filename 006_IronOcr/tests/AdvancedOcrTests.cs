/*
 * Tests AdvancedOcr end to end against real Tesseract and ZXing. Each input is made on the spot:
 * text drawn into a bitmap with System.Drawing, a small PDF written by hand, or a QR code from
 * ZXing's writer. The test then runs Read or ReadPdf and checks the text, the word and line boxes,
 * the hOCR, the page order, the barcodes, the language packs and the white-on-dark handling. A
 * final test unpacks the native libraries and language data into the test folder and checks the
 * files.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Text;
using IronOcr;
using OcrBinaryDeployment;
using Xunit;

public class AdvancedOcrTests : IDisposable
{
    /// <summary>
    /// xUnit makes a new instance for each test, so each test gets its own temp folder and files
    /// never collide; Dispose deletes the folder with everything in it.
    /// </summary>
    private readonly string dir = Path.Combine(Path.GetTempPath(), "ocrtests-" + Guid.NewGuid().ToString("N"));

    public AdvancedOcrTests() { Directory.CreateDirectory(dir); }

    public void Dispose() { Directory.Delete(dir, true); }

    // Draws each text at its place, in DejaVu Sans, on a plain background.
    private static Bitmap Draw(int width, int height, Color ink, Color paper, params (string text, int x, int y)[] items)
    {
        var bitmap = new Bitmap(width, height);
        using (var g = Graphics.FromImage(bitmap))
        using (var font = new Font("DejaVu Sans", 32, GraphicsUnit.Pixel))
        using (var brush = new SolidBrush(ink))
        {
            // A new Bitmap starts fully transparent, so the paper colour has to be painted before
            // the text is drawn.
            g.Clear(paper);
            foreach (var item in items) g.DrawString(item.text, font, brush, item.x, item.y);
        }
        return bitmap;
    }

    private static Bitmap Draw(string text) => Draw(520, 90, Color.Black, Color.White, (text, 20, 20));

    private string Save(Bitmap bitmap, string name, ImageFormat format)
    {
        var path = Path.Combine(dir, name);
        bitmap.Save(path, format);
        return path;
    }

    // A PDF of 300x80 point pages, each showing its text in Helvetica.
    private static byte[] Pdf(params string[] pages)
    {
        // Object numbers follow list position plus one: catalog 1, page tree 2, font 3, then page
        // i at 4+2i and its content stream at 5+2i; for two pages the Kids are "4 0 R 6 0 R" and
        // the contents are 5 and 7.
        var objects = new List<string>
        {
            "<< /Type /Catalog /Pages 2 0 R >>",
            "<< /Type /Pages /Count " + pages.Length + " /Kids [" + string.Join(" ", pages.Select((p, i) => (4 + 2 * i) + " 0 R")) + "] >>",
            "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica >>"
        };
        for (int i = 0; i < pages.Length; i++)
        {
            // The text is set in F1 at 28 points, starting 20 points right of and 30 points above
            // the page's bottom-left corner.
            var content = "BT /F1 28 Tf 20 30 Td (" + pages[i] + ") Tj ET";
            objects.Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 300 80] /Resources << /Font << /F1 3 0 R >> >> /Contents " + (5 + 2 * i) + " 0 R >>");
            // Length counts characters, which equals the byte count here because the whole file is
            // ASCII.
            objects.Add("<< /Length " + content.Length + " >>\nstream\n" + content + "\nendstream");
        }
        var pdf = new StringBuilder("%PDF-1.4\n");
        var offsets = new List<int>();
        for (int i = 0; i < objects.Count; i++)
        {
            // The xref table needs each object's byte offset, and the builder's length equals its
            // byte count because the output is ASCII.
            offsets.Add(pdf.Length);
            pdf.Append(i + 1).Append(" 0 obj\n").Append(objects[i]).Append("\nendobj\n");
        }
        int xref = pdf.Length;
        // The table has one entry more than there are objects, since entry 0 is the free-list
        // head; each offset is written as ten digits with generation 00000.
        pdf.Append("xref\n0 ").Append(objects.Count + 1).Append("\n0000000000 65535 f \n");
        foreach (var offset in offsets) pdf.Append(offset.ToString("D10")).Append(" 00000 n \n");
        // startxref gives the byte offset of the "xref" keyword, recorded just before that keyword
        // was appended.
        pdf.Append("trailer\n<< /Size ").Append(objects.Count + 1).Append(" /Root 1 0 R >>\nstartxref\n").Append(xref).Append("\n%%EOF\n");
        return Encoding.ASCII.GetBytes(pdf.ToString());
    }

    private string SavePdf(params string[] pages)
    {
        var path = Path.Combine(dir, "doc.pdf");
        File.WriteAllBytes(path, Pdf(pages));
        return path;
    }

    /// <summary>
    /// Trimmed so that whitespace and line breaks around the text do not affect the comparisons.
    /// </summary>
    private static string[] Texts(OcrResult result) => result.Pages.Select(p => p.BlockText.Trim()).ToArray();

    [Fact]
    public void ImageFileGivesTextWordsWithBoxesAndHocr()
    {
        var page = new AdvancedOcr().Read(Save(Draw("HELLO WORLD"), "a.png", ImageFormat.Png)).Pages.Single();

        Assert.Equal("HELLO WORLD", page.BlockText.Trim());
        Assert.Equal(new[] { "HELLO", "WORLD" }, page.Words.Select(w => w.Text));
        var hello = page.Words[0];
        var world = page.Words[1];
        // The first word's box must end before the second one begins, so the two boxes sit side by
        // side.
        Assert.True(hello.Width > 0 && hello.Height > 0 && hello.X + hello.Width < world.X, "boxes side by side");
        Assert.Same(page.Lines.Single(), world.Line);
        Assert.InRange(page.Accuracy, 0.5f, 1f);
        // In hOCR, ocrx_word is the class of the element that holds each word.
        Assert.Contains("ocrx_word", page.HOCROutput);
    }

    // A language whose data no assembly carries, so Tesseract cannot start for it.
    private class Unpacked : IronOcr.Languages.IOcrLanguagePack
    {
        /// <summary>
        /// Deploy looks for an embedded deu.zip in the assembly of this class, which is the test
        /// assembly.
        /// </summary>
        public override string LanguageCode => "deu";
    }

    [Fact]
    public void OcrErrorOnAValidImageFileReachesTheCallerAsItIs()
    {
        var path = Save(Draw("HELLO"), "a.png", ImageFormat.Png);
        // ThrowsAny accepts any exception type, so the error may arrive wrapped; GetBaseException
        // follows InnerException down to the innermost one.
        var error = Assert.ThrowsAny<Exception>(() => new AdvancedOcr { Language = new Unpacked() }.Read(path));

        Assert.IsType<Tesseract.TesseractException>(error.GetBaseException());
    }

    [Fact]
    public void WordBoxOfAnEnlargedImageFileIsWhereTheWordWasDrawn()
    {
        var image = Draw(420, 80, Color.Black, Color.White, ("HELLO", 100, 20));
        // At 96 dpi, Enlargement gives min(300/96, 4) = 3.125, so Tesseract sees an image of about
        // 1312 by 250; the boxes checked below are in the drawn image's pixels, so they must have
        // been scaled back.
        image.SetResolution(96, 96);
        var page = new AdvancedOcr().Read(Save(image, "96.png", ImageFormat.Png)).Pages.Single();

        // Drawn at (100, 20), its ink spans x 104 to 202 and y 28 to 50.
        var word = page.Words.Single();
        // Each range allows 4 pixels on either side of the ink extent given above.
        Assert.InRange(word.X, 100, 108);
        Assert.InRange(word.Y, 24, 32);
        Assert.InRange(word.X + word.Width, 198, 206);
        Assert.InRange(word.Y + word.Height, 46, 54);
        // hOCR writes a bbox as x0 y0 x1 y1, that is the corners and not the width and height,
        // followed by a semicolon before the next property.
        Assert.Contains($"bbox {word.X} {word.Y} {word.X + word.Width} {word.Y + word.Height};", page.HOCROutput);
    }

    [Fact]
    public void EachLineOfAParagraphHasItsOwnTextAndBox()
    {
        // The lines are drawn 40 pixels apart in a 32-pixel font, so their boxes do not overlap.
        var image = Draw(520, 130, Color.Black, Color.White, ("FIRST LINE HERE", 20, 20), ("SECOND LINE TOO", 20, 60));
        var lines = new AdvancedOcr().Read(image).Pages.Single().Lines;

        Assert.Equal(new[] { "FIRST LINE HERE", "SECOND LINE TOO" }, lines.Select(l => l.Text.Trim()));
        Assert.True(lines[0].Y + lines[0].Height <= lines[1].Y, "first line's box above the second's");
    }

    [Fact]
    public void SeveralFilesGivePagesInOrderAndAPdfAmongThemNoFalseWarning()
    {
        var files = new[]
        {
            Save(Draw("FIRST"), "1.png", ImageFormat.Png),
            SavePdf("SECOND", "THIRD"),
            Save(Draw("FOURTH"), "4.bmp", ImageFormat.Bmp)
        };
        // Console output is captured to check that nothing is printed; the finally block restores
        // it even if Read throws, so later tests are unaffected.
        var console = new StringWriter();
        var before = Console.Out;
        Console.SetOut(console);
        OcrResult result;
        try { result = new AdvancedOcr().Read(files); }
        finally { Console.SetOut(before); }

        // Page numbers run on across files: the PDF's two pages become pages 2 and 3, and the
        // bitmap becomes page 4.
        Assert.Equal(new[] { "FIRST", "SECOND", "THIRD", "FOURTH" }, Texts(result));
        Assert.Equal(new[] { 1, 2, 3, 4 }, result.Pages.Select(p => p.PageNumber));
        Assert.Equal("", console.ToString());
    }

    [Fact]
    public void MultiFrameTiffGivesOnePagePerFrame()
    {
        var a = Save(Draw("ALPHA"), "a.tif", ImageFormat.Tiff);
        var b = Save(Draw("OMEGA"), "b.tif", ImageFormat.Tiff);
        var both = Path.Combine(dir, "both.tif");
        // tiffcp, from the libtiff tools, must be on the PATH; it writes both images as frames of
        // one TIFF, and WaitForExit ensures the file is complete before it is read.
        Process.Start(new ProcessStartInfo("tiffcp", $"{a} {b} {both}") { UseShellExecute = false }).WaitForExit();

        Assert.Equal(new[] { "ALPHA", "OMEGA" }, Texts(new AdvancedOcr().Read(both)));
    }

    [Fact]
    public void PdfGivesAllPagesOrThoseAsked()
    {
        var path = SavePdf("RED", "GREEN", "BLUE");
        var ocr = new AdvancedOcr();

        Assert.Equal(new[] { "RED", "GREEN", "BLUE" }, Texts(ocr.ReadPdf(path)));
        // Page numbers are 1-based and are returned in the order asked, so { 3, 1 } gives BLUE and
        // then RED.
        Assert.Equal(new[] { "BLUE", "RED" }, Texts(ocr.ReadPdf(path, new[] { 3, 1 })));
        // Same file, passed as bytes this time, with a single page number.
        Assert.Equal(new[] { "GREEN" }, Texts(ocr.ReadPdf(File.ReadAllBytes(path), 2)));
        using (var stream = File.OpenRead(path))
            Assert.Equal(new[] { "RED", "GREEN", "BLUE" }, Texts(ocr.ReadPdf(stream)));
    }

    [Fact]
    public void PdfPageBeyondTheLastGivesFileLoadExceptionNamingTheCause()
    {
        // The PDF has one page, so asking for page 2 goes past its end.
        var error = Assert.Throws<FileLoadException>(() => new AdvancedOcr().ReadPdf(SavePdf("ONLY"), 2));
        Assert.Contains("Page 2 is greater than the number of pages", error.Message);
    }

    [Fact]
    public void CropAreaReadsOnlyThatArea()
    {
        var image = Draw(700, 90, Color.Black, Color.White, ("LEFT", 20, 20), ("RIGHT", 450, 20));

        // The crop spans x 400 to 699, which holds RIGHT drawn at 450 but none of LEFT drawn at
        // 20.
        Assert.Equal("RIGHT", new AdvancedOcr().Read(image, new Rectangle(400, 0, 300, 90)).Pages.Single().BlockText.Trim());
    }

    [Fact]
    public void BarcodeOnAPageIsRead()
    {
        var image = Draw(520, 400, Color.Black, Color.White, ("INVOICE", 20, 20));
        // The 200-pixel QR code is placed at (20, 150), below the text and inside the 520 by 400
        // page.
        var writer = new ZXing.BarcodeWriter { Format = ZXing.BarcodeFormat.QR_CODE, Options = { Width = 200, Height = 200 } };
        using (var code = writer.Write("ZX-2048"))
        using (var g = Graphics.FromImage(image))
            g.DrawImage(code, 20, 150);

        var page = new AdvancedOcr().Read(image).Pages.Single();

        Assert.Equal("ZX-2048", page.Barcodes.Single().Text);
        Assert.Contains("INVOICE", page.BlockText);
    }

    [Fact]
    public void SpanishPackReadsSpanishLetters()
    {
        var ocr = new AdvancedOcr { Language = IronOcr.Languages.Spanish.OcrLanguagePack };

        // Ñ is only read correctly with the Spanish traineddata, which this pack deploys in place
        // of English.
        Assert.Equal("MAÑANA AÑO", ocr.Read(Draw("MAÑANA AÑO")).Pages.Single().BlockText.Trim());
    }

    [Fact]
    public void WordsOfEverySeparateTextBlockAreKept()
    {
        // The two words sit in opposite corners, far apart, so that they form separate text
        // blocks, and both must still appear in Words.
        var image = Draw(900, 500, Color.Black, Color.White, ("NORTH", 20, 20), ("SOUTH", 600, 420));

        Assert.Equal(new[] { "NORTH", "SOUTH" }, new AdvancedOcr().Read(image).Pages.Single().Words.Select(w => w.Text));
    }

    [Fact]
    public void WhiteTextOnDarkIsReadOnlyWhenDetected()
    {
        // The paper's mean level is (20+20+60)/3 ≈ 33, and it covers most of the image, so Levels
        // falls well below 128 and PrepareImage inverts the image before reading.
        var image = Draw(520, 90, Color.White, Color.FromArgb(20, 20, 60), ("NIGHT SHIFT", 20, 20));

        Assert.Equal("NIGHT SHIFT", new AdvancedOcr().Read(image).Pages.Single().BlockText.Trim());
        // With detection off, PrepareImage does not invert and ReadOcr sets tessedit_do_invert to
        // false, so Tesseract gets light text on dark ground.
        Assert.DoesNotContain("NIGHT", new AdvancedOcr { DetectWhiteTextOnDarkBackgrounds = false }.Read(image).Pages.Single().BlockText);
    }

    [Fact]
    public void DeploymentUnpacksNativesAndLanguageData()
    {
        // Natives and language data are unpacked into this test's own folder and not into the
        // shared deploy path.
        AdaptiveDeployment.DeployFromZipToPath(dir);
        IronOcr.Languages.English.OcrLanguagePack.Deploy(dir);
        IronOcr.Languages.Spanish.OcrLanguagePack.Deploy(dir);

        // The 100000-byte floor catches files that are empty or cut short, which merely checking
        // that they exist would miss.
        foreach (var file in new[] { "x64/libtesseract50.so", "x64/libleptonica-1.82.0.so", "x64/libpdfium.so", "tessdata/eng.traineddata", "tessdata/spa.traineddata" })
            Assert.True(new FileInfo(Path.Combine(dir, file)).Length > 100000, file);
    }
}
