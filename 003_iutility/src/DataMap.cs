using System.Collections;
using System.Collections.Specialized;

namespace iutility
{
    /// <summary>
    /// A map of named values that keeps the order in which keys were first added. A missing key
    /// reads as null, and GetStrParam gives it as an empty string.
    /// </summary>
    public class DataMap
    {
        private readonly OrderedDictionary m_data = new OrderedDictionary();

        public object this[string key]
        {
            get { return m_data[key]; }
            set { m_data[key] = value; }
        }

        public ICollection GetKeys()
        {
            return m_data.Keys;
        }

        public string GetStrParam(string key)
        {
            return System.Convert.ToString(m_data[key]);
        }
    }
}
