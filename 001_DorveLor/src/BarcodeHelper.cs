/*
 * Encodes text into QR Code, PDF417, Data Matrix, Code 128 or Code 39 images and decodes barcodes
 * from image files or bitmaps with ZXing, behind a COM-visible class. Encode builds the bitmap and
 * EncodeAndSaveFile hands it to saveBarcodeFile, which picks the image format from the file
 * extension or re-encodes as SVG. Decode clears the shared result lists, runs the shared reader,
 * and the reader's events fill those lists. LastParsedResult and GetResultFound then read the
 * first stored result, so they reflect only the most recent Decode call. ResourceExternal supplies
 * localized messages, with literal fallbacks, for every exception and status string.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Drawing.Imaging;
using System.Drawing;
using System.Globalization;
using System.Resources;
using System.Runtime.InteropServices;
using System.Text;
using ZXing;
using ZXing.Client.Result;
using ZXing.Common;
using ZXing.Multi;
using ZXing.PDF417;
using ZXing.PDF417.Internal;
using ZXing.QrCode.Internal;
using ZXing.Rendering;

namespace DorveLor
{
    /// <summary>
    /// Resolves localized message strings by key from the assembly's embedded resources, returning
    /// caller-supplied fallback text when a key is missing or empty.
    /// </summary>
    public class ResourceExternal
    {
        /// <summary>
        /// The concatenation gives the base name "DorveLor.res", the same one the generated res
        /// class uses, so both read one resource set; built once when the type is first used.
        /// </summary>
        static System.Resources.ResourceManager m_oRm = new System.Resources.ResourceManager("DorveLor" + ".res", typeof(ResourceExternal).Assembly);

        internal static string loadResString(string name)
        {
            string strText;
            // An empty default means a missing key yields "" rather than null.
            strText = loadResString(name, "");
            return strText;
        }
        // overloads with defaultText
        internal static string loadResString(string name, string defaultText)
        {
            string srcString;
            // A null or empty key returns the fallback without touching the resource manager.
            if (string.IsNullOrEmpty(name))
            {
                return defaultText;
            }
            // The resource set is chosen by the thread's CurrentCulture, not CurrentUICulture.
            srcString = m_oRm.GetString(name, System.Globalization.CultureInfo.CurrentCulture);
            // A key absent from the resources (GetString returns null) and an empty value both
            // fall back; e.g. loadResString("R1006", "No barcode recognized") returns that literal
            // when no entry exists.
            if (string.IsNullOrEmpty(srcString))
            {
                srcString = defaultText;
            }
            return srcString;
        } //end of function
    }

    /**
     * Use the value None to prevent the creation of a class interface for the class it is applied to; use this value 
     * if you want to provide a strongly typed custom interface that the class implements explicitly, or if the class is exposed 
     * only as a late-bound interface. This also helps prevent changes in your class causing version incompatibility issues for 
     * COM clients.
     */
    [ClassInterface(ClassInterfaceType.None)]
    [Microsoft.VisualBasic.ComClass(BarcodeHelper.ClassId, BarcodeHelper.InterfaceId, BarcodeHelper.EventsId)]
    [Guid(BarcodeHelper.ClassId)]
    public class BarcodeHelper : BarcodeHelper._BarcodeHelper
    {
        /// <summary>
        /// These three GUIDs are the COM identities of the class, its interface and its events used
        /// by the attributes above; changing any of them gives the component a new COM identity for
        /// registered clients.
        /// </summary>
        public const string ClassId = "c4b10225-33c2-483f-8849-a471771fdb8a";
        public const string InterfaceId = "53133e57-26bc-427b-a268-5b5cec8605b2";
        public const string EventsId = "12f609ce-c727-4453-b06b-74ef0fc446fd";

        /// <summary>
        /// Created once in Init and reused by every Decode call, which changes its Options per
        /// call.
        /// </summary>
        private BarcodeReader m_oBarcodeReader;
        /// <summary>
        /// Filled by OnResultPointFound while decoding and cleared at the start of each Decode.
        /// </summary>
        private IList<ResultPoint> m_oResultPoints;
        
        /// <summary>
        /// 一个图片中可能有多个条码，因此，定义为list，解码时每识别出一个条码，就依次存储该条码的解码结果。
        /// </summary>
        private IList<Result> m_oLastResults;
        /// <summary>
        /// When true, Decode limits PossibleFormats to QR_CODE; otherwise it passes null, letting
        /// the reader try all formats.
        /// </summary>
        private bool m_bTryOnlyMultipleQRCodes;
        /// <summary>
        /// When true, Decode calls DecodeMultiple; otherwise it decodes one code and returns its
        /// text.
        /// </summary>
        private bool m_bTryMultipleBarcodes;
        private const bool kPDF417Trans2Utf7 = false;

        // ClassId: c4b10225-33c2-483f-8849-a471771fdb8a
        // InterfaceId: 53133e57-26bc-427b-a268-5b5cec8605b2
        // EventsId: 12f609ce-c727-4453-b06b-74ef0fc446fd

        private static BarcodeHelper m_oInstance = null;
        /// <summary>
        /// Numbering starts at 1, so kPDF417 = 2, kDataMatrix = 3, kCode128 = 4, kCode39 = 5; COM
        /// clients pass these integers, so reordering members changes their meaning. Values outside
        /// 1..5 throw in CodeType2BarcodeFormat.
        /// </summary>
        public enum CESEnum_CodeType
        {
            kQRCode = 1,
            kPDF417,
            kDataMatrix,
            kCode128,
            kCode39,
        }

        /// <summary>
        /// Dispatch interface COM clients bind to; the DispIds fix each member's late-bound ID, so
        /// a new member needs a new ID rather than renumbering the others.
        /// </summary>
        [ComVisible(true), Guid(BarcodeHelper.InterfaceId)]
        public interface _BarcodeHelper
        {
            [DispId(1)]
            ZXing.Client.Result.ParsedResult LastParsedResult();

            [DispId(2)]
            bool EncodeAndSaveFile(string content, BarcodeHelper.CESEnum_CodeType codeType, int width, int height, bool addLogoPic = true, string imageDir = "", string fileName = "");

            [DispId(3)]
            bool saveBarcodeFile(ref Bitmap bmp, string content, BarcodeHelper.CESEnum_CodeType codeType, int width, int height, string fileName);

            [DispId(4)]
            Bitmap Encode(string content, BarcodeHelper.CESEnum_CodeType codeType, int width, int height, bool addLogoPic = true, string imageDir = "");

            [DispId(5)]
            string DecodeFile(string path);

            [DispId(6)]
            string Decode(Bitmap image);

            [DispId(7)]
            void EncodeToSvgFile(string fileName, string content, BarcodeHelper.CESEnum_CodeType codeType, int width, int height);

            [DispId(8)]
            void GetResultFound(ref string codeTypeName, ref string DecoderContent, ref bool HasExtendedResult);
        }

        /// <summary>
        /// Init runs here so the reader and both lists exist before any public member is called.
        /// </summary>
        public BarcodeHelper()
        {
            Init();
        }

        /// <summary>
        /// 获得最后的编码结果。
        /// </summary>
        /// <returns></returns>
        private ZXing.Result LastResult()
        {
            // Returns only the first stored result, or null when the last Decode found nothing.
            if (m_oLastResults.Count < 1)
            {
                return null;
            }

            return m_oLastResults[0];
        }

        public ParsedResult LastParsedResult()
        {
            if (m_oLastResults.Count < 1)
            {
                return null;
            }
            // Turns the raw text of the first result into one of ZXing's typed parsed results;
            // null when nothing was decoded.
            return ResultParser.parseResult(m_oLastResults[0]);
        } //end of function

        /// <summary>
        /// 编码并且保存为文件。
        /// </summary>
        /// <param name="content"></param>
        /// <param name="codeType"></param>
        /// <param name="width"></param>
        /// <param name="height"></param>
        /// <param name="imageDir"></param>
        /// <param name="fileName"></param>
        /// <returns></returns>
        public bool EncodeAndSaveFile(string content, CESEnum_CodeType codeType, int width, int height, bool addLogoPic = true, string imageDir = "", string fileName = "")
        {
            // Returns true whenever Encode produced a bitmap; saveBarcodeFile's return value is
            // not consulted, and its exceptions, like Encode's, reach the caller.
            bool bRet = false;
            Bitmap bmp = this.Encode(content, codeType, width, height, addLogoPic, imageDir);

            if (bmp == null)
            {
            }
            else
            {
                // The file name's extension, not codeType, decides the saved image format.
                this.saveBarcodeFile(ref bmp, content, codeType, width, height, fileName);
                bRet = true;
            }
            return bRet;
        }

        /// <summary>
        /// 保存已编码bmp到文件。根据文件扩展名，判断保存格式。
        /// </summary>
        /// <param name="bmp">被保存的图片</param>
        /// <param name="fileName">文件完整路径</param>
        public bool saveBarcodeFile(ref Bitmap bmp, string content, CESEnum_CodeType codeType, int width, int height, string fileName)
        {
            string strExt;
            string fileDir;

            // The target directory must already exist; it is never created here.
            fileDir = System.IO.Path.GetDirectoryName(fileName);
            // A bare name such as "code.png" has an empty directory part, which DirectoryExists
            // reports as missing, so the method throws R1001 instead of saving to the working
            // directory.
            if (!Microsoft.VisualBasic.FileIO.FileSystem.DirectoryExists(fileDir)) // 路径不存在，则报错
            {
                throw new System.Exception(string.Format(ResourceExternal.loadResString("R1001", "路径{0}不存在，不能保存二维码图片。"), fileDir));
            }

            // Lower-casing makes ".PNG" and ".png" equal; an unknown or missing extension falls to
            // the default branch and is saved as PNG.
            strExt = System.IO.Path.GetExtension(fileName).ToLower();
            switch (strExt)
            {
                case ".bmp":
                    bmp.Save(fileName, System.Drawing.Imaging.ImageFormat.Bmp);
                    break;
                case ".jpeg":
                case ".jpg":
                    bmp.Save(fileName, System.Drawing.Imaging.ImageFormat.Jpeg);
                    break;
                case ".tiff":
                case ".tif":
                    bmp.Save(fileName, System.Drawing.Imaging.ImageFormat.Tiff);
                    break;
                case ".svg":
                    // For SVG the bitmap is ignored and the code is encoded again from content,
                    // codeType and size, so these arguments must match those used for the bitmap.
                    EncodeToSvgFile(fileName, content, codeType, width, height);
                    break;
                default:
                    bmp.Save(fileName, System.Drawing.Imaging.ImageFormat.Png);
                    break;
            }
            return true;
        } //end of function saveBarcodeFile(ref Bitmap bmp, string fileName)

        public Bitmap Encode(string content, CESEnum_CodeType codeType, int width, int height, bool addLogoPic = true, string imageDir = "")
        {
            Bitmap bmp;
            BarcodeWriter writer = new BarcodeWriter();
            writer.Format = CodeType2BarcodeFormat(codeType);
            PDF417EncodingOptions pdf417Options;
            EncodingOptions opts;
            IDictionary<EncodeHintType, object> hints;
            // PDF417 gets non-compact mode with error-correction level L4, QR gets level H through
            // the hints dictionary, and the other types get default options.
            switch (codeType)
            {
                case CESEnum_CodeType.kPDF417:
                    pdf417Options = new PDF417EncodingOptions();
                    pdf417Options.Compact = false;
                    pdf417Options.ErrorCorrection = PDF417ErrorCorrectionLevel.L4;
                    writer.Options = pdf417Options;
                    break;
                case CESEnum_CodeType.kQRCode:
                    writer.Options = new EncodingOptions();
                    opts = writer.Options;
                    hints = opts.Hints;
                    // Add is used on a freshly created options object, so the hint key cannot
                    // already be present.
                    hints.Add(EncodeHintType.ERROR_CORRECTION, ErrorCorrectionLevel.H);
                    break;
                default:
                    writer.Options = new EncodingOptions();
                    break;
            }
            // Size is set after the switch because every branch replaces writer.Options.
            writer.Options.Width = width;
            writer.Options.Height = height;
            writer.Renderer = (IBarcodeRenderer<Bitmap>)Activator.CreateInstance(typeof(BitmapRenderer));
            string txt;
            txt = "";
            if (codeType == CESEnum_CodeType.kQRCode) // 对二维码的编码结果做特殊处理
            {
                // QR text is turned into its UTF-8 bytes, each held as one ISO-8859-1 char, so
                // one-byte-per-char output reproduces the UTF-8 bytes; e.g. "é" becomes the two
                // chars U+00C3 U+00A9.
                txt = GetEncodingString(content, "utf-8");
            }
            else
            {
                txt = content;
            }
            // Exceptions thrown by the writer, for example for content the chosen format cannot
            // hold, propagate to the caller.
            bmp = writer.Write(txt);
            return bmp; 
        }

        /// <summary>
        /// 解码条码
        /// </summary>
        /// <param name="path"></param>
        /// <returns></returns>
        public string DecodeFile(string path)
        {
            // A null or empty path throws R1003 and a nonexistent file throws R1004 with the path
            // filled in.
            if (string.IsNullOrEmpty(path))
            {
                throw new System.Exception(ResourceExternal.loadResString("R1003", "Parameter error"));
            }
            if (!System.IO.File.Exists(path))
            {
                throw new System.Exception(string.Format(ResourceExternal.loadResString("R1004", "File not found: {0}"), path));
            }
            // Disposing the bitmap after Decode returns releases the lock Image.FromFile keeps on
            // the file.
            using (Bitmap image = (Bitmap)System.Drawing.Image.FromFile(path))
            {
                return Decode(image);
            }
        }

        /// <summary>
        /// 解码条码器
        /// </summary>
        /// <param name="image"></param>
        /// <returns></returns>
        public string Decode(Bitmap image)
        {
            bool bPureBar;
            // Flags are read once so the whole call runs in one mode.
            bool bTryMore = this.m_bTryMultipleBarcodes;
            string Ret;

            IList<BarcodeFormat> possibleFormats = null;
            if (this.m_bTryOnlyMultipleQRCodes)
            {
                List<BarcodeFormat> formats = new List<BarcodeFormat>();
                formats.Add(BarcodeFormat.QR_CODE);
                possibleFormats = formats;
            }

            Ret = "";
            // The caller's PureBarcode setting is saved, forced to true for this call, and
            // restored in the finally block even when decoding throws.
            bPureBar = this.m_oBarcodeReader.Options.PureBarcode;
            try
            {
                this.m_oBarcodeReader.Options.PureBarcode = true;
                // Both lists are cleared before decoding so the events fill them with this call's
                // findings only.
                this.m_oResultPoints.Clear();
                this.m_oLastResults.Clear();

                Result[] results = null;
                // Null lets the reader try every format it supports.
                this.m_oBarcodeReader.Options.PossibleFormats = possibleFormats;
                if (bTryMore)
                {
                    // On this path the returned string stays empty when codes are found; the
                    // results come back in the array.
                    results = this.m_oBarcodeReader.DecodeMultiple(image);
                }
                else
                {
                    // 为了兼容
                    Result result = this.m_oBarcodeReader.Decode(image);
                    // A single hit yields its text as the return value and a one-element array for
                    // the check below.
                    if (result != null)
                    {
                        results = new Result[] { result };
                        Ret = GetResultText(result);
                    }
                }
                // When nothing is found, the localized "No barcode recognized" message is returned
                // instead of throwing.
                if (results == null)
                {
                    Ret = ResourceExternal.loadResString("R1006", "No barcode recognized");
                    return Ret;
                }
            }
            finally
            {
                this.m_oBarcodeReader.Options.PureBarcode = bPureBar;
            }
            return Ret;
        }

        /// <summary>
        /// 编码成Svg文件，参照 https://github.com/micjahn/ZXing.Net/blob/master/Source/lib/BarcodeWriterSvg.cs
        /// </summary>
        /// <param name="fileName"></param>
        /// <param name="content"></param>
        /// <param name="codeType"></param>
        /// <param name="width"></param>
        /// <param name="height"></param>
        public void EncodeToSvgFile(string fileName, string content, CESEnum_CodeType codeType, int width, int height)
        {
            ZXing.Rendering.SvgRenderer.SvgImage svgImage;
            ZXing.BarcodeWriterSvg writer = new ZXing.BarcodeWriterSvg();
            writer.Format = CodeType2BarcodeFormat(codeType);
            // Only width and height are set; the PDF417 and QR error-correction settings chosen in
            // Encode are not applied here.
            writer.Options = new ZXing.Common.EncodingOptions();
            writer.Options.Height = height;
            writer.Options.Width = width;

            // QR content is carried as its UTF-8 bytes, as Encode does for the bitmap.
            svgImage = writer.Write(codeType == CESEnum_CodeType.kQRCode ? GetEncodingString(content, "utf-8") : content);
            // Writes the SVG markup as UTF-8, replacing any existing file.
            System.IO.File.WriteAllText(fileName, svgImage.Content, Encoding.UTF8);
        }

        /// <summary>
        /// 应用外部的OCX获取编码类型，解码器的内容，是否包含扩展解析结果，
        /// </summary>
        /// <param name="codeTypeName"></param>
        /// <param name="DecoderContent"></param>
        /// <param name="HasExtendedResult"></param>
        public void GetResultFound(ref string codeTypeName, ref string DecoderContent, ref bool HasExtendedResult)
        {
            ZXing.Result oRes;
            // With no stored result the ref arguments are left exactly as the caller passed them.
            oRes = LastResult();
            if (oRes != null)
            {
                codeTypeName = oRes.BarcodeFormat.ToString();
                string strDec;
                string displayResult;
                strDec = GetResultText(oRes);
                // Example: plain text "hello" parses as a text result, so HasExtendedResult is
                // false, yet its DisplayResult "hello" is non-empty and the "Parsed result:" block
                // is still appended.
                DecoderContent = strDec + Environment.NewLine;
                displayResult = "";
                HasExtendedResult = this.HasExtendedResult(oRes, ref displayResult);
                if (!string.IsNullOrEmpty(displayResult))
                {
                    DecoderContent = DecoderContent + "\r\n\r\n"
                        + ResourceExternal.loadResString("R1007", "Parsed result:")
                        + "\r\n" + displayResult + Environment.NewLine + Environment.NewLine;
                }
            }
        } // end of function GetResultFound

        /// <summary>
        /// 最好放在构造函数中初始化。
        /// 这样其他公开的函数不会因为引用未初始化的变量而出错。
        /// </summary>
        private void Init()
        {
            // The reader tries rotated and inverted images and TryHarder, favoring detection over
            // speed on every Decode.
            this.m_oBarcodeReader = new BarcodeReader();
            this.m_oBarcodeReader.AutoRotate = true;
            this.m_oBarcodeReader.TryInverted = true;
            this.m_oBarcodeReader.Options = new DecodingOptions();
            this.m_oBarcodeReader.Options.TryHarder = true;
            // Events are wired once per instance; they feed m_oResultPoints and m_oLastResults
            // during each decode.
            this.m_oBarcodeReader.ResultPointFound += new System.Action<ResultPoint>(this.OnResultPointFound);
            this.m_oBarcodeReader.ResultFound += new System.Action<ZXing.Result>(this.OnResultFound);
            this.m_oResultPoints = new List<ResultPoint>();
            this.m_oLastResults = new List<ZXing.Result>();
        }

        /// <summary>
        /// 获得指定result的text。如果有特殊处理需求，可以在这里添加。
        /// </summary>
        /// <param name="result"></param>
        /// <returns></returns>
        private string GetResultText(Result result)
        {
            // Null maps to "" so callers can concatenate without checks.
            if (result == null)
            {
                return "";
            }

            string text = result.Text;
            if (!string.IsNullOrEmpty(text))
            {
                text = text.Substring(0, text.Length);
            }
            return text;
        }

        /// <summary>
        /// 判断是否拥有扩展结果，格式化的数据。
        /// 并顺便得到格式化的数据。
        /// </summary>
        /// <param name="result">编码结果</param>
        /// <param name="displayResult">格式化的数据</param>
        /// <returns>是否拥有扩展结果，格式化的数据。</returns>
        private bool HasExtendedResult(Result result, ref string displayResult)
        {
            displayResult = "";
            bool hasE = false;
            if (result == null)
            {
                return hasE;
            }
            ZXing.Client.Result.ParsedResult parsedResult = ZXing.Client.Result.ResultParser.parseResult(result);
            if (parsedResult != null)
            {
                // Any parsed type other than plain text (for example a URI or contact) counts as
                // an extended result.
                hasE = !(parsedResult is ZXing.Client.Result.TextParsedResult);
                displayResult = parsedResult.DisplayResult;
                if (!string.IsNullOrEmpty(displayResult))
                {
                    displayResult = displayResult.Substring(0, displayResult.Length);
                }
            }
            else
            {
                hasE = false;
            }
            return hasE;
        }

        /// <summary>
        /// 解码时，是否识别出一个条码时，如果point==null，则清除所有识别出的条码结果，否则，就添加一个。
        /// </summary>
        /// <param name="point"></param>
        private void OnResultPointFound(ResultPoint point)
        {
            // A null point clears every point collected so far; otherwise the point is appended.
            if (point == null)
            {
                this.m_oResultPoints.Clear();
                return;
            }
            this.m_oResultPoints.Add(point);
        }

        /// <summary>
        /// 解码时，每个条码识别的结果都存储到m_oLastResults中
        /// </summary>
        /// <param name="result"></param>
        private void OnResultFound(Result result)
        {
            // Results are appended in the order the reader reports them; LastResult reads index 0.
            m_oLastResults.Add(result);
        }

        private BarcodeFormat CodeType2BarcodeFormat(CESEnum_CodeType codeType)
        {
            // Every defined member is covered; any other value, e.g. 0 from a COM caller, reaches
            // the default branch and throws R1005 with that value filled in.
            BarcodeFormat bf = BarcodeFormat.QR_CODE;
            switch (codeType)
            {
                case CESEnum_CodeType.kQRCode:
                    bf = BarcodeFormat.QR_CODE;
                    break;
                case CESEnum_CodeType.kPDF417:
                    bf = BarcodeFormat.PDF_417;
                    break;
                case CESEnum_CodeType.kDataMatrix:
                    bf = BarcodeFormat.DATA_MATRIX;
                    break;
                case CESEnum_CodeType.kCode39:
                    bf = BarcodeFormat.CODE_39;
                    break;
                case CESEnum_CodeType.kCode128:
                    bf = BarcodeFormat.CODE_128;
                    break;
                default:
                    throw new System.Exception(string.Format(ResourceExternal.loadResString("R1005", "不支持的码制{0}。"), codeType));
            }
            return bf;
        }  

        /// <summary>
        /// PDF417编码转换
        /// </summary>
        /// <param name="str"></param>
        /// <returns></returns>
        private string toLatin1(string str)
        {
            // Converts the UTF-8 bytes of str to UTF-7 bytes and reads them back as UTF-8; since
            // UTF-7 output is ASCII, "é" comes out as the text "+AOk-".
            Encoding utf8, utf7;
            utf8 = new UTF8Encoding();
            utf7 = Encoding.UTF7;
            byte[] by = utf8.GetBytes(str);
            byte[] UTF7BYS = Encoding.Convert(utf8, utf7, by);
            str = utf8.GetString(UTF7BYS);
            return str;
        }
        /// <summary>
        /// 将字符串转换为指定编码的字节，再按iso-8859-1逐字节转换为字符串
        /// </summary>
        private string GetEncodingString(string srcString, string sEncode)
        {
            // srcString 为待编码字符串，sEncode为目标编码，如"UTF-8"，"GBK"，"iso-8859-1"，"gb2312"
            Encoding sourceEnc = Encoding.GetEncoding("iso-8859-1");
            byte[] arSource;
            char[] ArChar;
            int arlen;

            arSource = Encoding.Unicode.GetBytes(srcString);

            // sEncode must name an encoding known to Encoding.GetEncoding, such as "utf-8"; an
            // unknown name throws.
            Encoding destEnc = Encoding.GetEncoding(sEncode);
            arSource = Encoding.Convert(Encoding.Unicode, destEnc, arSource);

            // ISO-8859-1 maps each byte to exactly one char, so the char count equals the byte
            // count.
            arlen = sourceEnc.GetCharCount(arSource, 0, arSource.Length);
            ArChar = new char[arlen];
            sourceEnc.GetChars(arSource, 0, arSource.Length, ArChar, 0);
            return new string(ArChar);
        }

        /// <summary>
        /// Reverses toLatin1: the UTF-8 bytes of str are read as UTF-7 and converted back, so
        /// "+AOk-" becomes "é".
        /// </summary>
        private string fmLatin1(string str)
        {
            Encoding utf8;
            utf8 = new UTF8Encoding();
            byte[] by = utf8.GetBytes(str);
            byte[] UTF8bys;
            Encoding utf7 = Encoding.UTF7;
            utf8 = new UTF8Encoding();
            UTF8bys = Encoding.Convert(utf7, utf8, by);
            str = utf8.GetString(UTF8bys);
            return str;
        }
    }
}
