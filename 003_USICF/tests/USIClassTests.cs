/*
 * Drives USIClass from a single UI thread shared by all the tests. Each test opens a form whose
 * Load handler creates the USIClass and hooks every event to Record, which queues a line and marks
 * any event that runs on another thread. Scan appends lines to USI_SCAN_FILE; Next waits up to 5 s
 * for the next queued event, and NoMoreEvents checks that nothing arrives within 0.5 s.
 */
using System;
using System.Collections.Concurrent;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using USICF;
using Xunit;

namespace USICF.Tests
{
    // One thread with its message loop for all the tests: Mono's Windows Forms posts to the
    // first thread that ran one.
    public class UiThread : IDisposable
    {
        public readonly Thread Thread;
        Control invoker;

        public UiThread()
        {
            // The constructor waits on this until the invoker's handle exists, because Invoke
            // cannot be used on a control without one.
            ManualResetEvent ready = new ManualResetEvent(false);
            Thread = new Thread(() =>
            {
                invoker = new Control();
                // Creating the handle on this thread ties invoker.Invoke to this thread's message
                // loop.
                invoker.CreateControl();
                ready.Set();
                // With no form, the loop runs until ExitThread is called on this thread.
                Application.Run();
            });
            // The apartment state must be set before Start.
            Thread.SetApartmentState(ApartmentState.STA);
            Thread.Start();
            ready.WaitOne();
        }

        public T Invoke<T>(Func<T> f)
        {
            // Runs f on the loop thread and waits for its result; an exception thrown in f comes
            // back to the caller, possibly wrapped.
            return (T)invoker.Invoke(f);
        }

        public void Dispose()
        {
            // ExitThread has to run on the loop's own thread, so it is posted there; Join then
            // waits at most 10 s.
            invoker.BeginInvoke(new Action(Application.ExitThread));
            Thread.Join(10000);
        }
    }

    // Each test makes a USIClass on a form shown on the message loop's thread, as a program does;
    // reads are lines appended to USI_SCAN_FILE. The USI stand-in holds one scanner for the
    // process, so the tests share one class and run one at a time.
    public class USIClassTests : IClassFixture<UiThread>, IDisposable
    {
        /// <summary>
        /// GetTempFileName creates this file empty, so the scanner starts with no lines.
        /// </summary>
        readonly string scanFile = Path.GetTempFileName();
        /// <summary>
        /// Only a name is made here; no file is created.
        /// </summary>
        readonly string settingsFile = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
        readonly BlockingCollection<string> events = new BlockingCollection<string>();
        readonly UiThread ui;
        Form form;
        USIClass usi;

        public USIClassTests(UiThread ui)
        {
            this.ui = ui;
            // Set before Open, so both are in place when the USIClass is created.
            Environment.SetEnvironmentVariable("USI_SCAN_FILE", scanFile);
            Environment.SetEnvironmentVariable("USI_SETTINGS_FILE", settingsFile);
            Open();
        }

        public void Dispose()
        {
            if (form.Visible)
                Close();
        }

        void Open()
        {
            // Show raises Load, so usi is assigned before Invoke returns.
            form = ui.Invoke(() =>
            {
                Form f = new Form();
                f.Load += delegate
                {
                    usi = new USIClass(f);
                    usi.DataReady += (s, e) => Record("data " + e.BarcodeData + " " + e.BarcodeName + " " + e.BarcodeType);
                    usi.ImageTrigger += (s, e) => Record("trigger");
                    usi.ImageProgress += (s, e) => Record("progress " + e.Percentage);
                    usi.ImageReady += (s, e) => Record("image");
                    usi.ErrorEvent += (s, e) => Record("error " + e.ErrorCode + " " + e.ErrorInfo);
                };
                f.Show();
                return f;
            });
        }

        void Close()
        {
            ui.Invoke(() =>
            {
                form.Close();
                // The value is returned only because Invoke needs a result.
                return form.Visible;
            });
        }

        void Record(string e)
        {
            // Expected strings carry no prefix, so a handler that ran on another thread makes the
            // comparison fail.
            events.Add(Thread.CurrentThread == ui.Thread ? e : "off the form's thread: " + e);
        }

        void Scan(params string[] lines)
        {
            // Lines are joined with newlines and one is added at the end; Scan("") therefore
            // appends a single empty line.
            File.AppendAllText(scanFile, string.Join("\n", lines) + "\n");
        }

