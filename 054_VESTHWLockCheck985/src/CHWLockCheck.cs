/*
 * Checks for a Sentinel SuperPro hardware key through the Superpro wrapper, either on the local
 * machine or through a named license server, and reports license counts. InitializeHWLockSettings
 * opens a session step by step and sets the shared MHWLockCheck.IsInitialized flag once the
 * library has been initialized. CheckHWLock then runs on that session: it checks a data cell and
 * sends one challenge from a fixed table through Query. ReleaseLicense closes the session again.
 * GetLicenseInfo reuses an open session when the flag is set, and otherwise opens a short session
 * of its own and frees its license afterwards.
 */
using System;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using VestLocalization;

namespace VESTHWLockCheck985
{
    /// <summary>
    /// The ProgId gives the COM name under which this class can be created from COM clients.
    /// </summary>
    [ProgId("CHWLockCheck_NET.CHWLockCheck")]
    public class CHWLockCheck
    {
        /// <summary>
        /// The constructor creates this instance; every SuperPro call in the class goes through it.
        /// IsInitialized is reached through the type MHWLockCheck, so all instances share that one
        /// flag while each has its own wrapper.
        /// </summary>
        private Superpro SuperPro;

        /// <summary>
        /// Largest number of hex digits isValidData accepts; the key "C420" has exactly four, so it
        /// passes.
        /// </summary>
        private const int VALIDDATA_LENGTH = 4;
        /// <summary>
        /// Supplies the localized text for every error message and message-box title in this class.
        /// </summary>
        private ResManager oResManager;

