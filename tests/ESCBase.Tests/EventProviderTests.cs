/*
 * Drives __CM_EventProvider against a managed fake event source. The tests show that each handler
 * added becomes its own advised sink, and that ref arguments changed by a handler reach the caller
 * who fired the event. They also show that removing a handler unadvises just one of its sinks, and
 * that Dispose unadvises all the remaining sinks exactly once.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using ESCBase;
using Scripting;
using Xunit;

namespace ESCBase.Tests
{
    // A managed event source: one connection point for the __CM IID, firing to every advised sink.
    internal sealed class FakeSource : IConnectionPointContainer, IConnectionPoint
    {
        /// <summary>
        /// Sinks are keyed by the cookie that Advise hands out; cookies count up from 1 and are
        /// never reused, so tests can check exactly which sinks were unadvised.
        /// </summary>
        public readonly Dictionary<int, __CM> Sinks = new Dictionary<int, __CM>();
        public readonly List<int> Unadvised = new List<int>();
        private int nextCookie = 1;

        public void FindConnectionPoint(ref Guid riid, out IConnectionPoint ppCP)
        {
            // Only this IID has a connection point. Any other IID fails with a COMException, so
            // the six sinks below also show that the provider asks for this IID.
            if (riid != new Guid("858CAAC5-18D8-4213-945B-04A0AB299BB9")) throw new COMException("no connection", unchecked((int)0x80040200));
            ppCP = this;
        }
        public void EnumConnectionPoints(out IEnumConnectionPoints ppEnum) => throw new NotImplementedException();
        public void Advise(object pUnkSink, out int pdwCookie) { pdwCookie = nextCookie++; Sinks.Add(pdwCookie, (__CM)pUnkSink); }
        public void Unadvise(int dwCookie) { Unadvised.Add(dwCookie); Sinks.Remove(dwCookie); }
        public void GetConnectionInterface(out Guid pIID) => throw new NotImplementedException();
        public void GetConnectionPointContainer(out IConnectionPointContainer ppCPC) => throw new NotImplementedException();
        public void EnumConnections(out IEnumConnections ppenum) => throw new NotImplementedException();
    }

    public class EventProviderTests
    {
        /// <summary>
        /// Six handlers give six sinks. Every event is then fired on every sink, and ver ends at 2,
        /// not 7, so a sink runs only the handler it was advised for. Each ref value set inside a
        /// handler, even a replaced Dictionary, reaches the caller's variable.
        /// </summary>
        [Fact]
        public void HandlersReceiveFiredEventsAndRefValuesFlowBack()
        {
            var source = new FakeSource();
            var provider = new __CM_EventProvider(source);
            string opened = null;
            var replacement = new Dictionary();
            provider.add_NewCase(c => opened = c);
            provider.add_ResaveCase((string c, ref bool b) => b = c == "c1");
            provider.add_PrintRep((ref string a, ref string b) => { a += "!"; b = "printer2"; });
            provider.add_SaveAsRep((ref string a, ref string b, ref int n) => { a = "new.xls"; n++; });
            provider.add_ReturnFromList((ref object o) => o = 42);
            provider.add_ImportData((string s, ref Dictionary d) => d = replacement);
            Assert.Equal(6, source.Sinks.Count);

            bool resave = false; string rep = "r", printer = "p", name = "old.xls", dir = "d"; int ver = 1;
            object pick = "x"; var data = new Dictionary();
            foreach (var sink in source.Sinks.Values)
            {
                sink.NewCase("c1");
                sink.ResaveCase("c1", ref resave);
                sink.PrintRep(ref rep, ref printer);
                sink.SaveAsRep(ref name, ref dir, ref ver);
                sink.ReturnFromList(ref pick);
                sink.ImportData("t", ref data);
            }

            Assert.Equal("c1", opened);
            Assert.True(resave);
            Assert.Equal(("r!", "printer2"), (rep, printer));
            Assert.Equal(("new.xls", "d", 2), (name, dir, ver));
            Assert.Equal(42, pick);
            Assert.Same(replacement, data);
        }

        /// <summary>
        /// ha, hb, ha are advised as cookies 1, 2, 3. Removing ha unadvises only cookie 1, so the
        /// second ha still fires and a and b each end at 1. Removing a handler that was never
        /// added, or one already removed, does nothing and does not throw. Once no sink is left, a
        /// new add advises again.
        /// </summary>
        [Fact]
        public void RemoveUnadvisesOnlyThatHandlerAndLastRemoveLetsNextAddReconnect()
        {
            var source = new FakeSource();
            var provider = new __CM_EventProvider(source);
            int a = 0, b = 0;
            __CM_NewCaseEventHandler ha = c => a++, hb = c => b++;
            provider.add_NewCase(ha);
            provider.add_NewCase(hb);
            provider.add_NewCase(ha);

            provider.remove_NewCase(ha);
            provider.remove_connClosed(() => { });
            Assert.Equal(new[] { 1 }, source.Unadvised);
            foreach (var sink in source.Sinks.Values) sink.NewCase("c");
            Assert.Equal((1, 1), (a, b));

            provider.remove_NewCase(hb);
            provider.remove_NewCase(ha);
            Assert.Empty(source.Sinks);
            provider.remove_NewCase(ha);

            provider.add_NewCase(ha);
            Assert.Single(source.Sinks);
        }

        /// <summary>
        /// Dispose unadvises cookies 1 and 2 in the order they were advised. A later remove and a
        /// second Dispose unadvise nothing more, so the count stays at 2.
        /// </summary>
        [Fact]
        public void DisposeUnadvisesEverySinkAndReleasesThePoint()
        {
            var source = new FakeSource();
            var provider = new __CM_EventProvider(source);
            provider.add_NewCase(c => { });
            provider.add_connClosed(() => { });
            provider.Dispose();
            Assert.Equal(new[] { 1, 2 }, source.Unadvised);
            Assert.Empty(source.Sinks);
            provider.remove_connClosed(() => { });
            provider.Dispose();
            Assert.Equal(2, source.Unadvised.Count);
        }
    }
}
