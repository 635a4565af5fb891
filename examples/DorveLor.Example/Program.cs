using System;
using System.IO;
using DorveLor;

// Encodes text as a QR code, saves it as PNG, decodes the file again and prints what was found.
// Usage: DorveLor.Example.exe [text]
class Program
{
    static void Main(string[] args)
    {
        string text = args.Length > 0 ? args[0] : "http://example.com/a";
        string file = Path.Combine(Path.GetTempPath(), "dorvelor-example.png");
        BarcodeHelper helper = new BarcodeHelper();
        helper.EncodeAndSaveFile(text, BarcodeHelper.CESEnum_CodeType.kQRCode, 300, 300, fileName: file);
        Console.WriteLine("Saved: " + file);
        Console.WriteLine("Decoded: " + helper.DecodeFile(file));
        string type = "", content = "";
        bool extended = false;
        helper.GetResultFound(ref type, ref content, ref extended);
        Console.WriteLine("Type: " + type + ", extended result: " + extended);
        Console.Write(content);
    }
}
