/*
 * Drives DefragWrapper's callback entry points with hand-built unmanaged records and checks both
 * the fields they fill and the order in which the overridable handlers fire. A subclass logs each
 * handler call as one string, so a single list comparison checks every dispatch and its arguments
 * at once. Two further tests check Stop against the wrapper's running flag: once without waiting,
 * and once while a second thread sets the flag after a delay.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Threading;
using HDDObserver.Implementation.DF;
using NUnit.Framework;

namespace CSharpTests
{
    public unsafe class DefragWrapperTests
    {
        /// <summary>
        /// Each override appends one line to Seen, so the test can check which handlers ran, in
        /// what order and with which values.
        /// </summary>
        class RecordingWrapper : DefragWrapper
        {
            public readonly List<string> Seen = new List<string>();
            protected override void OnShowStatus(DefragData data) { Seen.Add("status " + data.Step); }
            /// <summary>
            /// Reads the currentItem field rather than the item argument; the expected entry shows
            /// the file name is already stored in that field when this handler runs.
            /// </summary>
            protected override void OnShowAnalyze(DefragData data, DefragItem item) { Seen.Add("analyze " + data.Step + " " + currentItem); }
            protected override void OnShowDebug(int level, DefragItem item, string message, object[] list) { Seen.Add("debug " + level + " " + message); }
            protected override void OnDrawCluster(ulong clusterStart, ulong clusterEnd, int color) { Seen.Add("draw " + clusterStart + "-" + clusterEnd + " " + color); }
            protected override void OnShowMove(string item, ulong clusters, ulong from, ulong to, ulong fromVcn) { Seen.Add("move " + item + " " + clusters + " " + from + ">" + to); }
        }

        [Test]
        public void CallbacksFillTheFieldsAndReachTheHandlers()
        {
            // The records live in unmanaged memory because the wrapper takes raw pointers; every
            // block is freed in the finally below even when an assertion fails.
            var data = (FragmentationDataStruct*)Marshal.AllocHGlobal(sizeof(FragmentationDataStruct));
            var item = (ItemStruct*)Marshal.AllocHGlobal(sizeof(ItemStruct));
            // StringToHGlobalUni gives a null-terminated UTF-16 buffer, which the wrapper needs in
            // order to read FileName and the debug message as strings.
            var name = Marshal.StringToHGlobalUni("C:\\big.dat");
            var message = Marshal.StringToHGlobalUni("phase two");
            try
            {
                *data = new FragmentationDataStruct { Step = 2, StepsDone = 40, StepsTodo = 100, Clusters = 5000 };
                *item = new ItemStruct { Clusters = 17, FileName = (char*)name };
                var wrapper = new RecordingWrapper();

                wrapper.ShowStatus(data);
                Assert.AreEqual(new[] { 2, 40, 100 }, new[] { wrapper.step, wrapper.stepDone, wrapper.stepTodo });
                Assert.AreEqual(5000u, wrapper.ClustersCount);

                wrapper.ShowAnalyze(data, item);
                Assert.AreEqual("C:\\big.dat", wrapper.currentItem);
                Assert.AreEqual(17, wrapper.fragmentedClusters);

                wrapper.ShowDebug(3, item, (char*)message, null);
                wrapper.DrawCluster(data, 10, 20, 4);
                wrapper.ShowMove(item, 17, 100, 200, 0);

                // The five entries must match the five calls above one for one and in the same
                // order.
                Assert.AreEqual(new[] { "status 2", "analyze 2 C:\\big.dat", "debug 3 phase two", "draw 10-20 4", "move C:\\big.dat 17 100>200" }, wrapper.Seen);
                // The test expects the wrapper to be exposed as DefragWrapper.Instance after these
                // calls.
                Assert.AreSame(wrapper, DefragWrapper.Instance);
            }
            finally
            {
                Marshal.FreeHGlobal((IntPtr)data);
                Marshal.FreeHGlobal((IntPtr)item);
                Marshal.FreeHGlobal(name);
                Marshal.FreeHGlobal(message);
            }
        }

        [Test]
        public void StopRequestsOnlyFromAnIdleFlag()
        {
            var wrapper = new DefragWrapper();
            wrapper.Stop(false);
            // From a fresh wrapper, Stop(false) leaves the flag at 1; once the flag reads 2, a
            // later Stop(false) must leave it at 2.
            Assert.AreEqual(1, *wrapper.running);

            *wrapper.running = 2;
            wrapper.Stop(false);
            Assert.AreEqual(2, *wrapper.running);
        }

        [Test]
        public void StopWithWaitReturnsOnceTheEngineHasStopped()
        {
            var wrapper = new DefragWrapper();
            // The thread sets the flag to 2 after 300 ms, so Stop(true) must block until then for
            // the assertion to hold; Join keeps the thread from outliving the test.
            var engine = new Thread(() => { Thread.Sleep(300); *wrapper.running = 2; });
            engine.Start();
            wrapper.Stop(true);
            Assert.AreEqual(2, *wrapper.running);
            engine.Join();
        }
    }
}
