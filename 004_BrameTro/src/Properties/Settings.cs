using System.Configuration;

namespace BrameTro.Properties
{
    /// <summary>
    /// The setup's application settings; it keeps none of its own yet.
    /// </summary>
    internal sealed class Settings : ApplicationSettingsBase
    {
        public static Settings Default { get; } = (Settings)Synchronized(new Settings());
    }
}
