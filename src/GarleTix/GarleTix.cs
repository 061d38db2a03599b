/*
 * clsSymbolPower brings up a serial-attached peripheral, and each of its steps returns 0 on
 * success or 1 with text kept for LastError. DoPowerOn records the existing serial port names,
 * opens a power port, polls until a name missing from that record appears, opens that port at the
 * BSCR7000 default baud rate, and sends an activation message. It then closes the new port again,
 * and the power port stays open until DoPowerOff. The name snapshot is taken before the power port
 * opens, so a port that appears afterwards is not already in it. clsGarleTix implements
 * clsIFImportUI by keeping each property in a field, copying them all into one frmFingerImport
 * form on Display and copying image results back.
 */
using System;
using System.Threading;
using System.Windows.Forms;
using Microsoft.Win32;
using MUGPDAHuffman;
using MUGPDAImageConvert;
using MUGPDAFingerSelect;
using MUGPDAIFImportUI;
using LordaRel;
using MUGPDACommXML;
using MUGPDAFPQualityCheck;

namespace GarleTix
{
	public class clsSymbolPower
	{
		/// <summary>
		/// Each failing step sets this, and it is never cleared on success, so it only means
		/// something after a call returned nonzero.
		/// </summary>
		private string	 m_sLastError			= "";
		private MDPSerialPort	m_oCom1Power;
		private MDPSerialPort	m_oMDPSerialPort        = null;
		private string[]	m_sPortsListOriginal;
		private string		m_sNewPort              = "";

		protected delegate void MDPMessageDelegate(MDPMessage msg);

