/*
 * Runs a modal fingerprint capture dialog. A scanner object from the BSCR library feeds a live
 * preview, and the user or an auto-capture timer freezes a frame. The frozen frame is turned into
 * an 8-bit BMP, converted to the requested image type, optionally Huffman-compressed, and then
 * either handed back to the caller as bytes or enrolled in a database through the XML
 * communication class. Display shows the form, and Load arms Timer1, whose single tick runs
 * DisplayInit to lay out controls, build the finger code list and start the scanner. Shared flags
 * hold the capture state: m_bLive drives the thread-pool refresh loop and TimerLive, the picture
 * box's Paint handler counts m_iNumGoodPreviews, and m_bImageCaptured and m_bPrintsSaved decide
 * what OK and Cancel return.
 */
using MUGPDAIFImportUI;
using LordaRel;
using MUGPDACommXML;
using MUGPDAFPQualityCheck;
using JalmeLio;
using MUGPDAFingerSelect;
using MUGPDAHuffman;
using MUGPDAImageConvert;
using System;
using System.Threading;
using System.IO;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Microsoft.WindowsCE.Forms;
using Symbol.BSCR;

namespace GarleTix
{
    public class frmFingerImportNew : System.Windows.Forms.Form
	{
		#region C functions
		/// <summary>
		/// Native routine that receives the raw 24-bit pixel rows of the last frame, with the image
		/// width and height passed by reference, so it can change m_iImageWidth and m_iImageHeight.
		/// WriteCameraImageToFile treats a non-zero return as failure and afterwards moves
		/// m_sSymbolFingerFileName into place, so a successful call must leave that file behind.
		/// </summary>
		[DllImport("GarleTixLl.dll", CharSet=CharSet.Ansi) ]
		private static extern int fnMake8BitBitmap(ref ushort lImageWidth, ref ushort lImageHeight, byte[] oArr);
		#endregion
		#region winapi
		/// <summary>
		/// GDI imports from coredll used by CopyToBpp to blit a bitmap into a new DIB section and
		/// then release the device contexts and objects.
		/// </summary>
		[DllImport("coredll.dll")]
		public static extern bool DeleteObject(IntPtr hObject);
		[DllImport("coredll.dll")]
		public static extern IntPtr GetDC (IntPtr hwnd);
		[DllImport("coredll.dll")]
		public static extern IntPtr CreateCompatibleDC (IntPtr hdc); 
		[DllImport("coredll.dll")]
		public static extern int ReleaseDC(IntPtr hwnd, IntPtr hdc);
		[DllImport("coredll.dll")]
		public static extern int DeleteDC(IntPtr hdc);
		[DllImport("coredll.dll")]
		public static extern IntPtr SelectObject(IntPtr hdc, IntPtr hgdiobj);
		[DllImport("coredll.dll")]
		public static extern int BitBlt(IntPtr hdcDst, int xDst, int yDst,
			int w, int h, IntPtr hdcSrc,
			int xSrc, int ySrc, int rop);

		/// <summary>
		/// Raster operation for BitBlt that copies source pixels straight to the destination.
		/// </summary>
		static int SRCCOPY = 0xCC0020;

		[DllImport("coredll.dll")]
		private static extern IntPtr CreateDIBSection(IntPtr hdc, 
			ref BITMAPINFO bmi, 
			uint Usage, 
			out IntPtr bits, 
			IntPtr hSection, 
			uint dwOffset);
	
		/// <summary>
		/// BI_RGB marks the DIB as uncompressed; DIB_RGB_COLORS says the colour table holds literal
		/// RGB values rather than palette indices.
		/// </summary>
		static uint BI_RGB = 0;
		static uint DIB_RGB_COLORS = 0;

		/// <summary>
		/// Managed layout of a BITMAPINFOHEADER (biSize through biClrImportant) followed directly
		/// by its colour table, passed by ref to CreateDIBSection.
		/// </summary>
		public struct BITMAPINFO
		{
			public uint biSize;
			public int biWidth, biHeight; 
			public short biPlanes, biBitCount;
			public uint biCompression, biSizeImage;
			public int biXPelsPerMeter, biYPelsPerMeter;
			public uint biClrUsed, biClrImportant;

			/// <summary>
			/// Marshalled inline as exactly 256 entries, so the array must be allocated with 256
			/// elements even for a 1-bit image; the struct is then 40 header bytes plus 1024 table
			/// bytes.
			/// </summary>
			[MarshalAs (UnmanagedType.ByValArray, SizeConst=256)]
			public uint[] cols;
		}
		#endregion
		#region declarations
		/// <summary>
		/// Folder of the running assembly with a trailing separator, e.g. a folder "\App" gives
		/// "\App\", so file names can be appended directly.
		/// </summary>
		private string		m_sPath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) + System.IO.Path.DirectorySeparatorChar;
		/// <summary>
		/// Relative name with no folder; WriteCameraImageToFile deletes it beforehand and moves it
		/// onto m_sFileName + ".bmp" after the native conversion.
		/// </summary>
		private string		m_sSymbolFingerFileName = "SymbolFinger.bmp";
		/// <summary>
		/// Base path without extension for every working file: ".bmp" for the 8-bit image, "." plus
		/// the type extension for the converted image, and a further ".cmp" for the compressed
		/// copy.
		/// </summary>
		private string		m_sFileName;
		/// <summary>
		/// Identifiers and connection settings set by the caller before Display; SaveFingerprint
		/// passes them unchanged to the XML communication class when enrolling a print.
		/// </summary>
		public string		m_sTop_R_ID = "";
		public string		m_sParent_R_ID = "";
		public string		m_sR_ID = "";
		public string		m_sCommURL;
		public string		m_sSQLServer;
		public string		m_sDSN;
		public string		m_sDBUserName;
		public string		m_sDBPassword;
		public string		m_sSite;
		public string		m_sSI_ID;
		public string		m_sUserName;
		public string		m_sPassword;
		public string		m_sTop_D_ID;
		public string		m_sParent_D_ID;
		public string		m_sD_ID;
		public string		m_sF_ID;
		public string		m_sFI_ID;
		/// <summary>
		/// Finger codes built by FillFingerprintFieldLocal; GetTextForFinger and GetFingerForText
		/// iterate it, so they throw if called before DisplayInit has filled it.
		/// </summary>
		private ArrayList	m_cCodes;
		private JalmeLio.clsJalmeLio m_oJalmeLio = new clsJalmeLio();
		/// <summary>
		/// When true, OK requires a capture and returns the encoded bytes in m_oImageByteArray and
		/// the finger code in m_sFinger instead of enrolling the print.
		/// </summary>
		public bool			m_bReturnImageByteArrayToCaller;
		public byte[]		m_oImageByteArray;
		private Bitmap		m_oBMP;
		/// <summary>
		/// Target image type for SaveFingerprint; its file extension also names the converted file.
		/// </summary>
		public clsIFImportUI.MUGPDAImageType m_eImageType;
		/// <summary>
		/// Finger code passed in, and in return mode passed back out; an empty value makes
		/// DisplayInit preselect "RI" (Right Index).
		/// </summary>
		public string		m_sFinger;
		/// <summary>
		/// Message for the most recent failure; methods returning 1 fill it and the event handlers
		/// show it.
		/// </summary>
		public string		m_sLastError = "";
		/// <summary>
		/// When set, SaveFingerprint sends the Huffman-compressed ".cmp" file instead of the
		/// converted image.
		/// </summary>
		public bool			m_bCompress;
		public bool			m_bLocal;
		/// <summary>
		/// Passed through to the finger picker to restrict which fingers it offers.
		/// </summary>
		public bool			m_bLimitFingers;
		public string[]		m_sLimitedFingers;
		public int			m_iNumLimitedFingers;
		/// <summary>
		/// Scanner object created in InitCamera and released in DeInitCamera;
		/// RefreshPictureBoxMethod grabs preview frames from it.
		/// </summary>
		private Symbol.BSCR.BSCR m_oBSCR;

