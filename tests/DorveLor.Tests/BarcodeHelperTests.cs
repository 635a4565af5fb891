/*
 * Round-trips barcodes through BarcodeHelper: each test encodes text, to a bitmap or to a file in
 * a throwaway temp directory, and checks that decoding gives the same text back. The tests also
 * check the file format picked from the extension, the SVG output, the last-result queries that a
 * successful decode fills in, and the messages of the error paths. Each test gets a fresh
 * instance, so its directory is unique and is deleted with all its contents in Dispose.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Text.RegularExpressions;
using DorveLor;
using Xunit;
using ZXing.Client.Result;
using CodeType = DorveLor.BarcodeHelper.CESEnum_CodeType;

public class BarcodeHelperTests : IDisposable
{
    private readonly string dir = Path.Combine(Path.GetTempPath(), "DorveLorTests-" + Guid.NewGuid().ToString("N"));
    private readonly BarcodeHelper helper = new BarcodeHelper();

    public BarcodeHelperTests() { Directory.CreateDirectory(dir); }

    public void Dispose() { Directory.Delete(dir, true); }

    /// <summary>
    /// The file format comes from the extension and not from its case, since ".JPG" must still give
    /// JPEG; ImageFormatConverter turns the RawFormat that was read back into the format's name to
    /// compare.
    /// </summary>
    [Theory]
    [InlineData(CodeType.kQRCode, "qr.png", "Png")]
    [InlineData(CodeType.kPDF417, "pdf417.bmp", "Bmp")]
    [InlineData(CodeType.kDataMatrix, "datamatrix.JPG", "Jpeg")]
    [InlineData(CodeType.kCode128, "code128.tif", "Tiff")]
    public void EncodeAndSaveFile_SavesByExtension_AndDecodesBack(CodeType type, string name, string format)
    {
        string file = Path.Combine(dir, name);
        Assert.True(helper.EncodeAndSaveFile("DORVELOR-42", type, 300, 200, fileName: file));
        using (Image img = Image.FromFile(file))
            Assert.Equal(format, new ImageFormatConverter().ConvertToString(img.RawFormat));
        Assert.Equal("DORVELOR-42", helper.DecodeFile(file));
    }

    /// <summary>
    /// An SVG file is vector output: the test only looks for the svg element and at least one rect.
    /// </summary>
    [Fact]
    public void EncodeAndSaveFile_Svg_WritesVectorFile()
    {
        string file = Path.Combine(dir, "code39.svg");
        Assert.True(helper.EncodeAndSaveFile("DORVELOR-42", CodeType.kCode39, 300, 100, fileName: file));
        Assert.Contains("<svg", File.ReadAllText(file));
        Assert.Contains("<rect", File.ReadAllText(file));
    }

    /// <summary>
    /// Shows that non-Latin text survives in an SVG QR code: the rects are drawn onto a white
    /// 200×200 bitmap and that bitmap is decoded. The regex needs integer x, y, width and height in
    /// that order, so rects written any other way are left out.
    /// </summary>
    [Fact]
    public void EncodeAndSaveFile_SvgQr_KeepsNonLatinText()
    {
        string file = Path.Combine(dir, "qr.svg");
        Assert.True(helper.EncodeAndSaveFile("中文", CodeType.kQRCode, 200, 200, fileName: file));
        using (Bitmap bmp = new Bitmap(200, 200))
        {
            using (Graphics g = Graphics.FromImage(bmp))
            {
                g.Clear(Color.White);
                foreach (Match m in Regex.Matches(File.ReadAllText(file), "<rect x=\"(\\d+)\" y=\"(\\d+)\" width=\"(\\d+)\" height=\"(\\d+)\""))
                    g.FillRectangle(Brushes.Black, int.Parse(m.Groups[1].Value), int.Parse(m.Groups[2].Value), int.Parse(m.Groups[3].Value), int.Parse(m.Groups[4].Value));
            }
            Assert.Equal("中文", helper.Decode(bmp));
        }
    }

    [Fact]
    public void Decode_Bitmap_ReturnsText()
    {
        using (Bitmap bmp = helper.Encode("Hello 你好", CodeType.kQRCode, 300, 300))
            Assert.Equal("Hello 你好", helper.Decode(bmp));
    }

    /// <summary>
    /// A successful decode is remembered: LastParsedResult gives the parsed form, and
    /// GetResultFound fills its three ref arguments with the symbology name, the text and a flag
    /// that is true here. The content starts with the raw text and then holds a section with the
    /// parsed result.
    /// </summary>
    [Fact]
    public void GetResultFound_AndLastParsedResult_ReportQrUrl()
    {
        using (Bitmap bmp = helper.Encode("http://example.com/a", CodeType.kQRCode, 300, 300))
            Assert.Equal("http://example.com/a", helper.Decode(bmp));
        Assert.IsType<URIParsedResult>(helper.LastParsedResult());
        string type = "", content = "";
        bool extended = false;
        helper.GetResultFound(ref type, ref content, ref extended);
        Assert.Equal("QR_CODE", type);
        Assert.True(extended);
        Assert.StartsWith("http://example.com/a" + Environment.NewLine + "\r\n\r\n解析后结果：\r\nhttp://example.com/a", content);
    }

    /// <summary>
    /// Bad input throws with fixed messages: an empty path, a missing file, a target directory that
    /// does not exist and an unknown code type (9). A picture with no barcode does not throw; it
    /// returns a message and clears the last parsed result.
    /// </summary>
    [Fact]
    public void ErrorPaths_GiveTheirMessages()
    {
        Assert.Equal("Parameter error", Assert.Throws<Exception>(() => helper.DecodeFile("")).Message);
        string missing = Path.Combine(dir, "missing.png");
        Assert.Equal("File not found: " + missing, Assert.Throws<Exception>(() => helper.DecodeFile(missing)).Message);
        string noDir = Path.Combine(dir, "nodir", "x.png");
        Assert.Equal("路径" + Path.GetDirectoryName(noDir) + "不存在，不能保存二维码图片。",
            Assert.Throws<Exception>(() => helper.EncodeAndSaveFile("x", CodeType.kQRCode, 100, 100, fileName: noDir)).Message);
        Assert.Equal("不支持的码制9。", Assert.Throws<Exception>(() => helper.Encode("x", (CodeType)9, 100, 100)).Message);
        using (Bitmap blank = new Bitmap(100, 100))
            Assert.Equal("No barcode recognized", helper.Decode(blank));
        Assert.Null(helper.LastParsedResult());
    }
}