        /// <summary>
        /// Runs the setup calls in a fixed order: format packet, initialize, protocol, contact
        /// server, shared license, find unit, contact server read-back, sublicense, cell check,
        /// heartbeat. It stops at the first nonzero return code, leaving that code in retCode and a
        /// localized message in ErrorMsg. It returns true only when every step succeeds. If an
        /// exception is thrown, a message box is shown and false is returned, and ErrorMsg and
        /// retCode keep whatever the last finished step left in them.
        /// </summary>
        public bool InitializeHWLockSettings(ref string ErrorMsg, ref short retCode, ref bool IsNetworkLicense, ref string strServername)
        {
            bool result = default;
            int lMasterKey = 0;
            try
            {
                // cleanup
                if (MHWLockCheck.IsInitialized == 1)
                {
                    // The flag is cleared before the release calls, so it is already reset even if
                    // one of them throws.
                    MHWLockCheck.IsInitialized = 0;
                    short license = 0;
                    int licenseCount = 0;
                    SuperPro.RNBOsproReleaseLicense(license, ref licenseCount);
                    SuperPro.RNBOsproCleanup();
                }
                short retVal;
                // The packet size is passed by ref, so the library can write a value back into
                // packetSize.
                int packetSize = 1028;
                // --  Format/Initialize Dongle
                retVal = SuperPro.RNBOsproFormatPacket(ref packetSize);
                if (retVal != 0)
                {
                    ErrorMsg = oResManager.GetString("FormatPacketErrorReturncodeis") + Conversions.ToString(retVal) + oResManager.GetString("AS4");
                    retCode = retVal;
                    return result;
                }
                ErrorMsg = "";
                retCode = 0;

                // -- RNBOsproInitialize
                retVal = SuperPro.RNBOsproInitialize();
                // Only a successful Initialize sets the flag. ReleaseLicense and the cleanup at
                // the top of this method rely on it to know there is a session to close.
                if (retVal == 0)
                    MHWLockCheck.IsInitialized = 1;
                if (retVal != 0)
                {
                    ErrorMsg = oResManager.GetString("InitializeErrorReturncodeis") + Conversions.ToString(retVal) + oResManager.GetString("AS4");
                    retCode = retVal;
                    return result;
                }
                ErrorMsg = "";
                retCode = 0;

                retVal = SuperPro.RNBOsproSetProtocol(1);
                if (retVal != 0)
                {
                    ErrorMsg = oResManager.GetString("SetProtocolErrorReturncodeis") + Conversions.ToString(retVal) + oResManager.GetString("AS4");
                    retCode = retVal;
                    return result;
                }
                ErrorMsg = "";
                retCode = 0;

                if (IsNetworkLicense)
                {
                    // A blank or whitespace-only server name fails before any call to the key.
                    // retCode is not set in that case and keeps the 0 from the protocol step.
                    if (Strings.Trim(strServername) != "")
                    {
                        retVal = SuperPro.RNBOsproSetContactServer(strServername);
                        if (retVal != 0)
                        {
                            ErrorMsg = oResManager.GetString("SetContactServerModeErrorReturncodeis") + Conversions.ToString(retVal) + oResManager.GetString("AS4");
                            retCode = retVal;
                            return result;
                        }
                        ErrorMsg = "";
                        retCode = 0;
                    }
                    else
                    {
                        ErrorMsg = oResManager.GetString("Invalidservername");
                        return result;
                    }
                }
                else
                {
                    // Without a network license the fixed name "RNBO_SPN_LOCAL" is passed as the
                    // contact server instead of a caller-supplied host.
                    retVal = SuperPro.RNBOsproSetContactServer("RNBO_SPN_LOCAL");
                    if (retVal != 0)
                    {
                        ErrorMsg = oResManager.GetString("SetContactServerModeErrorReturncodeis") + Conversions.ToString(retVal) + oResManager.GetString("AS4");
                        retCode = retVal;
                        return result;
                    }
                    ErrorMsg = "";
                    retCode = 0;
                }
                string strKey = "C420";
                // The status code isValidData returns is ignored. lMasterKey stays 0 if the
                // conversion fails, and that 0 is what FindFirstUnit then receives.
                isValidData(ref strKey, VALIDDATA_LENGTH, ref lMasterKey);

                // Any exception from the shared-license call is swallowed and its return code is
                // never checked, so this step cannot stop initialization.
                try
                {
                    retVal = SuperPro.RNBOsproSetSharedLicense(1, 1);
                }
                catch (Exception exc) { var discardMe = exc; }


                retVal = SuperPro.RNBOsproFindFirstUnit(lMasterKey);
                if (retVal != 0)
                {
                    ErrorMsg = oResManager.GetString("FirstUnitReadErrorReturncodeis") + Conversions.ToString(retVal) + oResManager.GetString("AS4");
                    retCode = retVal;
                    return result;
                }
                ErrorMsg = "";
                retCode = 0;

                // The buffer is one byte longer than the 64 passed as its maximum length. The
                // server name read into it is not used after the status check.
                byte[] szServerName = new byte[65];
                short wMaxLen = 64;
                retVal = SuperPro.RNBOsproGetContactServer(szServerName, wMaxLen);
                if (retVal != 0)
                {
                    ErrorMsg = oResManager.GetString("GetContactServerErrorReturncodeis") + Conversions.ToString(retVal) + oResManager.GetString("AS4");
                    retCode = retVal;
                    return result;
                }
                ErrorMsg = "";
                retCode = 0;

                short wSubLicense = 12;
                retVal = SuperPro.RNBOsproGetSubLicense(wSubLicense);
                if (retVal != 0)
                {
                    ErrorMsg = oResManager.GetString("LicenseErrorReturncodeis") + Conversions.ToString(retVal) + oResManager.GetString("AS4");
                    retCode = retVal;
                    return result;
                }
                ErrorMsg = "";
                retCode = 0;

                // -- Read
                short wIndex = 13;
                int lData = 0;
                retVal = SuperPro.RNBOsproRead(wIndex, ref lData);
                // Only the low 16 bits of the value read are kept and compared with 512.
                short dwData = (short)lData;
                if (retVal != 0)
                {
                    ErrorMsg = oResManager.GetString("ValidationErrorReturncodeis") + Conversions.ToString(retVal) + oResManager.GetString("AS4");
                    retCode = retVal;
                    return result;
                }
                if (dwData == 512)
                {
                    ErrorMsg = "";
                    retCode = 0;
                }
                else
                {
                    // The read itself succeeded on this path, so retVal, and therefore retCode, is
                    // 0 even though the method returns false. Callers must rely on the false
                    // return, not on retCode.
                    ErrorMsg = oResManager.GetString("LockErrorReturncodeis") + Conversions.ToString(retVal) + oResManager.GetString("AS4");
                    retCode = retVal;
                    return result;
                }

                // set heartbeat timeout
                retVal = SuperPro.RNBOsproSetHeartBeat(600);
                if (retVal != 0)
                {
                    ErrorMsg = oResManager.GetString("LicenseErrorReturncodeis") + Conversions.ToString(retVal) + oResManager.GetString("AS4");
                    retCode = retVal;
                    return result;
                }
                ErrorMsg = "";
                retCode = 0;
                // result stays false on every early return; this is the only place it becomes
                // true.
                result = true;
            }
            catch (Exception exc)
            {
                Interaction.MsgBox(exc.Message, Microsoft.VisualBasic.MsgBoxStyle.OkOnly, null);
            }

            return result;
        }