		/// <summary>
		/// Image size handed by ref to fnMake8BitBitmap; DisplayInit also uses the ratio to size
		/// the preview box, e.g. 256/360 of its height.
		/// </summary>
		private ushort		m_iImageWidth = 256;
		private ushort		m_iImageHeight = 360;

		/// <summary>
		/// Set once the scanner's first Ready state has started the live preview, so later Ready
		/// states only re-enable the Capture button.
		/// </summary>
		private bool		m_bFirstLiveDone;
		/// <summary>
		/// True while the preview runs: the refresh thread loops on it, TimerLive re-arms only
		/// while it holds, and Cancel only flags m_bCancelled while it is set.
		/// </summary>
		private bool		m_bLive;
		private bool		m_bCameraInited;
		private bool		m_bKeepAlive;
		/// <summary>
		/// Preview frames painted since live mode began; TimerLive auto-captures once it exceeds 1,
		/// and a manual freeze needs it above 0.
		/// </summary>
		private int			m_iNumGoodPreviews;
		/// <summary>
		/// True after a frame is frozen; cleared when live mode starts again or is cancelled.
		/// </summary>
		private bool		m_bImageCaptured;
		/// <summary>
		/// Set only after a successful database enrollment; in non-return mode OK and Cancel return
		/// it as m_bOK, so a user who saved and then re-captured without saving still gets true.
		/// </summary>
		private bool		m_bPrintsSaved;
		/// <summary>
		/// Input panel state saved in Load and restored by Display after the dialog closes, because
		/// DisplayInit turns the panel off.
		/// </summary>
		private bool		m_bInputPanelEnabled;
		/// <summary>
		/// Set by Cancel during live mode; the next TimerLive tick performs the actual stop.
		/// </summary>
		private bool		m_bCancelled;
		public bool			m_bOK;
		/// <summary>
		/// Set by OK and by the Enter and F5 keys; the next txtFinger_Click sees it, clears it and
		/// returns without opening the finger picker.
		/// </summary>
		private bool		m_bOKClicked;
		#endregion
		#region delegates
		/// <summary>
		/// Used to marshal RefreshPictureBoxMethod from the thread-pool loop onto the UI thread
		/// through Invoke.
		/// </summary>
		private delegate void PicureBoxRefreshDelegate();
		#endregion
		#region windows form

		#region form designer declarations
		private System.ComponentModel.IContainer components;
		private Microsoft.WindowsCE.Forms.InputPanel inputPanel1;
		private System.Windows.Forms.LinkLabel txtFinger;
		private System.Windows.Forms.MenuItem mnuCancel;
		private System.Windows.Forms.Timer TimerLive;
		private Label lblCaptured;
		private Label lblAutoCapture;
		private CheckBox chkAutoCapture;
		private MenuItem mnuAction;
		private Label lblScore;
		internal Button btnOK;
		private System.Windows.Forms.Timer Timer1;
		private MainMenu mainMenu1;
		private Label lblStatus;
		internal Button btnAction;
		internal Button btnCancel;
		internal PictureBox pbImage;
		#endregion
		#region constructor
		public frmFingerImportNew ()
		{
			InitializeComponent();
			// Built from the assembly folder, e.g. "\App\" gives "\App\MUGPDAFinger".
			m_sFileName = m_sPath + "MUGPDAFinger";
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}
		#endregion
		#region public interface functions
		
		/// <summary>
		/// ShowDialog blocks until one of the Close paths runs; only then is the saved input panel
		/// state restored and m_bOK, set by OK or Cancel, returned.
		/// </summary>
		public bool Display ()
		{
			ShowDialog();

			inputPanel1.Enabled = m_bInputPanelEnabled;

			return m_bOK;
		}
		#endregion
		#region event handlers
		/// <summary>
		/// Only records the input panel state and arms a 10 ms timer; the scanner and layout work
		/// happen in Timer1_Tick, after Load returns.
		/// </summary>
		private void frmFingerImportNew_Load(object sender, System.EventArgs e)
		{
			m_bInputPanelEnabled = inputPanel1.Enabled;
			txtFinger.Text = "";

			Timer1.Interval = 10;
			Timer1.Enabled = true;
		}
		/// <summary>
		/// When m_bKeepAlive is set, the camera is released here on close; otherwise the OK and
		/// Cancel paths release it before calling Close.
		/// </summary>
		private void frmFingerImportNew_Closed(object sender, System.EventArgs e)
		{
			int iResult = 0;

			if (m_bKeepAlive) 
			{
				iResult = DeInitCamera();
				if(iResult != 0) 
				{
					MessageBox.Show(m_sLastError, this.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.None , System.Windows.Forms.MessageBoxDefaultButton.Button1);
				}
			}
		}
		/// <summary>
		/// Disabling the timer first makes this a one-shot. On failure Cancel is re-enabled,
		/// because DisplayInit disabled the buttons and the user still needs a way out.
		/// </summary>
		private void Timer1_Tick(object sender, System.EventArgs e)
		{
			int iResult;

			Timer1.Enabled = false;

			iResult = DisplayInit();
			
			if (iResult != 0)
			{
				MessageBox.Show(m_sLastError, this.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.None , System.Windows.Forms.MessageBoxDefaultButton.Button1);
				btnCancel.Enabled = true;
			}
		}
		/// <summary>
		/// The Enabled check matters because this handler is also called from the menu, from F5 and
		/// from the scanner's Ready event, none of which go through the button's own disabled
		/// state.
		/// </summary>
		private void btnAction_Click(object sender, System.EventArgs e)
		{
			int iResult;

			try
			{
				if (!btnAction.Enabled) return;

				iResult = DoAction();
				// A failure hides the captured and score labels and shows an empty status before
				// the message box.
				if(iResult != 0) 
				{
					lblStatus.Text = "";
					lblCaptured.Visible = false;
					lblScore.Visible = false;
					lblStatus.Visible = true;
					MessageBox.Show(m_sLastError, this.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.None , System.Windows.Forms.MessageBoxDefaultButton.Button1);
					return;
				}
			}
			catch(Exception oE)
			{
				MessageBox.Show("frmFingerImportNew.btnAction_Click: " + oE.Message, this.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.None , System.Windows.Forms.MessageBoxDefaultButton.Button1);
			}
		}

