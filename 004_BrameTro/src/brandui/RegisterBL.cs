using System;
using System.IO;
using System.Xml.Serialization;

namespace brandui
{
    /// <summary>
    /// Writes and reads the registration record (.sys file) as XML.
    /// </summary>
    public class RegisterBL
    {
        private static readonly XmlSerializer serializer = new XmlSerializer(typeof(IxdeRoRegistration));

        /// <summary>
        /// Starts a new unregistered 30-day trial record from the given install date.
        /// </summary>
        public void Serialise(string path, string install)
        {
            Serialise(path, install, null);
        }

        /// <summary>
        /// Like Serialise(path, install), also keeping the stored back date.
        /// </summary>
        public void Serialise(string path, string install, string backDate)
        {
            SerialiseObject(new IxdeRoRegistration
            {
                Install = install,
                Use = install,
                BackDate = backDate,
                TotalTrialDays = "30",
                Registered = "false",
                WindowsUserName = Environment.UserDomainName + "\\" + Environment.UserName
            }, path);
        }

        public void Serialise(string path, IxdeRoRegistration record)
        {
            SerialiseObject(record, path);
        }

        /// <summary>
        /// Writes the record to path, replacing the file.
        /// </summary>
        public static void SerialiseObject(IxdeRoRegistration record, string path)
        {
            using (FileStream stream = new FileStream(path, FileMode.Create))
            {
                serializer.Serialize(stream, record);
            }
        }

        /// <summary>
        /// Writes a record of the registration values copied from the registry. daysLeft is not
        /// part of the record.
        /// </summary>
        public void Serialise1(string path, string address, string backDate, string cadProgram, string companyName, string daysLeft, string email, string install, string password, string phone, string registered, string serialKey, string use, string userName, string registeredDate, string totalDays, string expired)
        {
            SerialiseObject(new IxdeRoRegistration
            {
                Address = address,
                BackDate = backDate,
                CADProgram = cadProgram,
                CompanyName = companyName,
                Email = email,
                Install = install,
                Password = password,
                Phone = phone,
                Registered = registered,
                SerialKey = serialKey,
                Use = use,
                UserName = userName,
                RegisteredDate = registeredDate,
                TotalDays = totalDays,
                Expired = expired,
                WindowsUserName = Environment.UserDomainName + "\\" + Environment.UserName
            }, path);
        }

        /// <summary>
        /// Reads the record at path; null when the file is missing or is not such a record.
        /// </summary>
        public IxdeRoRegistration DeSerialise(string path)
        {
            if (!File.Exists(path)) return null;
            try
            {
                using (FileStream stream = new FileStream(path, FileMode.Open, FileAccess.Read))
                {
                    return (IxdeRoRegistration)serializer.Deserialize(stream);
                }
            }
            catch (InvalidOperationException)
            {
                return null;
            }
        }

        /// <summary>
        /// Reads the record at path into GblVal.IxdeRoReg (null when there is none).
        /// </summary>
        public void DeSerialise1(string path)
        {
            GblVal.IxdeRoReg = DeSerialise(path);
        }
    }
}
