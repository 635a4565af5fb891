using System;
using System.Collections.Generic;
using Extensibility;
using Xunit;

namespace EsXlFunc.Tests
{
    // Each test plays Excel: the stand-in host, with the client add-in registered, connects
    // MyFunctions through OnConnection as Excel does.
    public class MyFunctionsTests
    {
        private readonly ESClient10.Connect client = new ESClient10.Connect();
        private readonly Excel.Application excel = new Excel.Application { ActiveWorkbook = new Excel.Workbook() };
        private readonly MyFunctions functions = new MyFunctions();

        public MyFunctionsTests()
        {
            excel.COMAddIns.Add(new Excel.COMAddIn { ProgId = "ESClient10.Connect", Object = client });
            Array custom = new object[0];
            functions.OnConnection(excel, ext_ConnectMode.ext_cm_AfterStartup, null, ref custom);
        }

        [Fact]
        public void NewIdTakesTheNextNumberOfTheNamedCounter()
        {
            Assert.Equal("PO0001", functions.ESF_newId("PO"));
            Assert.Equal("PO0002", functions.ESF_newId("PO", true));
        }

        [Fact]
        public void MnyToCapWritesChineseCapitals()
        {
            // 100005.07 gives 10000507 fen. The low group 5 is 伍, and since 5 < 1000 it leaves a 零
            // for the next group, so 10 becomes 壹拾万零伍. Then comes 元; jiao is 0 while cent is 7, so
            // 零 and 柒分 follow.
            Assert.Equal("壹拾万零伍元零柒分", functions.ESF_MnyToCap(100005.07));
        }

        [Fact]
        public void MnyToUSCapWritesEnglishWords()
        {
            Assert.Equal("ONE THOUSAND TWO HUNDRED THIRTY-FOUR DOLLARS AND FIFTY-SIX CENTS ONLY", functions.ESF_MnyToUSCap(1234.56));
        }

        [Fact]
        public void GetFldValueLooksUpByTheKeysJoinedWithCommas()
        {
            // The row is stored under "C01,2024", so the lookup below only finds it if the key
            // arguments C01 and 2024 are joined with a comma.
            client.SetRow("Customer", "C01,2024", new Dictionary<string, object> { ["Credit"] = 5000 });
            Assert.Equal(5000, functions.ESF_getFldValue("Customer", "Credit", "C01", 2024));
        }

        [Fact]
        public void CombineJoinsTheRangeWithTheSeparator()
        {
            // The 2-D array is walked row by row as a, "", b, c; the empty cell is dropped.
            Assert.Equal("a/b/c", functions.ESF_Combine(new object[,] { { "a", "" }, { "b", "c" } }, "/"));
        }

        [Fact]
        public void PinyinHandsOnTheLetterCount()
        {
            // 中国 becomes "zhongguo", and a count of 5 keeps only its first five letters.
            Assert.Equal("zhong", functions.ESF_pinyin("中国", 5));
        }

        [Fact]
        public void SaveReportCallsSaveCase()
        {
            functions.ESF_SaveReport();
            Assert.Equal(1, client.SaveCount);
        }

        [Fact]
        public void PrintBookPrintsTheActiveWorkbook()
        {
            functions.printBook();
            Assert.Equal(1, excel.ActiveWorkbook.PrintCount);
            Assert.Equal(0, excel.ActiveWorkbook.ActiveSheet.PrintCount);
        }

        [Fact]
        public void PrintSheetPrintsOnlyTheActiveSheet()
        {
            functions.printSheet();
            Assert.Equal(1, excel.ActiveWorkbook.ActiveSheet.PrintCount);
            Assert.Equal(0, excel.ActiveWorkbook.PrintCount);
        }

        /// <summary>
        /// This host has no client add-in, so every function returns "" and ESF_SaveReport does
        /// nothing. When the client is registered after connection it is found on the next call,
        /// and SaveCount stays 0 because the earlier save never reached it.
        /// </summary>
        [Fact]
        public void WithoutTheClientEveryFunctionReturnsEmptyUntilItIsThere()
        {
            var host = new Excel.Application();
            var alone = new MyFunctions();
            Array custom = new object[0];
            alone.OnConnection(host, ext_ConnectMode.ext_cm_AfterStartup, null, ref custom);

            Assert.Equal("", alone.ESF_newId("PO"));
            Assert.Equal("", alone.ESF_MnyToCap(1));
            Assert.Equal("", alone.ESF_MnyToUSCap(1));
            Assert.Equal("", alone.ESF_getFldValue("Customer", "Credit", "C01"));
            Assert.Equal("", alone.ESF_Combine(new object[] { "a" }));
            Assert.Equal("", alone.ESF_pinyin("中国"));
            alone.ESF_SaveReport();

            host.COMAddIns.Add(new Excel.COMAddIn { ProgId = "ESClient10.Connect", Object = client });
            Assert.Equal("PO0001", alone.ESF_newId("PO"));
            Assert.Equal(0, client.SaveCount);
        }
    }
}