        string Next()
        {
            string e;
            Assert.True(events.TryTake(out e, 5000), "no event came");
            return e;
        }

        void NoMoreEvents()
        {
            string e;
            Assert.False(events.TryTake(out e, 500), "unexpected " + e);
        }

        [Fact]
        public void DataReadyBringsEachBarcodeWithItsSymbologyOnTheFormsThread()
        {
            // A line written before enabling must not be reported: if it were, the second event
            // would repeat the EAN-13 value instead of 49012342.
            Scan("4901234567894");
            Assert.True(usi.EnableScanner(true));
            Scan("4901234567894", "49012342", "012345678905", "A-1 b");
            // Each value maps to a name and type: 13 digits EAN-13 11, 8 digits EAN-8 10, 12
            // digits UPC-A 20, anything else Code 128 4, with spaces kept.
            Assert.Equal("data 4901234567894 EAN-13 11", Next());
            Assert.Equal("data 49012342 EAN-8 10", Next());
            Assert.Equal("data 012345678905 UPC-A 20", Next());
            Assert.Equal("data A-1 b Code 128 4", Next());
            Assert.True(usi.EnableScanner(false));
            Scan("4901234567894");
            NoMoreEvents();
        }

        [Fact]
        public void ImageModeRaisesTriggerProgressAndReadyAndSavesOnlyBitmaps()
        {
            string bitmap = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".bmp");
            // Saving fails while no image has been taken.
            Assert.False(usi.SaveImage(bitmap, 0));
            Assert.True(usi.SetWorkingMode(USIClass.WorkingMode.SWM_IMAGE));
            usi.EnableScanner(true);
            Scan("");
            Assert.Equal("trigger", Next());
            Assert.Equal("progress 25", Next());
            Assert.Equal("progress 50", Next());
            Assert.Equal("progress 75", Next());
            Assert.Equal("progress 100", Next());
            Assert.Equal("image", Next());
            Assert.True(usi.SaveImage(bitmap, 0));
            // "BM" is the signature at the start of a bitmap file; the .jpg and .png saves below
            // both return false.
            Assert.Equal("BM", File.ReadAllText(bitmap).Substring(0, 2));
            Assert.False(usi.SaveImage(bitmap.Replace(".bmp", ".jpg"), 5));
            Assert.False(usi.SaveImage(bitmap.Replace(".bmp", ".png"), 0));
            // Barcode mode is restored so later tests read barcodes.
            Assert.True(usi.SetWorkingMode(USIClass.WorkingMode.SWM_BARCODE));
        }

        [Fact]
        public void ErrorEventReportsAnEmptyTriggerAndAnUnreadableScanFile()
        {
            usi.EnableScanner(true);
            Scan("");
            // An empty line in barcode mode raises error 1; pointing USI_SCAN_FILE at a missing
            // file raises error 2 with no further Scan, so the variable is read while scanning
            // runs.
            Assert.Equal("error 1 No barcode was read", Next());
            Environment.SetEnvironmentVariable("USI_SCAN_FILE", scanFile + ".missing");
            Assert.Equal("error 2 No such file or directory", Next());
            NoMoreEvents();
        }

        [Fact]
        public void AutoScanReadsWithoutEnablingAndSkipsARepeatWithinTheInterval()
        {
            Assert.False(usi.IsAutoScanning);
            // Auto scan reads without EnableScanner, using a 1000 ms repeat interval.
            Assert.True(usi.StartAutoScan(1000));
            Assert.True(usi.IsAutoScanning);
            // The second SAME comes within the interval and is skipped, while OTHER is reported.
            Scan("SAME", "SAME", "OTHER");
            Assert.Equal("data SAME Code 128 4", Next());
            Assert.Equal("data OTHER Code 128 4", Next());
            // After 1100 ms, more than the 1000 ms interval, the same OTHER is reported again.
            Thread.Sleep(1100);
            Scan("OTHER");
            Assert.Equal("data OTHER Code 128 4", Next());
            usi.StopAutoScan();
            Assert.False(usi.IsAutoScanning);
            Scan("AFTER");
            NoMoreEvents();
        }

