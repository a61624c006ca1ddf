using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;

namespace BrameTro
{
    /// <summary>
    /// Lists the CAD programs found (Vars.acadList), one check box each. Next is enabled while one
    /// is checked.
    /// </summary>
    public partial class UI_AcadList : UserControl
    {
        private readonly Button MainWindow_btn_Next;

        public UI_AcadList(Button btn_Next)
        {
            InitializeComponent();
            MainWindow_btn_Next = btn_Next;
            for (int i = 0; i < Vars.acadList.Count; i++)
            {
                // In repair the product is chosen already (Vars.checkedIndex).
                CheckBox row = new CheckBox { Content = ((string[])Vars.acadList[i])[0], Tag = i, IsChecked = Vars.IsRepairMode == InstallMode.Repair && Vars.checkedIndex.Contains(i) };
                row.Checked += Row_Changed;
                row.Unchecked += Row_Changed;
                lst_acad.Items.Add(row);
            }
            Row_Changed(null, null);
        }

        private IEnumerable<int> CheckedRows()
        {
            return lst_acad.Items.Cast<CheckBox>().Where(row => row.IsChecked == true).Select(row => (int)row.Tag);
        }

        private void Row_Changed(object sender, RoutedEventArgs e)
        {
            MainWindow_btn_Next.IsEnabled = CheckedRows().Any();
        }

        /// <summary>
        /// Stores the indexes of the checked rows in Vars.checkedIndex. MainWindow also calls it
        /// directly before it reads that list.
        /// </summary>
        public void UserControl_Unloaded(object sender, RoutedEventArgs e)
        {
            Vars.checkedIndex = new ArrayList(CheckedRows().ToList());
        }
    }
}