		/// <summary>
		/// Works in two modes. In return mode one click saves to bytes and closes. Otherwise the
		/// button text set by DoAction picks the step: "Save" enrolls the print and relabels the
		/// button "OK", and a click on "OK" closes with m_bOK equal to m_bPrintsSaved. btnOK stays
		/// disabled until a frame is frozen, so Enter does nothing before that.
		/// </summary>
		private void btnOK_Click(object sender, System.EventArgs e)
		{
			int iResult;

			try
			{
				if (!btnOK.Enabled) return;

				m_bOKClicked = true;
				if (m_bReturnImageByteArrayToCaller)
				{
					// Return mode needs a frozen frame; without one the dialog stays open.
					if (!m_bImageCaptured)
					{
						MessageBox.Show("Please capture a fingerprint or click Cancel.", this.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.None , System.Windows.Forms.MessageBoxDefaultButton.Button1);
						return;
					}
				}
				if (m_bReturnImageByteArrayToCaller && m_bImageCaptured)
				{
					iResult = SaveFingerprint();
					if(iResult != 0) 
					{
						MessageBox.Show(m_sLastError, this.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.None , System.Windows.Forms.MessageBoxDefaultButton.Button1);
						return;
					}

					// The scanner is released before Close unless m_bKeepAlive leaves that to the
					// Closed handler; a release error is shown but does not stop the close.
					if (!m_bKeepAlive) 
					{
						iResult = DeInitCamera();
						if(iResult != 0) 
						{
							MessageBox.Show(m_sLastError, this.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.None , System.Windows.Forms.MessageBoxDefaultButton.Button1);
						}
					}
					m_bOK = true;
					Close();
				}
				else
				{
					if (btnOK.Text == "OK")
					{
						if (!m_bKeepAlive) 
						{
							iResult = DeInitCamera();
							if(iResult != 0) 
							{
								MessageBox.Show(m_sLastError, this.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.None , System.Windows.Forms.MessageBoxDefaultButton.Button1);
							}
						}
						m_bOK = m_bPrintsSaved;
						Close();
					}
					else
					{
						iResult = SaveFingerprint();
						if(iResult != 0) 
						{
							MessageBox.Show(m_sLastError, this.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.None , System.Windows.Forms.MessageBoxDefaultButton.Button1);
							return;
						}
					
						// After a successful save, the next click takes the close branch above.
						btnOK.Text = "OK";
					}
				}
			}
			catch(Exception oE)
			{
				MessageBox.Show("frmFingerImportNew.btnOK_Click: " + oE.Message, this.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.None , System.Windows.Forms.MessageBoxDefaultButton.Button1);
			}
		}
		/// <summary>
		/// During live mode Cancel only raises m_bCancelled, so that TimerLive stops the preview
		/// and resets the state. Outside live mode it closes, returning false in return mode and
		/// m_bPrintsSaved otherwise.
		/// </summary>
		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			int iResult;

