/*
 * Connects .NET handlers for the sendDBname event to a COM object's connection point. The
 * constructor keeps the object as a connection point container, and the first add looks up the
 * connection point. Each add advises a new sink helper and stores it with its cookie. Each remove
 * unadvises the first matching helper, and emptying the list releases the connection point so a
 * later add starts over. Both paths lock on this instance.
 */
using System;
using System.Runtime.InteropServices;

namespace ESSystem
{
	[ComVisible(false)]
	internal sealed partial class __ESBackUp_EventProvider : __ESBackUp_Event, IDisposable
	{
		private global::System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;

		private global::System.Collections.ArrayList m_aEventSinkHelpers;

		private global::System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;

		private void Init()
		{
			global::System.Runtime.InteropServices.ComTypes.IConnectionPoint ppCP = null;
			// Interface id of the event interface whose connection point is requested.
			Guid riid = new Guid(new byte[16]
			{
				31,
				225,
				228,
				86,
				70,
				139,
				237,
				65,
				176,
				140,
				248,
				106,
				227,
				234,
				169,
				113
			});
			m_ConnectionPointContainer.FindConnectionPoint(ref riid, out ppCP);
			m_ConnectionPoint = ppCP;
			// A new list is made here because the last remove sets it to null.
			m_aEventSinkHelpers = new global::System.Collections.ArrayList();
		}

		public __ESBackUp_EventProvider(object rcw)
		{
			// The cast throws InvalidCastException if the object is not a connection point
			// container.
			m_ConnectionPointContainer = (global::System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)rcw;
		}

		public void add_sendDBname(__ESBackUp_sendDBnameEventHandler handler)
		{
			global::System.Threading.Monitor.Enter(this);
			try
			{
				if (m_ConnectionPoint == null)
				{
					Init();
				}
				__ESBackUp_SinkHelper _ESBackUp_SinkHelper = new __ESBackUp_SinkHelper();
				int pdwCookie = 0;
				// The cookie from Advise is kept so that remove can pass it to Unadvise.
				m_ConnectionPoint.Advise(_ESBackUp_SinkHelper, out pdwCookie);
				_ESBackUp_SinkHelper.m_dwCookie = pdwCookie;
				_ESBackUp_SinkHelper.m_sendDBnameDelegate = handler;
				m_aEventSinkHelpers.Add(_ESBackUp_SinkHelper);
			}
			finally
			{
				global::System.Threading.Monitor.Exit(this);
			}
		}

		public void remove_sendDBname(__ESBackUp_sendDBnameEventHandler handler)
		{
			global::System.Threading.Monitor.Enter(this);
			try
			{
				if (m_aEventSinkHelpers != null)
				{
					int count = m_aEventSinkHelpers.Count;
					// Stops at the first match, so one call removes only one registration of a
					// handler added twice.
					for (int i = 0; i < count; i++)
					{
						__ESBackUp_SinkHelper _ESBackUp_SinkHelper = (__ESBackUp_SinkHelper)m_aEventSinkHelpers[i];
						if (_ESBackUp_SinkHelper.m_sendDBnameDelegate != null && _ESBackUp_SinkHelper.m_sendDBnameDelegate.Equals(handler))
						{
							m_aEventSinkHelpers.RemoveAt(i);
							m_ConnectionPoint.Unadvise(_ESBackUp_SinkHelper.m_dwCookie);
							// The count was taken before RemoveAt, so 1 means the list is now
							// empty.
							if (count == 1)
							{
								Marshal.ReleaseComObject(m_ConnectionPoint);
								m_ConnectionPoint = null;
								m_aEventSinkHelpers = null;
							}
							break;
						}
					}
				}
			}
			finally
			{
				global::System.Threading.Monitor.Exit(this);
			}
		}

		public void Dispose()
		{
			// Only suppresses finalization; advised sinks are left as they are.
			GC.SuppressFinalize(this);
		}
	}
}
