/*
 * Runs the program's start-up before any window opens: Main builds the form and starts the message
 * loop only when StartUp returns 0. StartUp calls its steps in a fixed order; each returns 0 or 1
 * and leaves its error text in m_sLastError, which StartUp shows in a message box. A failed local
 * settings read, a failed or cancelled logon, or an update that needs the program closed all end
 * start-up, while update and server-settings errors are only shown. The fields hold the defaults
 * that MobileID.cfg and the server's file for this device overwrite.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.IO;
using System.Windows.Forms;

namespace MobileID
{
    /// <summary>
    /// The main window: at start reads MobileID.cfg, checks for mobile updates, logs the user on
    /// and applies the server's settings for this device.
    /// </summary>
    public partial class frmMobileID : System.Windows.Forms.Form
    {
        private const string APP_TITLE = "MobileID";
        private const string LOCAL_SETTINGS_FILE = "MobileID.cfg";
        private const string LAST_USERNAME_FILE = "LastUsername.txt";
        /// <summary>
        /// Several finger fields below start out referring to this same array, so a change to one
        /// element would show in all of them; the shown code only ever assigns whole arrays.
        /// </summary>
        private static readonly string[] ALL_FINGERS = { "RT", "RI", "RM", "RR", "RL", "LT", "LI", "LM", "LR", "LL" };

        private LordaRel.clsDevice m_oDevice = new LordaRel.clsDevice();
        private JalmeLio.clsJalmeLio m_oJalmeLio = new JalmeLio.clsJalmeLio();

        private string m_sPath;
        private string m_sExecutable;
        private string m_sDeviceId = "";
        private string m_sLastError = "";

        // MobileID.cfg
        private string m_sFIOURL = "";
        private string m_sFIOServerCfgFileName = "";
        private string m_sMUURL = "";
        private string m_sMUAppName = "";
        private string m_sSettingsFileName = "";
        private bool m_bRememberLastUsername = false;
        private bool m_bNoPassword = false;

        // Logon and update
        private string m_sUserName = "";
        private string m_sPassword = "";
        private bool m_bTraining = false;
        private bool m_bLogonError = false;
        private bool m_bUpdater = false;

        // Device settings, changed by the server's settings file for this device
        private bool m_bAllowSingleFingerSearch = false;
        private bool m_bMultiThreadedServer = false;
        /// <summary>
        /// Starts true so that the server's Allowed Fingers key is read at all; a blank value there
        /// turns it off.
        /// </summary>
        private bool m_bLimitFingers = true;
        private string[] m_sLimitedFingers = ALL_FINGERS;
        private int m_iNumLimitedFingers = ALL_FINGERS.Length;
        private string[] m_sFingers = ALL_FINGERS;
        private int m_iNumFingers = ALL_FINGERS.Length;
        private string[] m_sServerFingers = ALL_FINGERS;
        private int m_iServerNumFingers = ALL_FINGERS.Length;
        private bool m_bFPQualityCheck = true;
        private int m_iFPQualityThreshold = 1;
        private int m_iFPQualityMinutiaePoints = 3;
        private int m_iMaxNumTransactions = 10;
        private bool m_bSubmitWSQs = false;
        private bool m_bAllowWSQs = false;
        private double m_dWSQBitRate = 1500;
        private long m_lMediumPollInterval = 5000;
        /// <summary>
        /// The server read keeps this no smaller than m_lMediumPollInterval.
        /// </summary>
        private long m_lLongPollInterval = 30000;
        private bool m_bRISC = false;
        private bool m_bRequireUserFinger = false;
        private bool m_bAllowUserFingerEnroll = false;
        private string[] m_sUserLimitedFingers = ALL_FINGERS;
        private int m_iNumUserLimitedFingers = ALL_FINGERS.Length;
        private bool m_bReviewStatus = false;
        private bool m_bReviewStatusActiveMode = false;
        private string m_sForgotPasswordIDCaption = "ID";

        public frmMobileID()
        {
            this.Text = APP_TITLE;
            m_sExecutable = System.Reflection.Assembly.GetExecutingAssembly().Location;
            // The trailing separator lets other code append file names directly: an executable at
            // C:\App\MobileID.exe gives C:\App\.
            m_sPath = Path.GetDirectoryName(m_sExecutable) + Path.DirectorySeparatorChar;
        }

        [STAThread]
        public static void Main()
        {
            frmMobileID oForm = new frmMobileID();
            if (oForm.StartUp() == 0)
                Application.Run(oForm);
        }

        /// <summary>
        /// 0 when the window is to open; 1 when the program ends (updating, logon cancelled or
        /// failed, no local settings).
        /// </summary>
        private int StartUp()
        {
            bool bExitApp = false;

            if (ReadLocalSettings() != 0)
            {
                Interaction.MsgBox(m_sLastError, MsgBoxStyle.OkOnly, this.Text);
                return 1;
            }

            // The device id is needed before the update check and the server settings read, since
            // both use it.
            m_sDeviceId = m_oDevice.GetDeviceId();

            // An update-check error is only shown. bExitApp is checked regardless, because it can
            // be true even when starting the installer failed.
            if (CheckForMobileUpdates(ref bExitApp) != 0)
                Interaction.MsgBox(m_sLastError, MsgBoxStyle.OkOnly, this.Text);
            if (bExitApp)
                return 1;

            if (DoLogonDisplay() != 0)
            {
                Interaction.MsgBox(m_sLastError, MsgBoxStyle.OkOnly, this.Text);
                return 1;
            }

            this.Text = string.Concat(APP_TITLE, " - ", m_sUserName);

            // Settings errors are shown but do not stop start-up, and any keys applied before the
            // failure stay applied.
            if (ReadServerSettingsDeviceSpecific() != 0)
                Interaction.MsgBox(m_sLastError, MsgBoxStyle.OkOnly, this.Text);

            // The flag is tested after the server settings, so the server's Remember Last Username
            // has the final say. The name is written as UTF-8 and read back by ReadLastUsername on
            // the next start.
            if (m_bRememberLastUsername)
            {
                byte[] baName = System.Text.Encoding.UTF8.GetBytes(m_sUserName);
                if (WriteFile(m_sPath + LAST_USERNAME_FILE, ref baName) != 0)
                    Interaction.MsgBox(m_sLastError, MsgBoxStyle.OkOnly, this.Text);
            }

            return 0;
        }

        private int ReadLocalSettings()
        {
            LordaRel.clsConfigData oConfigData = new LordaRel.clsConfigData();

            // Unlike the server file, a missing or unreadable MobileID.cfg stops start-up.
            if (oConfigData.LoadDataFromFileLl(m_sPath + LOCAL_SETTINGS_FILE) != 0)
            {
                m_sLastError = string.Concat("Error reading settings file: ", oConfigData.GetConfigLastError());
                return 1;
            }

            m_sFIOURL = LocalValue(oConfigData, "FIO URL");
            m_sFIOServerCfgFileName = LocalValue(oConfigData, "FIO Server Config File Name");
            m_sMUURL = LocalValue(oConfigData, "MU URL");
            m_sMUAppName = LocalValue(oConfigData, "MU Application Name");
            m_sSettingsFileName = LocalValue(oConfigData, "Settings File Name");
            // Wrapping the value in commas makes it match only a whole entry: "yes" becomes
            // ",YES," and is found, a missing key becomes ",," and is not, and "O" cannot match
            // inside ",ON,".
            m_bRememberLastUsername = Strings.InStr(",TRUE,ON,YES,", "," + Strings.UCase(LocalValue(oConfigData, "Remember Last Username")) + ",") > 0;
            m_bNoPassword = Strings.InStr(",TRUE,ON,YES,", "," + Strings.UCase(LocalValue(oConfigData, "No Password")) + ",") > 0;
            return 0;
        }

        /// <summary>
        /// Turns the missing-key text into an empty string, so every local setting read through
        /// here is blank when absent.
        /// </summary>
        private static string LocalValue(LordaRel.clsConfigData oConfigData, string sKey)
        {
            string sValue = Strings.Trim(oConfigData.GetValue(sKey));
            return Operators.CompareString(sValue, "Key not found!", false) == 0 ? "" : sValue;
        }

        private int ReadLastUsername()
        {
            int iReturn = 1;
            Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();

            try
            {
                // A missing file is not an error; m_sUserName then keeps its current value.
                if (File.Exists(m_sPath + LAST_USERNAME_FILE))
                    m_sUserName = Strings.Trim(File.ReadAllText(m_sPath + LAST_USERNAME_FILE));
                iReturn = 0;
            }
            catch (System.Exception excep)
            {
                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(excep);
                m_sLastError = string.Concat("Error (", this.GetType().ToString(), ".ReadLastUsername): ", Conversions.ToString(Information.Err().Number), " - ", Information.Err().Description);
                Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
            }

            return iReturn;
        }

        /// <summary>
        /// Overwrites sFile with the bytes; on failure it returns 1 with the reason in
        /// m_sLastError, following the 0/1 convention of the start-up steps.
        /// </summary>
        private int WriteFile(string sFile, ref byte[] baBuffer)
        {
            int iReturn = 1;
            Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();

            try
            {
                File.WriteAllBytes(sFile, baBuffer);
                iReturn = 0;
            }
            catch (System.Exception excep)
            {
                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(excep);
                m_sLastError = string.Concat("Error (", this.GetType().ToString(), ".WriteFile): ", Conversions.ToString(Information.Err().Number), " - ", Information.Err().Description);
                Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
            }

            return iReturn;
        }

        /// <summary>
        /// Any exception while creating the service proxy or testing the connection counts as
        /// unavailable instead of failing the caller.
        /// </summary>
        private bool IsURLAvailable(string sURL)
        {
            try
            {
                MUGPDACommXML.MUGRemoteServer.MUGRemoteService oService = new MUGPDACommXML.MUGRemoteServer.MUGRemoteService();
                oService.Url = sURL;
                return oService.TestConnection();
            }
            catch (System.Exception)
            {
                return false;
            }
        }
    }
}