			try
			{
				if (!btnCancel.Enabled) return;

				if (m_bLive)
				{
					m_bCancelled = true;
				}
				else
				{
					if (m_bReturnImageByteArrayToCaller)
					{
						m_bOK = false;
					}
					else
					{
						m_bOK = m_bPrintsSaved;
					}

					if (!m_bKeepAlive) 
					{
						iResult = DeInitCamera();
						if(iResult != 0) 
						{
							MessageBox.Show(m_sLastError, this.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.None , System.Windows.Forms.MessageBoxDefaultButton.Button1);
						}
					}
					Close();
				}
			}
			catch(Exception oE)
			{
				MessageBox.Show("frmFingerImportNew.btnCancel_Click: " + oE.Message, this.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.None , System.Windows.Forms.MessageBoxDefaultButton.Button1);
			}
		}
		/// <summary>
		/// Enter always acts as OK. F5 acts as OK once a frame is frozen and live mode is off, and
		/// otherwise as Capture or Freeze. Both keys set m_bOKClicked, which swallows the next
		/// txtFinger click.
		/// </summary>
		private void DoKeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Return)
			{
				e.Handled = true;
				m_bOKClicked = true;
				btnOK_Click(null, null);
			}
			else
			{
				if(e.KeyCode == Keys.F5)
				{
					if (m_bImageCaptured && !m_bLive)
					{
						e.Handled = true;
						m_bOKClicked = true;
						btnOK_Click(null, null);
					}
					else
					{
						e.Handled = true;
						m_bOKClicked = true;
						btnAction_Click(null, null);
					}
				}
			}
		}
		private void mnuAction_Click(object sender, System.EventArgs e)
		{
			btnAction_Click(sender, e);
		}

		private void mnuCancel_Click(object sender, System.EventArgs e)
		{
			btnCancel_Click(sender, e);
		}
		/// <summary>
		/// Each tick switches the timer off on entry and re-arms it at 100 ms only on the path that
		/// keeps waiting, so a cancel, an auto-capture or an exception ends polling until DoAction
		/// starts it again.
		/// </summary>
		private void TimerLive_Tick(object sender, System.EventArgs e)
		{
			int iResult = 0;
			TimerLive.Enabled = false;

			try
			{
				// Cancelling clears m_bLive, which ends the refresh loop after its current pass,
				// and restores the buttons with Capture text.
				if (m_bCancelled)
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
					EnableButtons();
					return;
				}

				// Auto-capture waits for at least two painted preview frames, freezing on the
				// first tick after m_iNumGoodPreviews reaches 2; since m_bLive is true, DoAction
				// takes its freeze branch.
				if ((chkAutoCapture.Checked) && (m_iNumGoodPreviews > 1))
				{
					lblStatus.Text = "Autocapturing ...";
					lblStatus.Refresh();
					iResult = DoAction();
					if(iResult != 0) 
					{
						pbImage.Image = null;
						MessageBox.Show(m_sLastError);
						return;
					}
				}
				else
				{
					TimerLive.Interval = 100;
					TimerLive.Enabled = true;
				}
			}
			catch(Exception oE)
			{
				MessageBox.Show("frmFingerImportNew.TimerLive: " + oE.Message, this.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.None , System.Windows.Forms.MessageBoxDefaultButton.Button1);
			}
		}
		/// <summary>
		/// Returns focus to the form, whose KeyDown goes to DoKeyDown.
		/// </summary>
		private void chkAutoCapture_CheckStateChanged(object sender, EventArgs e)
		{
			this.Focus();
		}

		/// <summary>
		/// Opens the finger picker with the current finger code and limits. TimerLive is paused
		/// while the modal picker is open, so auto-capture and cancel are not processed, and it is
		/// re-armed only if live mode is still on. A cancelled picker or an empty choice leaves
		/// txtFinger unchanged.
		/// </summary>
		private void txtFinger_Click(object sender, System.EventArgs e)
		{
			clsMUGPDAFingerSelect oMUGPDAFingerSelect = new clsMUGPDAFingerSelect();
			bool bOK = false;

			if (m_bOKClicked)
			{
				m_bOKClicked = false;
				return;
			}

			if (m_bLive) TimerLive.Enabled = false;
			oMUGPDAFingerSelect.Finger = GetFingerForText(txtFinger.Text);
			oMUGPDAFingerSelect.LimitFingers = m_bLimitFingers;
			oMUGPDAFingerSelect.LimitedFingers = m_sLimitedFingers;
			oMUGPDAFingerSelect.NumLimitedFingers = m_iNumLimitedFingers;
			bOK = oMUGPDAFingerSelect.Display();
			
			if (bOK == false)
			{
				TimerLive.Enabled = m_bLive;
				return;
			}
			if (oMUGPDAFingerSelect.Finger == "")
			{
				TimerLive.Enabled = m_bLive;
				return;
			}
			
			txtFinger.Text = GetTextForFinger(oMUGPDAFingerSelect.Finger);

			TimerLive.Enabled = m_bLive;
		}
		#endregion
		#region initialization
		/// <summary>
		/// Designer layout; PlaceControls later repositions most of these controls from the actual
		/// client size. Each button, txtFinger, chkAutoCapture and the form send KeyDown to
		/// DoKeyDown, and chkAutoCapture starts checked but hidden, so auto-capture is on by
		/// default.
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
			this.btnAction.Click += new EventHandler(this.btnAction_Click);
			this.btnAction.KeyDown += new KeyEventHandler(this.DoKeyDown);
			// 
			// btnOK
			// 
			this.btnOK.Location = new System.Drawing.Point(4, 38);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(76, 30);
			this.btnOK.TabIndex = 20;
			this.btnOK.Text = "OK";
			this.btnOK.Click += new EventHandler(this.btnOK_Click);
			this.btnOK.KeyDown += new KeyEventHandler(this.DoKeyDown);
			// 
			// btnCancel
			// 
			this.btnCancel.Location = new System.Drawing.Point(4, 159);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(76, 30);
			this.btnCancel.TabIndex = 21;
			this.btnCancel.Text = "Cancel";
			this.btnCancel.Click += new EventHandler(this.btnCancel_Click);
			this.btnCancel.KeyDown += new KeyEventHandler(this.DoKeyDown);
			// 
			// pbImage
			// 
			this.pbImage.Location = new System.Drawing.Point(86, 3);
			this.pbImage.Name = "pbImage";
			this.pbImage.Size = new System.Drawing.Size(151, 186);
			this.pbImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.pbImage.Paint += new PaintEventHandler(this.pbImage_Paint);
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
			this.chkAutoCapture.KeyDown += new KeyEventHandler(this.DoKeyDown);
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
			this.txtFinger.KeyDown += new KeyEventHandler(this.DoKeyDown);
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
			// frmFingerImportNew
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.BackColor = System.Drawing.Color.WhiteSmoke;
			this.ClientSize = new System.Drawing.Size(240, 268);
			this.ControlBox = false;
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
			this.Name = "frmFingerImportNew";
			this.Text = "MC75 Finger Import";
			this.Load += new System.EventHandler(this.frmFingerImportNew_Load);
			this.Closed += new System.EventHandler(this.frmFingerImportNew_Closed);
			this.KeyDown += new KeyEventHandler(this.DoKeyDown);
			this.ResumeLayout(false);

		}
		/// <summary>
		/// Startup runs in a fixed order: disable the buttons, lay out, build the finger codes
		/// (needed before GetTextForFinger), show the preselected finger, start the scanner, fit
		/// the preview width, then enable Capture and Cancel. Any step returning 1 hides the status
		/// window and passes the failure up with m_sLastError set.
		/// </summary>
		private int DisplayInit()
		{
			string sFinger;

			try
			{
				m_oJalmeLio.DisplayStatus(this.Text, "Initializing");
				m_bImageCaptured = false;
				inputPanel1.Enabled = false;

				if (DisableButtons() != 0) 
				{
					m_oJalmeLio.HideStatus();
					return 1;
				}

				PlaceControls();
		
				if (FillFingerprintFieldLocal() != 0)
				{
					m_oJalmeLio.HideStatus();
					return 1;
				}
		
				sFinger = m_sFinger;

				// An unset finger defaults to Right Index; a code not in the list leaves txtFinger
				// empty, which SaveFingerprint later rejects.
				if (sFinger == "")
				{
				    sFinger = "RI";
				}

				txtFinger.Text = GetTextForFinger(sFinger);

				if (InitCamera() != 0) 
				{
					m_oJalmeLio.HideStatus();
					return 1;
				}
				// Keeps the preview at the image's aspect ratio: a 177-pixel-high box gives 177 ×
				// 256 / 360 ≈ 125.9, truncated to 125 pixels.
				pbImage.Width = (int)((double)pbImage.Height * ((double)m_iImageWidth / (double)m_iImageHeight));
				if (EnableButtons() != 0) 
				{
					m_oJalmeLio.HideStatus();
					return 1;
				}
				
				m_oJalmeLio.HideStatus();
				return 0;
			}
			catch (Exception oE) 
			{
				m_oJalmeLio.HideStatus();
				m_sLastError = "frmFingerImportNew.DisplayInit: " + oE.Message;
				return 1;
			}
		}
		/// <summary>
		/// Stacks controls from the top down and from the bottom up. The finger label sits three
		/// label heights plus 4 pixels above the adjusted bottom, the picture box fills the space
		/// between the top buttons and that label, and Cancel aligns with the picture box's bottom
		/// edge.
		/// </summary>
		private void PlaceControls()
		{
			long lFormWidth, lFormHeight, lMenuHeight;

			//Figure out Form  dimensions
			Size oFormSize = this.ClientSize;

			lFormWidth = oFormSize.Width;
			lFormHeight = this.ClientSize.Height;
			lMenuHeight = 0;
			int iWidth = this.Width;
			
			try
			{
				btnAction.Top = (int)lMenuHeight + 4;
				btnOK.Top = btnAction.Top + btnAction.Height + 4;
				// The bottom is ClientSize.Height minus the gap between Height and
				// ClientSize.Height. Example: a client height of 268, no gap and a 25-pixel label
				// give 268 − 25 − 4 − 50 = 189.
				txtFinger.Top = (int)(lFormHeight - (this.Height - lFormHeight)) - txtFinger.Height - 4 - (txtFinger.Height * 2);

				pbImage.Top = btnAction.Top;
				pbImage.Left = btnAction.Left + btnAction.Width + 8;
				// With the top at 4 and the label at 189 this is 189 − 12 = 177, so Cancel's top
				// becomes 4 + 177 − 30 = 151.
				pbImage.Height = txtFinger.Top - (pbImage.Top + 8);

				btnCancel.Top = pbImage.Top + pbImage.Height - btnCancel.Height;

				lblStatus.Top = txtFinger.Top + txtFinger.Height + 4;
				// Status fills from 4 pixels under the finger label to 8 above the bottom, e.g. a
				// top of 218 gives a height of 268 − 218 − 8 = 42; the captured and score labels
				// share its column.
				lblStatus.Height = (int)(lFormHeight - (this.Height - lFormHeight)) - lblStatus.Top - 8;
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

				// Processes pending paint messages so the new layout shows before the scanner
				// start that follows in DisplayInit.
				Application.DoEvents();
			}
			catch(Exception oError)
			{
				m_oJalmeLio.HideStatus();
				MessageBox.Show("frmFingerImportNew.PlaceControls: " + oError.Message, this.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.None , System.Windows.Forms.MessageBoxDefaultButton.Button1);
			}
		}

		/// <summary>
		/// Returns 1 with m_sLastError set if a control throws, otherwise 0.
		/// </summary>
		private int DisableButtons()
		{
			//Disable all the buttons on the form.
			try
			{
				btnAction.Enabled = false;
				btnOK.Enabled = false;
				btnCancel.Enabled = false;
			}
			catch(Exception oE)
			{
				m_sLastError = "frmFingerImportNew.DisableButtons: " + oE.Message;
				return 1;
			}

			return 0;
		}
		/// <summary>
		/// Sets Capture or Re-capture from m_bImageCaptured and enables Capture and Cancel. OK is
		/// only relabelled "OK", not enabled, so callers that want it enabled must do that
		/// themselves.
		/// </summary>
		private int EnableButtons()
		{
			//Enable all the buttons on the form.
			try
			{
				if (m_bImageCaptured) 
				{
					btnAction.Text = "Re-capture";
					mnuAction.Text = "Re-capture";
				}
				else 
				{
					btnAction.Text = "Capture";
					mnuAction.Text = "Capture";
				}
				btnAction.Enabled = true;
				btnOK.Text = "OK";
				btnCancel.Enabled = true;
			}
			catch(Exception oE)
			{
				m_sLastError = "frmFingerImportNew.EnableButtons: " + oE.Message;
				return 1;
			}

			return 0;
		}
		#endregion

		#region camera functions
		/// <summary>
		/// Shows download progress as an integer percentage, e.g. offset 512 of size 2048 gives
		/// 25%; a size of 0 shows 0% instead of dividing by zero.
		/// </summary>
		private void bscr_BSCRStateChanged(object sender, BSCRStateChangedEventArgs e)
		{
			if (e.State == Symbol.BSCR.BSCR.State.Download)
			{
				String name;
				Int32 offset;
				Int32 size;
				m_oBSCR.GetDownloadInfo(out name, out offset, out size);

				int percent = 0;
				if (size > 0)
					percent = offset * 100 / size;

				this.lblStatus.Text = "Downloading..."+percent+"%";
			}
		}


		/// <summary>
		/// Fingerprint state changed event handler.
		/// </summary>
		/// <param name="sender"> The BSCR object that caused this event.</param>
		/// <param name="e">Event args that contain the new state and additional info.</param>
		private void bscr_FingerPrintStateChanged(object sender, FingerPrintStateChangedEventArgs e)
		{
			// The first Ready state while not live starts the preview automatically through
			// btnAction_Click; any non-Ready state disables Capture until the scanner is ready
			// again.
			lblStatus.Text = e.State.ToString();
			if (e.State == Symbol.BSCR.BSCR.FingerPrintState.Ready)
			{
				btnAction.Enabled = true;
				if (!m_bFirstLiveDone && !m_bLive)
				{
					btnAction_Click(sender, e);
					m_bFirstLiveDone = true;
				}
			}
			else
			{
				btnAction.Enabled = false;
			}
		}


		/// <summary>
		/// Status updated event handler.
		/// </summary>
		/// <param name="sender"> The BSCR object that caused this event.</param>
		/// <param name="e">Event args that contain a status message.</param>
		private void bscr_StatusUpdated(object sender, BSCRStatusUpdatedEventArgs e)
		{

		}

		/// <summary>
		/// Creates the scanner only while m_bCameraInited is false. Auto-recover is switched on and
		/// the three handlers are attached before Enable, so early state changes are seen. The flag
		/// is set last, so a failed start is retried on the next call.
		/// </summary>
		private int InitCamera()
		{
			try
			{
				if (!m_bCameraInited)
				{
					pbImage.Image = null;
					m_oBSCR = new Symbol.BSCR.BSCR(this);
					m_oBSCR.SetAutoRecover(true, true);
					m_oBSCR.StatusUpdated += new EventHandler<BSCRStatusUpdatedEventArgs>(bscr_StatusUpdated);
					m_oBSCR.BSCRStateChanged += new EventHandler<BSCRStateChangedEventArgs>(bscr_BSCRStateChanged);
					m_oBSCR.FingerPrintStateChanged += new EventHandler<FingerPrintStateChangedEventArgs>(bscr_FingerPrintStateChanged);

					m_oBSCR.Enable(Symbol.BSCR.BSCR.Peripheral.FingerPrint);

					m_bCameraInited = true;
				}
			}
			catch(Exception oE)
			{
				m_sLastError = "frmFingerImportNew.InitCamera: Error while initializing the camera - please reboot if the problem persists.\n\n - " + oE.Message;
				return 1;
			}

			return 0;
		}

		/// <summary>
		/// Runs on a thread-pool thread; each pass blocks in Invoke until the UI thread has grabbed
		/// and shown a frame. The do-while makes at least one grab, and the loop ends on the first
		/// check after m_bLive turns false.
		/// </summary>
		public void StartRefreshPictureBoxThread(object state)
		{
			do
			{
				this.Invoke(new PicureBoxRefreshDelegate(RefreshPictureBoxMethod));
			}
			while (m_bLive);
		}
		/// <summary>
		/// The new frame is shown before the previous one is disposed, so the PictureBox never
		/// holds a disposed bitmap; m_oBMP is also the frame WriteCameraImageToFile saves.
		/// </summary>
		public void RefreshPictureBoxMethod()
		{
			Bitmap oLastBMP = m_oBMP;
			m_oBMP = m_oBSCR.GrabFingerprintBitmap();
			pbImage.Image = m_oBMP;
			if (oLastBMP != null) oLastBMP.Dispose();
		}

		/// <summary>
		/// Fills the box light grey and writes "NO FINGER" at (20, 50); the font and brush are
		/// disposed before returning.
		/// </summary>
		private void PaintNoFinger(PaintEventArgs e)
		{
			string No_Finger_String = "NO FINGER";
			Font font = new Font("Arial", 14, FontStyle.Bold);
			SolidBrush brush = new SolidBrush(Color.Black);
			float x = 20f;
			float y = 50f;
			e.Graphics.Clear(Color.LightGray);
			e.Graphics.DrawString(No_Finger_String, font, brush, x, y);
			font.Dispose();
			brush.Dispose();
		}

		/// <summary>
		/// Besides drawing the placeholder, this counts preview frames: every paint during live
		/// mode with an image set adds 1 to m_iNumGoodPreviews, which gates both freezing and
		/// auto-capture.
		/// </summary>
		private void pbImage_Paint (object sender, PaintEventArgs e)
		{
			if (!m_bLive && !m_bImageCaptured)
			{
				PaintNoFinger(e);
				return;
			}
			if (pbImage.Image == null)
			{
				PaintNoFinger(e);
			}

			if ((m_bLive) && (pbImage.Image != null))
			{
				m_iNumGoodPreviews++;
			}
		}
		/// <summary>
		/// Detaches the status and fingerprint-state handlers, disables and closes the scanner, and
		/// clears m_bCameraInited so a later InitCamera creates a fresh object. Any exception
		/// becomes a return of 1 with the message in m_sLastError.
		/// </summary>
		private int DeInitCamera()
		{
			string sStep = "begin";

			try
			{
				m_oBSCR.StatusUpdated -= new EventHandler<BSCRStatusUpdatedEventArgs>(bscr_StatusUpdated);
				m_oBSCR.FingerPrintStateChanged -= new EventHandler<FingerPrintStateChangedEventArgs>(bscr_FingerPrintStateChanged);

				m_oBSCR.Disable();
						
				m_oBSCR.Close();

				m_bCameraInited = false;
			}
			catch(Exception oE)
			{
				m_sLastError = "frmFingerImportNew.DeInitCamera: Error while deinitializing the camera - please reboot if the problem persists.\n\n - " + oE.Message + "\n\n" + sStep;
				return 1;
			}

			return 0;
		}
		/// <summary>
		/// Turns a scanner result code into a readable message in m_sLastError; codes not listed
		/// give "unknown error", and some codes share a message.
		/// </summary>
		private void SetLastScannerError(int iResult)
		{
			switch (iResult)
			{
				case 0:
					m_sLastError = "no errors";
					break;
				case -1:
					m_sLastError = "No Authorized";
					break;
				case -2:
					m_sLastError = "Error";
					break;
				case -3:
					m_sLastError = "device not present";
					break;
				case -4:
					m_sLastError = "device already in use";
					break;
				case -5:
					m_sLastError = "function called with wrong parameters";
					break;
				case -6:
					m_sLastError = "Not supported";
					break;
				case -12:
					m_sLastError = "no latent info";
					break;
				case -13:
					m_sLastError = "bad state";
					break;
				case -14:
					m_sLastError = "";
					break;
				case -20:
					m_sLastError = "Buffer is too small";
					break;
				case -21:
					m_sLastError = "bad firmware version";
					break;
				case -22:
					m_sLastError = "Bad sensor version";
					break;
				case -23:
					m_sLastError = "device not usable";
					break;
				case -24:
					m_sLastError = "device needs Full Calibration";
					break;
				case -25:
					m_sLastError = "No finger detected on the sensor";
					break;
				case -26:
					m_sLastError = "Bad quality finger detected on the sensor";
					break;
				case -27:
					m_sLastError = "Faint finger detected on the sensor";
					break;
				case -98:
					m_sLastError = "Latent finger detected on the sensor";
					break;
				case -29:
					m_sLastError = "Communication with sensor error";
					break;
				case -38:
					m_sLastError = "Invalid Licence";
					break;
				case -39:
					m_sLastError = "Sensor surface may be dirty";
					break;
				case -81:
					m_sLastError = "Sensor not calibrated";
					break;
				case -82:
					m_sLastError = "Bad EIM gradient data detected";
					break;
				case -83:
					m_sLastError = "Bezel not connected";
					break;
				case -99:
					m_sLastError = "";
					break;
				case -100:
					m_sLastError = "General error";
					break;
				case -102:
					m_sLastError = "Error";
					break;
				case -122:
					m_sLastError = "Bad sensor version";
					break;
				case -123:
					m_sLastError = "Invalid vendor code";
					break;
				case -130:
					m_sLastError = "Calibrated offset is too low";
					break;
				case -131:
					m_sLastError = "Calibrated charge is too low";
					break;
				case -135:
					m_sLastError = "Record not found";
					break;
				case -152:
					m_sLastError = "Sensor has too many bad lines";
					break;
				case -153:
					m_sLastError = "Sensor has too many bad pixels";
					break;
				case -154:
					m_sLastError = "Sensor is unrepairable";
					break;
				case -155:
					m_sLastError = "Record not found";
					break;
				case -156:
					m_sLastError = "Invalid value";
					break;
				case -157:
					m_sLastError = "Gain/offset error";
					break;
				case -158:
					m_sLastError = "Failed to read repair info";
					break;
				case -171:
					m_sLastError = "Error reading from NVM";
					break;
				case -172:
					m_sLastError = "Error writing to NVM";
					break;
				case -173:
					m_sLastError = "Memory allocation error";
					break;
				case -174:
					m_sLastError = "Error closing from registry";
					break;
				case -176:
					m_sLastError = "Error accessing the registry";
					break;
				case -177:
					m_sLastError = "File I/O failure";
					break;
				case -200:
					m_sLastError = "Bad sensor version";
					break;
				case -301:
					m_sLastError = "Error opening file to save.";
					break;
				default:
					m_sLastError = "unknown error";
					break;
			}
		}

		#endregion
		#region helper functions
		/// <summary>
		/// Builds the ten finger entries, left hand then right, each pairing a two-letter code with
		/// the description shown in txtFinger; a fresh list replaces any earlier one.
		/// </summary>
		private int FillFingerprintFieldLocal()
		{
			try
			{
				clsCode oCode;

				m_cCodes = new ArrayList();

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
			catch(Exception oE)
			{
				m_sLastError = "frmFingerImportNew.FillFingerprintFieldLocal: "  + oE.Message;
				return 1;
			}

			return 0;
		}
		/// <summary>
		/// Fills a combo box with a blank first entry followed by every code in cCodes, in list
		/// order; sError is "" on success.
		/// </summary>
		private int FillCodeList(System.Windows.Forms.ComboBox oComboBox, System.Collections.ArrayList cCodes, out string sError)
		{
			try
			{
				clsCode oCode;

				oComboBox.Items.Clear();

				oCode = new clsCode();
				oCode.C_ID = "";
				oCode.Code = "";
				oCode.Description = "";
				oComboBox.Items.Add(oCode);

				foreach(clsCode oC in cCodes)
				{
					oComboBox.Items.Add(oC);
				}
				sError = "";
				return 0;
			}
			catch(Exception oE)
			{
				sError = "frmFingerImportNew.FillCodeList: " + oE.Message;
				return 1;
			}
		}

		#endregion

		private int DoAction()
		{
			try
			{
				// Start branch: clears the earlier capture state, leaves only Freeze and Cancel
				// enabled, clears the preview, then starts the refresh loop and TimerLive polling
				// at 100 ms.
				if (!m_bLive)
				{
					lblStatus.Text = "Place finger on scanner";
					lblCaptured.Visible = false;
					lblScore.Visible = false;
					lblStatus.Visible = true;
					lblStatus.Refresh();
					DisableButtons();
					btnAction.Text = "Freeze";
					mnuAction.Text = "Freeze";
					m_bImageCaptured = false;


					m_iNumGoodPreviews = 0;

					m_bLive = true;
					btnCancel.Enabled = true;
					btnAction.Enabled = true;
					// The old image is disposed before it is dropped, so a frozen or file-loaded
					// bitmap does not linger.
					if (pbImage.Image != null) pbImage.Image.Dispose();
					pbImage.Image = null;
					pbImage.Refresh();

					// m_bLive is already true here, so the loop's first check keeps it running.
					ThreadPool.QueueUserWorkItem(new WaitCallback(StartRefreshPictureBoxThread));

					TimerLive.Interval = 100;
					TimerLive.Enabled = true;

				}
				else
				{
					// Freeze branch: with no painted frame yet this does nothing and live mode
					// continues. Otherwise polling stops, m_bLive turns false to end the refresh
					// loop, and the "Fingerprint Captured" label replaces the status.
					if (m_iNumGoodPreviews > 0)
					{
						TimerLive.Enabled = false;

						m_bLive = false;
						btnAction.Text = "Re-capture";
						mnuAction.Text = "Re-capture";
						lblStatus.Text = "";
						lblCaptured.Visible = false;
						lblScore.Visible = false;
						lblStatus.Visible = true;
						lblStatus.Refresh();

						lblCaptured.Visible = true;
						lblStatus.Visible = false;
						m_bImageCaptured = true;
						EnableButtons();
						if (m_bReturnImageByteArrayToCaller) 
						{
							btnOK.Text = "OK";
						}
						else
						{
							// "Save" routes the next OK click to SaveFingerprint.
							btnOK.Text = "Save";
						}
						btnOK.Enabled = true;
					}
				}
		
				return 0;
			}
			catch (Exception oE) 
			{
				m_oJalmeLio.HideStatus();
				m_sLastError = "frmFingerImportNew.DoAction: " + oE.Message;
				return 1;
			}
		}
		/// <summary>
		/// Scores the file at m_sFileName + ".bmp", so it only reflects the current frame after
		/// WriteCameraImageToFile has written that file. The score and minutia count return through
		/// the ref parameters, and the reported width and height are not passed back.
		/// </summary>
		private int ScoreFingerprint(ref long lQualityScore, ref long lMinutiaCount)
		{
			clsMUGPDAFPQualityCheck oMUGPDAFPQualityCheck;
			string sFullFileName = "";
			long lWidth = 0;
			long lHeight = 0;
			int iResult = 0;

			try
			{
				sFullFileName = m_sFileName + ".bmp";

				oMUGPDAFPQualityCheck = new clsMUGPDAFPQualityCheck();
				iResult = oMUGPDAFPQualityCheck.QualityCheckFC2(sFullFileName, ref lQualityScore, ref lMinutiaCount, ref lWidth, ref lHeight);
				if(iResult != 0) 
				{
					m_sLastError = oMUGPDAFPQualityCheck.LastError();
					oMUGPDAFPQualityCheck = null;
					return 1;
				}

				oMUGPDAFPQualityCheck = null;
				return 0;
			}
			catch (Exception oE) 
			{
				m_sLastError = "frmFingerImportNew.ScoreFingerprint: " + oE.Message;
				return 1;
			}
		}

		/// <summary>
		/// Writes the frozen frame as an 8-bit BMP, converts it to m_eImageType, optionally
		/// compresses it, and reads the result into memory. It then either keeps the bytes for the
		/// caller or enrolls them in the database. Each step checks its result and returns 1 with
		/// m_sLastError set.
		/// </summary>
		private int SaveFingerprint()
		{
			clsMUGPDAImageConvert oMUGPDAImageConvert = new clsMUGPDAImageConvert();
			string sImageTypeExtension, sStep = "begin";
			FileStream oFileStream;
			byte[] oByteArray;
			clsMUGPDACommXML oMUGPDACommXML;
			clsMUGPDAHuffman oMUGPDAHuffman = new clsMUGPDAHuffman();
			int iResult;
			double fImageWidthMillimeters = 0;

			try
			{
				// The finger text must map to a code; an empty label means no finger was chosen.
				if (txtFinger.Text == "")
				{
					m_sLastError = "Select the finger being printed.";
					return 1;
				}

				//Delete old fingerprint image file.
				sImageTypeExtension = oMUGPDAImageConvert.GetImageTypeFileExtension(m_eImageType);
				sStep = "extension check";
				// ToUpper makes the check case-insensitive. For any other type, e.g. extension X,
				// a stale "<base>.X" is removed so the existence check after conversion cannot
				// pass on an old file.
				if(sImageTypeExtension.ToUpper() != "BMP") //Don't delete the bmp file 'cause we need it to convert the WSQ.
				{
					if (File.Exists(m_sFileName + "." + sImageTypeExtension))
					{
						File.Delete(m_sFileName + "." + sImageTypeExtension);
					}
				}
				m_oJalmeLio.DisplayStatus(this.Text, "Saving Image");
				//Write BSCR data to the temporary BMP file.
				sStep = "write to file";
				iResult = WriteCameraImageToFile();
				if (iResult != 0)
				{
					m_oJalmeLio.HideStatus();
					return (1);
				}

				m_oJalmeLio.DisplayStatus(this.Text, "Processing Image");
				//Convert from BMP in order to get current image type.
				sStep = "convert";
				// Converts "<base>.bmp" into m_eImageType; the zero arguments and the millimetre
				// width output are not used further here.
				iResult = oMUGPDAImageConvert.ConvertImage((m_sFileName + ".bmp"), clsIFImportUI.MUGPDAImageType.MUGPDAImageType_BMP, m_eImageType, 0, 0, 0, 0, ref fImageWidthMillimeters);
				if (iResult != 0)
				{
					m_oJalmeLio.HideStatus();
					m_sLastError = oMUGPDAImageConvert.LastError();
					return (1);
				}
				if (!File.Exists(m_sFileName + "." + sImageTypeExtension))
				{
					m_oJalmeLio.HideStatus();
					m_sLastError = sImageTypeExtension + " conversion failed.  " + sImageTypeExtension + " file does not exist.";
					return (1);
				}

				//Compress file.
				if (m_bCompress)
				{
					m_oJalmeLio.DisplayStatus(this.Text, "Compressing Image");
					sStep = "cmp";
					// Writes "<base>.X.cmp" alongside the uncompressed file; both stay on disk.
					iResult = oMUGPDAHuffman.EncodeFile(m_sFileName + "." + sImageTypeExtension, m_sFileName + "." + sImageTypeExtension + ".cmp");
					if (iResult != 0)
					{
						m_oJalmeLio.HideStatus();
						m_sLastError = oMUGPDAHuffman.LastError();
						return (1);
					}
					if (!File.Exists(m_sFileName + "." + sImageTypeExtension + ".cmp"))
					{
						m_oJalmeLio.HideStatus();
						m_sLastError = "Image Compression failed.  Compressed file does not exist.";
						return (1);
					}
				}

				if (m_bCompress)
				{
					oFileStream = new FileStream(m_sFileName + "." + sImageTypeExtension + ".cmp", FileMode.Open, FileAccess.Read);
				}
				else
				{
					oFileStream = new FileStream(m_sFileName + "." + sImageTypeExtension, FileMode.Open, FileAccess.Read);
				}
				sStep = "new byte";
				// The whole file is read into one buffer sized to the stream length.
				oByteArray = new byte[oFileStream.Length];
				sStep = "read";
				oFileStream.Read(oByteArray, 0, (int)oFileStream.Length);
				sStep = "close";
				oFileStream.Close();


				if (m_bReturnImageByteArrayToCaller)
				{
					// return just the bytes
					m_oImageByteArray = oByteArray;
					// Return mode only stores the bytes and the finger code; m_bPrintsSaved is not
					// changed.
					m_sFinger = GetFingerForText(txtFinger.Text);
				}
				else
				{
					// save the bytes
					if (!m_bReturnImageByteArrayToCaller)
					{
						m_oJalmeLio.DisplayStatus(this.Text, "Sending Print to Database");
						oMUGPDACommXML = new clsMUGPDACommXML();
						oMUGPDACommXML.CommURL = m_sCommURL;
						oMUGPDACommXML.SQLServer = m_sSQLServer;
						oMUGPDACommXML.DSN = m_sDSN;
						oMUGPDACommXML.DBUserName = m_sDBUserName;
						oMUGPDACommXML.DBPassword = m_sDBPassword;
						// Sends the identifiers set by the caller, the finger code from txtFinger,
						// the extension as the image type, and the file bytes.
						iResult = oMUGPDACommXML.EnrollFingerprint(m_sSite, m_sSI_ID, m_sUserName, m_sTop_D_ID, m_sParent_D_ID, m_sD_ID, m_sTop_R_ID, m_sParent_R_ID, m_sR_ID, m_sF_ID, m_sFI_ID, GetFingerForText(this.txtFinger.Text), sImageTypeExtension, oByteArray);
						if (iResult != 0)
						{
							m_oJalmeLio.HideStatus();
							m_sLastError = oMUGPDACommXML.LastError();
							return (1);
						}
						m_bPrintsSaved = true;
					}
				}
				m_oJalmeLio.HideStatus();
				return (0);
			}
			catch (Exception oE)
			{
				// sStep names the last step reached, so the error message shows where it
				// failed.
				m_sLastError = "frmFingerImportNew.SaveFingerprint (" + sStep + "): " + oE.Message;
				return (1);
			}
		}
		/// <summary>
		/// Replaces "&lt;base&gt;.bmp" with an 8-bit version of m_oBMP. Old files are deleted, the
		/// frame's 24-bit rows go to fnMake8BitBitmap, and the file it leaves under
		/// m_sSymbolFingerFileName is moved into place and shown in the preview. A native failure
		/// returns its own non-zero code; exceptions return 1 with sStep in the message.
		/// </summary>
		private int WriteCameraImageToFile()
		{
			string sStep = "begin";
			int iResult = 0;

			try
			{
				// File.Move throws when the destination exists, so the previous "<base>.bmp" is
				// removed first.
				if(File.Exists(m_sFileName + ".bmp")) 
				{
					File.Delete(m_sFileName + ".bmp");
				}

				// Removing the old intermediate file means a leftover cannot be moved in if the
				// native call returns 0 without writing a new one; the move then throws instead.
				if(File.Exists(m_sSymbolFingerFileName)) 
				{
					File.Delete(m_sSymbolFingerFileName);
				}
				//convert the image bytes into a byte array
				sStep = "to byte[]";
				byte[] bits = this.BmpToBytes_Unsafe(m_oBMP);

				sStep = "c call";
				iResult = fnMake8BitBitmap(ref this.m_iImageWidth, ref this.m_iImageHeight, bits);
				
				if(iResult != 0)
				{
					m_sLastError = "Error making 8-bit bitmap.";
					return iResult;
				}

				sStep = "move file";
				File.Move(m_sSymbolFingerFileName, m_sFileName + ".bmp");
				pbImage.Image = new Bitmap(m_sFileName + ".bmp");
				return 0;
			}
			catch (OutOfMemoryException oE)
			{
				m_sLastError = "frmFingerImportNew.WriteCameraImageToFile " + sStep + ": Out of memory - " + oE.Message;
				return 1;
			}
			catch (Exception oE) 
			{
				m_sLastError = "frmFingerImportNew.WriteCameraImageToFile " + sStep + ": " + oE.Message;
				return 1;
			}
		}
		/// <summary>
		/// Copies the bitmap's pixels as 24-bit BGR rows into a new array of Stride × Height bytes,
		/// with rows padded to a multiple of four; e.g. a 255-pixel row takes 765 bytes, padded to
		/// 768. The bits are unlocked before returning.
		/// </summary>
		private byte[] BmpToBytes_Unsafe(System.Drawing.Bitmap bmp)
		{
			System.Drawing.Imaging.BitmapData bmd = bmp.LockBits(new Rectangle(0, 0, bmp.Width, bmp.Height),
				System.Drawing.Imaging.ImageLockMode.ReadOnly, System.Drawing.Imaging.PixelFormat.Format24bppRgb);
			int size = bmd.Stride * bmp.Height;
			byte[] data = new byte[size];

			Marshal.Copy(bmd.Scan0, data, 0, size);

			bmp.UnlockBits(bmd);
			return data;
		}

		#region more helper functions
		/// <summary>
		/// Linear lookup from a two-letter code to its description, e.g. "RI" gives "Right Index";
		/// an unknown code gives "".
		/// </summary>
		private string GetTextForFinger(string sFinger)
		{
			foreach(clsCode oCode in m_cCodes)
			{
				if (oCode.Code == sFinger) 
				{
					return oCode.Description;
				}
			}

			return "";
		}
		/// <summary>
		/// Reverse lookup from the shown description to its code; text that matches no entry, such
		/// as the designer's placeholder, gives "".
		/// </summary>
		private string GetFingerForText(string sText)
		{
			foreach(clsCode oCode in m_cCodes)
			{
				if (oCode.Description == sText) 
				{
					return oCode.Code;
				}
			}

			return "";
		}
		#endregion

		/// <summary>
		/// Packs b into bits 0–7, r into bits 8–15 and g into bits 16–23. For the equal-component
		/// entries CopyToBpp builds, e.g. (0x80, 0x80, 0x80) → 0x808080, the order makes no
		/// difference.
		/// </summary>
		private static uint MAKERGB (int r, int g, int b)
		{
			return  ((uint)((( b & 0xFF ) | ( (int) ( r & 0xFF ) << 8)) 
                | (((int) ( g & 0xFF )) << 16)));
		}

		/// <summary>
		/// Converts a bitmap to a 1- or 8-bit GDI DIB section and wraps it in a Bitmap; any other
		/// depth throws ArgumentException.
		/// </summary>
		private static Bitmap CopyToBpp(Bitmap b, int bpp)
		{
			if (bpp != 1 && bpp != 8) throw new System.ArgumentException("1 or 8", "bpp");

			// Use GDI to convert the bitmap: the source HBITMAP is copied with BitBlt
			// into a DIB section of the requested bit depth, which is then wrapped in a Bitmap.

			// get width/height of bitmap
			int w = b.Width, h = b.Height;

			// retrieve the HBITMAP handle of the source bitmap
			IntPtr hbm = b.GetHbitmap();

			// BITMAPINFO header followed by the colour table
			BITMAPINFO bmi = new BITMAPINFO();

			// The positive height makes this a bottom-up DIB, the GDI default.
			bmi.biSize=40; // (1) size of the BITMAPINFOHEADER part
			bmi.biWidth = w; // (2) width of image (pixels)
			bmi.biHeight = h; // (3) height of image (pixels)
			bmi.biPlanes = 1; /* (4) number of planes in the image */
			bmi.biBitCount = (short)bpp; /* (5) number of bits per pixel */
			bmi.biCompression = BI_RGB; /* (6) type of compression */
			bmi.biSizeImage = 0; // may be zero for uncompressed bitmaps

			// Palette size for the depth: 2 entries for 1 bit, 256 for 8 bits.
			uint ncols = (uint)1 << bpp; // number of palette entries for this bit depth
			bmi.biClrUsed = 0; // zero means the full colour table for the bit depth
			bmi.biClrImportant = 0; // all colours are required

			bmi.cols = new uint [256];

			if (bpp == 1) {
				bmi.cols[0] = MAKERGB(0,0,0); // black
				bmi.cols[1] = MAKERGB(0xFF, 0xFF, 0xFF); // white
			} else {
				// greyscale palette
				for (int i = 0; i < ncols; i ++) {
					// Entry i is grey level i, so an 8-bit pixel value reads directly as
					// brightness, from 0 for black to 255 for white.
					bmi.cols[i]=MAKERGB(i, i, i);
				}
			}

			IntPtr bits;
			// With a null device context and DIB_RGB_COLORS, the section uses the colour table
			// above; bits receives a pointer to its pixel memory.
			IntPtr hbmDest = CreateDIBSection(System.IntPtr.Zero, ref bmi, DIB_RGB_COLORS, out bits, System.IntPtr.Zero, 0);

			// copy the source HBITMAP into the DIB section
			IntPtr dcScreen=GetDC(System.IntPtr.Zero);
			IntPtr hdcSrc=CreateCompatibleDC(dcScreen);
			SelectObject(hdcSrc,hbm);
			IntPtr hdcDst=CreateCompatibleDC(dcScreen);
			SelectObject(hdcDst,hbmDest);
			// GDI converts the colours to the destination format while copying the full w × h area
			// from the origin.
			BitBlt(hdcDst,0,0,w,h,hdcSrc,0,0,SRCCOPY);

			// wrap a Bitmap object around the converted hbitmap
			Bitmap target = System.Drawing.Image.FromHbitmap(hbmDest);

			// clean up the GDI objects
			DeleteDC(hdcSrc);
			// Both memory DCs are deleted and the screen DC released, then both bitmaps are
			// deleted after target has been created from hbmDest.
			DeleteDC(hdcDst);
			ReleaseDC(System.IntPtr.Zero, dcScreen);
			DeleteObject(hbm);
			DeleteObject(hbmDest);

			return target;
		}
		#endregion
	}
}
