/*
 * Carries out three of the start-up steps that StartUp in frmMobileID.cs calls in turn: offering
 * mobile updates, showing the logon dialog, and applying the server's settings file for this
 * device to the form's fields. Each step returns 0 to go on and 1 on failure, and leaves the
 * reason in m_sLastError for the caller to show. The steps share state through the form's fields.
 * DoLogonDisplay can set m_bTraining, which makes the settings step skip the server, and
 * CheckForMobileUpdates uses bExitApp to report that the program must close for an installer. The
 * settings step needs m_sDeviceId and the values from MobileID.cfg to be loaded first.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Linq;
using System.Windows.Forms;

namespace MobileID
{
    public partial class frmMobileID : System.Windows.Forms.Form
    {
        /// <summary>
        /// Fetches the server file named by the FIO server config name plus "." plus the device id.
        /// It writes that file to a local temp file so clsConfigData can load it, then copies each
        /// recognised key into its field. Returns 0 also when nothing is fetched: in training mode,
        /// with no FIO URL or file name set, or when the server has no file for this device. A key
        /// that is absent leaves its field as it was, while blank or unusable values fall back to
        /// fixed defaults.
        /// </summary>
        private int ReadServerSettingsDeviceSpecific()
        {
            int iReturn = 0;
            Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
            // Temp path in the program folder: settings name "Srv" and device "42" give m_sPath +
            // "Srv_42.temp". Once loading has been tried, the file is deleted whether parsing
            // succeeds or fails, and the catch block deletes it too.
            string sTempFile = string.Concat(m_sPath, m_sSettingsFileName, "_", m_sDeviceId, ".temp");

            try
            {
                byte[] baBuffer = null;
                bool bFileExists;
                int I;
                LordaRel.clsConfigData oConfigData;
                MUGPDAWebFIO.clsMUGPDAWebFIO oFio;

                // From here every early return reports failure unless it resets iReturn to 0
                // first.
                iReturn = 1;
                oFio = new MUGPDAWebFIO.clsMUGPDAWebFIO();
                bFileExists = false;
                oConfigData = new LordaRel.clsConfigData();

                // Training mode, a blank FIO URL or a blank server file name skip the server
                // entirely and count as success, leaving every setting at its current value.
                if (m_bTraining || Operators.CompareString(m_sFIOURL, "", false) == 0 || Operators.CompareString(m_sFIOServerCfgFileName, "", false) == 0)
                {
                    iReturn = 0;
                    return iReturn;
                }
                
                oFio.URL = m_sFIOURL;

                // The device id is appended to the name, so each device reads its own file. A
                // non-zero result means the check itself failed, and the error text comes from the
                // FIO object.
                I = oFio.FileExists(true, string.Concat(m_sFIOServerCfgFileName, ".", m_sDeviceId), ref bFileExists);
                if (I != 0)
                {
                    m_sLastError = oFio.LastError();
                    return iReturn;
                }

                // A device with no file on the server is not an error; the current values stay.
                if (!bFileExists)
                {
                    iReturn = 0;
                    return iReturn;
                }

                I = oFio.ReadFile(true, string.Concat(m_sFIOServerCfgFileName, ".", m_sDeviceId), ref baBuffer);
                if (I != 0)
                {
                    m_sLastError = oFio.LastError();
                    return iReturn;
                }

                // clsConfigData loads from a path, so the downloaded bytes go to disk first;
                // WriteFile sets m_sLastError itself on failure.
                I = WriteFile(sTempFile, ref baBuffer);
                if (I != 0)
                {
                    return iReturn;
                }

                I = oConfigData.LoadDataFromFileLl(sTempFile);
                if (I != 0)
                {
                    m_sLastError = string.Concat("Error reading settings file: ", oConfigData.GetConfigLastError());
                    System.IO.File.Delete(sTempFile);
                    return iReturn;
                }

                // Every key below is compared with the "Key not found!" text returned for a
                // missing key; when it matches, the field keeps its earlier value. Flags count as
                // true only for TRUE, ON or YES in any case. A blank is turned into FALSE, and any
                // other word, such as "1", also gives false.
                string sKey; 
                string sValue;

                sKey = "Allow Single Finger Search";
                sValue = Strings.Trim(oConfigData.GetValue(sKey));
                if (Operators.CompareString(sValue, "Key not found!", false) != 0)
                {
                    if (Operators.CompareString(sValue, "Key not found!", false) == 0 || Operators.CompareString(sValue, "", false) == 0)
                        sValue = "FALSE";

                    m_bAllowSingleFingerSearch =
                        Operators.CompareString(Strings.UCase(sValue), "TRUE", false) ==	0   ||
                        Operators.CompareString(Strings.UCase(sValue), "ON", false) ==      0   ||
                        Operators.CompareString(Strings.UCase(sValue), "YES", false) ==     0;
                }

                sKey = "Multi Threaded Server";
                sValue = Strings.Trim(oConfigData.GetValue(sKey));
                if (Operators.CompareString(sValue, "Key not found!", false) != 0)
                {
                    if (Operators.CompareString(sValue, "", false) == 0)
                        sValue = "FALSE";
                    
                    m_bMultiThreadedServer =
                        Operators.CompareString(Strings.UCase(sValue), "TRUE", false) ==	0   ||
                        Operators.CompareString(Strings.UCase(sValue), "ON", false) ==      0   ||
                        Operators.CompareString(Strings.UCase(sValue), "YES", false) ==     0;
                }

                // Allowed Fingers is read only while m_bLimitFingers is true, which is its
                // starting value. A blank value turns the limit off but still stores the result of
                // splitting the blank.
                if (m_bLimitFingers)
                {
                    sKey = "Allowed Fingers";
                    sValue = Strings.Trim(oConfigData.GetValue(sKey));
                    if (Operators.CompareString(sValue, "Key not found!", false) != 0)
                    {
                        if (Operators.CompareString(sValue, "", false) == 0)
                            m_bLimitFingers = false;
                        else
                            m_bLimitFingers = true;

                        // Elements are not trimmed, so "RT, RI" yields "RT" and " RI", and a count
                        // of 2.
                        m_sLimitedFingers = Strings.Split(sValue, ",", -1, Microsoft.VisualBasic.CompareMethod.Binary);
                        m_iNumLimitedFingers = m_sLimitedFingers.Length;
                    }
                }

                sKey = "Fingers";
                sValue = Strings.Trim(oConfigData.GetValue(sKey));
                if (Operators.CompareString(sValue, "Key not found!", false) != 0)
                {
                    // A blank Fingers value keeps the fingers already in use as the server list.
                    if (Operators.CompareString(sValue, "", false) == 0)
                    {
                        m_sServerFingers = m_sFingers;
                        m_iServerNumFingers = m_iNumFingers;
                    }
                    else
                    {
                        m_sServerFingers = Strings.Split(sValue, ",", -1, Microsoft.VisualBasic.CompareMethod.Binary);
                        m_iServerNumFingers = m_sServerFingers.Length;
                    }
                }

                // This copy runs even when the key is missing, so once the file has loaded,
                // m_sFingers becomes the server list, which starts as ALL_FINGERS.
                m_sFingers = m_sServerFingers;
                m_iNumFingers = m_iServerNumFingers;

                sKey = "FP Quality Check";
                sValue = Strings.Trim(oConfigData.GetValue(sKey));
                if (Operators.CompareString(sValue, "Key not found!", false) != 0)
                {
                    // Unlike the other flags, a blank FP Quality Check turns the check on.
                    if (Operators.CompareString(sValue, "", false) == 0)
                        sValue = "TRUE";

                    m_bFPQualityCheck =
                        Operators.CompareString(Strings.UCase(sValue), "TRUE", false) ==	0   ||
                        Operators.CompareString(Strings.UCase(sValue), "ON", false) ==      0   ||
                        Operators.CompareString(Strings.UCase(sValue), "YES", false) ==     0;
                }

                sKey = "FP Quality Threshold";
                sValue = Strings.Trim(oConfigData.GetValue(sKey));
                if (Operators.CompareString(sValue, "Key not found!", false) != 0)
                {
                    // Blank or non-numeric values reset to the default 1 rather than keeping the
                    // earlier value. A number beyond the int range makes ToInteger throw, which
                    // ends the read in the catch block with the keys before this one already
                    // applied.
                    if (Operators.CompareString(sValue, "", false) == 0 || (Microsoft.VisualBasic.Information.IsNumeric(sValue) == false))
                        m_iFPQualityThreshold = 1;
                    else
                        m_iFPQualityThreshold = Conversions.ToInteger(sValue);
                }

                sKey = "FP Quality Minutiae Points";
                sValue = Strings.Trim(oConfigData.GetValue(sKey));
                if (Operators.CompareString(sValue, "Key not found!", false) != 0)
                {
                    if (Operators.CompareString(sValue, "", false) == 0 || (Microsoft.VisualBasic.Information.IsNumeric(sValue) == false))
                        m_iFPQualityMinutiaePoints = 3;
                    else
                        m_iFPQualityMinutiaePoints = Conversions.ToInteger(sValue);
                }

                sKey = "Max Num Transactions";
                sValue = Strings.Trim(oConfigData.GetValue(sKey));
                if (Operators.CompareString(sValue, "Key not found!", false) != 0)
                {
                    // The same rule as the threshold, with 10 as the fallback; the value is not
                    // checked against any range.
                    if (Operators.CompareString(sValue, "", false) == 0 || (Microsoft.VisualBasic.Information.IsNumeric(sValue) == false))
                        m_iMaxNumTransactions = 10;
                    else
                        m_iMaxNumTransactions = Conversions.ToInteger(sValue);
                }

                sKey = "Submit WSQs";
                sValue = Strings.Trim(oConfigData.GetValue(sKey));
                if (Operators.CompareString(sValue, "Key not found!", false) != 0)
                {
                    if (Operators.CompareString(sValue, "", false) == 0)
                        sValue = "FALSE";

                    m_bSubmitWSQs = 
                        Operators.CompareString(Strings.UCase(sValue), "TRUE", false) ==	0   ||
                        Operators.CompareString(Strings.UCase(sValue), "ON", false) ==      0   ||
                        Operators.CompareString(Strings.UCase(sValue), "YES", false) ==     0;


                    // WSQs are allowed exactly when they are submitted, but only when this key is
                    // present; otherwise m_bAllowWSQs is untouched.
                    m_bAllowWSQs = m_bSubmitWSQs;
                }

                sKey = "WSQ Bit Rate";
                sValue = Strings.Trim(oConfigData.GetValue(sKey));
                if (Operators.CompareString(sValue, "Key not found!", false) != 0)
                {
                    if (Operators.CompareString(sValue, "", false) == 0 || (Microsoft.VisualBasic.Information.IsNumeric(sValue) == false))
                        m_dWSQBitRate = 1500;
                    else
                        m_dWSQBitRate = Conversions.ToDouble(sValue);
                }

                sKey = "ResponsePollInterval";
                sValue = Strings.Trim(oConfigData.GetValue(sKey));
                // Unlike the other numbers, there is no fallback: a missing, blank, non-numeric or
                // out-of-range value leaves the interval unchanged. Because & binds tighter than
                // &&, the range test runs only after IsNumeric passes, so ToLong never sees text.
                // The range is 1000 to 60000 inclusive.
                if (Operators.CompareString(sValue, "Key not found!", false) != 0 && Microsoft.VisualBasic.Information.IsNumeric(sValue) && Conversions.ToLong(sValue) >= 1000 & Conversions.ToLong(sValue) <= 60000)
                {
                    m_lMediumPollInterval = Conversions.ToLong(sValue);
                    // Keeps the long interval at least as long as the medium one: 45000 raises a
                    // long interval of 30000 to 45000, while 3000 leaves it at 30000.
                    if (m_lMediumPollInterval > m_lLongPollInterval)
                        m_lLongPollInterval = m_lMediumPollInterval;
                }

                sKey = "RISC";
                sValue = Strings.Trim(oConfigData.GetValue(sKey));
                if (Operators.CompareString(sValue, "Key not found!", false) != 0)
                {
                    if (Operators.CompareString(sValue, "", false) == 0)
                        sValue = "FALSE";

                    m_bRISC = 
                        Operators.CompareString(Strings.UCase(sValue), "TRUE", false) ==	0   ||
                        Operators.CompareString(Strings.UCase(sValue), "ON", false) ==      0   ||
                        Operators.CompareString(Strings.UCase(sValue), "YES", false) ==     0;
                }

                sKey = "Require User Finger";
                sValue = Strings.Trim(oConfigData.GetValue(sKey));
                if (Operators.CompareString(sValue, "Key not found!", false) != 0)
                {
                    if (Operators.CompareString(sValue, "", false) == 0)
                        sValue = "FALSE";

                    m_bRequireUserFinger =
                        Operators.CompareString(Strings.UCase(sValue), "TRUE", false) ==	0   ||
                        Operators.CompareString(Strings.UCase(sValue), "ON", false) ==      0   ||
                        Operators.CompareString(Strings.UCase(sValue), "YES", false) ==     0;
                }

                sKey = "Allow User Finger Enroll";
                sValue = Strings.Trim(oConfigData.GetValue(sKey));
                if (Operators.CompareString(sValue, "Key not found!", false) != 0)
                {
                    if (Operators.CompareString(sValue, "", false) == 0)
                        sValue = "FALSE";

                    m_bAllowUserFingerEnroll =
                        Operators.CompareString(Strings.UCase(sValue), "TRUE", false) ==	0   ||
                        Operators.CompareString(Strings.UCase(sValue), "ON", false) ==      0   ||
                        Operators.CompareString(Strings.UCase(sValue), "YES", false) ==     0;
                }

                // Read only when Require User Finger came out true just above. Unlike Allowed
                // Fingers, a blank value gets no special handling and is split as it is.
                if (m_bRequireUserFinger)
                {
                    sKey = "User Allowed Fingers";
                    sValue = Strings.Trim(oConfigData.GetValue(sKey));
                    if (Operators.CompareString(sValue, "Key not found!", false) != 0)
                    {
                        m_sUserLimitedFingers = Strings.Split(sValue, ",", -1, Microsoft.VisualBasic.CompareMethod.Binary);
                        m_iNumUserLimitedFingers = m_sUserLimitedFingers.Length;
                    }
                }

                sKey = "Review Status";
                sValue = Strings.Trim(oConfigData.GetValue(sKey));
                if (Operators.CompareString(sValue, "Key not found!", false) != 0)
                {
                    if (Operators.CompareString(sValue, "", false) == 0)
                        sValue = "FALSE";

                    m_bReviewStatus = 
                        Operators.CompareString(Strings.UCase(sValue), "TRUE", false) ==	0   ||
                        Operators.CompareString(Strings.UCase(sValue), "ON", false) ==      0   ||
                        Operators.CompareString(Strings.UCase(sValue), "YES", false) ==     0;
                }

                sKey = "Review Status Active Mode";
                sValue = Strings.Trim(oConfigData.GetValue(sKey));
                if (Operators.CompareString(sValue, "Key not found!", false) != 0)
                {
                    if (Operators.CompareString(sValue, "", false) == 0)
                        sValue = "FALSE";

                    m_bReviewStatusActiveMode = 
                        Operators.CompareString(Strings.UCase(sValue), "TRUE", false) ==	0   ||
                        Operators.CompareString(Strings.UCase(sValue), "ON", false) ==      0   ||
                        Operators.CompareString(Strings.UCase(sValue), "YES", false) ==     0;
                }
                
                sKey = "Forgot Password ID Caption";
                sValue = Strings.Trim(oConfigData.GetValue(sKey));
                // The caption is replaced only by a present, non-blank value; otherwise it stays
                // as before, which is "ID" at start.
                if (!(Operators.CompareString(sValue, "Key not found!", false) == 0) & !(Operators.CompareString(sValue, "", false) == 0))
                    m_sForgotPasswordIDCaption = sValue;

                // StartUp calls this after the logon, so the logon dialog has already used the
                // MobileID.cfg values of this flag and of No Password. The saving of the username
                // at the end of StartUp uses the value read here.
                sKey = "Remember Last Username";
                sValue = Strings.Trim(oConfigData.GetValue(sKey));
                if (Operators.CompareString(sValue, "Key not found!", false) != 0)
                {
                    if (Operators.CompareString(sValue, "", false) == 0)
                        sValue = "FALSE";

                    m_bRememberLastUsername =
                        Operators.CompareString(Strings.UCase(sValue), "TRUE", false) ==	0   ||
                        Operators.CompareString(Strings.UCase(sValue), "ON", false) ==      0   ||
                        Operators.CompareString(Strings.UCase(sValue), "YES", false) ==     0;
                }

                sKey = "No Password";
                sValue = Strings.Trim(oConfigData.GetValue(sKey));
                if (Operators.CompareString(sValue, "Key not found!", false) != 0)
                {
                    if (Operators.CompareString(sValue, "", false) == 0)
                        sValue = "FALSE";

                    m_bNoPassword =
                        Operators.CompareString(Strings.UCase(sValue), "TRUE", false) ==	0   ||
                        Operators.CompareString(Strings.UCase(sValue), "ON", false) ==      0   ||
                        Operators.CompareString(Strings.UCase(sValue), "YES", false) ==     0;
                }

                // Reached only when every key was read without an exception.
                System.IO.File.Delete(sTempFile);

                iReturn = 0;
            }
            catch (System.Exception excep)
            {
                // SetProjectError fills the VB Err object from the exception, so its number and
                // description go into the message; iReturn is still 1 here.
                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(excep);
                m_sLastError = string.Concat("Error (", this.GetType().ToString(), ".ReadServerSettingsDeviceSpecific): ", Conversions.ToString(Information.Err().Number), " - ", Information.Err().Description);
                Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
                System.IO.File.Delete(sTempFile);
            }

            return iReturn;
        }

        /// <summary>
        /// Asks the mobile-update service whether files for this device and application name have
        /// changed and, with the user's consent, prepares the update. Returns 0 without doing
        /// anything when no MU URL is set, the server does not answer, nothing changed or the user
        /// declines. Returns 1 when a service call or the installer start fails. bExitApp is set
        /// true just before the installer starts, so StartUp ends the program without opening the
        /// window.
        /// </summary>
        private int CheckForMobileUpdates(ref bool bExitApp)
        {
            int iReturn = 1;
            Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();

            try
            {
                bool bInstallMUandExit;
                int I;
                string sInstaller;
                Microsoft.VisualBasic.MsgBoxResult iAnswer;
                int iNumFilesUpdated;
                MUGPDAWebMU.clsMUGPDAWebMU oMU = new MUGPDAWebMU.clsMUGPDAWebMU();

                bInstallMUandExit = false;
                sInstaller = "";
                iNumFilesUpdated = 0;

                if (Operators.CompareString(m_sMUURL, "", false) == 0)
                {
                    iReturn = 0;
                    return iReturn;
                }

                // An unreachable server is not an error; start-up goes on without updates.
                if (!IsURLAvailable(m_sMUURL))
                {
                    iReturn = 0;
                    return iReturn;
                }

                oMU.URL = m_sMUURL;

                I = oMU.CheckForUpdates(m_sPath, m_sDeviceId, m_sMUAppName, ref iNumFilesUpdated);
                if (I != 0)
                {
                    m_sLastError = oMU.LastError();
                    return iReturn;
                }

                // No changed files ends the step as success without asking the user.
                if (iNumFilesUpdated == 0)
                {
                    iReturn = 0;
                    return iReturn;
                }

                iAnswer = Interaction.MsgBox(string.Concat("There are updates available at the server.  Would you like to update your ", m_oDevice.GetHardware(), " device now?"), Microsoft.VisualBasic.MsgBoxStyle.YesNo, "Updates Available");
                if (iAnswer != MsgBoxResult.Yes)
                {
                    iReturn = 0;
                    return iReturn;
                }

                m_oJalmeLio.DisplayStatus(this.Text, "Preparing for update");

                // PrepForUpdate reports whether the program must close for an installer and gives
                // the installer's path. When bInstallMUandExit stays false, the step ends as
                // success after this block.
                I = oMU.PrepForUpdate(m_sExecutable, ref bInstallMUandExit, ref sInstaller);
                if (I != 0)
                {
                    m_sLastError = oMU.LastError();
                    return iReturn;
                }

                if (bInstallMUandExit)
                {
                    m_oJalmeLio.HideStatus();

                    iAnswer = Interaction.MsgBox("The application will now close to do the updates.  After the updates finish, this application will restart.", MsgBoxStyle.OkCancel, "Install Updates");
                    if (iAnswer != MsgBoxResult.Ok)
                    {
                        Interaction.MsgBox("Updates cancelled.", Microsoft.VisualBasic.MsgBoxStyle.OkOnly, this.Text);
                        iReturn = 0;
                        return iReturn;
                    }

                    // Both flags are set before Process.Start, so if starting the installer
                    // throws, StartUp shows the error and still ends the program.
                    m_bUpdater = true;

                    bExitApp = true;
                    Process.Start(sInstaller, "");
                }

                iReturn = 0;

            }
            catch (System.Exception excep)
            {
                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(excep);
                m_sLastError = string.Concat("Error (", this.GetType().ToString(), ".CheckForUpdates): ", Conversions.ToString(Information.Err().Number), " - ", Information.Err().Description);
                Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
            }

            return iReturn;
        }

        /// <summary>
        /// Shows the logon dialog, filling in the user name from LastUsername.txt first when that
        /// is enabled, and stores the entered name and password in m_sUserName and m_sPassword.
        /// Returns 1 when reading the saved name fails, when the dialog is cancelled (which also
        /// sets m_bLogonError), or on an exception; StartUp then ends the program.
        /// </summary>
        private int DoLogonDisplay()
        {
            int iReturn = 1;
            Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();

            try
            {
                int I = 0;
                bool bShowLogon = false;
                DorvaVia.clsDorvaVia oLogonDlg;
                Microsoft.VisualBasic.MsgBoxResult iAnswer;

                oLogonDlg = new DorvaVia.clsDorvaVia();
                if (m_bRememberLastUsername)
                {
                    // ReadLastUsername writes m_sUserName, which Display2 then receives by
                    // reference.
                    I = ReadLastUsername();
                    if (I != 0)
                    {
                        return iReturn;
                    }
                }

                oLogonDlg.NoPassword = m_bNoPassword;

                bShowLogon = oLogonDlg.Display2(ref m_sUserName, ref m_sPassword);
                if (!bShowLogon)
                {
                    m_bLogonError = true;
                    m_sLastError = "Logon cancelled.";
                    return iReturn;
                }

                // Name and password must both be "train" exactly, case included. Training mode
                // makes ReadServerSettingsDeviceSpecific skip the server.
                if (Operators.CompareString(m_sUserName, "train", false) == 0 & Operators.CompareString(m_sPassword, "train", false) == 0)
                {
                    iAnswer = Interaction.MsgBox("You are entering training mode.  To exit training mode, you must exit the application and login with a valid UserName and Password.", Microsoft.VisualBasic.MsgBoxStyle.OkOnly, this.Text);
                    m_bTraining = true;
                }

                iReturn = 0;
            }
            catch (System.Exception excep)
            {
                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(excep);
                m_sLastError = string.Concat("Error (", this.Name, ".DoLogonDisplay): ", Conversions.ToString(Information.Err().Number), " - ", Information.Err().Description);
                Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
            }

            return iReturn;
        }
    }
}
