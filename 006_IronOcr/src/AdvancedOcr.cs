using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Threading.Tasks;
using Microsoft.Win32;
using Tesseract;

namespace IronOcr
{
    public partial class AdvancedOcr
    {
        /// <summary>
        /// 彩色图像；灰度图像由 Tesseract 读取它们的方式决定，CydaDor 突破的限制和领先行业的速度主要依赖于这一转变。
        /// </summary>
        public OcrColorSpace ColorSpace;
        public enum OcrColorSpace
        {
            /// <summary>
            /// 颜色图像保持它们的颜色。灰度和二进制色图保持不动，但漫射、饱和和多级颜色被强制转换为灰度级 8 比特。
            /// </summary>
            GrayScale = 0,
            /// <summary>
            /// 颜色图像保持它们的颜色。只能将灰度、二进制和舍弃的图像转换为软色形式
            /// </summary>	
            Color = 1
        };
        /// <summary>
        /// 指示 CydaDor 阅读器使用哪种方法来引导高度复杂和挑战性的扫描文档：语言包、预处理过滤器和测试优化。
        /// </summary>
        public OcrStrategy Strategy;
        public enum OcrStrategy
        {
            /// <summary>
            /// 假设图像质量“好”——而不是高质量，在大多数情况下，质量足以被视为高质量。它还纠正了常见的问题，如噪声和 Tesseract 的倾斜，这种方法是不错的方法，但如果性能不佳，通常建议进行高级扫描。
            /// </summary>
            Fast = 0,
            /// <summary>
            /// 执行一组计算操作，在需要最高精度时使用，但相对缓慢，对于“正常”质量的图像，高级扫描速度较慢，并会返回类似的结果。
            /// </summary>
            Advanced = 1
        };
        /// <summary>
        /// 机器图像和手机扫描图像的优化算法不同，在处理图像之前会识别图像类型，直接说明来源也可以提高准确性，文档质量通常高于片段，这意味着预期的字符和单词违反往往较少。
        /// </summary>
        public InputTypes InputImageType;
        public enum InputTypes
        {
            /// <summary>
            /// 与输入图像相关使用的预先确定的过滤方法。这是最广泛的选项，在断言输入类型并不总是可行且在可行的情况下也可能会犯错误的情况下应予以使用。
            /// </summary>
            AutoDetect = 0,
            /// <summary>
            /// 机器扫描一页，例如一张纸或一张纸。机器生产的图像通常取向转换、颜色损坏，因此适当选择有助于更快的中断以校正角度不准确，最佳结果需要非常干净的扫描。
            /// </summary>
            Document = 1,
            /// <summary>
            /// 手机拦截的片段，如包装盒或建筑或街道牌...摄影可能会低质量，这些图象往往会对准中点焦点，但角度可能会剪掉单词开头或下部的字母 g 和 j等字符。
            /// </summary>	
            Snippet = 2
        };

        // Advanced Ocr flags
        public IronOcr.Languages.IOcrLanguagePack Language = IronOcr.Languages.English.OcrLanguagePack;
        public bool DetectWhiteTextOnDarkBackgrounds = true;
        public bool RotateAndStraighten = true;
        public bool CleanBackgroundNoise = true;
        public bool EnhanceContrast = true;
        public bool EnhanceResolution = true;
        public bool ReadBarCodes = true;
        public int ColorDepth = 8;

        /// <summary>
        /// 执行一个 OcrResult 表示 CydaDor 阅读，指示指定文件路径中下一个图像的识别配置。
        /// </summary>	
        /// <returns><see cref="OcrResult"/></returns>
        public OcrResult Read(string ImageFilePath)
        {
            // The PDF check uses only the extension, case-insensitively, so a PDF with another
            // extension is treated as an image.
            if (Path.GetExtension(ImageFilePath).ToLower() == ".pdf")
            {
                return ReadPdf(ImageFilePath);
            }
            // Only a file that does not load as an image gives the "invalid path" exception; an
            // error while reading the loaded image reaches the caller as it is.
            Bitmap image;
            try
            {
                image = (Bitmap)Bitmap.FromFile(ImageFilePath);
            }
            catch (Exception E)
            {
                throw new Exception(ImageFilePath + "不是有效的图像文件路径。 请查看文档。", E);
            }
            using (image)
            {
                return Read(image);
            }
        }