		public string LastError()
		{
			return m_sLastError;
		}
		/// <summary>
		/// Runs the steps in order and stops at the first nonzero result, returning it. An
		/// exception that reaches this level replaces LastError with a message that includes the
		/// exception text.
		/// </summary>
		public int DoPowerOn()
		{
			int		iRC = 0;

			try
			{
				iRC = GetPortsListOriginal();
				if (iRC != 0)
				{
					return iRC;
				}

				iRC = PowerOnCOM1();
				if (iRC != 0)
				{
					return iRC;
				}

				iRC = WaitForNewCOM();
				if (iRC != 0)
				{
					return iRC;
				}

				iRC = ConnectNewCOM();
				if (iRC != 0)
				{
					return iRC;
				}

				iRC = ActivatePeripheral(BSCR7000.MessageValues.BSCR7000.ActivatePeripheral.UPEKNoCypress);
				if (iRC != 0)
				{
					return iRC;
				}

				iRC = PowerOffNewCOM();				
			}
			catch (Exception oEx)
			{
				m_sLastError = "frmFingerImport.DoPowerOn: Error while initializing the camera - please reboot if the problem persists.\n\n - " + oEx.Message;
				return iRC;
			}

			return 0;
		}
		/// <summary>
		/// Closes the new port first, then the power port. Both steps swallow their own exceptions
		/// and return 0, so this returns 0 unless something outside those blocks throws.
		/// </summary>
		public int DoPowerOff()
		{
			int		iRC = 0;
			
			try
			{
				iRC = PowerOffNewCOM();				
				iRC = PowerOffCOM1();
			}
			catch (Exception oEx)
			{
				m_sLastError = "frmFingerImport.DoPowerOff: Error while initializing the camera - please reboot if the problem persists.\n\n - " + oEx.Message;
				return 1;
			}

			return iRC;
		}
		private int PowerOnCOM1()
		{
			try
			{
				// Built with the parameterless constructor, so which port it opens is decided
				// inside MDPSerialPort.
				m_oCom1Power = new MDPSerialPort();
				m_oCom1Power.Open();
			}
			catch (Exception oEx)
			{
				m_sLastError = "frmFingerImport.PowerOnCOM1: Error while initializing the camera - please reboot if the problem persists.\n\n - " + oEx.Message;
				return 1;
			}			

			return 0;
		}
		private int GetPortsListOriginal()
		{
			try
			{
				// WaitForNewCOM compares against this snapshot. If the snapshot is empty, every
				// port seen later counts as new.
				m_sPortsListOriginal = System.IO.Ports.SerialPort.GetPortNames();
			}
			catch (Exception oEx)
			{
				m_sLastError = "frmFingerImport.GetPortsListOriginal: Error while initializing the camera - please reboot if the problem persists.\n\n - " + oEx.Message;
				return 1;
			}
			return 0;
		}
		/// <summary>
		/// Polls the port names up to 12 times with a 250 ms sleep after each of the first 11,
		/// about 2.75 s of sleeping before it gives up with 1. Any name absent from the snapshot is
		/// taken as the new port, and if several appear in one poll, the last one in the list wins.
		/// Even after a match, one more 250 ms sleep runs before the loop ends.
		/// </summary>
		private int WaitForNewCOM()
		{
			bool	bFound = false;
			bool	bFinished = false;
			string[]  sPortsList;
			int	iTimeOut = 12;

			try
			{
				while (!bFinished)
				{

					sPortsList = System.IO.Ports.SerialPort.GetPortNames();
					for (int i = 0; i < sPortsList.Length; i++)
					{
						bFound = false;
						for (int j = 0; j < m_sPortsListOriginal.Length; j++)
						{
							if (sPortsList[i] == m_sPortsListOriginal[j])
							{
								bFound = true;
							}
						}
						if (!bFound)
						{
							m_sNewPort = sPortsList[i];
							bFinished = true;
						}
					}
					iTimeOut--;
					if ((iTimeOut < 1) && (!bFinished))
					{
						m_sLastError = "Timeout waiting for peripheral device to power on.";
						return 1;
					}
					
					System.Threading.Thread.Sleep(250);
				}
			}
			catch (Exception oEx)
			{
				m_sLastError = "frmFingerImport.WaitForNewCOM: Error while initializing the camera - please reboot if the problem persists.\n\n - " + oEx.Message;
				return 1;
			}
			return 0;
		}
		private int ConnectNewCOM()
		{
			try
			{
				// Uses the name that WaitForNewCOM stored, so this must run after that method
				// succeeds.
				m_oMDPSerialPort = new MDPSerialPort(m_sNewPort, BSCR7000.DefaultBaudRate);
				m_oMDPSerialPort.Open();
				m_oMDPSerialPort.OnMDPMessage += new MDPSerialPort.MDPMessageHandler(OnMDPMessage);
			}
			catch (Exception oEx)
			{
				m_sLastError = "frmFingerImport.ConnectNewCOM: Error while initializing the camera - please reboot if the problem persists.\n\n - " + oEx.Message;
				return 1;
			}			

			return 0;
		}
		/// <summary>
		/// Sends a three-byte payload: message ID, peripheral value, then a zero byte. sStep
		/// records how far the code got, so the error text names the failing step.
		/// </summary>
		private int ActivatePeripheral(byte ui8Periph)
		{
			byte[] ui8Buffer = new byte[3];
			string sStep     = "begin";

			try
			{
				sStep = "ifn";
				// This check covers calls made before ConnectNewCOM, or after PowerOffNewCOM has
				// cleared the field, and returns 1 instead of throwing.
				if (m_oMDPSerialPort != null)
				{
					sStep = "set";
					ui8Buffer[0] = BSCR7000.MessageIDs.BSCR7000.ActivatePeripheral;
					ui8Buffer[1] = ui8Periph;
					ui8Buffer[2] = 0;
					sStep = "send";
					m_oMDPSerialPort.Send(new MDPMessage( BSCR7000.MDPPorts.BSCR7000, ui8Buffer ));
				}
				else
				{
					m_sLastError = "frmFingerImport.ActivatePeripheral: Serial port not open - peripheral not changed.";
					return 1;
				}
			}
			catch (Exception oEx)
			{
				m_sLastError = "frmFingerImport.ActivatePeripheral: Error while activating the camera device." +
						"\n\n - " + oEx.Message + "\n\n" + sStep;
				return 1;
			}

			return 0;
		}
		/// <summary>
		/// Attached in ConnectNewCOM and detached in PowerOffNewCOM. Its body is empty, so messages
		/// received on the new port cause no action.
		/// </summary>
		private void OnMDPMessage(MDPMessage msg)
		{
		}

		private void HandleMDPMessage(MDPMessage msg)
		{
		}
		/// <summary>
		/// Each step has its own empty catch, so a failure while detaching the handler still lets
		/// Close run, and a null field is absorbed by the catch blocks. The field is cleared in
		/// every case.
		/// </summary>
		private int PowerOffNewCOM()
		{
			try
			{
				// A new delegate built from the same method and target compares equal, so this
				// removes the one added in ConnectNewCOM.
				m_oMDPSerialPort.OnMDPMessage -= new MDPSerialPort.MDPMessageHandler(OnMDPMessage);
			}
			catch 
			{
			}

			try
			{
				m_oMDPSerialPort.Close();
			}
			catch 
			{
			}

			m_oMDPSerialPort = null;
			return 0;
		}

