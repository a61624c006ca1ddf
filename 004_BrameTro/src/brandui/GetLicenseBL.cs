// Stand-in for the licence server's client. The licence server cannot be reached from this
// build, so every call refuses: no network, no days left, no registration date, no upgraded key,
// no authorisation code. Every licence path therefore falls to the local 30-day trial.
namespace brandui
{
    public class GetLicenseBL
    {
        // The product key of the last GetAuthCode; the stand-in never receives one.
        public string ProductKey { get; private set; } = string.Empty;

        public bool IsNetworkAvailable()
        {
            return false;
        }

        public string getdaysleft(string serialKey)
        {
            return "0";
        }

        public string getminregdate(string serialKey)
        {
            return string.Empty;
        }

        public string gettotaldays(string serialKey)
        {
            return "0";
        }

        /// <summary>
        /// No upgraded key: the key given is returned unchanged.
        /// </summary>
        public string getUpgradedSerialKey4xy(string serialKey)
        {
            return serialKey;
        }

        public void GetAuthCode(string companyName, string email, string phone, string address, string cadProgram, string userName, string hardDiskSerial, string serialKey, string macAddress, string displayVersion)
        {
        }

        public void SaveAuthCode(string companyName, string email, string phone, string address, string cadProgram, string userName, string hardDiskSerial, string serialKey, string macAddress, string productKey, string displayVersion)
        {
        }

        /// <summary>
        /// The server round trip used to time the connection; without a server it ends at once.
        /// </summary>
        public void GetDummyKey()
        {
            GblVal.ThreadCompleted = true;
        }
    }
}
