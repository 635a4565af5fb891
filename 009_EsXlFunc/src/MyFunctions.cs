/*
 * Exposes worksheet-style functions through COM by forwarding each call to another COM add-in
 * found in the host application. The host calls OnConnection, which stores the application object;
 * OnConnection must run before any other method, because every lookup starts from that object.
 * ThisAddinObj finds the other add-in through the host's COMAddIns collection by kAddInName,
 * caches its Object, and each ESF_ method late-binds a call of the same or a related name on it,
 * returning an empty string when it is absent. The print methods act on the host's active workbook
 * directly, and the static registration hooks adjust the class's CLSID registry keys during COM
 * registration.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

using Extensibility;

namespace EsXlFunc
{
    /// <summary>
    /// AutoDual generates a class interface that exposes the public methods, including the ESF_
    /// functions, for both early and late binding by COM callers.
    /// </summary>
    [ComVisible(true)]
    [GuidAttribute("4F81AD21-F17E-49cd-8778-2BE259E0C844")]
    [ClassInterface(ClassInterfaceType.AutoDual)]
    public class MyFunctions : IDTExtensibility2
    {
        /// <summary>
        /// Host application object received in OnConnection; it is only ever used untyped through
        /// late binding.
        /// </summary>
        private object m_application;

        /// <summary>
        /// Cached automation object of the other add-in; while it stays null, every call repeats
        /// the lookup.
        /// </summary>
        private object m_esClient;

        /// <summary>
        /// Key passed to COMAddIns.Item to select the add-in whose object receives the forwarded
        /// calls.
        /// </summary>
        private const string kAddInName = "ESClient10.Connect";

        /// <summary>
        /// Only the application is kept; the connect mode, add-in instance and custom array are
        /// ignored.
        /// </summary>
        public void OnConnection(object application, ext_ConnectMode connectMode, object addInInst, ref Array custom)
        {
            m_application = application;
        }

        public void OnBeginShutdown(ref Array custom)
        {

        }

        public void OnAddInsUpdate(ref Array custom)
        {

        }

        public void OnStartupComplete(ref Array custom)
        {

        }

        public void OnDisconnection(ext_DisconnectMode RemoveMode, ref Array custom)
        {

        }

        /// <summary>
        /// Returns the cached add-in object, filling the cache on first success; any exception
        /// during lookup is shown in a message box and the current cache value, possibly null, is
        /// returned.
        /// </summary>
        private object ThisAddinObj()
        {
            object argInfo;
            try
            {
                if ((m_esClient is null))
                {
                    // The Item lookup is done once just to test for existence; the object is
                    // fetched with a second, identical chain below.
                    argInfo = NewLateBinding.LateGet(NewLateBinding.LateGet(m_application, null, "COMAddIns", new object[] { }, null, null, null), null, "Item", new object[] { kAddInName }, null, null, null);
                    if ((argInfo is null) == false)
                    {
                        // Reads the Object property of the COMAddIn entry, which is the automation
                        // object the add-in exposes.
                        m_esClient = NewLateBinding.LateGet(NewLateBinding.LateGet(NewLateBinding.LateGet(m_application, null, "COMAddIns", new object[] { }, null, null, null), null, "Item", new object[] { kAddInName }, null, null, null), null, "Object", new object[] { }, null, null, null);
                    }
                }
            }
            catch (Exception ex)
            {
                Interaction.MsgBox(ex.ToString());
            }
            return m_esClient;
        }

        public string ESF_newId(string idName, bool whenSave = false, string A1 = "")
        {
            object argInfo;
            // ThisAddinObj is called twice per function, once to test and once to call; after the
            // cache is filled both are cheap.
            if ((ThisAddinObj() is null) == false)
            {
                object[] argArgs = new object[] { idName, whenSave };
                // Copy-back flags let the late binder write by-reference results into argArgs,
                // which are then copied to the local parameters.
                bool[] argCopyBack = new bool[] { true, true };
                argInfo = NewLateBinding.LateGet(ThisAddinObj(), null, "ESF_newId", argArgs, null, null, argCopyBack);
                if (argCopyBack[0])
                    idName = Conversions.ToString(argArgs[0]);
                if (argCopyBack[1])
                    whenSave = Conversions.ToBoolean(argArgs[1]);
                return Conversions.ToString(argInfo);
            }
            else
            {
                return "";
            }
        }

        public string ESF_MnyToCap(double x)
        {
            object argInfo;
            if ((ThisAddinObj() is null) == false)
            {
                object[] argArgs = new object[] { x };
                bool[] argCopyBack = new bool[] { true };
                argInfo = NewLateBinding.LateGet(ThisAddinObj(), null, "ESF_MnyToCap", argArgs, null, null, argCopyBack);
                if (argCopyBack[0])
                    x = Conversions.ToDouble(argArgs[0]);
                return Conversions.ToString(argInfo);
            }
            else
            {
                return "";
            }
        }

        public string ESF_MnyToUSCap(double x)
        {
            object argInfo;
            if ((ThisAddinObj() is null) == false)
            {
                object[] argArgs = new object[] { x };
                bool[] argCopyBack = new bool[] { true };
                argInfo = NewLateBinding.LateGet(ThisAddinObj(), null, "ESF_MnyToUSCap", argArgs, null, null, argCopyBack);
                if (argCopyBack[0])
                    x = Conversions.ToDouble(argArgs[0]);
                return Conversions.ToString(argInfo);
            }
            else
            {
                return "";
            }
        }

        /// <summary>
        /// Unlike the other functions, the result is returned as an untyped object with no string
        /// conversion.
        /// </summary>
        public object ESF_getFldValue(string tabName, string flds, params object[] keys)
        {
            object argInfo;
            if (ThisAddinObj() is null)
                return "";
            string key = "";
            // A caller passing null as the whole params array makes IsArray false, so an empty
            // string is returned.
            if (!Information.IsArray(keys))
                return "";
            int keyMax = Information.UBound(keys, 1);
            var loopTo = keyMax;
            // Joins the keys with commas, for example keys {"A", 5} give "A,5"; an empty array has
            // UBound -1, so the loop never runs and key stays empty.
            for (int i = 0; i <= loopTo; i++)
            {
                if (i == 0)
                {
                    key = Conversions.ToString(keys[i]);
                }
                else
                {
                    key = Conversions.ToString(key + "," + Conversions.ToString(keys[i]));
                }
            }

            object[] argArgs = new object[] { tabName, flds, key };
            bool[] argCopyBack = new bool[] { true, true, true };
            argInfo = NewLateBinding.LateGet(ThisAddinObj(), null, "ESF_getFldValue", argArgs, null, null, argCopyBack);
            if (argCopyBack[0])
                tabName = Conversions.ToString(argArgs[0]);
            if (argCopyBack[1])
                flds = Conversions.ToString(argArgs[1]);
            if (argCopyBack[2])
                key = Conversions.ToString(argArgs[2]);

            return argInfo;
        }

        public string ESF_Combine(object rng, string split = ",")
        {
            object argInfo;
            if ((ThisAddinObj() is null) == false)
            {
                // GetObjectValue copies a boxed value type so the forwarded argument does not
                // share a box with rng.
                object[] argArgs = new object[] { RuntimeHelpers.GetObjectValue(rng), split };
                bool[] argCopyBack = new bool[] { true, true };
                argInfo = NewLateBinding.LateGet(ThisAddinObj(), null, "ESF_Combine", argArgs, null, null, argCopyBack);
                if (argCopyBack[0])
                    rng = RuntimeHelpers.GetObjectValue(argArgs[0]);
                if (argCopyBack[1])
                    split = Conversions.ToString(argArgs[1]);
                return Conversions.ToString(argInfo);
            }
            else
            {
                return "";
            }
        }

        public void ESF_SaveReport()
        {
            if ((ThisAddinObj() is null) == false)
            {
                // Forwards under the different member name saveCase and discards any result;
                // nothing happens when the add-in is absent.
                NewLateBinding.LateCall(ThisAddinObj(), null, "saveCase", new object[] { }, null, null, null, true);
            }
        }

        public string ESF_pinyin(string x, int num = 0)
        {
            object argInfo;
            if ((ThisAddinObj() is null) == false)
            {
                // Null or empty text returns early without forwarding, but only after the add-in
                // lookup has already run.
                if (string.IsNullOrEmpty(x))
                {
                    return "";
                }

                object[] argArgs = new object[] { x, num };
                bool[] argCopyBack = new bool[] { true, true };
                argInfo = NewLateBinding.LateGet(ThisAddinObj(), null, "ESF_pinyin", argArgs, null, null, argCopyBack);
                if (argCopyBack[0])
                    x = Conversions.ToString(argArgs[0]);
                if (argCopyBack[1])
                    num = Conversions.ToInteger(argArgs[1]);
                return Conversions.ToString(argInfo);
            }
            else
            {
                return "";
            }
        }

        public void OpenCellSelector(string Addr = "")
        {
        }

        /// <summary>
        /// No null check or error handling here, so a failure from the host, such as having no
        /// active workbook, reaches the caller.
        /// </summary>
        public void printBook()
        {
            NewLateBinding.LateCall(NewLateBinding.LateGet(m_application, null, "ActiveWorkbook", new object[] { }, null, null, null), null, "PrintOut", new object[] { }, null, null, null, true);
        }

        public void printSheet()
        {
            NewLateBinding.LateCall(NewLateBinding.LateGet(NewLateBinding.LateGet(m_application, null, "ActiveWorkbook", new object[] { }, null, null, null), null, "ActiveSheet", new object[] { }, null, null, null), null, "PrintOut", new object[] { }, null, null, null, true);
        }

        /// <summary>
        /// Runs during COM registration of the assembly; creating and disposing the Programmable
        /// key only ensures it exists.
        /// </summary>
        [ComRegisterFunction]
        public static void RegisterFunction(Type type)
        {

            // Open the HKEY_CLASSES_ROOT\CLSID\{...clsid....}\Programmable in the regsitry
            // for writing.  If the key does not exist, create it.
            Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(GetSubKeyName(type, "Programmable"))?.Dispose();

            // The InprocServer32 default value is set to the full path of mscoree.dll in the
            // system directory, which hosts the managed class in process.
            using (Microsoft.Win32.RegistryKey key = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(GetSubKeyName(type, "InprocServer32"), true))
            {
                key.SetValue("", System.Environment.SystemDirectory + @"\mscoree.dll", Microsoft.Win32.RegistryValueKind.String);
            }
        }

        /// <summary>
        /// Runs during COM unregistration and removes only the Programmable key created at
        /// registration.
        /// </summary>
        [ComUnregisterFunction]
        public static void UnregisterFunction(Type type)
        {
            // Delete the 'Programmable' key, but don't throw if missing
            Microsoft.Win32.Registry.ClassesRoot.DeleteSubKey(GetSubKeyName(type, "Programmable"), false);
        }

        /// <summary>
        /// Builds the relative key path under HKEY_CLASSES_ROOT, for example
        /// CLSID\{4F81AD21-F17E-49CD-8778-2BE259E0C844}\Programmable for this class, with the GUID
        /// upper-cased.
        /// </summary>
        private static string GetSubKeyName(Type type, string subKeyName)
        {
            var s = new System.Text.StringBuilder();
            s.Append(@"CLSID\{");
            s.Append(type.GUID.ToString().ToUpper());
            s.Append(@"}\");
            s.Append(subKeyName);
            return s.ToString();
        }

        /// <summary>
        /// COM activation needs a public parameterless constructor; all setup happens later in
        /// OnConnection.
        /// </summary>
        public MyFunctions()
        {
        }
    }
}
