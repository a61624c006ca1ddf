using System.Windows.Controls;

namespace BrameTro
{
    /// <summary>
    /// The registration page. Registration needs the licence server; until it is made the 30-day
    /// trial applies.
    /// </summary>
    public partial class UI_Registera : UserControl
    {
        public UI_Registera()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Tells what the connection test found: no network, or a slow connection.
        /// </summary>
        public UI_Registera(Button btnNext, bool slowspeed, bool isNetworkAvailable) : this()
        {
            if (!isNetworkAvailable)
                txt_info.Text = "Ingen internetanslutning: registreringen kan inte göras nu. " + txt_info.Text;
            else if (slowspeed)
                txt_info.Text = "Anslutningen till licensservern är långsam: registreringen kan inte göras nu. " + txt_info.Text;
        }
    }
}
