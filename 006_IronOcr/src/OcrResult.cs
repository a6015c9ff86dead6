using System.Collections.Generic;

namespace IronOcr
{
    /// <summary>What <see cref="AdvancedOcr"/> read: one page per image frame or PDF page.</summary>
    public class OcrResult
    {
        public List<OcrPage> Pages;

        public class OcrPage
        {
            /// <summary>1-based, in the order the images and frames were given.</summary>
            public int PageNumber;
            public string BlockText;
            /// <summary>Tesseract's mean word confidence, 0 to 1.</summary>
            public float Accuracy;
            public string HOCROutput;
            public List<OcrLine> Lines;
            public List<OcrWord> Words;
            /// <summary>Barcodes found on the page (empty when none, null when ReadBarCodes is off).</summary>
            public ZXing.Result[] Barcodes;
            public OcrResult Result;

            public class OcrLine
            {
                public OcrPage Page;
                public List<OcrWord> Words;
                public string Text;
                /// <summary>0 to 100.</summary>
                public float Accuracy;
                public int X, Y, Width, Height;
            }

            public class OcrWord
            {
                public OcrPage Page;
                public OcrLine Line;
                public string Text;
                /// <summary>0 to 100.</summary>
                public float Accuracy;
                public int X, Y, Width, Height;
            }
        }
    }
}
