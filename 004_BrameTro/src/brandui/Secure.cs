using Microsoft.Win32;
using System;
using System.Globalization;
using BrameTro;

namespace brandui
{
    /// <summary>
    /// Licence period arithmetic on the values stored under HKCU\globalPath.
    /// </summary>
    public class Secure
    {
        // The settings subkey below HKEY_CURRENT_USER that holds RegisteredDate and TotalDays.
        public string globalPath;

        /// <summary>
        /// Days left of the period that starts on RegisteredDate (encoded "dd-MM-yyyy") and lasts
        /// TotalDays days, counted to today: "expired" when none are left, "error" when a value is
        /// missing or unreadable or the start lies after today.
        /// </summary>
        public string dayDifPutPresent_3year()
        {
            string registeredDate = RFunct.ReadValue(Registry.CurrentUser, globalPath, "RegisteredDate");
            string totalDays = RFunct.ReadValue(Registry.CurrentUser, globalPath, "TotalDays");
            DateTime start;
            int days;
            try
            {
                if (!DateTime.TryParseExact(Vars.Dycrypt(registeredDate), "dd-MM-yyyy", CultureInfo.InvariantCulture, DateTimeStyles.None, out start)
                    || !int.TryParse(totalDays, out days) || start > DateTime.Today)
                    return "error";
            }
            catch (Exception)
            {
                return "error";
            }
            int left = days - (DateTime.Today - start).Days;
            return left > 0 ? left.ToString() : "expired";
        }
    }
}
