using System;

namespace VESTHWLockCheck985
{
    /// <summary>
    /// Session state of the hardware key shared by every CHWLockCheck, and the reading of the
    /// key's monitor record.
    /// </summary>
    public static class MHWLockCheck
    {
        /// <summary>1 while a key session is open (initialised and not yet released), else 0.</summary>
        public static int IsInitialized = 0;

        public struct KeyMonitorInfo
        {
            public int inUse;
        }

        public class MonitorInfo
        {
            public KeyMonitorInfo keyMonitorInfo;

            /// <summary>Reads the record the key info call filled: its first word is the licences in use.</summary>
            public void GetMonitorInfo(byte[] keyInfo)
            {
                keyMonitorInfo.inUse = BitConverter.ToUInt16(keyInfo, 0);
            }
        }
    }
}