		/// <summary>
		/// Like PowerOffNewCOM, this swallows any Close failure, including a null field when
		/// PowerOnCOM1 never ran, and always clears the reference.
		/// </summary>
		private int PowerOffCOM1()
		{
			try
			{
				m_oCom1Power.Close();
			}
			catch 
			{
			}

			m_oCom1Power = null;
			return 0;
		}
	}

	/// <summary>
	/// Keeps clsIFImportUI settings in fields and hands them to the form only when Display runs, so
	/// properties set after one Display call take effect on the next.
	/// </summary>
	public class clsGarleTix : clsIFImportUI
	{
		private string m_sCommURL = "";
		private string m_sSQLServer = "";
		private string m_sDSN = "";
		private string m_sDBUserName = "";
		private string m_sDBPassword = "";			

		private string m_sSite = "";
		private string m_sSI_ID = "";
		private string m_sUserName = "";
		private string m_sPassword = "";
		private string m_sTop_D_ID = "";
		private string m_sParent_D_ID = "";
		private string m_sD_ID = "";
		private string m_sTop_R_ID = "";
		private string m_sParent_R_ID = "";
		private string m_sR_ID = "";
		private string m_sF_ID = "";
		private string m_sFI_ID = "";
		private clsIFImportUI.MUGPDAImageType m_eImageType = clsIFImportUI.MUGPDAImageType.MUGPDAImageType_BMP;
		private string m_sFinger = "";
		private bool m_bReturnImageByteArrayToCaller;
		private byte[] m_oImageByteArray;
		private bool m_bCompress = true;
		private bool m_bLocal = false;
		private bool m_bKeepAlive = false;
		private bool	m_bLimitFingers = false;
		private string [] m_sLimitedFingers;
		private int m_iNumLimitedFingers = 0;
		/// <summary>
		/// One form is created with the instance and reused by every Display call until DeInit sets
		/// it to null, after which Display would hit the null reference.
		/// </summary>
		frmFingerImport m_oFingerImportForm = new frmFingerImport();
			
		#region Interface_clsIFImportUI_Properties

		string clsIFImportUI.CommURL
		{
			get { return m_sCommURL; }
			set { m_sCommURL = value; }
		}

		bool clsIFImportUI.Compress
		{
			get { return m_bCompress; }
			set { m_bCompress = value; }
		}

		string clsIFImportUI.DBPassword
		{
			get { return m_sDBPassword; }
			set { m_sDBPassword = value; }
		}

		string clsIFImportUI.DBUserName
		{
			get { return m_sDBUserName; }
			set { m_sDBUserName = value; }
		}

		string clsIFImportUI.DSN
		{
			get { return m_sDSN; }
			set { m_sDSN = value; }
		}

		string clsIFImportUI.D_ID
		{
			get { return m_sD_ID; }
			set { m_sD_ID = value; }
		}

		/// <summary>
		/// Pushes all settings to the form, runs the form's Display and returns its result
		/// unchanged.
		/// </summary>
		bool clsIFImportUI.Display()
		{
			bool	bReturn = false;
			m_oFingerImportForm.m_sCommURL = m_sCommURL;
			m_oFingerImportForm.m_sSQLServer = m_sSQLServer;
			m_oFingerImportForm.m_sDSN = m_sDSN;
			m_oFingerImportForm.m_sDBUserName = m_sDBUserName;
			m_oFingerImportForm.m_sDBPassword = m_sDBPassword;
			m_oFingerImportForm.m_sUserName = m_sUserName;
			m_oFingerImportForm.m_sPassword = m_sPassword;
			m_oFingerImportForm.m_sSite = m_sSite;
			m_oFingerImportForm.m_sSI_ID = m_sSI_ID;
			m_oFingerImportForm.m_sTop_D_ID = m_sTop_D_ID;
			m_oFingerImportForm.m_sParent_D_ID = m_sParent_D_ID;
			m_oFingerImportForm.m_sD_ID = m_sD_ID;
			m_oFingerImportForm.m_sTop_R_ID = m_sTop_R_ID;
			m_oFingerImportForm.m_sParent_R_ID = m_sParent_R_ID;
			m_oFingerImportForm.m_sR_ID = m_sR_ID;
			m_oFingerImportForm.m_sF_ID = m_sF_ID;
			m_oFingerImportForm.m_sFI_ID = m_sFI_ID;
			m_oFingerImportForm.m_bReturnImageByteArrayToCaller = m_bReturnImageByteArrayToCaller;
			m_oFingerImportForm.m_eImageType = m_eImageType;
			m_oFingerImportForm.m_bCompress = m_bCompress;
			m_oFingerImportForm.m_bLocal = m_bLocal;
			m_oFingerImportForm.m_bKeepAlive = m_bKeepAlive;
			m_oFingerImportForm.m_sFinger = m_sFinger;
			m_oFingerImportForm.m_bLimitFingers = m_bLimitFingers;
			// This assigns the array reference without copying it, so later changes to the array
			// by either side are seen by both.
			m_oFingerImportForm.m_sLimitedFingers = m_sLimitedFingers;
			m_oFingerImportForm.m_iNumLimitedFingers = m_iNumLimitedFingers;

			bReturn = m_oFingerImportForm.Display();

			// Results are copied back only when the caller asked for the image and the form
			// reported success. Otherwise ImageByteArray, ImageType and Finger keep their previous
			// values.
			if (m_bReturnImageByteArrayToCaller)
			{
				if (bReturn)
				{
					m_oImageByteArray = m_oFingerImportForm.m_oImageByteArray;
					m_eImageType = m_oFingerImportForm.m_eImageType;
					m_sFinger = m_oFingerImportForm.m_sFinger;				
				}
			}

			return bReturn;
		}

