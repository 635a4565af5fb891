/*
 * Registers .NET delegates as listeners on a COM connection point: every event gets an
 * add_/remove_ pair, and all of them share one connection point found on the container given to
 * the constructor. The first add after construction, or after the last helper has been removed,
 * runs Init, which looks the connection point up and starts an empty helper list. Each add advises
 * the source with a new __CM_SinkHelper carrying the delegate and its cookie; each remove finds
 * the first helper whose field for that event equals the given delegate, unadvises its cookie, and
 * releases the connection point when it was the last helper. All add and remove calls serialize on
 * a lock of the provider itself, and Dispose hands cleanup to UnadviseAll.
 */
namespace ESCBase 
{
    using System;
    using System.Collections;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;



    internal sealed partial class __CM_EventProvider : ESCBase.__CM_Event, System.IDisposable
    {
        /// <summary>
        /// Set once by the constructor from the container object; Init queries it for the
        /// connection point every time the shared point has been dropped.
        /// </summary>
        private IConnectionPointContainer m_ConnectionPointContainer;
        /// <summary>
        /// Holds one __CM_SinkHelper per successful add, across every event, in registration order;
        /// null before the first add and again after the last remove, which is how the remove
        /// methods detect that nothing is registered.
        /// </summary>
        private ArrayList m_aEventSinkHelpers;
        /// <summary>
        /// Shared by the helpers of every event; null means Init must run before the next Advise.
        /// The remove methods release it, when it is a COM object, and reset it to null once the
        /// last helper goes.
        /// </summary>
        private IConnectionPoint m_ConnectionPoint;

        /// <summary>
        /// Looks up the connection point for the interface identified by the fixed byte array, then
        /// starts a fresh helper list. It runs only from the add methods, inside the lock, when
        /// m_ConnectionPoint is null, so it never replaces a live point or a list that still holds
        /// registered helpers.
        /// </summary>
        private void Init()
        {
            IConnectionPoint point = null;
            Guid guid = new Guid(new byte[] { 0xc5, 170, 0x8c, 0x85, 0xd8, 0x18, 0x13, 0x42, 0x94, 0x5b, 4, 160, 0xab, 0x29, 0x9b, 0xb9 });
            // If FindConnectionPoint throws, neither field is assigned, so the add that triggered
            // Init fails before anything is advised and the next add tries the lookup again.
            this.m_ConnectionPointContainer.FindConnectionPoint(ref guid, out point);
            this.m_ConnectionPoint = (IConnectionPoint) point;
            // Creating the list here rather than in the constructor ties its lifetime to the
            // connection point: both become non-null together and the remove methods clear them
            // together.
            this.m_aEventSinkHelpers = new ArrayList();
        }


        /// <summary>
        /// Takes the provider lock, creates the shared point on first use, advises the source with
        /// a fresh helper, records the returned cookie and the delegate on it and appends it to the
        /// list. Every call makes its own helper and its own Advise, even for a delegate already
        /// registered, so adding the same delegate twice yields two helpers with two cookies, and
        /// one later remove drops only one of them.
        /// </summary>
        public void add_NewCase(__CM_NewCaseEventHandler NewCaseDelegate)
        {
            // The same lock guards every add and remove, so list edits and the lazy Init cannot
            // interleave across threads.
            lock (this)
            {
                int num;
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                __CM_SinkHelper element = new __CM_SinkHelper();
                // The returned cookie is the only handle Unadvise accepts; if Advise throws, the
                // helper never reaches the list, so no remove will try to unadvise it.
                this.m_ConnectionPoint.Advise(element, out num);
                element.m_dwCookie = num;
                element.m_NewCaseDelegate = NewCaseDelegate;
                this.m_aEventSinkHelpers.Add(element);
            }
        }

