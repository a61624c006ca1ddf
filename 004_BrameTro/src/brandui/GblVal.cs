namespace brandui
{
    /// <summary>
    /// Values the registration code shares.
    /// </summary>
    public static class GblVal
    {
        public static string AppPath;
        public static string CADProductNameToInstall;
        // The registration record last read by RegisterBL.DeSerialise1; null when none could be read.
        public static IxdeRoRegistration IxdeRoReg;
        // Milliseconds the licence server may take before the connection counts as slow.
        public static int SlowSpeedCutOff = 5000;
        // Set when GetLicenseBL.GetDummyKey has finished.
        public static volatile bool ThreadCompleted;

        /// <summary>
        /// The same encoding as BrameTro.Vars.Encrypt, so every stored date reads back one way.
        /// </summary>
        public static string Encrypt(string text)
        {
            return BrameTro.Vars.Encrypt(text);
        }
    }

    /// <summary>
    /// The registration record kept in the .sys file. Dates are stored encoded (Vars.Encrypt).
    /// </summary>
    public class IxdeRoRegistration
    {
        public string Address { get; set; }
        public string BackDate { get; set; }
        public string CADProgram { get; set; }
        public string CompanyName { get; set; }
        public string Email { get; set; }
        public string Expired { get; set; }
        public string Install { get; set; }
        public string Password { get; set; }
        public string Phone { get; set; }
        public string Registered { get; set; }
        public string RegisteredDate { get; set; }
        public string SerialKey { get; set; }
        public string TotalDays { get; set; }
        public string TotalTrialDays { get; set; }
        public string Use { get; set; }
        public string UserName { get; set; }
        public string WindowsUserName { get; set; }
    }
}
