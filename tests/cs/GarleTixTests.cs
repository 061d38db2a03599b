/*
 * Exercises the finger capture screens from end to end. Each test first registers FormDriver
 * handlers, keyed by caption or by a predicate over the shown form, and then calls Display. While
 * the screen is up, the handlers click through it and record what they saw into locals, which the
 * asserts read after Display returns. clsGarleTix is driven through its clsIFImportUI base with
 * NewImport's settings, and frmFingerImportNew is built directly with the same values. Saves are
 * checked by first enrolling a marker print through the remote service, then reading back the blob
 * stored under the next O_ID.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using GarleTix;
using MUGPDAIFImportUI;
using Xunit;

namespace Tests
{
    /// <summary>MC75 finger capture (GarleTix): clsGarleTix over frmFingerImport, and frmFingerImportNew.</summary>
    public class GarleTixTests : IDisposable
    {
        /// <summary>
        /// Loopback endpoint shared by NewImport, EnrollMarker, Stored and the new-screen tests, so
        /// the marker and the saved print land on the same server.
        /// </summary>
        private const string URL = "http://127.0.0.1:18080/MUGRemoteServer/MUGRemoteService.asmx";
        private static readonly string BIN = Path.GetDirectoryName(typeof(clsGarleTix).Assembly.Location);

        /// <summary>
        /// Called directly after DeInit. fnInit returning 0 shows the reader was released, and
        /// fnDeInit then frees it again for later tests.
        /// </summary>
        [DllImport("GarleTixLl.dll")]
        private static extern int fnInit(IntPtr refHandle, ref ushort lImageWidth, ref ushort lImageHeight);
        [DllImport("GarleTixLl.dll")]
        private static extern int fnDeInit();

        /// <summary>
        /// xUnit builds a new instance per test and disposes it afterwards, so FormDriver.Reset
        /// runs after every test, whether it passed or failed.
        /// </summary>
        public void Dispose()
        {
            FormDriver.Reset();
        }

        /// <summary>A capture screen (the status popup has the same caption).</summary>
        private static bool Screen(Form f)
        {
            // Visible is required so that a handler never acts on a screen that is built but not
            // yet shown, or one that is already hidden.
            return f.Visible && (f is frmFingerImport || f is frmFingerImportNew);
        }

        private static bool Captured(Form f)
        {
            // A print counts as captured only when the captured label is shown and OK is enabled.
            // The quality and no-print tests rely on this never becoming true.
            return Screen(f) && FormDriver.Find<Label>(f, "lblCaptured").Visible && FormDriver.Find<Button>(f, "btnOK").Enabled;
        }

        private static clsIFImportUI NewImport(bool bReturnBytes)
        {
            // Site, user and D_ID/R_ID match EnrollMarker and Stored, so a saved print can be read
            // back under the same site and user.
            clsIFImportUI oImport = new clsGarleTix();
            oImport.ReturnImageByteArrayToCaller = bReturnBytes;
            oImport.CommURL = URL;
            oImport.Site = "HQ";
            oImport.UserName = "officer";
            oImport.D_ID = "2";
            oImport.R_ID = "2";
            return oImport;
        }

        /// <summary>Enrolls a marker print straight through the service; gives its O_ID.</summary>
        private static int EnrollMarker()
        {
            // Enrolls through HandleRequest without any screen. A return of 0 is success, and the
            // ref array comes back with the new O_ID in its first element.
            var oService = new MUGPDACommXML.MUGRemoteServer.MUGRemoteService { Url = URL };
            object[] oArgs = { "HQ", "", "officer", "", "", "2", "", "", "2", "", "", "RI", "bmp", new byte[] { 1 } };
            string sError = "";
            Assert.Equal(0, oService.HandleRequest(1, "Image", "EnrollFingerprint", ref oArgs, ref sError));
            return Convert.ToInt32(oArgs[0]);
        }

        /// <summary>The bytes the server holds under O_ID, or null.</summary>
        private static byte[] Stored(int iO_ID)
        {
            var oComm = new MUGPDACommXML.clsMUGPDACommXML { CommURL = URL };
            byte[] bBlob = null;
            bool bFound = false;
            // RetrieveFullBlob returns 0 on success. Any other code gives null, so a missing print
            // fails the byte comparison rather than throwing here.
            return oComm.RetrieveFullBlob("HQ", "officer", iO_ID.ToString(), ref bFound, ref bBlob) == 0 ? bBlob : null;
        }

        [Fact]
        public void CaptureReturnsTheCompressedPrintAndTheFingerChosenThroughTheLink()
        {
            // Starts true, so the later assert fails unless the handler ran and saw the score
            // label hidden.
            bool bScoreShown = true;
            FormDriver.WhenShown(Captured, f =>
            {
                bScoreShown = FormDriver.Find<Label>(f, "lblScore").Visible;
                // Clicking the finger link opens the Select Finger dialog handled next.
                // FormDriver.Click is used because a LinkLabel has no PerformClick.
                FormDriver.Click(FormDriver.Find<LinkLabel>(f, "txtFinger"));
            });
            FormDriver.WhenShown("Select Finger", f =>
            {
                FormDriver.Click(FormDriver.Find<Button>(f, "btnLeftHand"));
                // Left hand, then the left-middle picture: the link then reads Left Middle and
                // Finger returns LM, as asserted below.
                FormDriver.Click(FormDriver.Find<PictureBox>(f, "pbLM"));
                FormDriver.Find<Button>(f, "btnOK").PerformClick();
            });
            // Waits for the link text to change, so OK is pressed only after the chosen finger
            // shows on the screen.
            FormDriver.WhenShown(f => Captured(f) && FormDriver.Find<LinkLabel>(f, "txtFinger").Text == "Left Middle",
                                 f => FormDriver.Find<Button>(f, "btnOK").PerformClick());
            clsIFImportUI oImport = NewImport(true);
            Assert.True(oImport.Display());
            Assert.False(bScoreShown);
            Assert.Equal("LM", oImport.Finger);
            Assert.Equal(clsIFImportUI.MUGPDAImageType.MUGPDAImageType_BMP, oImport.ImageType);
            // ReturnImageByteArrayToCaller is true, so the compressed bytes come back to the
            // caller and must equal the reference .cmp file byte for byte.
            Assert.Equal(File.ReadAllBytes(Path.Combine(BIN, "RENSAFENFinger.bmp.cmp")), oImport.ImageByteArray);
            oImport.DeInit();
        }

        [Fact]
        public void SaveEnrollsThePrintOnTheServerThenOKCloses()
        {
            string sSavedText = "";
            // OK reads Save until the print is enrolled and OK afterwards. The two handlers split
            // on that text, pressing once to save and once to close.
            FormDriver.WhenShown(f => Captured(f) && FormDriver.Find<Button>(f, "btnOK").Text == "Save",
                                 f => FormDriver.Find<Button>(f, "btnOK").PerformClick());
            FormDriver.WhenShown(f => Captured(f) && FormDriver.Find<Button>(f, "btnOK").Text == "OK", f =>
            {
                sSavedText = FormDriver.Find<Button>(f, "btnOK").Text;
                FormDriver.Find<Button>(f, "btnOK").PerformClick();
            });
            clsIFImportUI oImport = NewImport(false);
            oImport.Compress = false;
            // Enrolled just before Display so that the screen's save gets the next O_ID. The check
            // at iMarker + 1 fails if anything else enrolls in between.
            int iMarker = EnrollMarker();
            Assert.True(oImport.Display());
            // Still empty unless the second handler ran, which proves the button turned to OK
            // after saving.
            Assert.Equal("OK", sSavedText);
            Assert.Equal(File.ReadAllBytes(Path.Combine(BIN, "RENSAFENFinger.bmp")), Stored(iMarker + 1));
            oImport.DeInit();
        }

        [Theory]
        [InlineData("FP Quality Threshold = 101")]
        [InlineData("FP Quality Minutiae Points = 10000")]
        public void PoorPrintAsksForARetakeAndCannotBeSaved(string sLimit)
        {
            string sConfig = Path.Combine(BIN, "FPConfig.cfg");
            string sStatus = "";
            bool bOKEnabled = true;
            // The config beside the assemblies turns the quality check on with one limit from the
            // inline data. Each limit makes the print fail, as the asserted status shows.
            File.WriteAllText(sConfig, "FP Quality Check = TRUE\r\n" + sLimit + "\r\n");
            try
            {
                // Acts once the score label is visible: records the status and the OK state, then
                // cancels, so Display returns false.
                FormDriver.WhenShown(f => Screen(f) && FormDriver.Find<Label>(f, "lblScore").Visible, f =>
                {
                    sStatus = FormDriver.Find<Label>(f, "lblStatus").Text;
                    bOKEnabled = FormDriver.Find<Button>(f, "btnOK").Enabled;
                    FormDriver.Find<Button>(f, "btnCancel").PerformClick();
                });
                clsIFImportUI oImport = NewImport(true);
                Assert.False(oImport.Display());
                Assert.Equal("Poor Quality; retake print", sStatus);
                Assert.False(bOKEnabled);
                oImport.DeInit();
            }
            finally
            {
                // Deleted even on failure, so later tests run with no quality config.
                File.Delete(sConfig);
            }
        }

        [Fact]
        public void WithoutAPrintNothingIsCapturedCancelReturnsFalseAndDeInitReleasesTheReader()
        {
            // A fresh, uniquely named empty folder, so the capture has no print to find.
            string sEmpty = Path.Combine(Path.GetTempPath(), "platen" + Guid.NewGuid().ToString("N"));
            // Saved for finally. If the variable was unset this is null, and setting null there
            // removes it again.
            string sDeviceDir = Environment.GetEnvironmentVariable("MUGPDA_DEVICE_DIR");
            bool bOKEnabled = true;
            string sStatus = "";
            Directory.CreateDirectory(sEmpty);
            Environment.SetEnvironmentVariable("MUGPDA_DEVICE_DIR", sEmpty);
            try
            {
                int iTicks = 0;
                // Because && stops before ++, the counter rises only while the screen is live (the
                // button reads Freeze). Acting on the sixth such check lets the screen sit live
                // for several checks before the status is read.
                FormDriver.WhenShown(f => Screen(f) && FormDriver.Find<Button>(f, "btnAction").Text == "Freeze" && ++iTicks > 5, f =>
                {
                    sStatus = FormDriver.Find<Label>(f, "lblStatus").Text;
                    bOKEnabled = FormDriver.Find<Button>(f, "btnOK").Enabled;
                    FormDriver.Find<Button>(f, "btnCancel").PerformClick();
                });
                // The first Cancel leaves the screen up with status Cancelled; this second Cancel
                // closes it.
                FormDriver.WhenShown(f => Screen(f) && FormDriver.Find<Label>(f, "lblStatus").Text == "Cancelled",
                                     f => FormDriver.Find<Button>(f, "btnCancel").PerformClick());
                clsIFImportUI oImport = NewImport(true);
                Assert.False(oImport.Display());
                Assert.Equal("Place finger on scanner", sStatus);
                Assert.False(bOKEnabled);
                Assert.Null(oImport.ImageByteArray);

                ushort iWidth = 0, iHeight = 0;
                // DeInit returns 0, and fnInit succeeding right after shows the reader is no
                // longer held.
                Assert.Equal(0, oImport.DeInit());
                Assert.Equal(0, fnInit(IntPtr.Zero, ref iWidth, ref iHeight));
                fnDeInit();
            }
            finally
            {
                Environment.SetEnvironmentVariable("MUGPDA_DEVICE_DIR", sDeviceDir);
                Directory.Delete(sEmpty, true);
            }
        }

        [Fact]
        public void ReCaptureReleasesThePreviousPrint()
        {
            System.Drawing.Image oFirst = null;
            FormDriver.WhenShown(Captured, f =>
            {
                // Keeps the first bitmap's reference. btnAction captures again, and the next
                // handler waits for a different Image instance.
                oFirst = FormDriver.Find<PictureBox>(f, "pbImage").Image;
                FormDriver.Find<Button>(f, "btnAction").PerformClick();
            });
            FormDriver.WhenShown(f => Captured(f) && FormDriver.Find<PictureBox>(f, "pbImage").Image != oFirst,
                                 f => FormDriver.Find<Button>(f, "btnCancel").PerformClick());
            clsIFImportUI oImport = NewImport(true);
            Assert.False(oImport.Display());
            // A disposed System.Drawing.Image throws ArgumentException on Width, so this proves
            // the first print was disposed when it was replaced.
            Assert.Throws<ArgumentException>(() => oFirst.Width);
            oImport.DeInit();
        }

        [Fact]
        public void NewScreenGoesLiveWhenTheReaderIsReadyCapturesAndSaves()
        {
            FormDriver.WhenShown(f => Captured(f) && FormDriver.Find<Button>(f, "btnOK").Text == "Save",
                                 f => FormDriver.Find<Button>(f, "btnOK").PerformClick());
            FormDriver.WhenShown(f => Captured(f) && FormDriver.Find<Button>(f, "btnOK").Text == "OK",
                                 f => FormDriver.Find<Button>(f, "btnOK").PerformClick());
            // Built directly, with NewImport's settings plus finger RT and compression on.
            var frm = new frmFingerImportNew
            {
                m_sCommURL = URL, m_sSite = "HQ", m_sUserName = "officer", m_sD_ID = "2", m_sR_ID = "2", m_sFinger = "RT",
                m_eImageType = clsIFImportUI.MUGPDAImageType.MUGPDAImageType_BMP, m_bCompress = true
            };
            int iMarker = EnrollMarker();
            Assert.True(frm.Display());
            // Compression is on, so the stored bytes must match the compressed reference file.
            Assert.Equal(File.ReadAllBytes(Path.Combine(BIN, "MUGPDAFinger.bmp.cmp")), Stored(iMarker + 1));
            frm.Dispose();
        }

        [Fact]
        public void NewScreenReCaptureAfterSaveReleasesTheSavedPrint()
        {
            System.Drawing.Image oSaved = null;
            FormDriver.WhenShown(f => Captured(f) && FormDriver.Find<Button>(f, "btnOK").Text == "Save",
                                 f => FormDriver.Find<Button>(f, "btnOK").PerformClick());
            FormDriver.WhenShown(f => Captured(f) && FormDriver.Find<Button>(f, "btnOK").Text == "OK", f =>
            {
                // Taken after the save, so the recapture must dispose an image that was already
                // enrolled.
                oSaved = FormDriver.Find<PictureBox>(f, "pbImage").Image;
                FormDriver.Find<Button>(f, "btnAction").PerformClick();
            });
            FormDriver.WhenShown(f => Captured(f) && FormDriver.Find<PictureBox>(f, "pbImage").Image != oSaved,
                                 f => FormDriver.Find<Button>(f, "btnCancel").PerformClick());
            var frm = new frmFingerImportNew
            {
                m_sCommURL = URL, m_sSite = "HQ", m_sUserName = "officer", m_sD_ID = "2", m_sR_ID = "2", m_sFinger = "RT",
                m_eImageType = clsIFImportUI.MUGPDAImageType.MUGPDAImageType_BMP, m_bCompress = true
            };
            // The return value is not asserted; only the disposal of the saved image is checked.
            frm.Display();
            Assert.Throws<ArgumentException>(() => oSaved.Width);
            frm.Dispose();
        }
    }
}