        /// <summary>
        /// Returns 1 for an empty string, 2 when the string has more than length characters, 3 when
        /// it does not parse as hex, and 0 on success. OutData is only written on success. A null
        /// string throws on the Length check.
        /// </summary>
        public static short isValidData(ref string thisString, int length, ref int OutData)
        {
            if (thisString.Length <= 0)
                return 1;
            else if (thisString.Length > length)
                return 2;
            else if (ConvHexData(ref thisString, ref OutData) == -1)
                return 3;
            else
                return 0;
        }

        /// <summary>
        /// Prefixes "&amp;H" so the Visual Basic runtime parses the text as hexadecimal. On any
        /// parse exception it returns -1 and leaves OutData as it was; on success it returns 0.
        /// </summary>
        public static short ConvHexData(ref string thisString, ref int OutData)
        {
            try
            {
                OutData = Conversions.ToInteger("&H" + thisString);
            }
            catch (Exception exc)
            {
                var discardMe = exc;
                return -1;
            }

            return 0;
        }

        /// <summary>
        /// Converts a hex string to an int. Any character outside 0-9 and A-F, after upper-casing,
        /// gives -1; an empty string gives 0. For example, "C420" gives ((12*16+4)*16+2)*16+0 =
        /// 50208. If an exception is thrown, a message box is shown and 0 is returned.
        /// </summary>
        private int HexToDec(string arg)
        {
            int result = default;
            try
            {
                short invFlag;
                int o;
                invFlag = 0;
                o = 0;
                arg = Strings.UCase(arg);
                short strlen;
                strlen = (short)Strings.Len(arg);
                short x;
                // The scan runs from the last character to the first, using 1-based Mid positions
                // as the Visual Basic string functions expect.
                for (x = strlen; x >= 1; x += (short)-1)
                {
                    string c;
                    c = Strings.Mid(arg, x, 1);
                    // A space is not among the accepted digits, so it also sets the invalid flag
                    // here. The result is therefore -1 whatever the space handling below does.
                    if (Strings.InStr("0123456789ABCDEF", c, CompareMethod.Binary) == 0)
                        invFlag = 1;
                    if (Operators.CompareString(c, " ", false) == 0)
                    {
                        arg = Strings.Left(arg, x - 1) + Strings.Right(arg, x - 1);
                        strlen -= 1;
                    }
                }
                // If an invalid character was in the arg, invFlag will be 1
                if (invFlag == 1)
                    o = -1; // set -1 as a return value if an invalid character was found
                if (invFlag == 0 & strlen > 0)
                {
                    short i;
                    short y;
                    short b;
                    b = strlen;
                    // Horner's rule: each digit's index in the digit string is its value, and the
                    // total so far is shifted one hex place before adding it.
                    for (i = 1; i <= b; i += 1)
                    {
                        y = (short)(Strings.InStr("0123456789ABCDEF", Strings.Mid(arg, i, 1), CompareMethod.Binary) - 1);
                        o = o * 16 + y;
                    }
                }

                result = o;
            }
            catch (Exception exc)
            {
                Interaction.MsgBox(exc.Message, Microsoft.VisualBasic.MsgBoxStyle.OkOnly, oResManager.GetString("HexToDecimal"));
            }

            return result;
        }

