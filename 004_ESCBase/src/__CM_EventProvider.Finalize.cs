namespace ESCBase
{
    using System.Runtime.InteropServices;

    internal sealed partial class __CM_EventProvider
    {
        /// <summary>
        /// A provider collected without Dispose still unadvises its sinks, so the source stops
        /// calling into handlers that nobody holds any more.
        /// </summary>
        ~__CM_EventProvider()
        {
            this.UnadviseAll();
        }

        /// <summary>
        /// The finalization cleanup, which Dispose runs too (C# calls no Finalize by name).
        /// Unadvises every sink still listed and releases the connection point, under the lock of
        /// the add and remove methods. Both fields are then cleared, as after the last remove.
        /// </summary>
        private void UnadviseAll()
        {
            lock (this)
            {
                if (this.m_ConnectionPoint != null)
                {
                    foreach (__CM_SinkHelper helper in this.m_aEventSinkHelpers)
                    {
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                    }
                    if (Marshal.IsComObject(this.m_ConnectionPoint)) Marshal.ReleaseComObject(this.m_ConnectionPoint);
                    this.m_ConnectionPoint = null;
                    this.m_aEventSinkHelpers = null;
                }
            }
        }
    }
}