        /// <summary>
        /// Removes the first helper whose NewCase delegate equals the argument under delegate
        /// equality (same type, target and method), then unadvises its cookie. A delegate that was
        /// never added, or a null argument, matches nothing and the call does nothing; the same
        /// holds while no helper is registered.
        /// </summary>
        public void remove_NewCase(__CM_NewCaseEventHandler NewCaseDelegate)
        {
            lock (this)
            {
                // Null here means nothing is registered for any event, either before the first add
                // or after the last remove.
                if (this.m_aEventSinkHelpers != null)
                {
                    // Count is read once before the loop and stays correct only until the first
                    // RemoveAt, which is why the loop breaks straight after a removal.
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; i < count; i++)
                    {
                        __CM_SinkHelper helper = (__CM_SinkHelper) this.m_aEventSinkHelpers[i];
                        // Helpers created by other events' add methods leave this field null and
                        // are skipped, so one shared list can hold listeners of every event.
                        // Example: list [h0 for OpenCase, h1 for NewCase d]; remove_NewCase(d)
                        // skips index 0 and removes index 1.
                        if ((helper.m_NewCaseDelegate != null) && helper.m_NewCaseDelegate.Equals(NewCaseDelegate))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            // count still holds the size before RemoveAt, so 1 means the list is
                            // now empty: a single registered helper (count 1) is removed at index
                            // 0, the list drops to zero entries and the shared point is released.
                            // With count 2 the point stays for the remaining helper, whichever
                            // event it belongs to.
                            if (count == 1)
                            {
                                // ReleaseComObject throws ArgumentException for objects that are
                                // not COM objects, hence the IsComObject check; for a COM point it
                                // drops this wrapper's reference to the source's connection point.
                                if (Marshal.IsComObject(this.m_ConnectionPoint)) Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                // Nulling both fields returns the provider to its constructed
                                // state, so the next add of any event runs Init again and gets a
                                // fresh point and list.
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            // Stopping at the first match removes one registration per call and
                            // keeps the loop from reading past the end of the shortened list with
                            // the stale count.
                            break;
                        }
                    }
                }
            }
        }


        /// <summary>
        /// Registers an OpenCase listener by the same steps as add_NewCase but stores the delegate
        /// in the helper's OpenCase field; that field is what remove_OpenCase later matches on,
        /// while the helper's other delegate fields stay null.
        /// </summary>
        public void add_OpenCase(__CM_OpenCaseEventHandler OpenCaseDelegate)
        {
            lock (this)
            {
                int num;
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                __CM_SinkHelper element = new __CM_SinkHelper();
                // The cookie is kept on the helper because Unadvise takes only the cookie, not the
                // sink object.
                this.m_ConnectionPoint.Advise(element, out num);
                element.m_dwCookie = num;
                element.m_OpenCaseDelegate = OpenCaseDelegate;
                this.m_aEventSinkHelpers.Add(element);
            }
        }