        /// <summary>
        /// Sends data, given as hex text, to the key's query function at the address that addr
        /// gives in hex. The key's reply is returned as uppercase hex text with two digits per
        /// byte. It returns "" if data holds a non-hex character, has an odd length, or the key
        /// call fails. If an exception is thrown, a message box is shown and null is returned.
        /// </summary>
        private string Query(string addr, string data)
        {
            string result = default;
            long i = 0;
            string sRetData;
            string ourHex;
            int addrInt;
            try
            {
                addrInt = HexToDec(addr);
                // At this point sRetData only holds a length equal to the input's. That length
                // later sets how many reply bytes are requested.
                sRetData = new string(' ', Strings.Len(data));
                ourHex = Strings.UCase(data);
                var box = new byte[0];
                byte[] outbuf = new byte[0];
                short strlen;
                strlen = (short)Strings.Len(ourHex);
                short x;
                for (x = 1; x <= strlen; x += (short)1)
                {
                    if ((short)Strings.InStr("0123456789ABCDEF", Strings.Mid(ourHex, x, 1), CompareMethod.Binary) == 0)
                    {
                        return "";
                    }
                }

                // convert
                if (Strings.Len(ourHex) / (double)2 != Conversion.Int(Strings.Len(ourHex) / (double)2))
                {
                    return "";
                }
                long y;
                y = 0;
                short index;
                byte yint;
                byte yyint;
                short b;
                b = (short)(Strings.Len(ourHex) - 1);
                // Each pair of digits becomes one byte, high digit first; for example "1A" gives
                // 1*16+10 = 26. outbuf is grown by one element for each pair.
                for (x = 1; x <= b; x += (short)2)
                {
                    y += 1;
                    yint = (byte)(Strings.InStr("0123456789ABCDEF", Strings.Mid(ourHex, x, 1), CompareMethod.Binary) - 1);
                    yyint = (byte)(Strings.InStr("0123456789ABCDEF", Strings.Mid(ourHex, x + 1, 1), CompareMethod.Binary) - 1);
                    StringType.MidStmtStr(ref ourHex, (int)y, 1, Conversions.ToString(Strings.Chr(yint * 16 + yyint)));
                    outbuf = (byte[])Utils.CopyArray((System.Array)outbuf, new byte[y - 1 + 1]);
                    outbuf[y - 1] = (byte)(yint * 16 + yyint);
                }

                // index is the byte count. For an 8-digit challenge, 8/2 = 4 bytes are sent, and 4
                // are expected back in box, which has the same size as outbuf.
                index = (short)System.Math.Round(Strings.Len(sRetData) / (double)2);
                box = new byte[outbuf.GetUpperBound(0) + 1];
                if (SuperPro.RNBOsproQuery((short)addrInt, outbuf, box, ref i, index) != 0)
                {
                    return "";
                }
                // Convert back
                sRetData = "";
                string k;
                b = (short)(index - 1);
                for (x = 0; x <= b; x += (short)1)
                {
                    // Conversion.Hex drops leading zeros, so a one-digit result is padded to keep
                    // exactly two digits per byte.
                    k = Conversion.Hex(Conversions.ToByte(box.GetValue(x)));
                    if (Strings.Len(k) == 1)
                    {
                        k = "0" + k;
                    }
                    sRetData += k;
                }

                result = sRetData;
            }
            catch (Exception exc)
            {
                Interaction.MsgBox(exc.Message, Microsoft.VisualBasic.MsgBoxStyle.OkOnly, oResManager.GetString("Query"));
            }

            return result;
        }

