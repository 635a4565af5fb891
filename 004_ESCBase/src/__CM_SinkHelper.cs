/*
 * Relays events raised through the __CM interface to handlers that the rest of the program
 * attaches as public delegate fields. Each event method checks its own delegate field and, if a
 * handler is set, calls it with the same arguments; otherwise the event is silently dropped.
 * Handlers can be attached or swapped at any time by assigning the fields. The class shares no
 * other state between calls.
 */
namespace ESCBase
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using Scripting;

    /// <summary>
    /// ClassInterfaceType.None exposes the class to COM only through the interfaces it implements,
    /// and FHidden hides the type in type library browsers.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None), TypeLibType(TypeLibTypeFlags.FHidden)]
    public sealed class __CM_SinkHelper : __CM
    {
        /// <summary>
        /// There is one handler field per event method below; a null field means that event is
        /// ignored.
        /// </summary>
        public __CM_NewCaseEventHandler          m_NewCaseDelegate;
        public __CM_OpenCaseEventHandler         m_OpenCaseDelegate;
        public __CM_dealWiEventHandler           m_dealWiDelegate;
        public __CM_openWiEventHandler           m_openWiDelegate;
        public __CM_OpenTmpEventHandler          m_OpenTmpDelegate;
        public __CM_NewTmpEventHandler           m_NewTmpDelegate;
        public __CM_ResaveCaseEventHandler       m_ResaveCaseDelegate;
        public __CM_PopNFSUIEventHandler         m_PopNFSUIDelegate;
        public __CM_OpenDefaultTmpEventHandler   m_OpenDefaultTmpDelegate;
        public __CM_ExportExlEventHandler        m_ExportExlDelegate;
        public __CM_PrintRepEventHandler         m_PrintRepDelegate;
        public __CM_SaveAsRepEventHandler        m_SaveAsRepDelegate;
        public __CM_ReturnFromPopDateEventHandler m_ReturnFromPopDateDelegate;
        public __CM_ReturnFromTreeEventHandler   m_ReturnFromTreeDelegate;
        public __CM_ReturnFromListEventHandler   m_ReturnFromListDelegate;
        public __CM_ImportDataEventHandler       m_ImportDataDelegate;
        public __CM_connClosedEventHandler       m_connClosedDelegate;
        public int                               m_dwCookie;

        /// <summary>
        /// Being internal, only code in this assembly can create the helper, which starts with no
        /// handlers attached.
        /// </summary>
        internal __CM_SinkHelper()
        {
            m_dwCookie = 0;
            m_NewCaseDelegate = null;
            m_OpenCaseDelegate = null;
            m_dealWiDelegate = null;
            m_openWiDelegate = null;
            m_OpenTmpDelegate = null;
            m_NewTmpDelegate = null;
            m_ResaveCaseDelegate = null;
            m_PopNFSUIDelegate = null;
            m_OpenDefaultTmpDelegate = null;
            m_ExportExlDelegate = null;
            m_PrintRepDelegate = null;
            m_SaveAsRepDelegate = null;
            m_ReturnFromPopDateDelegate = null;
            m_ReturnFromTreeDelegate = null;
            m_ReturnFromListDelegate = null;
            m_ImportDataDelegate = null;
            m_connClosedDelegate = null;
        }

        /// <summary>
        /// Invoking a null delegate would throw a NullReferenceException, so every method tests its
        /// field first.
        /// </summary>
        public void NewCase(string a) { if (m_NewCaseDelegate != null) m_NewCaseDelegate(a); }
        public void OpenCase(string a, bool b) { if (m_OpenCaseDelegate != null) m_OpenCaseDelegate(a, b); }
        public void dealWi(string a, string b) { if (m_dealWiDelegate != null) m_dealWiDelegate(a, b); }
        public void openWi(string a, string b) { if (m_openWiDelegate != null) m_openWiDelegate(a, b); }
        public void OpenTmp() { if (m_OpenTmpDelegate != null) m_OpenTmpDelegate(); }
        public void NewTmp() { if (m_NewTmpDelegate != null) m_NewTmpDelegate(); }
        /// <summary>
        /// Because b is passed by ref, a handler can change the caller's flag; with no handler, b
        /// keeps its incoming value.
        /// </summary>
        public void ResaveCase(string a, ref bool b) { if (m_ResaveCaseDelegate != null) m_ResaveCaseDelegate(a, ref b); }
        public void PopNFSUI() { if (m_PopNFSUIDelegate != null) m_PopNFSUIDelegate(); }
        public void OpenDefaultTmp() { if (m_OpenDefaultTmpDelegate != null) m_OpenDefaultTmpDelegate(); }
        public void ExportExl(string a, Dictionary b) { if (m_ExportExlDelegate != null) m_ExportExlDelegate(a, b); }
        /// <summary>
        /// Both strings are passed by ref, so values a handler writes into them reach the caller;
        /// without a handler they return unchanged.
        /// </summary>
        public void PrintRep(ref string a, ref string b) { if (m_PrintRepDelegate != null) m_PrintRepDelegate(ref a, ref b); }
        public void SaveAsRep(ref string a, ref string b, ref int c) { if (m_SaveAsRepDelegate != null) m_SaveAsRepDelegate(ref a, ref b, ref c); }
        public void ReturnFromPopDate(object a) { if (m_ReturnFromPopDateDelegate != null) m_ReturnFromPopDateDelegate(a); }
        public void ReturnFromTree(object a) { if (m_ReturnFromTreeDelegate != null) m_ReturnFromTreeDelegate(a); }
        /// <summary>
        /// The handler may replace the object a points to, and the caller then sees the new
        /// reference.
        /// </summary>
        public void ReturnFromList(ref object a) { if (m_ReturnFromListDelegate != null) m_ReturnFromListDelegate(ref a); }
        /// <summary>
        /// The handler may assign a different Dictionary to b, and that replacement is visible to
        /// the caller.
        /// </summary>
        public void ImportData(string a, ref Dictionary b) { if (m_ImportDataDelegate != null) m_ImportDataDelegate(a, ref b); }
        public void connClosed() { if (m_connClosedDelegate != null) m_connClosedDelegate(); }
    }
}
