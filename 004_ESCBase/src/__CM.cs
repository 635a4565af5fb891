/*
 * Declares a dispatch-only COM source interface with a fixed IID, one delegate type for each of
 * its methods, and an event interface that pairs an add_ and a remove_ method for every one of
 * those delegates. The three parts line up by name: the method X on __CM, the delegate
 * __CM_XEventHandler, and the methods add_X and remove_X on __CM_Event.
 */
namespace ESCBase
{
    using System.Runtime.InteropServices;
    using Scripting;

    // The source interface, its event interface and handler delegates that __CM_SinkHelper and
    // __CM_EventProvider use; no file of the part held them. Signatures follow __CM_SinkHelper.
    // The IID is the one __CM_EventProvider.Init looks up.
    [Guid("858CAAC5-18D8-4213-945B-04A0AB299BB9"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface __CM
    {
        void NewCase(string a);
        void OpenCase(string a, bool b);
        void dealWi(string a, string b);
        void openWi(string a, string b);
        void OpenTmp();
        void NewTmp();
        /// <summary>
        /// b is passed by reference, so a handler can set it and the caller sees the new value
        /// after the call returns.
        /// </summary>
        void ResaveCase(string a, ref bool b);
        void PopNFSUI();
        void OpenDefaultTmp();
        /// <summary>
        /// Dictionary is the Scripting dictionary from the using at the top. It is passed by value
        /// here, while ImportData takes it by ref so that a handler may replace it.
        /// </summary>
        void ExportExl(string a, Dictionary b);
        /// <summary>
        /// Both strings are ref, and in SaveAsRep all three arguments are ref, so a handler can
        /// rewrite any of them for the caller.
        /// </summary>
        void PrintRep(ref string a, ref string b);
        void SaveAsRep(ref string a, ref string b, ref int c);
        void ReturnFromPopDate(object a);
        void ReturnFromTree(object a);
        /// <summary>
        /// Unlike ReturnFromPopDate and ReturnFromTree, this object argument is ref and can be
        /// swapped by the handler.
        /// </summary>
        void ReturnFromList(ref object a);
        void ImportData(string a, ref Dictionary b);
        void connClosed();
    }

    /// <summary>
    /// Each delegate repeats the parameter list of the __CM method with the same name, including
    /// every ref modifier. Changing one side without the other breaks the match between a method
    /// and its handler type.
    /// </summary>
    public delegate void __CM_NewCaseEventHandler(string a);
    public delegate void __CM_OpenCaseEventHandler(string a, bool b);
    public delegate void __CM_dealWiEventHandler(string a, string b);
    public delegate void __CM_openWiEventHandler(string a, string b);
    public delegate void __CM_OpenTmpEventHandler();
    public delegate void __CM_NewTmpEventHandler();
    public delegate void __CM_ResaveCaseEventHandler(string a, ref bool b);
    public delegate void __CM_PopNFSUIEventHandler();
    public delegate void __CM_OpenDefaultTmpEventHandler();
    public delegate void __CM_ExportExlEventHandler(string a, Dictionary b);
    public delegate void __CM_PrintRepEventHandler(ref string a, ref string b);
    public delegate void __CM_SaveAsRepEventHandler(ref string a, ref string b, ref int c);
    public delegate void __CM_ReturnFromPopDateEventHandler(object a);
    public delegate void __CM_ReturnFromTreeEventHandler(object a);
    public delegate void __CM_ReturnFromListEventHandler(ref object a);
    public delegate void __CM_ImportDataEventHandler(string a, ref Dictionary b);
    public delegate void __CM_connClosedEventHandler();

    // Plain add_/remove_ methods, as __CM_EventProvider writes them (C# events there would not compile).
    public interface __CM_Event
    {
        /// <summary>
        /// Each event has a pair of methods named after its __CM method, and both methods of a pair
        /// take the same delegate type.
        /// </summary>
        void add_NewCase(__CM_NewCaseEventHandler h);
        void remove_NewCase(__CM_NewCaseEventHandler h);
        void add_OpenCase(__CM_OpenCaseEventHandler h);
        void remove_OpenCase(__CM_OpenCaseEventHandler h);
        void add_dealWi(__CM_dealWiEventHandler h);
        void remove_dealWi(__CM_dealWiEventHandler h);
        void add_openWi(__CM_openWiEventHandler h);
        void remove_openWi(__CM_openWiEventHandler h);
        void add_OpenTmp(__CM_OpenTmpEventHandler h);
        void remove_OpenTmp(__CM_OpenTmpEventHandler h);
        void add_NewTmp(__CM_NewTmpEventHandler h);
        void remove_NewTmp(__CM_NewTmpEventHandler h);
        void add_ResaveCase(__CM_ResaveCaseEventHandler h);
        void remove_ResaveCase(__CM_ResaveCaseEventHandler h);
        void add_PopNFSUI(__CM_PopNFSUIEventHandler h);
        void remove_PopNFSUI(__CM_PopNFSUIEventHandler h);
        void add_OpenDefaultTmp(__CM_OpenDefaultTmpEventHandler h);
        void remove_OpenDefaultTmp(__CM_OpenDefaultTmpEventHandler h);
        void add_ExportExl(__CM_ExportExlEventHandler h);
        void remove_ExportExl(__CM_ExportExlEventHandler h);
        void add_PrintRep(__CM_PrintRepEventHandler h);
        void remove_PrintRep(__CM_PrintRepEventHandler h);
        void add_SaveAsRep(__CM_SaveAsRepEventHandler h);
        void remove_SaveAsRep(__CM_SaveAsRepEventHandler h);
        void add_ReturnFromPopDate(__CM_ReturnFromPopDateEventHandler h);
        void remove_ReturnFromPopDate(__CM_ReturnFromPopDateEventHandler h);
        void add_ReturnFromTree(__CM_ReturnFromTreeEventHandler h);
        void remove_ReturnFromTree(__CM_ReturnFromTreeEventHandler h);
        void add_ReturnFromList(__CM_ReturnFromListEventHandler h);
        void remove_ReturnFromList(__CM_ReturnFromListEventHandler h);
        void add_ImportData(__CM_ImportDataEventHandler h);
        void remove_ImportData(__CM_ImportDataEventHandler h);
        /// <summary>
        /// connClosed carries no arguments, like OpenTmp, NewTmp, PopNFSUI and OpenDefaultTmp.
        /// </summary>
        void add_connClosed(__CM_connClosedEventHandler h);
        void remove_connClosed(__CM_connClosedEventHandler h);
    }
}