        [Fact]
        public void ASecondUSIClassThrowsWhileOneIsRegistered()
        {
            // Invoke may wrap the exception, so the base exception is checked for
            // ApplicationException.
            Exception e = Assert.ThrowsAny<Exception>(() => ui.Invoke(() => new USIClass(form)));
            Assert.IsType<ApplicationException>(e.GetBaseException());
            // Open succeeds after Close, so closing the form gives up the registration.
            Close();
            Open();
        }

        [Fact]
        public void SettingsRoundTripThroughAFileAndThroughTheFormsClosing()
        {
            string saved = Path.GetTempFileName();
            Assert.True(usi.SetTerminator(USIClass.TerminatorType.TERMINATOR_LINEFEED));
            Assert.True(usi.SaveSettingsToFile(saved));
            // Reset brings back TERMINATOR_ENTER, and loading the saved file restores LINEFEED; a
            // missing file with true returns false.
            Assert.True(usi.Reset());
            Assert.Equal(USIClass.TerminatorType.TERMINATOR_ENTER, usi.GetTerminator());
            Assert.True(usi.LoadSettingsFromFile(saved));
            Assert.Equal(USIClass.TerminatorType.TERMINATOR_LINEFEED, usi.GetTerminator());
            Assert.False(usi.LoadSettingsFromFile(saved + ".missing", true));

            Assert.True(usi.SetGoodReadEcho(USIClass.EchoMode.GRE_NONE, ""));
            // Reset runs after the form has closed, yet the USIClass made on Open reports LINEFEED
            // and GRE_NONE, the values in place when the form closed.
            Close();
            usi.Reset();
            Open();
            string sound;
            Assert.Equal(USIClass.TerminatorType.TERMINATOR_LINEFEED, usi.GetTerminator());
            Assert.Equal(USIClass.EchoMode.GRE_NONE, usi.GetGoodReadEcho(out sound));
            // Back to defaults, so later tests start from them.
            usi.Reset();
        }

        [Fact]
        public void SettingCallsFollowTheirReturnConventions()
        {
            // 7 is not a TerminatorType, and the call returns false.
            Assert.False(usi.SetTerminator((USIClass.TerminatorType)7));
            Assert.True(usi.SetTerminator(USIClass.TerminatorType.TERMINATOR_ENTERENTER));
            Assert.Equal(USIClass.TerminatorType.TERMINATOR_ENTERENTER, usi.GetTerminator());

            string sound;
            Assert.True(usi.SetGoodReadEcho(USIClass.EchoMode.GRE_PLAYSOUND, "good.wav"));
            Assert.Equal(USIClass.EchoMode.GRE_PLAYSOUND, usi.GetGoodReadEcho(out sound));
            Assert.Equal("good.wav", sound);
            Assert.False(usi.SetGoodReadEcho((USIClass.EchoMode)9, "x.wav"));
            Assert.True(usi.SetHamster(0x12, 3));

            USIClass.BCRCTL control = new USIClass.BCRCTL();
            Assert.True(usi.TohkenGetCurrentSettings(ref control));
            // The changed label count and QR maximum come back on a fresh read, so Apply stores
            // them.
            control.bcrCommon.nLabelNum = 2;
            control.bcrQRCode.nMax = 300;
            Assert.True(usi.TohkenApplySettings(ref control));
            USIClass.BCRCTL back = new USIClass.BCRCTL();
            Assert.True(usi.TohkenGetCurrentSettings(ref back));
            Assert.Equal(2, back.bcrCommon.nLabelNum);
            Assert.Equal(300, back.bcrQRCode.nMax);

            // With EAN-13 off, the EAN-13 line is not reported and the first event is CODE-128;
            // 999 is refused as an unknown symbology.
            Assert.True(usi.ADP_EnableSymbology((int)USIClass.HHPSymbology.SYM_EAN13, false));
            Assert.False(usi.ADP_EnableSymbology(999, false));
            usi.EnableScanner(true);
            Scan("4901234567894", "CODE-128");
            Assert.Equal("data CODE-128 Code 128 4", Next());
            // SYM_ALL with true enables EAN-13 again, so the same number is reported.
            Assert.True(usi.ADP_EnableSymbology((int)USIClass.HHPSymbology.SYM_ALL, true));
            Scan("4901234567894");
            Assert.Equal("data 4901234567894 EAN-13 11", Next());
            usi.Reset();
        }
    }
}