        /// <summary>
        /// Removes the first OpenCase helper equal to the argument. Example: list [h0 NewCase, h1
        /// OpenCase d]; the loop skips h0 because its OpenCase field is null, removes h1, and keeps
        /// the point since count was 2.
        /// </summary>
        public void remove_OpenCase(__CM_OpenCaseEventHandler OpenCaseDelegate)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; i < count; i++)
                    {
                        __CM_SinkHelper helper = (__CM_SinkHelper) this.m_aEventSinkHelpers[i];
                        if ((helper.m_OpenCaseDelegate != null) && helper.m_OpenCaseDelegate.Equals(OpenCaseDelegate))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            // The shared point is released only when this removal emptied the
                            // list, even though helpers of every event use it.
                            if (count == 1)
                            {
                                if (Marshal.IsComObject(this.m_ConnectionPoint)) Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
        }


        /// <summary>
        /// Adds a dealWi listener through the shared connection point; if this is the first
        /// registration since construction or since the list was emptied, Init runs first and may
        /// throw, leaving nothing registered.
        /// </summary>
        public void add_dealWi(__CM_dealWiEventHandler dealWiDelegate)
        {
            lock (this)
            {
                int num;
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                __CM_SinkHelper element = new __CM_SinkHelper();
                this.m_ConnectionPoint.Advise(element, out num);
                element.m_dwCookie = num;
                element.m_dealWiDelegate = dealWiDelegate;
                this.m_aEventSinkHelpers.Add(element);
            }
        }

        /// <summary>
        /// Unregisters one dealWi helper per call; a delegate added twice needs two calls, since
        /// each call stops at the first matching helper.
        /// </summary>
        public void remove_dealWi(__CM_dealWiEventHandler dealWiDelegate)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; i < count; i++)
                    {
                        __CM_SinkHelper helper = (__CM_SinkHelper) this.m_aEventSinkHelpers[i];
                        if ((helper.m_dealWiDelegate != null) && helper.m_dealWiDelegate.Equals(dealWiDelegate))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (count == 1)
                            {
                                if (Marshal.IsComObject(this.m_ConnectionPoint)) Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
        }


        /// <summary>
        /// Same registration path as the other add methods, keyed on the openWi field: the delegate
        /// is stored after Advise has returned the cookie, and the helper joins the list shared by
        /// all events.
        /// </summary>
        public void add_openWi(__CM_openWiEventHandler openWiDelegate)
        {
            lock (this)
            {
                int num;
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                __CM_SinkHelper element = new __CM_SinkHelper();
                this.m_ConnectionPoint.Advise(element, out num);
                element.m_dwCookie = num;
                element.m_openWiDelegate = openWiDelegate;
                this.m_aEventSinkHelpers.Add(element);
            }
        }

        /// <summary>
        /// Matches only helpers whose openWi field is set and equal to the argument; helpers
        /// registered through other add methods have a null openWi field and are passed over.
        /// </summary>
        public void remove_openWi(__CM_openWiEventHandler openWiDelegate)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; i < count; i++)
                    {
                        __CM_SinkHelper helper = (__CM_SinkHelper) this.m_aEventSinkHelpers[i];
                        if ((helper.m_openWiDelegate != null) && helper.m_openWiDelegate.Equals(openWiDelegate))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (count == 1)
                            {
                                if (Marshal.IsComObject(this.m_ConnectionPoint)) Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
        }


        /// <summary>
        /// Each call opens a new Advise connection on the source, so the shared list grows by one
        /// helper for every successful add of any event.
        /// </summary>
        public void add_OpenTmp(__CM_OpenTmpEventHandler OpenTmpDelegate)
        {
            lock (this)
            {
                int num;
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                __CM_SinkHelper element = new __CM_SinkHelper();
                this.m_ConnectionPoint.Advise(element, out num);
                element.m_dwCookie = num;
                element.m_OpenTmpDelegate = OpenTmpDelegate;
                this.m_aEventSinkHelpers.Add(element);
            }
        }

        /// <summary>
        /// When the list held only this helper, removing it releases and clears the shared point,
        /// so the next add of any event starts over with Init.
        /// </summary>
        public void remove_OpenTmp(__CM_OpenTmpEventHandler OpenTmpDelegate)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; i < count; i++)
                    {
                        __CM_SinkHelper helper = (__CM_SinkHelper) this.m_aEventSinkHelpers[i];
                        if ((helper.m_OpenTmpDelegate != null) && helper.m_OpenTmpDelegate.Equals(OpenTmpDelegate))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (count == 1)
                            {
                                if (Marshal.IsComObject(this.m_ConnectionPoint)) Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
        }


        /// <summary>
        /// Registers a NewTmp listener; the lazy null check sits inside the lock so two threads
        /// adding at once cannot both run Init and overwrite each other's list.
        /// </summary>
        public void add_NewTmp(__CM_NewTmpEventHandler NewTmpDelegate)
        {
            lock (this)
            {
                int num;
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                __CM_SinkHelper element = new __CM_SinkHelper();
                this.m_ConnectionPoint.Advise(element, out num);
                element.m_dwCookie = num;
                element.m_NewTmpDelegate = NewTmpDelegate;
                this.m_aEventSinkHelpers.Add(element);
            }
        }

        /// <summary>
        /// With no helpers registered the null list check skips the loop, so removing before any
        /// add does nothing.
        /// </summary>
        public void remove_NewTmp(__CM_NewTmpEventHandler NewTmpDelegate)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; i < count; i++)
                    {
                        __CM_SinkHelper helper = (__CM_SinkHelper) this.m_aEventSinkHelpers[i];
                        if ((helper.m_NewTmpDelegate != null) && helper.m_NewTmpDelegate.Equals(NewTmpDelegate))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (count == 1)
                            {
                                if (Marshal.IsComObject(this.m_ConnectionPoint)) Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
        }


        /// <summary>
        /// Stores the NewTmp-style pattern for ResaveCase: the delegate sits on its own helper, and
        /// the helper object, not the delegate, is what Advise hands to the source as the sink.
        /// </summary>
        public void add_ResaveCase(__CM_ResaveCaseEventHandler ResaveCaseDelegate)
        {
            lock (this)
            {
                int num;
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                __CM_SinkHelper element = new __CM_SinkHelper();
                this.m_ConnectionPoint.Advise(element, out num);
                element.m_dwCookie = num;
                element.m_ResaveCaseDelegate = ResaveCaseDelegate;
                this.m_aEventSinkHelpers.Add(element);
            }
        }

        /// <summary>
        /// Example: two ResaveCase registrations of d give [h0 d, h1 d]; one call removes h0 and
        /// unadvises its cookie, while h1 stays advised until a second call removes it.
        /// </summary>
        public void remove_ResaveCase(__CM_ResaveCaseEventHandler ResaveCaseDelegate)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; i < count; i++)
                    {
                        __CM_SinkHelper helper = (__CM_SinkHelper) this.m_aEventSinkHelpers[i];
                        if ((helper.m_ResaveCaseDelegate != null) && helper.m_ResaveCaseDelegate.Equals(ResaveCaseDelegate))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (count == 1)
                            {
                                if (Marshal.IsComObject(this.m_ConnectionPoint)) Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
        }


        /// <summary>
        /// Adds a PopNFSUI listener; helpers are appended, so the list keeps registration order and
        /// removal always finds the earliest matching one.
        /// </summary>
        public void add_PopNFSUI(__CM_PopNFSUIEventHandler PopNFSUIDelegate)
        {
            lock (this)
            {
                int num;
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                __CM_SinkHelper element = new __CM_SinkHelper();
                this.m_ConnectionPoint.Advise(element, out num);
                element.m_dwCookie = num;
                element.m_PopNFSUIDelegate = PopNFSUIDelegate;
                this.m_aEventSinkHelpers.Add(element);
            }
        }

        /// <summary>
        /// Scans from index 0 up to the pre-removal count and stops at the first PopNFSUI match;
        /// the shared point is released only if that match was the sole helper.
        /// </summary>
        public void remove_PopNFSUI(__CM_PopNFSUIEventHandler PopNFSUIDelegate)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; i < count; i++)
                    {
                        __CM_SinkHelper helper = (__CM_SinkHelper) this.m_aEventSinkHelpers[i];
                        if ((helper.m_PopNFSUIDelegate != null) && helper.m_PopNFSUIDelegate.Equals(PopNFSUIDelegate))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (count == 1)
                            {
                                if (Marshal.IsComObject(this.m_ConnectionPoint)) Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
        }


        /// <summary>
        /// Registers an OpenDefaultTmp listener; if Advise throws after Init has run, the point and
        /// an empty list remain, so a later add reuses them instead of looking the point up again.
        /// </summary>
        public void add_OpenDefaultTmp(__CM_OpenDefaultTmpEventHandler OpenDefaultTmpDelegate)
        {
            lock (this)
            {
                int num;
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                __CM_SinkHelper element = new __CM_SinkHelper();
                this.m_ConnectionPoint.Advise(element, out num);
                element.m_dwCookie = num;
                element.m_OpenDefaultTmpDelegate = OpenDefaultTmpDelegate;
                this.m_aEventSinkHelpers.Add(element);
            }
        }

        /// <summary>
        /// Delegate equality decides the match, so a new delegate built from the same target and
        /// method as the registered one removes it too.
        /// </summary>
        public void remove_OpenDefaultTmp(__CM_OpenDefaultTmpEventHandler OpenDefaultTmpDelegate)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; i < count; i++)
                    {
                        __CM_SinkHelper helper = (__CM_SinkHelper) this.m_aEventSinkHelpers[i];
                        if ((helper.m_OpenDefaultTmpDelegate != null) && helper.m_OpenDefaultTmpDelegate.Equals(OpenDefaultTmpDelegate))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (count == 1)
                            {
                                if (Marshal.IsComObject(this.m_ConnectionPoint)) Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
        }


        /// <summary>
        /// The cookie saved on the ExportExl helper is what lets remove_ExportExl end exactly this
        /// connection and no other.
        /// </summary>
        public void add_ExportExl(__CM_ExportExlEventHandler ExportExlDelegate)
        {
            lock (this)
            {
                int num;
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                __CM_SinkHelper element = new __CM_SinkHelper();
                this.m_ConnectionPoint.Advise(element, out num);
                element.m_dwCookie = num;
                element.m_ExportExlDelegate = ExportExlDelegate;
                this.m_aEventSinkHelpers.Add(element);
            }
        }

        /// <summary>
        /// Takes the matching ExportExl helper out of the list before Unadvise, then breaks,
        /// because RemoveAt shifts later entries down by one and count no longer matches the list.
        /// </summary>
        public void remove_ExportExl(__CM_ExportExlEventHandler ExportExlDelegate)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; i < count; i++)
                    {
                        __CM_SinkHelper helper = (__CM_SinkHelper) this.m_aEventSinkHelpers[i];
                        if ((helper.m_ExportExlDelegate != null) && helper.m_ExportExlDelegate.Equals(ExportExlDelegate))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (count == 1)
                            {
                                if (Marshal.IsComObject(this.m_ConnectionPoint)) Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
        }


        /// <summary>
        /// Registers a PrintRep listener; the helper's other event fields stay null, which lets
        /// each remove method tell helpers apart within the one list.
        /// </summary>
        public void add_PrintRep(__CM_PrintRepEventHandler PrintRepDelegate)
        {
            lock (this)
            {
                int num;
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                __CM_SinkHelper element = new __CM_SinkHelper();
                this.m_ConnectionPoint.Advise(element, out num);
                element.m_dwCookie = num;
                element.m_PrintRepDelegate = PrintRepDelegate;
                this.m_aEventSinkHelpers.Add(element);
            }
        }

        /// <summary>
        /// Only the removal that empties the list releases the shared point; removing a PrintRep
        /// helper while helpers for other events remain leaves their connections in place.
        /// </summary>
        public void remove_PrintRep(__CM_PrintRepEventHandler PrintRepDelegate)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; i < count; i++)
                    {
                        __CM_SinkHelper helper = (__CM_SinkHelper) this.m_aEventSinkHelpers[i];
                        if ((helper.m_PrintRepDelegate != null) && helper.m_PrintRepDelegate.Equals(PrintRepDelegate))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (count == 1)
                            {
                                if (Marshal.IsComObject(this.m_ConnectionPoint)) Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
        }


        /// <summary>
        /// Adds a SaveAsRep listener; adds of every event go through the same connection point, so
        /// one Init serves them all until the list empties.
        /// </summary>
        public void add_SaveAsRep(__CM_SaveAsRepEventHandler SaveAsRepDelegate)
        {
            lock (this)
            {
                int num;
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                __CM_SinkHelper element = new __CM_SinkHelper();
                this.m_ConnectionPoint.Advise(element, out num);
                element.m_dwCookie = num;
                element.m_SaveAsRepDelegate = SaveAsRepDelegate;
                this.m_aEventSinkHelpers.Add(element);
            }
        }

        /// <summary>
        /// Does nothing when the argument was never added as a SaveAsRep handler or when no helpers
        /// exist; otherwise exactly one helper is removed and unadvised.
        /// </summary>
        public void remove_SaveAsRep(__CM_SaveAsRepEventHandler SaveAsRepDelegate)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; i < count; i++)
                    {
                        __CM_SinkHelper helper = (__CM_SinkHelper) this.m_aEventSinkHelpers[i];
                        if ((helper.m_SaveAsRepDelegate != null) && helper.m_SaveAsRepDelegate.Equals(SaveAsRepDelegate))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (count == 1)
                            {
                                if (Marshal.IsComObject(this.m_ConnectionPoint)) Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
        }


        /// <summary>
        /// Registers a ReturnFromPopDate listener under the same lock as every other add and
        /// remove, so list updates stay consistent when called from several threads.
        /// </summary>
        public void add_ReturnFromPopDate(__CM_ReturnFromPopDateEventHandler ReturnFromPopDateDelegate)
        {
            lock (this)
            {
                int num;
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                __CM_SinkHelper element = new __CM_SinkHelper();
                this.m_ConnectionPoint.Advise(element, out num);
                element.m_dwCookie = num;
                element.m_ReturnFromPopDateDelegate = ReturnFromPopDateDelegate;
                this.m_aEventSinkHelpers.Add(element);
            }
        }

        /// <summary>
        /// Example: list [h0 ReturnFromPopDate d] only; count is 1, h0 is removed and unadvised,
        /// the point is released if it is a COM object, and both fields return to null.
        /// </summary>
        public void remove_ReturnFromPopDate(__CM_ReturnFromPopDateEventHandler ReturnFromPopDateDelegate)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; i < count; i++)
                    {
                        __CM_SinkHelper helper = (__CM_SinkHelper) this.m_aEventSinkHelpers[i];
                        if ((helper.m_ReturnFromPopDateDelegate != null) && helper.m_ReturnFromPopDateDelegate.Equals(ReturnFromPopDateDelegate))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (count == 1)
                            {
                                if (Marshal.IsComObject(this.m_ConnectionPoint)) Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
        }


        /// <summary>
        /// Registers a ReturnFromTree listener; a null container passed to the constructor makes
        /// the first add of any event, this one included, fail inside Init when it calls
        /// FindConnectionPoint on the null field.
        /// </summary>
        public void add_ReturnFromTree(__CM_ReturnFromTreeEventHandler ReturnFromTreeDelegate)
        {
            lock (this)
            {
                int num;
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                __CM_SinkHelper element = new __CM_SinkHelper();
                this.m_ConnectionPoint.Advise(element, out num);
                element.m_dwCookie = num;
                element.m_ReturnFromTreeDelegate = ReturnFromTreeDelegate;
                this.m_aEventSinkHelpers.Add(element);
            }
        }

        /// <summary>
        /// The null check on the helper's ReturnFromTree field comes before Equals, so helpers of
        /// other events, whose field is null, are passed over without a null dereference.
        /// </summary>
        public void remove_ReturnFromTree(__CM_ReturnFromTreeEventHandler ReturnFromTreeDelegate)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; i < count; i++)
                    {
                        __CM_SinkHelper helper = (__CM_SinkHelper) this.m_aEventSinkHelpers[i];
                        if ((helper.m_ReturnFromTreeDelegate != null) && helper.m_ReturnFromTreeDelegate.Equals(ReturnFromTreeDelegate))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (count == 1)
                            {
                                if (Marshal.IsComObject(this.m_ConnectionPoint)) Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
        }


        /// <summary>
        /// Adds a ReturnFromList listener; each registration is a separate Advise, so the source
        /// holds one sink per helper in the list.
        /// </summary>
        public void add_ReturnFromList(__CM_ReturnFromListEventHandler ReturnFromListDelegate)
        {
            lock (this)
            {
                int num;
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                __CM_SinkHelper element = new __CM_SinkHelper();
                this.m_ConnectionPoint.Advise(element, out num);
                element.m_dwCookie = num;
                element.m_ReturnFromListDelegate = ReturnFromListDelegate;
                this.m_aEventSinkHelpers.Add(element);
            }
        }

        /// <summary>
        /// Leaves the list and the point unchanged when no ReturnFromList helper matches; when one
        /// does, it is removed, unadvised and, if it was the last helper, the point is released.
        /// </summary>
        public void remove_ReturnFromList(__CM_ReturnFromListEventHandler ReturnFromListDelegate)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; i < count; i++)
                    {
                        __CM_SinkHelper helper = (__CM_SinkHelper) this.m_aEventSinkHelpers[i];
                        if ((helper.m_ReturnFromListDelegate != null) && helper.m_ReturnFromListDelegate.Equals(ReturnFromListDelegate))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (count == 1)
                            {
                                if (Marshal.IsComObject(this.m_ConnectionPoint)) Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
        }


        /// <summary>
        /// Registers an ImportData listener; the cookie stored on the helper is whatever Advise
        /// returns, and this class uses it only to pass back to Unadvise.
        /// </summary>
        public void add_ImportData(__CM_ImportDataEventHandler ImportDataDelegate)
        {
            lock (this)
            {
                int num;
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                __CM_SinkHelper element = new __CM_SinkHelper();
                this.m_ConnectionPoint.Advise(element, out num);
                element.m_dwCookie = num;
                element.m_ImportDataDelegate = ImportDataDelegate;
                this.m_aEventSinkHelpers.Add(element);
            }
        }

        /// <summary>
        /// Follows the same scan, remove, unadvise and break order as the other remove methods; the
        /// break is required because the loop bound was captured before the list shrank.
        /// </summary>
        public void remove_ImportData(__CM_ImportDataEventHandler ImportDataDelegate)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; i < count; i++)
                    {
                        __CM_SinkHelper helper = (__CM_SinkHelper) this.m_aEventSinkHelpers[i];
                        if ((helper.m_ImportDataDelegate != null) && helper.m_ImportDataDelegate.Equals(ImportDataDelegate))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (count == 1)
                            {
                                if (Marshal.IsComObject(this.m_ConnectionPoint)) Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
        }


        /// <summary>
        /// Registers a connClosed listener; like the others, it triggers Init whenever no point is
        /// held, which happens both on first use and after the last remove cleared it.
        /// </summary>
        public void add_connClosed(__CM_connClosedEventHandler connClosedDelegate)
        {
            lock (this)
            {
                int num;
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                __CM_SinkHelper element = new __CM_SinkHelper();
                this.m_ConnectionPoint.Advise(element, out num);
                element.m_dwCookie = num;
                element.m_connClosedDelegate = connClosedDelegate;
                this.m_aEventSinkHelpers.Add(element);
            }
        }

        /// <summary>
        /// Removes one connClosed helper; if it was the only helper of any kind, the connection
        /// point wrapper is released and the provider needs a fresh Init before its next add.
        /// </summary>
        public void remove_connClosed(__CM_connClosedEventHandler connClosedDelegate)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; i < count; i++)
                    {
                        __CM_SinkHelper helper = (__CM_SinkHelper) this.m_aEventSinkHelpers[i];
                        if ((helper.m_connClosedDelegate != null) && helper.m_connClosedDelegate.Equals(connClosedDelegate))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (count == 1)
                            {
                                if (Marshal.IsComObject(this.m_ConnectionPoint)) Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
        }



        /// <summary>
        /// Only stores the container; no lookup or Advise happens until the first add, so
        /// construction succeeds even if the container lacks the expected connection point. The
        /// cast throws InvalidCastException when the object does not implement
        /// IConnectionPointContainer, while a null container passes the cast and fails later in
        /// Init.
        /// </summary>
        public __CM_EventProvider(object container)
        {
            this.m_ConnectionPointContainer = (IConnectionPointContainer) container;
        }


        /// <summary>
        /// Leaves cleanup of the registered helpers to UnadviseAll, then tells the runtime not to
        /// call any finalizer for this object.
        /// </summary>
        public void Dispose()
        {
            this.UnadviseAll();
            GC.SuppressFinalize(this);
        }
    }
}