        /// <summary>
        /// Returns true only if cell 13 still reads 512 and the key's answer to one randomly chosen
        /// challenge matches the stored response. It does no setup of its own, so it uses whatever
        /// session this instance's wrapper already has open. Any exception shows a message box and
        /// returns false.
        /// </summary>
        public bool CheckHWLock()
        {
            short dat = default;
            bool result;
            try
            {
                int L0;
                short wIndex = 13;
                L0 = dat;
                short lRc = SuperPro.RNBOsproRead(wIndex, ref L0);
                // Like the check during initialization, only the low 16 bits of cell 13 are
                // compared with 512.
                dat = (short)L0;
                if (lRc != 0)
                {
                    return false;
                }
                if (dat != 512)
                {
                    return false;
                }

                // The table has 26 slots, but only slots 1 to 25 are filled; slot 0 is never used.
                var challenge = new TQueryPair[26];

                short Randomnum;
                challenge[1].Query = "5F9A45A1";
                challenge[1].Response = "8297CEAF";
                challenge[2].Query = "27BBBBF6";
                challenge[2].Response = "EED47BE9";
                challenge[3].Query = "434E8642";
                challenge[3].Response = "78E8FA66";
                challenge[4].Query = "910E8AB1";
                challenge[4].Response = "6DA24A8E";
                challenge[5].Query = "1B2A468E";
                challenge[5].Response = "557E86E5";
                challenge[6].Query = "8FEAF0F0";
                challenge[6].Response = "54DADD46";
                challenge[7].Query = "96C7388A";
                challenge[7].Response = "3AC59D93";
                challenge[8].Query = "94A55B2B";
                challenge[8].Response = "C36E8EC9";
                challenge[9].Query = "D0D36490";
                challenge[9].Response = "4D92F8B3";
                challenge[10].Query = "6122B71E";
                challenge[10].Response = "84AF38A7";
                challenge[11].Query = "69372ED3";
                challenge[11].Response = "0680188B";
                challenge[12].Query = "3C27607B";
                challenge[12].Response = "D3C2FD8D";
                challenge[13].Query = "C5442327";
                challenge[13].Response = "1DA2DDE2";
                challenge[14].Query = "26364FDB";
                challenge[14].Response = "A5C292BB";
                challenge[15].Query = "9F4DC587";
                challenge[15].Response = "91CE87DB";
                challenge[16].Query = "B115B038";
                challenge[16].Response = "297CE84A";
                challenge[17].Query = "832B0B90";
                challenge[17].Response = "16267486";
                challenge[18].Query = "84506474";
                challenge[18].Response = "8A9792AB";
                challenge[19].Query = "52BCDF04";
                challenge[19].Response = "98D2D8B1";
                challenge[20].Query = "DBB47DD0";
                challenge[20].Response = "836F3CA3";
                challenge[21].Query = "C25F9E48";
                challenge[21].Response = "D7A8A7FC";
                challenge[22].Query = "04D6C575";
                challenge[22].Response = "8595FCAA";
                challenge[23].Query = "DB7A9CE7";
                challenge[23].Response = "90F79ED3";
                challenge[24].Query = "E28A38EF";
                challenge[24].Response = "C0CEF4D3";
                challenge[25].Query = "7AF59D0E";
                challenge[25].Response = "37B91AB5";
                // Randomize seeds the generator from the system timer. Rnd returns a value in [0,
                // 1), so 25*Rnd+1 lies in [1, 26) and Int of it is 1 to 25.
                VBMath.Randomize();
                Randomnum = (short)Conversion.Int(25 * VBMath.Rnd() + 1);
                // A guard that forces the index back to slot 1 should it ever fall outside 1 to
                // 25.
                if (!(1 <= Randomnum & Randomnum <= 25))
                {
                    Randomnum = 1;
                }
                // Each query goes to address "0A" (10 after HexToDec). The reply is trimmed and
                // upper-cased, then compared with the expected response using a binary,
                // case-sensitive comparison.
                if (Operators.CompareString(Strings.Trim(Strings.UCase(Query("0A", challenge[Randomnum].Query))), Strings.UCase(challenge[Randomnum].Response), false) != 0)
                {
                    return false;
                }
                result = true;
            }
            catch (Exception exc)
            {
                Interaction.MsgBox(exc.Message, Microsoft.VisualBasic.MsgBoxStyle.OkOnly, oResManager.GetString("CheckHwLock"));
                result = false;
            }

            return result;
        }

        /// <summary>
        /// Frees the license and cleans up only when the shared flag shows an open session, so
        /// calling it twice is harmless. It always returns null. Exceptions are shown in a message
        /// box.
        /// </summary>
        public object ReleaseLicense()
        {
            object result = default;
            try
            {
                if (MHWLockCheck.IsInitialized == 1)
                {
                    MHWLockCheck.IsInitialized = 0;
                    short license = 0;
                    int licenseCount = 0;
                    SuperPro.RNBOsproReleaseLicense(license, ref licenseCount);
                    SuperPro.RNBOsproCleanup();
                }
            }
            catch (Exception exc)
            {
                Interaction.MsgBox(exc.Message, Microsoft.VisualBasic.MsgBoxStyle.OkOnly, oResManager.GetString("ReleaseLicense"));
            }

            return result;
        }

