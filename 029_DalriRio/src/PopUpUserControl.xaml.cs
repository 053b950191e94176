using System.Windows.Controls;

namespace DalriRio
{
    /// <summary>
    /// Interaction logic for PopUpUserControl.xaml
    /// </summary>
    public partial class PopUpUserControl : UserControl
    {
        public PopUpUserControl()
        {
            InitializeComponent();
        }
    }
}
