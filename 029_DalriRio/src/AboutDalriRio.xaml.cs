using System;
using System.Windows;
using System.Configuration;

namespace DalriRio
{
    /// <summary>
    /// Interaction logic for AboutDalriRio.xaml
    /// </summary>
    public partial class AboutDalriRio : Window
    {
        public AboutDalriRio()
        {
            InitializeComponent();
        }

        protected override void OnSourceInitialized(EventArgs e)
        {
            IconHelper.RemoveIcon(this);
        }

        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            // A missing key yields null, and string concatenation treats null as empty, so the
            // label then shows only its prefix.
            lblversion.Content = "Version: " + Convert.ToString(System.Configuration.ConfigurationManager.AppSettings["Version"]);
            lblbuild.Content = "Build: " + Convert.ToString(System.Configuration.ConfigurationManager.AppSettings["Build"]);
            lblcopyright.Content = "©" + Convert.ToString(System.Configuration.ConfigurationManager.AppSettings["Copyright"]) + " All rights reserved.";
        }

        private void button_Click(object sender, RoutedEventArgs e)
        {
            Close();
        }
    }
}