		/// <summary>
		/// Releases the camera through the form and drops the form, so this must be the last call
		/// on the instance. It always returns 0.
		/// </summary>
		int clsIFImportUI.DeInit()
		{
			m_oFingerImportForm.DeInitCamera();
			m_oFingerImportForm = null;
			return 0;
		}

		string clsIFImportUI.FI_ID
		{
			get { return m_sFI_ID; }
			set { m_sFI_ID = value; }
		}

		string clsIFImportUI.F_ID
		{
			get { return m_sF_ID; }
			set { m_sF_ID = value; }
		}

		string clsIFImportUI.Finger
		{
			get
			{
				return m_sFinger;
			}
			set
			{
				m_sFinger = value;
			}
		}

		/// <summary>
		/// Display fills this only when ReturnImageByteArrayToCaller is set and capture succeeded.
		/// A caller may also set it, but Display never passes it to the form.
		/// </summary>
		byte [] clsIFImportUI.ImageByteArray
		{
			get
			{
				return m_oImageByteArray;
			}
			set
			{
				m_oImageByteArray = value;
			}
		}

		clsIFImportUI.MUGPDAImageType clsIFImportUI.ImageType
		{
			get { return m_eImageType; }
			set { m_eImageType = value; }
		}

		bool clsIFImportUI.Local
		{
			get { return m_bLocal; }
			set { m_bLocal = value; }
		}

		bool clsIFImportUI.KeepAlive
		{
			get { return m_bKeepAlive; }
			set { m_bKeepAlive = value; }
		}

		string clsIFImportUI.Parent_D_ID
		{
			get { return m_sParent_D_ID; }
			set { m_sParent_D_ID = value; }
		}

		string clsIFImportUI.Parent_R_ID
		{
			get { return m_sParent_R_ID; }
			set { m_sParent_R_ID = value; }
		}

		string clsIFImportUI.Password
		{
			get { return m_sPassword; }
			set { m_sPassword = value; }
		}

		string clsIFImportUI.R_ID
		{
			get { return m_sR_ID; }
			set { m_sR_ID = value; }
		}

		bool clsIFImportUI.ReturnImageByteArrayToCaller
		{
			get { return m_bReturnImageByteArrayToCaller; }
			set { m_bReturnImageByteArrayToCaller = value; }
		}

		string clsIFImportUI.SI_ID
		{
			get { return m_sSI_ID; }
			set { m_sSI_ID = value; }
		}

		string clsIFImportUI.SQLServer
		{
			get { return m_sSQLServer; }
			set { m_sSQLServer = value; }
		}

		string clsIFImportUI.Site
		{
			get { return m_sSite; }
			set { m_sSite = value; }
		}

		string clsIFImportUI.Top_D_ID
		{
			get { return m_sTop_D_ID; }
			set { m_sTop_D_ID = value; }
		}

		string clsIFImportUI.Top_R_ID
		{
			get { return m_sTop_R_ID; }
			set { m_sTop_R_ID = value; }
		}

		string clsIFImportUI.UserName
		{
			get { return m_sUserName; }
			set { m_sUserName = value; }
		}

		bool clsIFImportUI.LimitFingers 
		{
			get { return m_bLimitFingers; }
			set { m_bLimitFingers = value; }
		}

		string [] clsIFImportUI.LimitedFingers
		{
			get { return m_sLimitedFingers; }
			set { m_sLimitedFingers = value; }
		}

		int clsIFImportUI.NumLimitedFingers
		{
			get { return m_iNumLimitedFingers; }
			set { m_iNumLimitedFingers = value; }
		}
		#endregion
	}
}
