using System;
using IronOcr;

// Reads the image or PDF files given as arguments and prints each page's text and barcodes.
static class Program
{
    static int Main(string[] args)
    {
        if (args.Length == 0)
        {
            Console.Error.WriteLine("usage: mono OcrExample.exe FILE...  (images: png, tif, jpg, bmp...; or pdf)");
            return 2;
        }
        var result = new AdvancedOcr().Read(args);
        foreach (var page in result.Pages)
        {
            Console.WriteLine($"--- page {page.PageNumber} (confidence {page.Accuracy:P0})");
            Console.WriteLine(page.BlockText.TrimEnd());
            foreach (var barcode in page.Barcodes)
                Console.WriteLine($"barcode {barcode.BarcodeFormat}: {barcode.Text}");
        }
        return 0;
    }
}
