/*
 * Window with no behaviour beyond loading its XAML-defined content.
 */
using System.Windows;

namespace DalriRio
{
    public partial class Loading : Window
    {
        public Loading()
        {
            InitializeComponent();

        }
    }
}
