/*
 * Runs a modal dialog that drives a native fingerprint scanner through live preview, capture,
 * optional quality scoring and saving. After Load, a one-shot timer runs DisplayInit (config,
 * finger codes, scanner power-up and init) and then starts live mode through btnAction_Click.
 * TimerLive then polls fnCapturePrint until the operator freezes the image or auto-capture fires
 * after consecutive good frames. A frozen frame is written to a BMP and can be scored; on OK it is
 * converted to m_eImageType, compressed if m_bCompress is set, and then either handed back in
 * m_oImageByteArray or sent through EnrollFingerprint. Most methods return 0 on success and 1 or a
 * scanner code on failure, leaving the text in m_sLastError for the event handler that shows it.
 * The caller sets the public fields before calling Display and reads m_bOK, m_oImageByteArray and
 * m_sFinger afterwards.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.Runtime.InteropServices;

using System.IO;
using System.Reflection;

using LordaRel;
using MUGPDACommXML;
using MUGPDAImageConvert;
using JalmeLio;
using MUGPDAHuffman;
using MUGPDAFPQualityCheck;
using MUGPDAFingerSelect;
using MUGPDAIFImportUI;

namespace GarleTix
{
    public class frmFingerImport : System.Windows.Forms.Form
    {
        /// <summary>
        /// Starts the scanner and receives pbImage's window handle; width and height go by
        /// reference, so the sizes in m_iImageWidth and m_iImageHeight may come back changed. A
        /// return of 0 means success; InitCamera retries on -3 and treats -177 as a call for
        /// calibration.
        /// </summary>
        [DllImport("GarleTixLl.dll")]
        private static extern int fnInit(IntPtr refHandle, ref ushort lImageWidth, ref ushort lImageHeight);
        /// <summary>
        /// Shuts down the scanner; called from DeInitCamera and, on the calibration path, straight
        /// from DisplayInit.
        /// </summary>
        [DllImport("GarleTixLl.dll")]
        private static extern int fnDeInit();

        /// <summary>
        /// Takes one frame; CaptureOnePrint counts 0 as a good frame and treats -25, -26 and -27 as
        /// "no usable finger yet" rather than as errors.
        /// </summary>
        [DllImport("GarleTixLl.dll")]
        private static extern int fnCapturePrint();
        /// <summary>
        /// Writes the current frame to disk; WriteCameraImageToFile expects the result under
        /// m_sSymbolFingerFileName and moves it from there.
        /// </summary>
        [DllImport("GarleTixLl.dll")]
        private static extern int fnSaveToFile();

        /// <summary>
        /// Joined with m_sPath in ReadFPConfig; if the file is absent every quality setting keeps
        /// its field default.
        /// </summary>
        private const string m_sFPConfigFileName = "FPConfig.cfg";

        /// <summary>
        /// Folder of the running assembly with a trailing separator; the config and image files are
        /// built from it.
        /// </summary>
        private string m_sPath = System.IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + System.IO.Path.DirectorySeparatorChar;
        /// <summary>
        /// Used as given, without m_sPath, both when the stale copy is deleted before fnSaveToFile
        /// and when the new file is moved afterwards.
        /// </summary>
        private string m_sSymbolFingerFileName = "SymbolFinger.bmp";
        /// <summary>
        /// Base path without an extension, set in the constructor; ".bmp" holds the raw capture,
        /// "." plus the type extension holds the converted image, and a further ".cmp" holds the
        /// compressed copy.
        /// </summary>
        private string m_sFileName;

        /// <summary>
        /// Communications URL.<br/>
        /// Type: string<br/>
        /// Security: public<br/>
        /// <br/>
        /// Use this property to set the communication URL for all XML requests.
        /// </summary>
        public string m_sCommURL;
        /// <summary>
        /// Connection settings copied into the XML comm object only when the print is saved to the
        /// database rather than returned.
        /// </summary>
        public string m_sSQLServer;
        public string m_sDSN;
        public string m_sDBUserName;
        public string m_sDBPassword;
        /// <summary>
        /// Site ID (SI_ID_PARENT).<br/>
        /// Type: string<br/>
        /// Security: public<br/>
        /// <br/>
        /// Use this property to set the site ID.
        /// </summary>
        public string m_sSite;
        /// <summary>
        /// These IDs, with m_sSite first, are passed in this order and unchanged to
        /// EnrollFingerprint, followed by the finger code, type extension and image bytes.
        /// </summary>
        public string m_sSI_ID;
        public string m_sUserName;
        public string m_sPassword;
        public string m_sTop_D_ID;
        public string m_sParent_D_ID;
        public string m_sD_ID;
        public string m_sTop_R_ID = "";
        public string m_sParent_R_ID = "";
        public string m_sR_ID = "";
        public string m_sF_ID;
        public string m_sFI_ID;
        /// <summary>
        /// bool - defines what to return to the calling class.<br/>
        /// <br/>
        /// When set to TRUE, the image byte array is returned.<br/>
        /// <br/>
        /// When set to FALSE, the image is placed into the database.
        /// </summary>
        public bool m_bReturnImageByteArrayToCaller;
        /// <summary>
        /// Image Byte Array - stores the image fetched.<br/>
        /// <br/>
        /// Use this byte array for easily passing the image fetched.<br/>
        /// </summary>
        public byte[] m_oImageByteArray;

        /// <summary>
        /// Stores the last error encountered.<br/>
        /// Type: string<br/>
        /// Security: public
        /// </summary>
        public string m_sLastError = "";

        /// <summary>
        /// Stores the display status instance.<br/>
        /// Type: clsJalmeLio<br/>
        /// Security: private
        /// </summary>
        private JalmeLio.clsJalmeLio m_oJalmeLio = new JalmeLio.clsJalmeLio();

        /// <summary>
        /// Target format for SaveFingerprint; its file extension also names the converted file, and
        /// a BMP target skips the delete of a stale output file because that file is the capture
        /// itself.
        /// </summary>
        public MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType m_eImageType;

        /// <summary>
        /// Two-letter finger code; on entry it picks the finger shown at start ("RI" when empty),
        /// and when the image is returned to the caller it is overwritten with the code of the
        /// finger finally selected.
        /// </summary>
        public string m_sFinger;
        /// <summary>
        /// Finger codes built by FillFingerprintFieldLocal; GetTextForFinger and GetFingerForText
        /// search it linearly, so it must be filled before either is called.
        /// </summary>
        private ArrayList m_cCodes;

        /// <summary>
        /// Default sensor size; fnInit may overwrite both values, and DisplayInit uses their ratio
        /// to size pbImage.
        /// </summary>
        private ushort m_iImageWidth = 256;
        private ushort m_iImageHeight = 360;

        /// <summary>
        /// When set, SaveFingerprint compresses the converted file and returns or sends the
        /// compressed bytes instead.
        /// </summary>
        public bool m_bCompress;

        public bool m_bLocal;

        /// <summary>
        /// When false, OK and Cancel shut the scanner down before closing; when true, that happens
        /// instead from the Disposed and HandleDestroyed handlers.
        /// </summary>
        public bool m_bKeepAlive;

        /// <summary>
        /// Passed straight to the finger picker in txtFinger_Click together with the array and its
        /// count.
        /// </summary>
        public bool m_bLimitFingers;
        public string[] m_sLimitedFingers;
        public int m_iNumLimitedFingers;

        /// <summary>
        /// Read from the config file; it only sets the starting state of chkQuality, and DoAction
        /// scores prints according to the checkbox.
        /// </summary>
        private bool m_bFPQualityCheck;
        /// <summary>
        /// A value of -1 disables this limit; ReadFPConfig sets it from the config file, where an
        /// absent key gives -1.
        /// </summary>
        private int m_iFPQualityThreshold = -1;
        private int m_iFPQualityMinutiaePoints = -1;
        /// <summary>
        /// Counts poor-quality captures since DisplayInit; from the second one on, the hidden
        /// quality checkbox is revealed so scoring can be switched off.
        /// </summary>
        private int m_iFPQualityNumAttempts;

        /// <summary>
        /// Created in InitCamera before fnInit and set back to null once it has been powered off.
        /// </summary>
        private clsSymbolPower m_oPower;
        /// <summary>
        /// True while TimerLive is polling frames; btnAction then means Freeze and btnCancel only
        /// flags a cancel for the next tick.
        /// </summary>
        private bool m_bLive = false;
        /// <summary>
        /// Guards InitCamera and DeInitCamera so each does its work only once per init/deinit pair.
        /// </summary>
        private bool m_bCameraInited = false;
        /// <summary>
        /// Consecutive successful fnCapturePrint frames; any failed frame resets it to 0, freezing
        /// needs at least 1 and auto-capture needs at least 2.
        /// </summary>
        private int m_iNumGoodPreviews;
        /// <summary>
        /// True only after a frozen frame was written and, if scoring ran, passed the thresholds;
        /// btnOK and F5 depend on it.
        /// </summary>
        private bool m_bImageCaptured = false;
        /// <summary>
        /// Set only after EnrollFingerprint succeeds; OK and Cancel in database mode report it as
        /// the dialog result.
        /// </summary>
        private bool m_bPrintsSaved = false;
        /// <summary>
        /// Saved in Load and restored in Display after the dialog closes, because DisplayInit
        /// disables the input panel.
        /// </summary>
        private bool m_bInputPanelEnabled;
        /// <summary>
        /// Set by Cancel during live preview and consumed by the next TimerLive tick, which stops
        /// the preview instead of capturing.
        /// </summary>
        private bool m_bCancelled = false;
        /// <summary>
        /// Set when power-on or fnInit returns -177; DisplayInit then powers the scanner down and
        /// replaces the error text with a calibration request.
        /// </summary>
        private bool m_bDoCalibrate = false;

        /// <summary>
        /// Result returned by Display; true after a returned image is saved, otherwise the value of
        /// m_bPrintsSaved when OK or Cancel closes the dialog.
        /// </summary>
        public bool m_bOK = false;
        /// <summary>
        /// Set by OK and by keys handled in DoKeyDown; the next txtFinger click clears it and is
        /// ignored, so such a click does not open the finger picker.
        /// </summary>
        private bool m_bOKClicked = false;
        /// <summary>
        /// One-shot timer started in Load so scanner initialisation runs from the message loop
        /// after Load has returned.
        /// </summary>
        private System.Windows.Forms.Timer Timer1;
        internal System.Windows.Forms.Button btnAction;
        internal System.Windows.Forms.Button btnOK;
        internal System.Windows.Forms.Button btnCancel;
        internal System.Windows.Forms.PictureBox pbImage;
        private System.Windows.Forms.Label lblStatus;
        private System.Windows.Forms.MainMenu mainMenu1;
        private System.Windows.Forms.MenuItem mnuAction;
        private System.Windows.Forms.MenuItem mnuCancel;
        /// <summary>
        /// Polling timer for live preview; each tick disables it and re-enables it only when
        /// polling should continue.
        /// </summary>
        private System.Windows.Forms.Timer TimerLive;
        private System.Windows.Forms.CheckBox chkAutoCapture;
        private System.Windows.Forms.Label lblAutoCapture;
        private System.Windows.Forms.Label lblCaptured;
        /// <summary>
        /// Shows the finger's description, not its code; SaveFingerprint maps the text back to the
        /// code and refuses to save while it is empty.
        /// </summary>
        private System.Windows.Forms.LinkLabel txtFinger;
        private System.Windows.Forms.Label lblScore;
        private System.Windows.Forms.Label lblQuality;
        /// <summary>
        /// Hidden until two poor-quality captures or a tap on the image; its checked state decides
        /// whether DoAction scores prints.
        /// </summary>
        private System.Windows.Forms.CheckBox chkQuality;
        private Microsoft.WindowsCE.Forms.InputPanel inputPanel1;

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        public frmFingerImport()
        {
            InitializeComponent();
            // Extension-less base name for every image file this dialog writes.
            m_sFileName = m_sPath + "RENSAFENFinger";
        }

        /// <summary>
        /// Blocks in ShowDialog until the form closes, then restores the input panel state saved in
        /// Load and returns the result set by OK or Cancel.
        /// </summary>
        public bool Display()
        {
            this.ShowDialog();
            this.inputPanel1.Enabled = m_bInputPanelEnabled;
            return m_bOK;
        }

        private void frmFingerImport_Load(object sender, System.EventArgs e)
        {
            m_bInputPanelEnabled = this.inputPanel1.Enabled;
            txtFinger.Text = "";
            // A 5 ms one-shot delay, so DisplayInit and the first capture run from Timer1_Tick
            // rather than inside Load.
            Timer1.Interval = 5;
            Timer1.Enabled = true;
        }

        private void frmFingerImport_Closed(object sender, System.EventArgs e)
        {
            // Releases the shown bitmap when the dialog closes so its memory does not wait for
            // finalisation.
            if (pbImage.Image != null) pbImage.Image.Dispose();
            pbImage.Image = null; pbImage.Refresh();
        }

        private void frmFingerImport_Disposed(object sender, System.EventArgs e)
        {
            int iResult;
            // Only in keep-alive mode does the camera stay up past OK or Cancel, so it is shut
            // down here; DeInitCamera does nothing if it was already shut down.
            if (m_bKeepAlive)
            {
                iResult = this.DeInitCamera();
                if (iResult != 0)
                {
                    MessageBox.Show(m_sLastError, this.Text, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1);
                }
            }
        }

        private void frmFingerImport_HandleDestroyed(object sender, System.EventArgs e)
        {
            int iResult;
            // Same shutdown as the Disposed handler; whichever runs second finds m_bCameraInited
            // false, provided the first call succeeded.
            if (m_bKeepAlive)
            {
                iResult = this.DeInitCamera();
                if (iResult != 0)
                {
                    MessageBox.Show(m_sLastError, this.Text, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1);
                }
            }
        }

        private void Timer1_Tick(object sender, System.EventArgs e)
        {
            // Disabled first so the tick runs only once, even if the init below is slow or shows a
            // message box.
            Timer1.Enabled = false;
            
            // init stuff
            int iResult = DisplayInit();
            // On failure only Cancel is re-enabled, leaving the operator a way to close the
            // dialog.
            if (iResult != 0)
            {
                MessageBox.Show(m_sLastError, this.Text, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1);
                btnCancel.Enabled = true;
                return;
            }
            // Starts live preview at once: m_bLive is still false, so btnAction_Click goes into
            // the branch that arms TimerLive.
            btnAction_Click(sender, e);
        }

        /// <summary>
        /// Prepares the dialog in a fixed order: lock buttons, read config, lay out controls, build
        /// finger codes, show the initial finger, start the scanner, size the image box, unlock
        /// buttons. Each failure hides the status window and returns 1 with m_sLastError set.
        /// </summary>
        private int DisplayInit()
        {
            try
            {
                m_oJalmeLio.DisplayStatus(this.Text, "Initializing");
                pbImage.Image = null;
                pbImage.Refresh();
                m_bImageCaptured = false;
                this.inputPanel1.Enabled = false;

                int iResult;

                // Buttons are locked for the whole init so no click can reach the scanner before
                // InitCamera has finished.
                iResult = DisableButtons();
                if (iResult != 0)
                {
                    m_oJalmeLio.HideStatus();
                    return (1);
                }

                iResult = ReadFPConfig();
                if (iResult != 0)
                {
                    m_oJalmeLio.HideStatus();
                    return (1);
                }
                // Scoring starts in the state the config file asks for, and the poor-quality
                // counter starts at zero.
                chkQuality.Checked = m_bFPQualityCheck;
                m_iFPQualityNumAttempts = 0;

                this.PlaceControls();
                
                // Must run before GetTextForFinger below, which searches m_cCodes.
                iResult = FillFingerprintFieldLocal();
                if (iResult != 0)
                {
                    m_oJalmeLio.HideStatus();
                    return (1);
                }

                string sFinger;

                sFinger = m_sFinger;
                // An empty code falls back to "RI", shown as "Right Index"; a code not in the list
                // leaves the label empty, and SaveFingerprint then refuses to save.
                if (sFinger == "")
                {
                    sFinger = "RI";
                }
                txtFinger.Text = GetTextForFinger(sFinger);

                // Any failure here aborts init; if power-on or fnInit asked for calibration, the
                // scanner is shut down with half-second pauses around fnDeInit and the message is
                // replaced with a calibration request.
                iResult = InitCamera();
                if (iResult != 0)
                {
                    if (m_bDoCalibrate == true)
                    {
                        System.Threading.Thread.Sleep(500);
                        iResult = fnDeInit();
                        System.Threading.Thread.Sleep(500);
                        iResult = m_oPower.DoPowerOff();
                        m_sLastError = "Please calibrate the fp scanner using the Calibrate MC75 application.";
                    }
                    m_oJalmeLio.HideStatus();
                    return (1);
                }
                // Keeps the scanner's aspect ratio by deriving the width from the height
                // PlaceControls set; with the default 256 by 360 and a height of 186 the width is
                // (int)(186 * 0.711) = 132.
                pbImage.Width = (int)(pbImage.Height * ((double)m_iImageWidth / (double)m_iImageHeight));

                // EnableButtons leaves btnOK disabled; only a successful capture in DoAction
                // enables it.
                iResult = this.EnableButtons();
                if (iResult != 0)
                {
                    m_oJalmeLio.HideStatus();
                    return (1);
                }
                m_oJalmeLio.HideStatus();
                return (0);
            }
            catch (Exception ex)
            {
                m_oJalmeLio.HideStatus();
                m_sLastError = "frmFingerImport.DisplayInit: " + ex.Message;
                return (1);
            }
        }

        /// <summary>
        /// Reads from the fingerprint config file(s).
        /// </summary>
        /// <returns>0 if success; 1 and sets m_sLastError if failure</returns>
        private int ReadFPConfig()
        {
            try
            {
                clsConfigData oFPConfig = new clsConfigData();
                string sFPConfigFileName = m_sPath + m_sFPConfigFileName;
                string sKey = "";
                string sValue = "";
                int iResult = 0;

                // A missing file is not an error; every setting keeps its field default.
                if (!File.Exists(sFPConfigFileName))
                {
                    return 0;   // if it doesn't exist, we just use defaults
                }

                iResult = oFPConfig.LoadDataFromFileLl(sFPConfigFileName);
                if (iResult != 0)
                {
                    m_sLastError = "Error reading FP config file (" + sFPConfigFileName + "): " + oFPConfig.GetConfigLastError();
                    return 1;
                }

                sKey = "FP Quality Check";
                // Lookups are upper-cased before the compare, so "true" or "True" in the file both
                // turn checking on; a missing key, which comes back as the string tested here,
                // counts as false.
                sValue = oFPConfig.GetValue(sKey).ToUpper();
                if (sValue == "KEY NOT FOUND!" || sValue == "")
                    sValue = "FALSE";
                m_bFPQualityCheck = (sValue == "TRUE");

                sKey = "FP Quality Threshold";
                sValue = oFPConfig.GetValue(sKey).ToUpper();
                if (sValue == "KEY NOT FOUND!" || sValue == "")
                {
                    m_iFPQualityThreshold = -1;
                }
                else
                {
                    // Convert.ToInt16 throws on text that is not a number or is above 32767; the
                    // catch below turns that into a return of 1, which stops DisplayInit.
                    m_iFPQualityThreshold = Convert.ToInt16(sValue);
                }

                sKey = "FP Quality Minutiae Points";
                sValue = oFPConfig.GetValue(sKey).ToUpper();
                if (sValue == "KEY NOT FOUND!" || sValue == "")
                {
                    m_iFPQualityMinutiaePoints = -1;
                }
                else
                {
                    m_iFPQualityMinutiaePoints = Convert.ToInt16(sValue);
                }

                return (0);
            }
            catch (Exception ex)
            {
                m_sLastError = "frmFingerImport.ReadFPConfig: " + ex.Message;
                return (1);
            }
        }

        /// <summary>
        /// Lays out the controls from the current client height: buttons stacked at the top left,
        /// the image box to their right down to the finger label, and the status, captured and
        /// score labels below it. Errors are shown here and not returned.
        /// </summary>
        private void PlaceControls()
        {
            long lTotalWidth;
            long lTotalHeight;
            long lStartNoSIP;

            lTotalWidth = ClientSize.Width;
            lTotalHeight = ClientSize.Height;
            lStartNoSIP = 0;

            long lWinWidth;
            lWinWidth = Width;

            try
            {

                btnAction.Top = (int)lStartNoSIP + 4;
                btnOK.Top = btnAction.Top + btnAction.Height + 4;

                // Subtracts the frame height (Height minus client height) from the client height
                // and then room for the label itself plus two label heights and a 4-pixel gap;
                // with a 268 client, a 294 form and a 25-pixel label that is 268 - 26 - 25 - 4 -
                // 50 = 163.
                txtFinger.Top = (int)(lTotalHeight - (Height - lTotalHeight)) - txtFinger.Height - 4 - txtFinger.Height*2;

                pbImage.Top = btnAction.Top;
                pbImage.Left = btnAction.Left + btnAction.Width + 8;
                // Image box height fills the space down to 8 pixels above the finger label; Cancel
                // is then aligned with its bottom edge.
                pbImage.Height = txtFinger.Top - (pbImage.Top + 8);
                btnCancel.Top = pbImage.Top + pbImage.Height - btnCancel.Height;
                lblStatus.Top = txtFinger.Top + txtFinger.Height + 4;
                // Status label stretches to 8 pixels above the same frame-adjusted bottom used for
                // the finger label.
                lblStatus.Height = (int)(lTotalHeight - (Height - lTotalHeight)) - lblStatus.Top - 8;
                lblCaptured.Top = lblStatus.Top;
                lblCaptured.Left = lblStatus.Left;
                lblCaptured.Width = lblStatus.Width;
                lblScore.Top = lblCaptured.Top + lblCaptured.Height + 4;
                lblScore.Left = lblCaptured.Left;
                lblScore.Width = lblCaptured.Width;

                btnAction.Refresh();
                btnOK.Refresh();
                txtFinger.Refresh();
                pbImage.Refresh();
                btnCancel.Refresh();
            
                lblStatus.Refresh();

                // Lets the refreshed layout paint before DisplayInit goes on to the blocking
                // scanner init.
                System.Windows.Forms.Application.DoEvents();
            }
            catch (Exception ex)
            {
                m_oJalmeLio.HideStatus();
                MessageBox.Show("frmFingerImport.PlaceControls: " + ex.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1);
            }
        }

        private int DisableButtons()
        {
            try
            {
                btnAction.Enabled = false;
                btnOK.Enabled = false;
                btnCancel.Enabled = false;
            }
            catch (Exception ex)
            {
                m_sLastError = "frmFingerImport.DisableButtons: " + ex.Message;
                return (1);
            }
            return (0);
        }

        /// <summary>
        /// Sets the action caption from m_bImageCaptured and re-enables Action and Cancel; btnOK's
        /// enabled state is left to the caller.
        /// </summary>
        private int EnableButtons()
        {
            try
            {
                if (m_bImageCaptured == false)
                {
                    this.btnAction.Text = "Capture";
                    this.mnuAction.Text = "Capture";
                }
                else
                {
                    this.btnAction.Text = "Re-capture";
                    this.mnuAction.Text = "Re-capture";
                }
                this.btnAction.Enabled = true;
                this.btnOK.Text = "OK";
                btnCancel.Enabled = true;
            }
            catch (Exception ex)
            {
                m_sLastError = "frmFingerImport.EnableButtons: " + ex.Message;
                return (1);
            }
            return (0);
        }

        /// <summary>
        /// Powers the scanner on and calls fnInit once per init/deinit pair, guarded by
        /// m_bCameraInited. A -177 from power-on or fnInit sets m_bDoCalibrate; -3 from fnInit is
        /// retried; other failures power the scanner off, clear m_oPower and return the scanner
        /// code with its text.
        /// </summary>
        private int InitCamera()
        {
            string sStep = "begin";
            int i = 10;
            int iResult = 0;


            try
            {
                if (!m_bCameraInited)
                {
                    m_oPower = new clsSymbolPower();
                    iResult = m_oPower.DoPowerOn();
                    // Only a -177 from power-on stops here; any other power-on result still goes
                    // on to fnInit.
                    if ((iResult != 0) && (iResult == -177))
                    {
                        m_bDoCalibrate = true;
                        return 1;
                    }
                    sStep = "fninit";
                    iResult = fnInit(this.pbImage.Handle, ref m_iImageWidth, ref m_iImageHeight);
                    if (iResult != 0)
                    {
                        if (iResult == -177)
                        {
                            m_bDoCalibrate = true;
                        }
                        // Retries while the device is reported absent (-3): i starts at 10 and the
                        // loop runs while i >= 0, so at most 11 extra attempts 500 ms apart, about
                        // 5.5 seconds.
                        while ((iResult == -3) && (i >= 0))
                        {
                            System.Threading.Thread.Sleep(500);
                            sStep = "fninit2";
                            iResult = fnInit(this.pbImage.Handle, ref m_iImageWidth, ref m_iImageHeight);
                            i--;
                        }
                        if (iResult != 0)
                        {
                            // A -177 that first appears only after the retries returns without
                            // powering off, leaving DisplayInit's calibration path to shut the
                            // scanner down.
                            if ((!m_bDoCalibrate) && (iResult == -177))
                            {
                                m_bDoCalibrate = true;
                                return (iResult);
                            }
                            if (iResult != 0)
                            {
                                // The code is put in front of its text, for example "Error
                                // (fnInit): -3 - device not present".
                                this.SetLastScannerError(iResult);
                                m_sLastError = "Error (fnInit): " + iResult.ToString() + " - " + m_sLastError;
                                m_oPower.DoPowerOff();
                                m_oPower = null;
                                return (iResult);
                            }
                        }
                    }

                    // Set only after fnInit returned 0, so DeInitCamera will not call fnDeInit for
                    // a scanner that never started.
                    m_bCameraInited = true;
                }
            }
            catch (Exception ex)
            {
                m_sLastError = "frmFingerImport.InitCamera: " + "Error while initializing the camera - please reboot if the problem persists.\n\n - " + ex.Message + "\n\n" + sStep;
                return (1);
            }
            return (0);
        }

        /// <summary>
        /// Shuts down fnInit and then the power, only if the scanner is marked initialised. A
        /// failed fnDeInit is shown but does not stop the power-off; a failed power-off returns its
        /// code and keeps m_bCameraInited true, so a later call tries again.
        /// </summary>
        public int DeInitCamera()
        {
            string sStep = "begin";
            int iResult = 0;

            try
            {
                if (m_bCameraInited)
                {
                    sStep = "deinit";
                    iResult = fnDeInit();
                    if (iResult != 0)
                    {
                        this.SetLastScannerError(iResult);
                        MessageBox.Show(m_sLastError);
                    }

                    // m_oPower may already be null if InitCamera powered off after a failed
                    // fnInit.
                    if (m_oPower != null)
                    {
                        iResult = m_oPower.DoPowerOff();
                        if (iResult != 0)
                        {
                            m_sLastError = m_oPower.LastError();
                            return (iResult);
                        }
                        m_oPower = null;
                    }

                    m_bCameraInited = false;
                }

            }
            catch (Exception ex)
            {
                m_sLastError = "frmFingerImport.DeInitCamera: " + "Error while deinitializing the camera - please reboot if the problem persists.\n\n - " + ex.Message + "\n\n" + sStep;
                return (1);
            }

            return (0);
        }

        /// <summary>
        /// Turns a scanner return code into m_sLastError; -14 and -99 give an empty message, and
        /// any code not listed gives "unknown error".
        /// </summary>
        private void SetLastScannerError(int iResult)
        {
            switch (iResult)
            {
                case (0):
                    m_sLastError = "no errors";
                    break;
                case (-1):
                    m_sLastError = "No Authorized";
                    break;
                case (-2):
                    m_sLastError = "Error";
                    break;
                case (-3):
                    m_sLastError = "device not present";
                    break;
                case (-4):
                    m_sLastError = "device already in use";
                    break;
                case (-5):
                    m_sLastError = "function called with wrong parameters";
                    break;
                case (-6):
                    m_sLastError = "Not supported";
                    break;
                case (-12):
                    m_sLastError = "no latent info";
                    break;
                case (-13):
                    m_sLastError = "bad state";
                    break;
                case (-14):
                    m_sLastError = "";
                    break;
                case (-20):
                    m_sLastError = "Buffer is too small";
                    break;
                case (-21):
                    m_sLastError = "bad firmware version";
                    break;
                case (-22):
                    m_sLastError = "Bad sensor version";
                    break;
                case (-23):
                    m_sLastError = "device not usable";
                    break;
                case (-24):
                    m_sLastError = "device needs Full Calibration";
                    break;
                case (-25):
                    m_sLastError = "No finger detected on the sensor";
                    break;
                case (-26):
                    m_sLastError = "Bad quality finger detected on the sensor";
                    break;
                case (-27):
                    m_sLastError = "Faint finger detected on the sensor";
                    break;
                case (-98):
                    m_sLastError = "Latent finger detected on the sensor";
                    break;
                case (-29):
                    m_sLastError = "Communication with sensor error";
                    break;
                case (-39):
                    m_sLastError = "Sensor surface may be dirty";
                    break;
                case (-38):
                    m_sLastError = "Invalid Licence";
                    break;
                case (-81):
                    m_sLastError = "Sensor not calibrated";
                    break;
                case (-82):
                    m_sLastError = "Bad EIM gradient data detected";
                    break;
                case (-83):
                    m_sLastError = "Bezel not connected";
                    break;
                case (-99):
                    m_sLastError = "";
                    break;
                case (-100):
                    m_sLastError = "General error";
                    break;
                case (-102):
                    m_sLastError = "Error";
                    break;
                case (-122):
                    m_sLastError = "Bad sensor version";
                    break;
                case (-123):
                    m_sLastError = "Invalid vendor code";
                    break;
                case (-130):
                    m_sLastError = "Calibrated offset is too low";
                    break;
                case (-131):
                    m_sLastError = "Calibrated charge is too low";
                    break;
                case (-135):
                    m_sLastError = "Record not found";
                    break;
                case (-152):
                    m_sLastError = "Sensor has too many bad lines";
                    break;
                case (-153):
                    m_sLastError = "Sensor has too many bad pixels";
                    break;
                case (-154):
                    m_sLastError = "Sensor is unrepairable";
                    break;
                case (-155):
                    m_sLastError = "Record not found";
                    break;
                case (-156):
                    m_sLastError = "Invalid value";
                    break;
                case (-157):
                    m_sLastError = "Gain/offset error";
                    break;
                case (-158):
                    m_sLastError = "Failed to read repair info";
                    break;
                case (-171):
                    m_sLastError = "Error reading from NVM";
                    break;
                case (-172):
                    m_sLastError = "Error writing to NVM";
                    break;
                case (-173):
                    m_sLastError = "Memory allocation error";
                    break;
                case (-174):
                    m_sLastError = "Error closing from registry";
                    break;
                case (-176):
                    m_sLastError = "Error accessing the registry";
                    break;
                case (-177):
                    m_sLastError = "File I/O failure";
                    break;
                case (-200):
                    m_sLastError = "Bad sensor version";
                    break;
                case (-301):
                    m_sLastError = "Error opening file to save.";
                    break;
                default:
                    m_sLastError = "unknown error";
                    break;
            }
        }

        /// <summary>
        /// Builds the ten finger codes, C_ID "1" to "10", left thumb through right little; the
        /// two-letter Code is what callers and the database use, and Description is what txtFinger
        /// shows.
        /// </summary>
        private int FillFingerprintFieldLocal()
        {
            try
            {
                m_cCodes = new ArrayList();

                clsCode oCode;

                oCode = new clsCode();
                oCode.C_ID = "1";
                oCode.Code = "LT";
                oCode.Description = "Left Thumb";
                m_cCodes.Add(oCode);

                oCode = new clsCode();
                oCode.C_ID = "2";
                oCode.Code = "LI";
                oCode.Description = "Left Index";
                m_cCodes.Add(oCode);

                oCode = new clsCode();
                oCode.C_ID = "3";
                oCode.Code = "LM";
                oCode.Description = "Left Middle";
                m_cCodes.Add(oCode);

                oCode = new clsCode();
                oCode.C_ID = "4";
                oCode.Code = "LR";
                oCode.Description = "Left Ring";
                m_cCodes.Add(oCode);

                oCode = new clsCode();
                oCode.C_ID = "5";
                oCode.Code = "LL";
                oCode.Description = "Left Little";
                m_cCodes.Add(oCode);

                oCode = new clsCode();
                oCode.C_ID = "6";
                oCode.Code = "RT";
                oCode.Description = "Right Thumb";
                m_cCodes.Add(oCode);

                oCode = new clsCode();
                oCode.C_ID = "7";
                oCode.Code = "RI";
                oCode.Description = "Right Index";
                m_cCodes.Add(oCode);

                oCode = new clsCode();
                oCode.C_ID = "8";
                oCode.Code = "RM";
                oCode.Description = "Right Middle";
                m_cCodes.Add(oCode);

                oCode = new clsCode();
                oCode.C_ID = "9";
                oCode.Code = "RR";
                oCode.Description = "Right Ring";
                m_cCodes.Add(oCode);

                oCode = new clsCode();
                oCode.C_ID = "10";
                oCode.Code = "RL";
                oCode.Description = "Right Little";
                m_cCodes.Add(oCode);
            }
            catch (Exception ex)
            {
                m_sLastError = "frmFingerImport.FillFingerprintFieldLocal: " + ex.Message;
                return (1);
            }
            return (0);
        }
        /// <summary>
        /// Refills a combo box with a blank entry first, then every code in cCodes in list order,
        /// so index 0 always means no selection.
        /// </summary>
        private int FillCodeList(System.Windows.Forms.ComboBox oComboBox, ArrayList cCodes, out string sError)
        {
            try
            {
                oComboBox.Items.Clear();
                clsCode oCode = new clsCode();
                oCode.C_ID = "";
                oCode.Code = "";
                oCode.Description = "";
                oComboBox.Items.Add(oCode);
                
                foreach (clsCode c in cCodes)
                {
                    oComboBox.Items.Add(c);
                }

                sError = "";
                return (0);
            }
            catch (Exception ex)
            {
                sError = "frmFingerImport.FillCodeList: " + ex.Message;
                return (1);
            }
        }

        private void btnAction_Click(object sender, System.EventArgs e)
        {
            try
            {
                // Called directly from Timer1_Tick, the menu and keys, so the disabled state is
                // checked here and not only by the button itself.
                if (btnAction.Enabled == false)
                    return;

                int iResult = DoAction();
                // On failure the score and captured labels are hidden and an empty status is shown
                // before the error box.
                if (iResult != 0)
                {
                    this.lblStatus.Text = "";
                    this.lblCaptured.Visible = false;
                    this.lblScore.Visible = false;
                    this.lblStatus.Visible = true;
                    MessageBox.Show(m_sLastError, this.Text, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1);
                    return;
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("frmFingerImport.btnAction_Click: " + ex.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1);
            }
        }

        /// <summary>
        /// Toggles capture. When not live it clears the image and arms TimerLive for preview; when
        /// live with at least one good frame it stops polling, saves the frame, optionally scores
        /// it and sets the buttons. A Freeze while there is no good frame yet does nothing and
        /// returns 0.
        /// </summary>
        private int DoAction()
        {
            bool bImageCaptured = false;
            bool bCheckQuality = false;
            long lQualityScore = 0;
            long lMinutiaCount = 0;

            try
            {
                // Action and Cancel are re-enabled right after DisableButtons, so during preview
                // only OK stays disabled.
                if (m_bLive == false)
                {
                    lblStatus.Text = "Place finger on scanner";
                    lblCaptured.Visible = false;
                    lblScore.Visible = false;
                    lblStatus.Visible = true;
                    lblStatus.Refresh();
                    this.DisableButtons();
                    this.btnAction.Text = "Freeze";
                    this.mnuAction.Text = "Freeze";
                    m_bImageCaptured = false;
                    m_iNumGoodPreviews = 0;
                    m_bLive = true;
                    btnCancel.Enabled = true;
                    btnAction.Enabled = true;
                    // The old bitmap is released before the next capture overwrites its file on
                    // disk.
                    if (pbImage.Image != null) pbImage.Image.Dispose();
                    pbImage.Image = null;
                    pbImage.Refresh();
                    // First poll after 100 ms; later ticks use 10 ms.
                    TimerLive.Interval = 100;
                    TimerLive.Enabled = true;
                }
                else if (m_iNumGoodPreviews > 0)
                {
                    // Polling stops before the file write so no tick can call fnCapturePrint
                    // during the save or the scoring.
                    TimerLive.Enabled = false;
                    m_bLive = false;
                    this.btnAction.Text = "Re-capture";
                    this.mnuAction.Text = "Re-capture";
                    lblStatus.Text = "";
                    lblCaptured.Visible = false;
                    lblScore.Visible = false;
                    lblStatus.Visible = true;
                    lblStatus.Refresh();
                    // A failed write returns with m_bLive already false and Re-capture shown, so
                    // the operator can start again.
                    int iResult = WriteCameraImageToFile();
                    if (iResult != 0) return (iResult);
                    bImageCaptured = true;
                    // Scoring follows the checkbox, not m_bFPQualityCheck, so revealing and
                    // clearing it turns scoring off for later captures.
                    if (chkQuality.Checked)
                    {
                        m_oJalmeLio.DisplayStatus(this.Text, "Scoring Print");
                        iResult = ScoreFingerprint(ref lQualityScore, ref lMinutiaCount);
                        if (iResult != 0)
                        {
                            m_oJalmeLio.HideStatus();
                            return (iResult);
                        }
                        m_oJalmeLio.HideStatus();
                        this.lblScore.Text = "Score: " + lQualityScore.ToString() + "; " + lMinutiaCount.ToString() + " min. points";
                        this.lblScore.Visible = true;
                        // A limit of -1 is skipped; with a threshold of 40 a score of 35 fails,
                        // and with a minutiae limit of 12 a count of 10 fails, and either failure
                        // alone rejects the print.
                        if ((m_iFPQualityThreshold > -1)
                            && (lQualityScore < m_iFPQualityThreshold))
                            bCheckQuality = true;
                        if ((m_iFPQualityMinutiaePoints > -1)
                            && (lMinutiaCount < m_iFPQualityMinutiaePoints))
                            bCheckQuality = true;
                        // A rejected print is still shown and saved to the BMP, but
                        // m_bImageCaptured stays false, so OK stays disabled.
                        if (bCheckQuality)
                        {
                            m_iFPQualityNumAttempts++;
                            bImageCaptured = false;
                            lblStatus.Text = "Poor Quality; retake print";
                            lblStatus.Visible = true;
                            // From the second rejection on, the quality checkbox is revealed so
                            // the operator can clear it and accept the next print unscored.
                            if (m_iFPQualityNumAttempts >= 2)
                            {
                                this.chkQuality.Visible = true;
                                this.lblQuality.Visible = true;
                            }
                        }
                    }

                    // Exactly one of the captured and status labels is visible afterwards.
                    lblCaptured.Visible = bImageCaptured;
                    lblStatus.Visible = !bImageCaptured;

                    m_bImageCaptured = bImageCaptured;
                    this.EnableButtons();
                    // "Save" means the next OK sends to the database; "OK" means it returns the
                    // bytes to the caller.
                    if (m_bReturnImageByteArrayToCaller)
                        btnOK.Text = "OK";
                    else
                        btnOK.Text = "Save";
                    btnOK.Enabled = bImageCaptured;
                }
            }
            catch (Exception ex)
            {
                m_oJalmeLio.HideStatus();
                m_sLastError = "frmFingerImport.DoAction: " + ex.Message;
                return (1);
            }
            return (0);
        }

        /// <summary>
        /// Takes one live frame and counts consecutive good ones. A missing, poor or faint finger
        /// (-25, -26, -27) resets the count, shows the placement prompt and returns 0 so polling
        /// goes on; any other failure returns the scanner code with its text.
        /// </summary>
        private int CaptureOnePrint()
        {
            int iResult = 0;
            try
            {
                iResult = fnCapturePrint();
                if (iResult != 0)
                {
                    m_iNumGoodPreviews = 0;
                    if (iResult == -25)
                    {
                        lblStatus.Text = "Place finger on scanner";
                        lblCaptured.Visible = false;
                        lblScore.Visible = false;
                        lblStatus.Visible = true;
                        lblStatus.Refresh();
                        pbImage.Refresh();
                    }
                    else if (iResult == -26)
                    {
                        lblStatus.Text = "Place finger on scanner";
                        lblCaptured.Visible = false;
                        lblScore.Visible = false;
                        lblStatus.Visible = true;
                        lblStatus.Refresh();
                        pbImage.Refresh();
                    }
                    else if (iResult == -27)
                    {
                        lblStatus.Text = "Place finger on scanner";
                        lblCaptured.Visible = false;
                        lblScore.Visible = false;
                        lblStatus.Visible = true;
                        lblStatus.Refresh();
                        pbImage.Refresh();
                    }
                    else
                    {
                        // pbImage is refreshed on every failure path so the preview area is
                        // repainted.
                        SetLastScannerError(iResult);
                        pbImage.Refresh();
                        return (iResult);
                    }
                }
                else
                {
                    m_iNumGoodPreviews++;
                }
                
            }
            catch (Exception ex)
            {
                m_sLastError = "btnAction: Error capturing image.\n\n - " + ex.Message;
                return (1);
            }
            return (0);
        }

        /// <summary>
        /// OK acts by mode: with return-to-caller and a capture it saves to the byte array and
        /// closes with m_bOK true; when the caption is "OK" it closes with m_bOK set to
        /// m_bPrintsSaved; when the caption is "Save" it sends to the database and turns the
        /// caption into "OK" for a second press.
        /// </summary>
        private void btnOK_Click(object sender, System.EventArgs e)
        {
            try
            {
                // The Return key reaches here through DoKeyDown even while the button is disabled,
                // so this check stops it.
                if (this.btnOK.Enabled == false)
                    return;

                m_bOKClicked = true;

                // Reached only when the button was enabled without a passed capture; the message
                // keeps the dialog open.
                if ((m_bReturnImageByteArrayToCaller == true) && (m_bImageCaptured == false))
                {
                    MessageBox.Show("Please capture a fingerprint or click Cancel.", this.Text, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1);
                    return;
                }

                int iResult;

                // The camera is shut down only after a successful save, so a failed save leaves
                // the dialog open and the camera running.
                if ((m_bReturnImageByteArrayToCaller == true) && (m_bImageCaptured == true))
                {
                    iResult = SaveFingerprint();
                    if (iResult != 0)
                    {
                        MessageBox.Show(m_sLastError, this.Text, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1);
                        return;
                    }
                    if (m_bKeepAlive == false)
                    {
                        iResult = DeInitCamera();
                        if (iResult != 0)
                        {
                            MessageBox.Show(m_sLastError, this.Text, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1);
                        }
                    }
                    m_bOK = true;
                    this.Close();
                    return;
                }
                // In database mode the caption is "OK" only after a successful save, or before any
                // capture while the button is still disabled.
                if (btnOK.Text == "OK")
                {
                    if (m_bKeepAlive == false)
                    {
                        iResult = DeInitCamera();
                        if (iResult != 0)
                        {
                            MessageBox.Show(m_sLastError, this.Text, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1);
                        }
                    }
                    // Reports whether anything reached the database during this dialog, even if
                    // the last capture was never saved.
                    m_bOK = m_bPrintsSaved;
                    this.Close();
                    return;
                }

                // Database mode with a fresh capture: a failure keeps the "Save" caption so the
                // operator can press again.
                iResult = SaveFingerprint();
                if (iResult != 0)
                {
                    MessageBox.Show(m_sLastError, this.Text, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1);
                    return;
                }

                btnOK.Text = "OK";
            }
            catch (Exception ex)
            {
                MessageBox.Show("frmFingerImport.btnOK_Click: " + ex.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1);
            }
        }

        /// <summary>
        /// Converts the raw BMP to m_eImageType, optionally compresses it, reads the resulting file
        /// into memory and either stores it in m_oImageByteArray with the finger code or sends it
        /// with the IDs through EnrollFingerprint. Status windows are hidden on every exit, and the
        /// sStep marker names the failed step in the exception message.
        /// </summary>
        private int SaveFingerprint()
        {
            clsMUGPDAImageConvert oRENSAFENImageConvert = new clsMUGPDAImageConvert();
            string sImageType;
            System.IO.FileStream oFileStream;
            byte[] bImageByteArray;
            clsMUGPDACommXML oRENSAFENCommXML;
            MUGPDAHuffman.clsMUGPDAHuffman oRENSAFENHuffman = new MUGPDAHuffman.clsMUGPDAHuffman();
            int iResult;
            double lMaxSampleValue=0;
            string sStep = "begin";
            
            try
            {
                // The finger label is empty when the start code was unknown, so nothing is saved
                // without a finger.
                if (txtFinger.Text == "")
                {
                    m_sLastError = "Select the finger being printed.";
                    return (1);
                }

                sImageType = oRENSAFENImageConvert.GetImageTypeFileExtension(m_eImageType);

                sStep = "extension check";
                // A stale output from an earlier save is removed so the existence check after
                // conversion proves this conversion wrote it.
                if ((sImageType.ToUpper() != "BMP")
                    && (File.Exists(m_sFileName + "." + sImageType)))
                {
                    File.Delete(m_sFileName + "." + sImageType);
                }

                m_oJalmeLio.DisplayStatus(this.Text, "Saving Image");
                m_oJalmeLio.DisplayStatus(this.Text, "Processing Image");

                // Source is always m_sFileName plus ".bmp" in BMP format; the zeros and
                // lMaxSampleValue are passed as given and the returned sample value is not used
                // afterwards.
                iResult = oRENSAFENImageConvert.ConvertImage(m_sFileName + ".bmp", clsIFImportUI.MUGPDAImageType.MUGPDAImageType_BMP, m_eImageType, 0, 0, 0, 0, ref lMaxSampleValue);
                if (iResult != 0)
                {
                    m_oJalmeLio.HideStatus();
                    m_sLastError = oRENSAFENImageConvert.LastError();
                    return (1);
                }
                // A zero result is not trusted alone; the converted file must exist at m_sFileName
                // plus "." plus the extension.
                if (!File.Exists(m_sFileName + "." + sImageType))
                {
                    m_oJalmeLio.HideStatus();
                    m_sLastError = sImageType + " conversion failed.  " + sImageType + " file does not exist.";
                    return (1);
                }

                // Compression reads the converted file and writes a ".cmp" sibling, checked for
                // existence in the same way.
                if (m_bCompress)
                {
                    m_oJalmeLio.DisplayStatus(this.Text, "Compressing Image");
                    iResult = oRENSAFENHuffman.EncodeFile(m_sFileName + "." + sImageType, m_sFileName + "." + sImageType + ".cmp");
                    if (iResult != 0)
                    {
                        m_oJalmeLio.HideStatus();
                        m_sLastError = oRENSAFENHuffman.LastError();
                        return (1);
                    }
                    if (! File.Exists(m_sFileName + "." + sImageType + ".cmp"))
                    {
                        m_oJalmeLio.HideStatus();
                        m_sLastError = "Image Compression failed.  Compressed file does not exist.";
                        return (1);
                    }
                }

                // read, and save it off
                if (m_bCompress)
                    oFileStream = new System.IO.FileStream(m_sFileName + "." + sImageType + ".cmp", FileMode.Open, FileAccess.Read);
                else
                    oFileStream = new System.IO.FileStream(m_sFileName + "." + sImageType, FileMode.Open, FileAccess.Read);

                sStep = "new byte";
                // The whole file is read at once; its length in bytes becomes the array size,
                // which is narrowed to int for the read.
                bImageByteArray = new byte[oFileStream.Length];

                sStep = "read";
                oFileStream.Read(bImageByteArray, 0, (int)oFileStream.Length);
                sStep = "close";
                oFileStream.Close();

                if (m_bReturnImageByteArrayToCaller == true)
                {
                    m_oImageByteArray = bImageByteArray;
                    // Text is mapped back through m_cCodes, so "Right Index" gives "RI"; the
                    // caller reads this together with the bytes.
                    m_sFinger = GetFingerForText(txtFinger.Text);
                }
                else if (m_bReturnImageByteArrayToCaller == false)
                {
                    m_oJalmeLio.DisplayStatus(this.Text, "Sending Print to Database");
                    oRENSAFENCommXML = new clsMUGPDACommXML();

                    oRENSAFENCommXML.CommURL = m_sCommURL;
                    oRENSAFENCommXML.SQLServer = m_sSQLServer;
                    oRENSAFENCommXML.DSN = m_sDSN;
                    oRENSAFENCommXML.DBUserName = m_sDBUserName;
                    oRENSAFENCommXML.DBPassword = m_sDBPassword;

                    // The finger code, not its description, is sent, along with the file extension
                    // as the image type.
                    iResult = oRENSAFENCommXML.EnrollFingerprint(m_sSite, m_sSI_ID, m_sUserName, m_sTop_D_ID, m_sParent_D_ID, m_sD_ID,
                        m_sTop_R_ID, m_sParent_R_ID, m_sR_ID, m_sF_ID, m_sFI_ID, GetFingerForText(txtFinger.Text), sImageType, bImageByteArray);

                    if (iResult != 0)
                    {
                        m_oJalmeLio.HideStatus();
                        m_sLastError = oRENSAFENCommXML.LastError();
                        return (1);
                    }
                    // Marks the dialog result as successful even if later captures are discarded.
                    m_bPrintsSaved = true;
                }

                m_oJalmeLio.HideStatus();
                return (0);
            }
            catch (Exception ex)
            {
                m_oJalmeLio.HideStatus();
                m_sLastError = "frmFingerImport.SaveFingerprint (" + sStep + "): " + ex.Message;
                return (1);
            }
        }

        /// <summary>
        /// Replaces the raw capture: removes the old BMP and any leftover scanner file, has
        /// fnSaveToFile write a new one, moves it to m_sFileName plus ".bmp" and shows it in
        /// pbImage. Scanner failures return their code; exceptions return 1 with the step name.
        /// </summary>
        private int WriteCameraImageToFile()
        {
            int iResult = 0;
            string sStep = "begin";

            try
            {
                // File.Move throws if the target exists, so both the target and a leftover source
                // are removed first.
                if (File.Exists(m_sFileName + ".bmp"))
                {
                    File.Delete(m_sFileName + ".bmp");
                }

                if (File.Exists(m_sSymbolFingerFileName))
                {
                    File.Delete(m_sSymbolFingerFileName);
                }

                sStep = "fnSaveToFile";
                // fnSaveToFile must leave its file under m_sSymbolFingerFileName, since the move
                // below looks for that name.
                iResult = fnSaveToFile();
                if (iResult != 0)
                {
                    this.SetLastScannerError(iResult);
                    return (iResult);
                }

                sStep = "move file";
                File.Move(m_sSymbolFingerFileName, m_sFileName + ".bmp");

                sStep = "pb image";
                // The shown bitmap is loaded from the moved file, so later saves and scoring use
                // the same file the operator sees.
                pbImage.Image = new Bitmap(m_sFileName + ".bmp");

                sStep = "done";
                return (0);
            }
            catch (OutOfMemoryException ex)
            {
                // Out of memory is reported separately so the message names it even when
                // ex.Message is terse.
                m_sLastError = "frmFingerImport.WriteCameraImageToFile (" + sStep + "): " + "Out of memory - " + ex.Message;
                return (1);
            }
            catch (Exception ex)
            {
                m_sLastError = "frmFingerImport.WriteCameraImageToFile (" + sStep + "): " + ex.Message;
                return (1);
            }
        }

        /// <summary>
        /// Scores the raw BMP with QualityCheckFC2, which fills the score and minutiae count
        /// through the ref parameters; the base width and height it returns are discarded. Returns
        /// 1 with the library's error text on failure.
        /// </summary>
        private int ScoreFingerprint(ref long lQualityScore, ref long lMinutiaCount)
        {
            string sFile;
            clsMUGPDAFPQualityCheck oMUGPDAFPQualityCheck;
            long lBaseWidth = 0;
            long lBaseHeight = 0;
            int iResult;

            try
            {
                sFile = m_sFileName + ".bmp";
                if (File.Exists(sFile) == false)
                {
                    m_sLastError = "FingerSave: Cannot access finger image";
                    return (1);
                }

                oMUGPDAFPQualityCheck = new clsMUGPDAFPQualityCheck();

                iResult = oMUGPDAFPQualityCheck.QualityCheckFC2(m_sFileName + ".bmp", ref lQualityScore, ref lMinutiaCount, ref lBaseWidth, ref lBaseHeight);
                if (iResult != 0)
                {
                    m_sLastError = oMUGPDAFPQualityCheck.LastError();
                    oMUGPDAFPQualityCheck = null;
                    return (1);
                }
                oMUGPDAFPQualityCheck = null;
                return (0);
            }
            catch (Exception ex)
            {
                m_sLastError = "frmFingerImport.ScoreFingerprint: " + ex.Message;
                return (1);
            }
        }

        /// <summary>
        /// Cancel in live mode only raises m_bCancelled for the next TimerLive tick; otherwise it
        /// sets m_bOK by mode, shuts the camera down unless keep-alive is set, and closes the
        /// dialog.
        /// </summary>
        private void btnCancel_Click(object sender, System.EventArgs e)
        {
            try
            {
                if (btnCancel.Enabled == false)
                    return;

                if (m_bLive)
                {
                    m_bCancelled = true;
                }
                else
                {
                    int iResult;
                    // Returning bytes to the caller, Cancel always means failure; in database
                    // mode, prints already enrolled still count as success.
                    if (m_bReturnImageByteArrayToCaller)
                    {
                        m_bOK = false;
                    }
                    else
                    {
                        m_bOK = m_bPrintsSaved;
                    }
                    if (m_bKeepAlive == false)
                    {
                        iResult = DeInitCamera();
                        if (iResult != 0)
                        {
                            MessageBox.Show(m_sLastError, this.Text, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1);
                        }
                    }
                    this.Close();
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("frmFingerImport.btnCancel_Click: " + ex.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1);
            }
        }

        /// <summary>
        /// Form-wide key handler: Return presses OK; F5 presses OK when a passed capture is frozen,
        /// otherwise Action. Both set m_bOKClicked, so a following txtFinger click is ignored once.
        /// </summary>
        private void DoKeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return)
            {
                e.Handled = true;
                m_bOKClicked = true;
                btnOK_Click(null, null);
                return;
            }
            if (e.KeyCode == Keys.F5)
            {
                // F5 acts as OK only for a passed capture outside live mode; in every other state
                // it starts, freezes or restarts capture.
                if ((m_bImageCaptured == true) && (m_bLive == false))
                {
                    e.Handled = true;
                    m_bOKClicked = true;
                    btnOK_Click(null, null);
                    return;
                }
                e.Handled = true;
                m_bOKClicked = true;
                btnAction_Click(null, null);
                return;
            }
        }

        private void mnuAction_Click(object sender, System.EventArgs e)
        {
            this.btnAction_Click(sender, e);
        }

        private void mnuCancel_Click(object sender, System.EventArgs e)
        {
            this.btnCancel_Click(sender, e);
        }

        /// <summary>
        /// One preview poll: capture a frame, then stop on an error or a pending cancel, freeze
        /// through DoAction once auto-capture has two good frames in a row, or re-arm for another
        /// poll after 10 ms.
        /// </summary>
        private void TimerLive_Tick(object sender, System.EventArgs e)
        {
            int iResult = 0;
            // Disabled first so a slow capture or a message box cannot let the next tick start a
            // second fnCapturePrint.
            TimerLive.Enabled = false;
            
            try
            {
                // Any error other than no, poor or faint finger ends live mode, clears the image
                // and restores the idle buttons before the message is shown.
                iResult = CaptureOnePrint();
                if (iResult != 0)
                {
                    pbImage.Image = null;
                    m_bCancelled = false;
                    m_bLive = false;
                    m_bImageCaptured = false;
                    m_iNumGoodPreviews = 0;
                    lblStatus.Text = "";
                    lblCaptured.Visible = false;
                    lblScore.Visible = false;
                    lblStatus.Visible = true;
                    this.EnableButtons();
                    MessageBox.Show(this.m_sLastError);
                    return;
                }
                // Cancel is checked only after the frame was taken, so a pending capture finishes
                // before the preview stops.
                if (m_bCancelled == true)
                {
                    pbImage.Image = null;
                    m_bCancelled = false;
                    m_bLive = false;
                    m_bImageCaptured = false;
                    m_iNumGoodPreviews = 0;
                    lblStatus.Text = "Cancelled";
                    lblCaptured.Visible = false;
                    lblScore.Visible = false;
                    lblStatus.Visible = true;
                    this.EnableButtons();
                }
                else
                {
                    // With the hidden checkbox checked by default, auto-capture fires on the first
                    // tick that sees two or more consecutive good frames; DoAction's freeze branch
                    // stops the timer and saves the frame.
                    if ((chkAutoCapture.Checked) && (m_iNumGoodPreviews > 1))
                    {
                        lblStatus.Text = "Autocapturing ...";
                        lblStatus.Refresh();
                        iResult = DoAction();
                        if (iResult != 0)
                        {
                            pbImage.Image = null;
                            MessageBox.Show(this.m_sLastError);
                            return;
                        }
                    }
                    else
                    {
                        // The timer is re-armed only on this path; every other exit leaves it
                        // stopped.
                        TimerLive.Interval = 10;
                        TimerLive.Enabled = true;
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("frmFingerImport.TimerLive: " + ex.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1);
            }
        }

        /// <summary>
        /// Moves focus back to the form so keys keep reaching DoKeyDown after the checkbox changes.
        /// </summary>
        private void chkAutoCapture_CheckStateChanged(object sender, System.EventArgs e)
        {
            this.Focus();
        }

        /// <summary>
        /// Maps a finger code to its description by a linear search of m_cCodes; an unknown or null
        /// code gives an empty string, for example "RI" gives "Right Index" and "XX" gives "".
        /// </summary>
        private string GetTextForFinger(string sFinger)
        {
            foreach (clsCode oCode in m_cCodes)
            {
                if (oCode.Code == sFinger)
                    return (oCode.Description);
            }
            return ("");
        }

        /// <summary>
        /// Reverse of GetTextForFinger: "Right Index" gives "RI" and an empty or unknown label
        /// gives "".
        /// </summary>
        private string GetFingerForText(string sText)
        {
            foreach (clsCode oCode in m_cCodes)
            {
                if (oCode.Description == sText)
                    return (oCode.Code);
            }
            return ("");
        }

        /// <summary>
        /// Opens the finger picker with the current finger and the limit settings, pausing preview
        /// polling while it is shown. TimerLive is restored from m_bLive on every exit, and the
        /// label changes only when the picker returns OK with a non-empty code.
        /// </summary>
        private void txtFinger_Click(object sender, System.EventArgs e)
        {
            clsMUGPDAFingerSelect oRENSAFENFingerSelect = new clsMUGPDAFingerSelect();
            bool bOK = false;

            // A click straight after OK or a handled key is consumed here once, and the flag is
            // cleared.
            if (m_bOKClicked)
            {
                m_bOKClicked = false;
                return;
            }

            if (this.m_bLive == true)
            {
                this.TimerLive.Enabled = false;
            }

            oRENSAFENFingerSelect.Finger = GetFingerForText(txtFinger.Text);
            oRENSAFENFingerSelect.LimitFingers = this.m_bLimitFingers;
            oRENSAFENFingerSelect.LimitedFingers = this.m_sLimitedFingers;
            oRENSAFENFingerSelect.NumLimitedFingers = this.m_iNumLimitedFingers;
            bOK = oRENSAFENFingerSelect.Display();
            if (bOK == false)
            {
                this.TimerLive.Enabled = this.m_bLive;
                return;
            }
            // An OK with no finger chosen keeps the previous label.
            if (oRENSAFENFingerSelect.Finger == "")
            {
                this.TimerLive.Enabled = this.m_bLive;
                return;
            }
            txtFinger.Text = GetTextForFinger(oRENSAFENFingerSelect.Finger);
            this.TimerLive.Enabled = this.m_bLive;
            return;
        }

        /// <summary>
        /// Tapping the image reveals the quality checkbox, which otherwise shows only after two
        /// poor-quality captures.
        /// </summary>
        private void pbImage_Click(object sender, System.EventArgs e)
        {
            this.lblQuality.Visible = true;
            this.chkQuality.Visible = true;
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            // Only designer components are released here; the scanner is shut down by the Disposed
            // and HandleDestroyed handlers or by OK and Cancel.
            if( disposing )
            {
                if (components != null) 
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.inputPanel1 = new Microsoft.WindowsCE.Forms.InputPanel();
            this.Timer1 = new System.Windows.Forms.Timer();
            this.btnAction = new System.Windows.Forms.Button();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.pbImage = new System.Windows.Forms.PictureBox();
            this.lblStatus = new System.Windows.Forms.Label();
            this.mainMenu1 = new System.Windows.Forms.MainMenu();
            this.mnuAction = new System.Windows.Forms.MenuItem();
            this.mnuCancel = new System.Windows.Forms.MenuItem();
            this.TimerLive = new System.Windows.Forms.Timer();
            this.chkAutoCapture = new System.Windows.Forms.CheckBox();
            this.lblAutoCapture = new System.Windows.Forms.Label();
            this.lblCaptured = new System.Windows.Forms.Label();
            this.txtFinger = new System.Windows.Forms.LinkLabel();
            this.lblScore = new System.Windows.Forms.Label();
            this.lblQuality = new System.Windows.Forms.Label();
            this.chkQuality = new System.Windows.Forms.CheckBox();
            this.SuspendLayout();
            // 
            // Timer1
            // 
            this.Timer1.Tick += new System.EventHandler(this.Timer1_Tick);
            // 
            // btnAction
            // 
            this.btnAction.Location = new System.Drawing.Point(4, 3);
            this.btnAction.Name = "btnAction";
            this.btnAction.Size = new System.Drawing.Size(76, 30);
            this.btnAction.TabIndex = 19;
            this.btnAction.Text = "Capture";
            this.btnAction.Click += new System.EventHandler(this.btnAction_Click);
            this.btnAction.KeyDown += new System.Windows.Forms.KeyEventHandler(this.DoKeyDown);
            // 
            // btnOK
            // 
            this.btnOK.Location = new System.Drawing.Point(4, 38);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(76, 30);
            this.btnOK.TabIndex = 20;
            this.btnOK.Text = "OK";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            this.btnOK.KeyDown += new System.Windows.Forms.KeyEventHandler(this.DoKeyDown);
            // 
            // btnCancel
            // 
            this.btnCancel.Location = new System.Drawing.Point(4, 159);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(76, 30);
            this.btnCancel.TabIndex = 21;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            this.btnCancel.KeyDown += new System.Windows.Forms.KeyEventHandler(this.DoKeyDown);
            // 
            // pbImage
            // 
            this.pbImage.Location = new System.Drawing.Point(86, 3);
            this.pbImage.Name = "pbImage";
            this.pbImage.Size = new System.Drawing.Size(151, 186);
            this.pbImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pbImage.Click += new System.EventHandler(this.pbImage_Click);
            // 
            // lblStatus
            // 
            this.lblStatus.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold);
            this.lblStatus.Location = new System.Drawing.Point(11, 221);
            this.lblStatus.Name = "lblStatus";
            this.lblStatus.Size = new System.Drawing.Size(226, 41);
            this.lblStatus.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // mainMenu1
            // 
            this.mainMenu1.MenuItems.Add(this.mnuAction);
            this.mainMenu1.MenuItems.Add(this.mnuCancel);
            // 
            // mnuAction
            // 
            this.mnuAction.Text = "Capture";
            this.mnuAction.Click += new System.EventHandler(this.mnuAction_Click);
            // 
            // mnuCancel
            // 
            this.mnuCancel.Text = "Cancel";
            this.mnuCancel.Click += new System.EventHandler(this.mnuCancel_Click);
            // 
            // TimerLive
            // 
            this.TimerLive.Tick += new System.EventHandler(this.TimerLive_Tick);
            // 
            // chkAutoCapture
            // 
            this.chkAutoCapture.Checked = true;
            this.chkAutoCapture.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkAutoCapture.Location = new System.Drawing.Point(3, 125);
            this.chkAutoCapture.Name = "chkAutoCapture";
            this.chkAutoCapture.Size = new System.Drawing.Size(23, 24);
            this.chkAutoCapture.TabIndex = 24;
            this.chkAutoCapture.Visible = false;
            this.chkAutoCapture.CheckStateChanged += new System.EventHandler(this.chkAutoCapture_CheckStateChanged);
            this.chkAutoCapture.KeyDown += new System.Windows.Forms.KeyEventHandler(this.DoKeyDown);
            // 
            // lblAutoCapture
            // 
            this.lblAutoCapture.Font = new System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Regular);
            this.lblAutoCapture.Location = new System.Drawing.Point(4, 114);
            this.lblAutoCapture.Name = "lblAutoCapture";
            this.lblAutoCapture.Size = new System.Drawing.Size(74, 15);
            this.lblAutoCapture.Text = "AutoCapture:";
            this.lblAutoCapture.Visible = false;
            // 
            // lblCaptured
            // 
            this.lblCaptured.BackColor = System.Drawing.Color.WhiteSmoke;
            this.lblCaptured.Font = new System.Drawing.Font("Tahoma", 14F, System.Drawing.FontStyle.Bold);
            this.lblCaptured.ForeColor = System.Drawing.Color.Green;
            this.lblCaptured.Location = new System.Drawing.Point(11, 221);
            this.lblCaptured.Name = "lblCaptured";
            this.lblCaptured.Size = new System.Drawing.Size(226, 25);
            this.lblCaptured.Text = "Fingerprint Captured";
            this.lblCaptured.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            this.lblCaptured.Visible = false;
            // 
            // txtFinger
            // 
            this.txtFinger.Font = new System.Drawing.Font("Tahoma", 14F, System.Drawing.FontStyle.Underline);
            this.txtFinger.Location = new System.Drawing.Point(4, 195);
            this.txtFinger.Name = "txtFinger";
            this.txtFinger.Size = new System.Drawing.Size(233, 25);
            this.txtFinger.TabIndex = 35;
            this.txtFinger.Text = "<finger>";
            this.txtFinger.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            this.txtFinger.Click += new System.EventHandler(this.txtFinger_Click);
            this.txtFinger.KeyDown += new System.Windows.Forms.KeyEventHandler(this.DoKeyDown);
            // 
            // lblScore
            // 
            this.lblScore.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold);
            this.lblScore.Location = new System.Drawing.Point(11, 248);
            this.lblScore.Name = "lblScore";
            this.lblScore.Size = new System.Drawing.Size(226, 15);
            this.lblScore.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            this.lblScore.Visible = false;
            // 
            // lblQuality
            // 
            this.lblQuality.Font = new System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Regular);
            this.lblQuality.Location = new System.Drawing.Point(6, 81);
            this.lblQuality.Name = "lblQuality";
            this.lblQuality.Size = new System.Drawing.Size(74, 15);
            this.lblQuality.Text = "Quality:";
            this.lblQuality.Visible = false;
            // 
            // chkQuality
            // 
            this.chkQuality.Location = new System.Drawing.Point(5, 92);
            this.chkQuality.Name = "chkQuality";
            this.chkQuality.Size = new System.Drawing.Size(23, 24);
            this.chkQuality.TabIndex = 41;
            this.chkQuality.Visible = false;
            // 
            // frmFingerImport
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.BackColor = System.Drawing.Color.WhiteSmoke;
            this.ClientSize = new System.Drawing.Size(240, 268);
            this.ControlBox = false;
            this.Controls.Add(this.lblQuality);
            this.Controls.Add(this.chkQuality);
            this.Controls.Add(this.lblScore);
            this.Controls.Add(this.txtFinger);
            this.Controls.Add(this.lblCaptured);
            this.Controls.Add(this.lblAutoCapture);
            this.Controls.Add(this.chkAutoCapture);
            this.Controls.Add(this.lblStatus);
            this.Controls.Add(this.btnAction);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.pbImage);
            this.Menu = this.mainMenu1;
            this.Name = "frmFingerImport";
            this.Text = "MC75 Finger Import";
            this.Load += new System.EventHandler(this.frmFingerImport_Load);
            this.Closed += new System.EventHandler(this.frmFingerImport_Closed);
            this.Disposed += new System.EventHandler(this.frmFingerImport_Disposed);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.DoKeyDown);
            this.HandleDestroyed += new System.EventHandler(this.frmFingerImport_HandleDestroyed);
            this.ResumeLayout(false);

        }
        #endregion
    }
}