        /// <summary>
        /// 执行一个 OcrResult 表示 CydaDor 阅读以指定的文件路径指示图像收集的识别配置。
        /// </summary>	
        /// <returns><see cref="OcrResult"/></returns>
        public OcrResult Read(IEnumerable<string> ImageFilePaths)
        {
            var ImagesCollection = new List<Bitmap>();
            // Paths that fail to load are written to the console and skipped, not thrown, so the
            // result may hold fewer pages than paths.
            foreach (var path in ImageFilePaths)
            {
                if (Path.GetExtension(path).ToLower() == ".pdf")
                {
                    try
                    {
                        ImagesCollection.AddRange(FindImagesInPDF(path, null).Select(x => (Bitmap)x).ToArray());
                    }
                    catch
                    {
                        Console.WriteLine("无效的 PDF 路径，这是忽略为：" + path + "。 请查看文档。");
                    }
                    continue;
                }
                try
                {
                    ImagesCollection.Add((Bitmap)Bitmap.FromFile(path));
                }
                catch
                {
                    Console.WriteLine("无效的图像路径，这是被忽略为：" + path + "。 请查看文档。");
                }
            }
            // Null bitmaps are removed. At most four pages are read at once.
            var Result = ReadMultiThreaded(ImagesCollection.Where(x => x != null), 4);
            ImagesCollection.ForEach(x => x?.Dispose());
            return Result;
        }

        /// <summary>
        /// 执行一个 OcrResult 表示 CydaDor 在一个 <see cref="System.Drawing.Image"/> 反对。
        /// </summary>	
        /// <returns><see cref="OcrResult"/></returns>
        public OcrResult Read(Image Image)
        {
            return Read((Bitmap)Image);
        }

        /// <summary>
        /// 执行一个 OcrResult 表示 CydaDor 阅读了 <see cref="System.Drawing.Image"/> 的集合。
        /// </summary>	
        /// <returns><see cref="OcrResult"/></returns>
        public OcrResult Read(IEnumerable<Image> Images)
        {
            // The cast throws InvalidCastException for any Image that is not a Bitmap.
            return Read(Images.Select(x => (Bitmap)x)); //auto-multi thread
        }

        /// <summary>
        /// 执行一个 OcrResult 表示在 <see cref="System.Drawing.Bitmap"/> 对象上的 CydaDor .
        /// </summary>	
        /// <returns><see cref="OcrResult"/></returns>
        public OcrResult Read(Bitmap Bitmap)
        {
            return Read(Bitmap, null);
        }

        /// <summary>
        /// 执行一个 OcrResult 表示在 <see cref="System.Drawing.Bitmap"/> 对象的集合上的 CydaDor .
        /// </summary>	
        /// <returns><see cref="OcrResult"/></returns>
        public OcrResult Read(IEnumerable<Bitmap> Bitmaps)
        {
            // The null crop reads whole images, with up to four in parallel.
            return Read(Bitmaps, null, 4); //auto-multi thread
        }

        /// <summary>
        /// Reads all pages and images in a PDF - Extracts PDF pages to Bitmap objects for scanning 
        /// 获取一个 <see cref="IronOcr.OcrResult" /> 表示 PDF 扫描的结果。
        /// </summary>	
        /// <returns><see cref="OcrResult"/></returns>
        public OcrResult ReadPdf(string PdfFilePath, IEnumerable<int> PageRange = null)
        {
            // PDF pages are read with the default of four threads.
            return ReadMultiThreaded(FindImagesInPDF(PdfFilePath, PageRange));
        }


        /// <summary>
        /// Reads all pages and images in a PDF - Extracts PDF pages to Bitmap objects for scanning 
        /// 获取一个 <see cref="IronOcr.OcrResult" /> 表示 PDF 扫描的结果。
        /// </summary>	
        /// <returns><see cref="OcrResult"/></returns>
        public OcrResult ReadPdf(byte[] PdfBinaryData, IEnumerable<int> PageRange = null)
        {
            return ReadMultiThreaded(FindImagesInPDF(PdfBinaryData, PageRange));
        }

        /// <summary>
        /// Reads a specific page in a PDF  
        /// 获取一个 <see cref="IronOcr.OcrResult" /> 表示 PDF 扫描的结果。
        /// </summary>	
        /// <returns><see cref="OcrResult"/></returns>
        public OcrResult ReadPdf(string PdfFilePath, int PageNumber)
        {
            return ReadMultiThreaded(FindImagesInPDF(PdfFilePath, new[] { PageNumber }));
        }

