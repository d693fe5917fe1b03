/*
 * Drives the real clipboard through a set, read and clear cycle. The assertions run on a separate
 * STA thread, and any failure is rethrown on the test thread so xUnit reports it.
 */
using System;
using System.Runtime.ExceptionServices;
using System.Threading;
using System.Windows.Forms;
using OperatingSystemDependencies.Interfaces;
using OperatingSystemDependencies.Systems.Real;
using Xunit;
namespace OperatingSystemDependencies.Tests
{
    // Needs a display: test.sh runs the tests inside xvfb-run.
    public class ClipboardTests
    {
        [Fact]
        public void TextRoundTripsAndClearEmptiesIt()
        {
            IClipboard clipboard = new RealOperatingSystem().Clipboard;
            RunOnStaThread(() =>
            {
                // The umlaut and sharp s check that UnicodeText keeps characters beyond ASCII
                // through the round trip.
                clipboard.SetText("Grüße", TextDataFormat.UnicodeText);
                Assert.True(clipboard.ContainsText(TextDataFormat.UnicodeText));
                Assert.Equal("Grüße", clipboard.GetText(TextDataFormat.UnicodeText));

                clipboard.Clear();
                Assert.False(clipboard.ContainsText(TextDataFormat.UnicodeText));
            });
        }

        // Windows Forms refuses clipboard calls from any thread that is not STA.
        private static void RunOnStaThread(Action action)
        {
            // The worker stores its exception here, and it is read only after Join, so the worker
            // has finished writing it.
            Exception error = null;
            var thread = new Thread(() =>
            {
                try { action(); }
                catch (Exception e) { error = e; }
            });
            // Must come before Start, because the apartment state of a running thread cannot be
            // changed.
            thread.SetApartmentState(ApartmentState.STA);
            thread.Start();
            thread.Join();
            if (error != null)
            {
                // Rethrows with the worker's original stack trace, so an Assert that fails inside
                // the action fails the test instead of dying with the worker thread.
                ExceptionDispatchInfo.Capture(error).Throw();
            }
        }
    }
}
