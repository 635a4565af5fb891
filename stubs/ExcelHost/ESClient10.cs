// Stand-in for the product's Excel client add-in (ProgID "ESClient10.Connect"), whose object
// 009_EsXlFunc forwards its worksheet functions to. Each function computes from its arguments;
// the data that ESF_getFldValue reads is what SetRow put in, and saveCase counts its calls.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace ESClient10
{
    public class Connect
    {
        private const string Digits = "零壹贰叁肆伍陆柒捌玖";
        private readonly Dictionary<string, int> counters = new Dictionary<string, int>();
        private readonly Dictionary<string, IDictionary<string, object>> rows = new Dictionary<string, IDictionary<string, object>>();

        public int SaveCount { get; private set; }

        // The next number of the named counter, after the name: "PO" gives PO0001, PO0002, ...
        public string ESF_newId(string idName, bool whenSave)
        {
            counters.TryGetValue(idName, out int n);
            counters[idName] = ++n;
            return idName + n.ToString("0000");
        }

        public string ESF_MnyToCap(double x)
        {
            long fen = (long)Math.Round(Math.Abs(x) * 100);
            long yuan = fen / 100;
            int jiao = (int)(fen / 10 % 10), cent = (int)(fen % 10);
            var s = new StringBuilder(x < 0 ? "负" : "");
            if (yuan > 0 || fen == 0)
                s.Append(yuan == 0 ? "零" : ChineseNumber(yuan)).Append('元');
            if (jiao > 0)
                s.Append(Digits[jiao]).Append('角');
            else if (cent > 0 && yuan > 0)
                s.Append('零');
            if (cent > 0)
                s.Append(Digits[cent]).Append('分');
            else
                s.Append('整');
            return s.ToString();
        }

        // Groups of four digits from the lowest; a 零 stands where zeros lie between two groups.
        private static string ChineseNumber(long v)
        {
            string[] groupUnits = { "", "万", "亿", "万" };
            string text = "";
            bool zeroBefore = false;
            for (int g = 0; v > 0; g++, v /= 10000)
            {
                int part = (int)(v % 10000);
                if (part == 0)
                {
                    zeroBefore = text != "";
                    continue;
                }
                var p = new StringBuilder();
                bool zero = false;
                for (int i = 3, unit = 1000; i >= 0; i--, unit /= 10)
                {
                    int d = part / unit % 10;
                    if (d == 0)
                    {
                        zero = p.Length > 0;
                        continue;
                    }
                    if (zero)
                        p.Append('零');
                    p.Append(Digits[d]);
                    if (i > 0)
                        p.Append("仟佰拾"[3 - i]);
                    zero = false;
                }
                text = p + groupUnits[g] + (zeroBefore ? "零" : "") + text;
                zeroBefore = part < 1000;
            }
            return text;
        }

        public string ESF_MnyToUSCap(double x)
        {
            long cents = (long)Math.Round(Math.Abs(x) * 100);
            string s = (x < 0 ? "MINUS " : "") + EnglishNumber(cents / 100) + " DOLLARS";
            if (cents % 100 > 0)
                s += " AND " + EnglishNumber(cents % 100) + " CENTS";
            return s + " ONLY";
        }

        private static string EnglishNumber(long v)
        {
            string[] ones = { "ZERO", "ONE", "TWO", "THREE", "FOUR", "FIVE", "SIX", "SEVEN", "EIGHT", "NINE", "TEN",
                "ELEVEN", "TWELVE", "THIRTEEN", "FOURTEEN", "FIFTEEN", "SIXTEEN", "SEVENTEEN", "EIGHTEEN", "NINETEEN" };
            string[] tens = { "", "", "TWENTY", "THIRTY", "FORTY", "FIFTY", "SIXTY", "SEVENTY", "EIGHTY", "NINETY" };
            if (v < 20)
                return ones[v];
            if (v < 100)
                return tens[v / 10] + (v % 10 > 0 ? "-" + ones[v % 10] : "");
            if (v < 1000)
                return ones[v / 100] + " HUNDRED" + (v % 100 > 0 ? " " + EnglishNumber(v % 100) : "");
            foreach (var (scale, name) in new[] { (1000000000L, "BILLION"), (1000000L, "MILLION"), (1000L, "THOUSAND") })
            {
                if (v >= scale)
                    return EnglishNumber(v / scale) + " " + name + (v % scale > 0 ? " " + EnglishNumber(v % scale) : "");
            }
            return "";
        }

        public void SetRow(string tabName, string key, IDictionary<string, object> fields)
        {
            rows[tabName + "|" + key] = fields;
        }

        // The named field of the row under the key; several fields, comma-separated, give their
        // values joined with commas; "" when the row or a field is missing.
        public object ESF_getFldValue(string tabName, string flds, string key)
        {
            if (!rows.TryGetValue(tabName + "|" + key, out var row))
                return "";
            var values = flds.Split(',').Select(f => row.TryGetValue(f.Trim(), out var v) ? v : "").ToArray();
            return values.Length == 1 ? values[0] : string.Join(",", values);
        }

        // The non-empty values of a range (an array, as a range's Value gives) joined by split.
        public string ESF_Combine(object rng, string split)
        {
            if (!(rng is IEnumerable items) || rng is string)
                return Convert.ToString(rng);
            return string.Join(split, items.Cast<object>().Select(Convert.ToString).Where(v => v != ""));
        }

        public void saveCase()
        {
            SaveCount++;
        }

        private static readonly Dictionary<char, string> syllables = new Dictionary<char, string>
        {
            ['中'] = "zhong", ['国'] = "guo", ['人'] = "ren", ['民'] = "min", ['银'] = "yin", ['行'] = "hang",
            ['北'] = "bei", ['京'] = "jing", ['上'] = "shang", ['海'] = "hai", ['公'] = "gong", ['司'] = "si",
            ['张'] = "zhang", ['王'] = "wang", ['李'] = "li", ['明'] = "ming"
        };

        // The pinyin of each character that the table knows, other characters as they are; num > 0
        // keeps only the first num letters.
        public string ESF_pinyin(string x, int num)
        {
            string s = string.Concat(x.Select(c => syllables.TryGetValue(c, out var p) ? p : c.ToString()));
            return num > 0 && num < s.Length ? s.Substring(0, num) : s;
        }
    }
}