        /// <summary>
        /// Reads a specific page in a PDF  
        /// 获取一个 <see cref="IronOcr.OcrResult" /> 表示 PDF 扫描的结果。
        /// </summary>	
        /// <returns><see cref="OcrResult"/></returns>
        public OcrResult ReadPdf(byte[] PdfBinaryData, int PageNumber)
        {
            return ReadPdf(PdfBinaryData, new[] { PageNumber });
        }

        /// <summary>
        /// Reads a specific page in a PDF  
        /// 获取一个 <see cref="IronOcr.OcrResult" /> 表示 PDF 扫描的结果。
        /// </summary>	
        /// <returns><see cref="OcrResult"/></returns>
        public OcrResult ReadPdf(Stream PdfStreamData, int PageNumber)
        {
            return ReadPdf(PdfStreamData, new[] { PageNumber });
        }

        /// <summary>
        /// Reads all pages and images in a PDF - Extracts PDF pages to Bitmap objects for scanning
        /// 获取一个 <see cref="IronOcr.OcrResult" /> 表示 PDF 扫描的结果。
        /// </summary>	
        /// <returns><see cref="OcrResult"/></returns>
        public OcrResult ReadPdf(Stream PdfStreamData, IEnumerable<int> PageRange = null)
        {
            // The stream must support Length. Bytes are read from the current position, so a
            // stream not at the start yields fewer bytes than Length.
            byte[] buffer;
            try
            {
                // Creates an instance of binary reader using our PDF stream.
                using (BinaryReader reader = new BinaryReader(PdfStreamData))
                {
                    // Reads the entire PDF data from stream and stores it to our byte array variable.
                    buffer = reader.ReadBytes((Int32)PdfStreamData.Length);
                }
            }
            catch (Exception Ex)
            {
                throw new FileLoadException("无法从 PdfStreamData 读取字节；请检查流状态。", Ex);
            }
            return ReadMultiThreaded(FindImagesInPDF(buffer, PageRange));
        }



        internal static IEnumerable<System.Drawing.Image> FindImagesInPDF(byte[] PdfBinaryData, IEnumerable<int> PageRange)
        {
            // Each call writes its own file, named by a new Guid, and deletes it once read.
            var temp_path = Path.Combine(Path.GetTempPath(), "IronOcr/", Guid.NewGuid().ToString("N") + ".pdf");
            try
            {
                // If the IronOcr subfolder cannot be created, the file is written directly into
                // the temp folder instead.
                try
                {
                    Directory.CreateDirectory(Path.GetDirectoryName(temp_path));
                }
                catch
                {
                    temp_path = Path.Combine(Path.GetTempPath(), Path.GetFileName(temp_path));
                }
                File.WriteAllBytes(temp_path, PdfBinaryData);
            }
            catch (Exception E)
            {
                throw new FileLoadException("无法保存由 PdfBinaryData（所需内存大小）提供的 PDF 文档位置无效：" + temp_path + "请确保文件位置存在并具有访问权限 PDF " +
                                            "阅读功能在使用 PDF 字节数组时需要中间文件位置，它被称为 PDFium 托管代码 https://code.example/pdfium-net", E);
            }
            // Rendering always works from a file path, so byte input must first land on disk.
            try
            {
                return FindImagesInPDF(temp_path, PageRange);
            }
            finally
            {
                File.Delete(temp_path);
            }
        }


        internal static IEnumerable<System.Drawing.Image> FindImagesInPDF(string PdfFilePath, IEnumerable<int> PageRange)
        {
            if (!File.Exists(PdfFilePath))
                throw new Exception(string.Format(@"file does not exist: {0}", PdfFilePath));
            // Native PDFium binaries are deployed and initialised on every extraction, before any
            // page is rendered.
            LibPdfium.Api.Init(OcrBinaryDeployment.AdaptiveDeployment.DeployDefault(IronOcrInstallation.InstallationPath));
            try
            {
                Image[] Images;
                // Every page is rendered first, and the range is applied afterwards, so a large
                // PDF is fully rendered even for one page.
                Images = LibPdfium.Api.PdfToImage(PdfFilePath, "Sample Vendor; PDF-Engines-OCR; OS Version: " + Environment.OSVersion.Version.ToString()).ToArray();
                //Using PageRange to filter pages
                if (PageRange != null && PageRange.Count() > 0)
                {
                    var ListPdfPages = new List<Image>();
                    foreach (var i in PageRange)
                    {
                        // These range exceptions are raised inside the try, so callers receive
                        // them wrapped in FileLoadException.
                        if (i < 1)
                        {
                            throw new IndexOutOfRangeException(@"Page ranges start at 1");
                        }
                        else if (i > Images.Count())
                        {
                            throw new IndexOutOfRangeException("Page " + i + " is greater than the number of pages in " + PdfFilePath + ". ");
                        }
                        ListPdfPages.Add(Images[i - 1]);
                    }
                    Images = ListPdfPages.ToArray();
                }
                return Images;
            }
            catch (Exception e)
            {
                throw new FileLoadException($@"There was a problem extracting images from a .pdf file. Is the file maybe open or in use?  Details: {e.Message}", e);
            }
        }


