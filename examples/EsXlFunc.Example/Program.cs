// Plays Excel's part for the EsXlFunc add-in: a stand-in Excel with the client add-in
// ESClient10.Connect connects MyFunctions, then calls each worksheet function and command.
using System;
using System.Collections.Generic;
using Extensibility;

namespace EsXlFunc.Example
{
    internal static class Program
    {
        private static void Main()
        {
            // A UTF-8 encoding without a byte-order mark lets the Chinese names and results print
            // as text.
            Console.OutputEncoding = new System.Text.UTF8Encoding(false);
            var client = new ESClient10.Connect();
            // Seeds one Customer row whose key "C01,2024" joins the two key values later passed to
            // ESF_getFldValue.
            client.SetRow("Customer", "C01,2024", new Dictionary<string, object> { ["Name"] = "北京公司", ["Credit"] = 5000 });
            var excel = new Excel.Application { ActiveWorkbook = new Excel.Workbook() };
            // The client is registered under the ProgId ESClient10.Connect with itself as the
            // add-in's Object, so it is reachable through excel.COMAddIns.
            excel.COMAddIns.Add(new Excel.COMAddIn { ProgId = "ESClient10.Connect", Object = client });

            var functions = new MyFunctions();
            Array custom = new object[0];
            // OnConnection receives the Excel object before any function is called; custom is an
            // empty array passed by reference.
            functions.OnConnection(excel, ext_ConnectMode.ext_cm_AfterStartup, null, ref custom);

            // Called twice so the two printed ids can be compared.
            Console.WriteLine("ESF_newId(\"PO\")            = " + functions.ESF_newId("PO"));
            Console.WriteLine("ESF_newId(\"PO\")            = " + functions.ESF_newId("PO"));
            Console.WriteLine("ESF_MnyToCap(1005.3)       = " + functions.ESF_MnyToCap(1005.3));
            Console.WriteLine("ESF_MnyToUSCap(1234.56)    = " + functions.ESF_MnyToUSCap(1234.56));
            Console.WriteLine("ESF_getFldValue(Customer, \"Name,Credit\", \"C01\", 2024) = "
                + functions.ESF_getFldValue("Customer", "Name,Credit", "C01", 2024));
            // Both rows hold an empty string, showing how blank cells are treated with the "/"
            // separator.
            Console.WriteLine("ESF_Combine({a, \"\", b; c, d, \"\"}, \"/\") = "
                + functions.ESF_Combine(new object[,] { { "a", "", "b" }, { "c", "d", "" } }, "/"));
            Console.WriteLine("ESF_pinyin(\"中国人民银行\")    = " + functions.ESF_pinyin("中国人民银行"));
            functions.ESF_SaveReport();
            Console.WriteLine("ESF_SaveReport: saveCase calls = " + client.SaveCount);
            // printBook and printSheet are checked separately through the PrintCount of the
            // workbook and of its active sheet.
            functions.printBook();
            Console.WriteLine("printBook: workbook PrintOut calls = " + excel.ActiveWorkbook.PrintCount);
            functions.printSheet();
            Console.WriteLine("printSheet: sheet PrintOut calls = " + excel.ActiveWorkbook.ActiveSheet.PrintCount);
        }
    }
}
