// Stand-in for Excel, the host program: only the objects that 009_EsXlFunc reaches late-bound
// (Application.COMAddIns, ActiveWorkbook, its ActiveSheet and their PrintOut). PrintOut counts
// its calls instead of printing.
using System;
using System.Collections.Generic;

namespace Excel
{
    public class Application
    {
        public COMAddIns COMAddIns { get; } = new COMAddIns();

        public Workbook ActiveWorkbook { get; set; }
    }

    public class COMAddIns
    {
        private readonly List<COMAddIn> items = new List<COMAddIn>();

        // The add-in registered under the ProgID, or null when none is.
        public COMAddIn Item(object index)
        {
            return items.Find(a => string.Equals(a.ProgId, Convert.ToString(index), StringComparison.OrdinalIgnoreCase));
        }

        public void Add(COMAddIn addIn)
        {
            items.Add(addIn);
        }
    }

    public class COMAddIn
    {
        public string ProgId { get; set; }

        // What the add-in hands out to other code once it is connected.
        public object Object { get; set; }
    }

    public class Workbook
    {
        public Worksheet ActiveSheet { get; set; } = new Worksheet();

        public int PrintCount { get; private set; }

        public void PrintOut()
        {
            PrintCount++;
        }
    }

    public class Worksheet
    {
        public int PrintCount { get; private set; }

        public void PrintOut()
        {
            PrintCount++;
        }
    }
}