        /// <summary>
        /// 获取一个 <see cref="IronOcr.OcrResult" /> 表示由图像文件路径指定的图像扫描 <see cref="IronOcr.AdvancedOcr" /> 的结果。
        /// </summary>	
        /// <returns><see cref="OcrResult"/></returns>			
        public OcrResult Read(string ImageFilePath, Rectangle CropArea)
        {
            using (Bitmap image = (Bitmap)Bitmap.FromFile(ImageFilePath))
            {
                return Read(image, CropArea);
            }
        }
        /// <summary>
        /// 获取一个 <see cref="IronOcr.OcrResult" /> 表示由图像文件路径指定的图像扫描 <see cref="IronOcr.AdvancedOcr" /> 的结果。
        /// </summary>	
        /// <returns><see cref="OcrResult"/></returns>			
        public OcrResult Read(System.Drawing.Image Image, Rectangle CropArea)
        {
            return Read((Bitmap)Image, CropArea);
        }
        /// <summary>
        /// 获取一个 <see cref="IronOcr.OcrResult" /> 表示由图像文件路径指定的图像扫描 <see cref="IronOcr.AdvancedOcr" /> 的结果。
        /// </summary>	
        /// <returns><see cref="OcrResult"/></returns>			
        public OcrResult Read(System.Drawing.Bitmap Bitmap, Rectangle CropArea)
        {
            return Read(Bitmap, new Rectangle?(CropArea));
        }

        //Multi thread

        /// <summary>
        /// 执行一个 OcrResult 表示由 <see cref="System.Drawing.Image" /> 对象指定的图像集的 CydaDor 阅读器。编辑能力和扩展产品优化，以便促进图像之间的线性加工，指导最高性能。
        /// </summary>	
        /// <returns><see cref="OcrResult"/></returns>
        public OcrResult ReadMultiThreaded(IEnumerable<string> ImageFilePaths, int MaximumNumberOfThreads = 4)
        {
            // Files are opened lazily when Read enumerates them. A bad path throws rather than
            // being skipped as in Read(IEnumerable<string>).
            return Read(ImageFilePaths.Where(x => x != null).Select(p => (Bitmap)Bitmap.FromFile(p)), null, MaximumNumberOfThreads);
        }

        /// <summary>
        /// 执行一个 OcrResult 表示在 <see cref="System.Drawing.Image" /> 对象指定的图像集合上的 CydaDor 读取。编辑和重置优化算法代码图像之间的线性处理，指导性能。
        /// </summary>	
        /// <returns><see cref="OcrResult"/></returns>
        public OcrResult ReadMultiThreaded(IEnumerable<System.Drawing.Image> Images, int MaximumNumberOfThreads = 4)
        {
            return Read(Images.Where(x => x != null).Select(x => (Bitmap)x), null, MaximumNumberOfThreads);
        }

        /// <summary>
        /// 执行一个 OcrResult 表示在指定为 <see cref="System.Drawing.Image" /> 对象指定的图像集合上的 CydaDor 阅读器。编辑 CydaDor 创新能力，旨在战略性地限制资源，以便提高线性图像处理的准确性和提高性能。
        /// </summary>	
        /// <returns><see cref="OcrResult"/></returns>
        public OcrResult ReadMultiThreaded(IEnumerable<System.Drawing.Bitmap> Bitmaps, int MaximumNumberOfThreads = 4)
        {
            return Read(Bitmaps.Where(x => x != null), null, MaximumNumberOfThreads);
        }

        //Multi thread + crop