        /// <summary>
        /// Fills in the number of licenses in use and the license limit as strings. When a session
        /// is already open it reads them directly. Otherwise it opens a temporary session with the
        /// same steps as InitializeHWLockSettings, without setting the shared flag, and writes "0"
        /// to both outputs if any setup step fails. Exceptions are shown in a message box.
        /// </summary>
        public void GetLicenseInfo(ref string strNumberOfLicenses, ref string strNumberOfLicensesInUse, ref bool IsNetworkLisence, ref string strServername )
        {
            try
            {
                var monitorInfo = new MHWLockCheck.MonitorInfo();
                var masterKeyHex = "C420";
                int masterKeyInt = HexToDec(masterKeyHex);
                // The key is mapped into the signed 16-bit range: "C420" gives 50208, which is
                // above 32767, so 50208 - 65536 = -15328 is used.
                if (masterKeyInt > 32767)
                    masterKeyInt -= 65536;
                int masterKey = masterKeyInt;

                int key;
                short maxLic = 0;
                // Raw key information is written into this 205-byte buffer, and MonitorInfo parses
                // the in-use count from it.
                byte[] szKeyInfo = new byte[205];
                if (MHWLockCheck.IsInitialized == 1)
                {
                    // The return codes of the key-info call and of the cell 12 read are not
                    // checked on this path. A failed read still reports the 0 that L4 started
                    // with.
                    SuperPro.RNBOsproGetKeyInfo(masterKey, 1, szKeyInfo);
                    monitorInfo.GetMonitorInfo(szKeyInfo);
                    strNumberOfLicensesInUse = Conversions.ToString(monitorInfo.keyMonitorInfo.inUse);
                    short wIndex = 12;
                    int L4 = maxLic;
                    short retVal = SuperPro.RNBOsproRead(wIndex, ref L4);
                    maxLic = (short)L4;
                    strNumberOfLicenses = Conversions.ToString(maxLic);
                }
                else
                {
                    short rc;
                    // key here is the packet size passed by ref, the same 1028 used during
                    // initialization.
                    key = 1028;
                    rc = SuperPro.RNBOsproFormatPacket(ref key);
                    if (rc != 0)
                    {
                        strNumberOfLicensesInUse = "0";
                        strNumberOfLicenses = "0";
                        return;
                    }
                    rc = SuperPro.RNBOsproInitialize();
                    if (rc != 0)
                    {
                        strNumberOfLicensesInUse = "0";
                        strNumberOfLicenses = "0";
                        return;
                    }
                    rc = SuperPro.RNBOsproSetProtocol(1);
                    if (rc != 0)
                    {
                        strNumberOfLicensesInUse = "0";
                        strNumberOfLicenses = "0";
                        return;
                    }
                    if (IsNetworkLisence)
                    {
                        if (Strings.Trim(strServername) == "")
                        {
                            strNumberOfLicensesInUse = "0";
                            strNumberOfLicenses = "0";
                            return;
                        }
                        rc = SuperPro.RNBOsproSetContactServer(strServername);
                        if (rc != 0)
                        {
                            strNumberOfLicensesInUse = "0";
                            strNumberOfLicenses = "0";
                            return;
                        }
                    }
                    else
                    {
                        rc = SuperPro.RNBOsproSetContactServer("RNBO_SPN_LOCAL");
                        if (rc != 0)
                        {
                            strNumberOfLicensesInUse = "0";
                            strNumberOfLicenses = "0";
                            return;
                        }
                    }

                    // The in-use count comes from the key-info call before any unit is found. If
                    // FindFirstUnit then fails, the method returns with strNumberOfLicenses left
                    // as the caller passed it.
                    SuperPro.RNBOsproGetKeyInfo(masterKey, 1, szKeyInfo);
                    monitorInfo.GetMonitorInfo(szKeyInfo);
                    strNumberOfLicensesInUse = Conversions.ToString(monitorInfo.keyMonitorInfo.inUse);
                    rc = SuperPro.RNBOsproFindFirstUnit(masterKey);
                    if (rc != 0)
                    {
                        return;
                    }

                    {
                        short wIndex = 12;
                        int L4 = maxLic;
                        short retVal = SuperPro.RNBOsproRead(wIndex, ref L4);
                        maxLic = (short)L4;
                        strNumberOfLicenses = Conversions.ToString(maxLic);
                    }
                    {
                        // The temporary session frees its license here, but Cleanup is not called
                        // and the shared flag stays cleared.
                        short license = 0;
                        int licenseCount = 0;
                        SuperPro.RNBOsproReleaseLicense(license, ref licenseCount);
                    }
                }
            }
            catch (Exception exc)
            {
                Interaction.MsgBox(exc.Message, Microsoft.VisualBasic.MsgBoxStyle.OkOnly, oResManager.GetString("GetLicenseinfo"));
            }
        }

        /// <summary>
        /// Both objects are created here and used by every method. An instance built this way has
        /// no open key session until InitializeHWLockSettings succeeds.
        /// </summary>
        public CHWLockCheck()
        {
            SuperPro = new Superpro();
            oResManager = new ResManager();
        }

        // Query defines

        private struct TQueryPair
        {
            /// <summary>
            /// The hex text sent to the key through Query. Its length must be even, since each pair
            /// of digits is one byte.
            /// </summary>
            public string Query;
            /// <summary>
            /// The expected reply as hex text. CheckHWLock compares it with the upper-cased result
            /// of Query.
            /// </summary>
            public string Response;
        }
    }

}
