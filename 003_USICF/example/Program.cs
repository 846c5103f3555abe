/*
 * Creates the USIClass in the form's Load handler and attaches its DataReady and ErrorEvent
 * handlers before EnableScanner, so any read that follows already has handlers.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using USICF;

namespace USIExample
{
    // Enables the scanner and lists each read's barcode, name and type, and each error.
    class ScanForm : Form
    {
        readonly ListBox reads = new ListBox { Dock = DockStyle.Fill };
        USIClass usi;

        public ScanForm()
        {
            Text = "USI example";
            ClientSize = new Size(320, 240);
            Controls.Add(reads);
            Load += delegate
            {
                usi = new USIClass(this);
                usi.DataReady += (sender, e) => Show(e.BarcodeData + " (" + e.BarcodeName + ", type " + e.BarcodeType + ")");
                usi.ErrorEvent += (sender, e) => Show("Error " + e.ErrorCode + ": " + e.ErrorInfo);
                Show("EnableScanner: " + usi.EnableScanner(true));
            };
        }

        void Show(string line)
        {
            reads.Items.Add(line);
            // Scrolls so the newest line stays in view.
            reads.TopIndex = reads.Items.Count - 1;
        }

        [STAThread]
        static void Main()
        {
            Application.Run(new ScanForm());
        }
    }
}