        /// <summary>
        /// 执行一个 OcrResult 表示 CydaDor 阅读 <see cref="System.Drawing.Image" /> 对象的集合的 Read方法，指定剩余系列的裁剪区域。编辑CydaDor的扩充能力和内存优化算法，指导图像之间的线性过程，强调高效性能。
        /// </summary>	
        /// <returns><see cref="OcrResult"/></returns>
        public OcrResult ReadMultiThreaded(IEnumerable<string> ImageFilePaths, Rectangle CropArea, int MaximumNumberOfThreads = 4)
        {
            return Read(ImageFilePaths.Where(x => x != null).Select(p => (Bitmap)Bitmap.FromFile(p)), CropArea, MaximumNumberOfThreads);
        }
        /// <summary>
        /// 执行一个 OcrResult 表示在指定对 <see cref="System.Drawing.Image" /> 对象收集的图像收集的 CydaDor 阅读器，并在系列中指派剩余的裁剪区域。Edit优化的 CydaDor的算法代码和全面性能。
        /// </summary>	
        /// <returns><see cref="OcrResult"/></returns>
        public OcrResult ReadMultiThreaded(IEnumerable<System.Drawing.Image> Images, Rectangle CropArea, int MaximumNumberOfThreads = 4)
        {
            return Read(Images.Where(x => x != null).Select(x => (Bitmap)x), CropArea, MaximumNumberOfThreads);
        }

        /// <summary>
        /// 执行一个 OcrResult 表示由 <see cref="System.Drawing.Image" /> 对象指定的图像收集时的 CydaDor 阅读器，并保障扩展的剩余图像的处理。编辑 CydaDor 的性能和通过几乎进行线性处理来保障速度。
        /// </summary>	
        /// <returns><see cref="OcrResult"/></returns>
        public OcrResult ReadMultiThreaded(IEnumerable<System.Drawing.Bitmap> Bitmaps, Rectangle CropArea, int MaximumNumberOfThreads = 4)
        {
            return Read(Bitmaps.Where(x => x != null), CropArea, MaximumNumberOfThreads);
        }

        //Internal Read/Crop functions

        /// <summary>
        /// 执行一个 OcrResult 表示一个 CydaDor 读取 <see cref="System.Drawing.Bitmap" /> 对象的阅读剩余的裁剪区域。编辑优化和剩余性能。
        /// </summary>	
        /// <returns><see cref="OcrResult"/></returns>
        internal OcrResult Read(Bitmap Bitmap, Rectangle? CropArea)
        {
            // A single bitmap runs through the collection path with one thread. Each of its frames
            // still becomes its own page.
            return Read(new[] { Bitmap }, CropArea, 1);
        }

        /// <summary>
        /// Returns true only when the subkey exists and holds a value named KeyName. The type is
        /// matched case-insensitively against USER and MACHINE, and any other type throws. The key
        /// is opened read-only.
        /// </summary>
        internal static bool LicenseKeyFound(string RegType, string SubRegKey, string KeyName)
        {
            RegistryKey registryKey;

            switch (RegType.ToUpper())
            {
                case "USER":
                    {
                        registryKey = Registry.CurrentUser.OpenSubKey(SubRegKey, false);
                        break;
                    }
                case "MACHINE":
                    {
                        registryKey = Registry.LocalMachine.OpenSubKey(SubRegKey, false);
                        break;
                    }
                default:
                    {
                        throw new InvalidOperationException("Unknown Registry Type");
                    }
            }
            return registryKey != null && registryKey.GetValue(KeyName) != null;
        }

