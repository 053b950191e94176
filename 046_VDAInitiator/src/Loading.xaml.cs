using System.Windows;
using System.Windows.Media.Animation;

namespace VDAInitiator
{
    /// <summary>
    /// Interaction logic for MainWindow.xaml
    /// </summary>
    public partial class Loading : Window
    {
        /// <summary>
        /// Shown before any lock is taken, so the spinner appears during the wait.
        /// </summary>
        public Loading()
        {
            InitializeComponent();
        }
    }
}