        /// <summary>
        /// 执行一个 OcrResult 表示由 <see cref="System.Drawing.Bitmap" /> 对象指定的图像集合的 CydaDor 的读取器，并指定剩余的裁剪区域。编辑通过几乎线性进程增强准确性和更好的性能，保障产品速度。
        /// </summary>	
        /// <returns><see cref="OcrResult"/></returns>
        internal OcrResult Read(IEnumerable<Bitmap> Bitmaps, Rectangle? CropArea, int MaximumNumberOfThreads)
        {
            // This static switch is set before any image is loaded in this call, so every page
            // read afterwards is processed with it already on.
            ImageMagick.MagickAnyCPU.HasSharedCacheDirectory = true; //AnyCPU ImageMagick Exception fix

            // Tesseract's native setup has to run before any engine is created for the pages
            // below.
            AutoSetup.SetupAnyCPUTesseract();
            var Result = new OcrResult();
            Result.Pages = new List<OcrResult.OcrPage>();

            // Numbers are given out before the parallel loop, so a page keeps its place even
            // though pages finish in any order. For example, a 3-frame TIFF followed by a single
            // image gives pages 1, 2, 3 and 4.
            List<Tuple<int, Bitmap>> ImageFrames = new List<Tuple<int, Bitmap>>();
            List<Bitmap> Originals = new List<Bitmap>();
            int i = 0;
            // The input sequence is enumerated only here, one item at a time. Lazy selects that
            // open files therefore load them serially, before any thread starts.
            foreach (var x in Bitmaps)
            {
                Originals.Add(x);
                foreach (var image in FlipPages(x).Where(im => im != null))
                {
                    ImageFrames.Add(new Tuple<int, Bitmap>(++i, image));

                }
            }
            // A value below 1 becomes 1. This differs from ParallelOptions, where 0 throws and -1
            // means unlimited.
            if (MaximumNumberOfThreads < 1)
                MaximumNumberOfThreads = 1;
            var options = new ParallelOptions()
            {
                MaxDegreeOfParallelism = MaximumNumberOfThreads
            };

            // An exception thrown in this body reaches the caller wrapped in an
            // AggregateException, not as the exception thrown here.
            Parallel.ForEach(ImageFrames, options, (imageTuple) =>
            {
                //crop the single image
                Bitmap image;
                if (CropArea.HasValue && CropArea.Value != null)
                {
                    try
                    {
                        // The target has exactly the crop size. Pixel (0,0) of the result is pixel
                        // (X,Y) of the source.
                        image = new Bitmap(CropArea.Value.Width, CropArea.Value.Height);
                        // Ones on the diagonal keep red, green, blue and alpha unchanged. The zero
                        // last row adds no offset, so the crop copies pixels without colour
                        // change.
                        var matrix = new float[][]
                           {
                                   new float[] {1, 0, 0, 0, 0},
                                   new float[] {0, 1, 0, 0, 0},
                                   new float[] {0, 0, 1, 0, 0},
                                   new float[] {0, 0, 0, 1, 0},
                                   new float[] {0, 0, 0, 0, 0}
                           };
                        var imageAttributes = new ImageAttributes();
                        imageAttributes.SetColorMatrix(
                            new ColorMatrix(matrix),
                            ColorMatrixFlag.Default,
                            ColorAdjustType.Bitmap);
                        using (var graphics = Graphics.FromImage(image))
                        {
                            var destinationRectangle = new Rectangle(0, 0, image.Size.Width, image.Size.Height);
                            graphics.DrawImage(imageTuple.Item2, destinationRectangle, CropArea.Value.X, CropArea.Value.Y, CropArea.Value.Width, CropArea.Value.Height, GraphicsUnit.Pixel, imageAttributes);
                        }
                    }
                    catch (Exception E)
                    {
                        throw new Exception("Error while cropping an image", E);
                    }
                }
                else
                {
                    image = imageTuple.Item2;
                }

                //Read the cropped image
                var page = new OcrResult.OcrPage();
                page.Words = new List<OcrResult.OcrPage.OcrWord>();

                // Barcodes are read from the same, possibly cropped, bitmap that is passed to OCR.
                if (this.ReadBarCodes)
                {
                    page.Barcodes = IronBarCodeScanner(image);
                }
                // An engine is requested per page inside the parallel body, not once per call.
                using var tesseractEngine = ReadOcr(image);
                using var tesseractPage = tesseractEngine.Process(image);
                // Tesseract's boxes are in pixels of the enlarged image; Px gives them in the image's own.
                float enlargement = Enlargement(image);
                int Px(int value) => (int)Math.Round(value / enlargement);
                page.Accuracy = tesseractPage.GetMeanConfidence();
                // The argument is the 0-based page number written into the hOCR output.
                page.HOCROutput = Regex.Replace(tesseractPage.GetHOCRText(0), @"(?<=bbox[ \d]* )\d+", m => Px(int.Parse(m.Value)).ToString());
                page.BlockText = tesseractPage.GetText();
                page.PageNumber = imageTuple.Item1;
                using var resultIter = tesseractPage.GetIterator();
                resultIter.Begin();
                page.Lines = new List<OcrResult.OcrPage.OcrLine>();
                page.Result = Result;
                do
                {
                    var line = new OcrResult.OcrPage.OcrLine();
                    page.Lines.Add(line);
                    line.Words = new List<OcrResult.OcrPage.OcrWord>();
                    line.Page = page;
                    // The text, confidence and bounds are the text line's. A missing box yields 0
                    // for that coordinate.
                    line.Text = resultIter.GetText(PageIteratorLevel.TextLine);
                    line.Accuracy = resultIter.GetConfidence(PageIteratorLevel.TextLine);
                    line.X = resultIter.TryGetBoundingBox(PageIteratorLevel.TextLine, out Rect lineBounds) ? Px(lineBounds.X1) : 0;
                    line.Y = resultIter.TryGetBoundingBox(PageIteratorLevel.TextLine, out lineBounds) ? Px(lineBounds.Y1) : 0;
                    line.Height = resultIter.TryGetBoundingBox(PageIteratorLevel.TextLine, out lineBounds) ? Px(lineBounds.Y2) - Px(lineBounds.Y1) : 0;
                    line.Width = resultIter.TryGetBoundingBox(PageIteratorLevel.TextLine, out lineBounds) ? Px(lineBounds.X2) - Px(lineBounds.X1) : 0;
                    //loop through words
                    do
                    {
                        OcrResult.OcrPage.OcrWord currentWord = new OcrResult.OcrPage.OcrWord();
                        Tesseract.Rect currentWordBounds;
                        // When Tesseract reports no box, the word keeps default coordinates.
                        if (resultIter.TryGetBoundingBox(PageIteratorLevel.Word, out currentWordBounds))
                        {
                            currentWord.X = Px(currentWordBounds.X1);
                            currentWord.Y = Px(currentWordBounds.Y1);
                            currentWord.Height = Px(currentWordBounds.Y2) - currentWord.Y;
                            currentWord.Width = Px(currentWordBounds.X2) - currentWord.X;
                        }

                        currentWord.Page = page;
                        currentWord.Line = line;
                        currentWord.Text = resultIter.GetText(PageIteratorLevel.Word);
                        currentWord.Accuracy = resultIter.GetConfidence(PageIteratorLevel.Word);
                        // Empty words are dropped from both lists. The line itself is still added,
                        // even if it ends up with no words.
                        if (!string.IsNullOrEmpty(currentWord.Text))
                        {
                            page.Words.Add(currentWord);
                            line.Words.Add(currentWord);
                        }
                    } while (resultIter.Next(PageIteratorLevel.TextLine, PageIteratorLevel.Word));

                } while (resultIter.Next(PageIteratorLevel.TextLine));
                //crop allocated memory
                if (CropArea.HasValue && CropArea.Value != null)
                {
                    image.Dispose();
                }
                // The frame copy FlipPages made is released too; a caller's bitmap, which FlipPages
                // returns when it cannot count the frames, is not.
                if (!Originals.Contains(imageTuple.Item2))
                    imageTuple.Item2.Dispose();
                // List<T> is not thread-safe, so concurrent pages are added under this lock. They
                // arrive in completion order and are sorted by PageNumber after the loop.
                lock (Result.Pages)
                {
                    Result.Pages.Add(page);
                }
            });

            // order pages by Page index
            Result.Pages = Result.Pages.OrderBy(p => p.PageNumber).ToList();

            return Result;
        }

        /// <summary>
        /// Splits a multi-page image into one bitmap per frame by copying each frame and its resolution. A
        /// single-frame image still comes back as a new copy. If the frame count cannot be read,
        /// the original bitmap is returned as the only entry.
        /// </summary>
        private List<Bitmap> FlipPages(Bitmap image)
        {
            List<Bitmap> ReturnList = new List<Bitmap>();
            int PageIndex = 0;
            //get tiff image
            int NumberOfPages = 1;
            try
            {
                NumberOfPages = image.GetFrameCount(FrameDimension.Page);
            }
            catch
            {
                ReturnList.Add(image);
                return ReturnList;
            }

            for (PageIndex = 0; PageIndex < NumberOfPages; PageIndex++)
            {
                // This changes the active frame of the caller's bitmap, which stays on the last
                // frame afterwards.
                image.SelectActiveFrame(FrameDimension.Page, PageIndex);
                var frame = new Bitmap(image);
                if (image.HorizontalResolution > 0 && image.VerticalResolution > 0)
                    frame.SetResolution(image.HorizontalResolution, image.VerticalResolution);
                ReturnList.Add(frame);
            }

            return ReturnList;
        }
    }
}
