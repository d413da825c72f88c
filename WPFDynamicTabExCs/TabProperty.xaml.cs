/*
 * Modal dialog for editing a tab title; OK sets DialogResult true, which closes it and tells the
 * caller to accept the text.
 */
using System.Windows;
using System.Windows.Controls;



namespace WPFDynamicTabExCs
{
    /// <summary>
    /// Interaction logic for TabProperty.xaml
    /// </summary>
    public partial class TabProperty : Window
    {
        public TabProperty()
        {
            InitializeComponent();
        }

        private void btnOK_Click(object sender, RoutedEventArgs e)
        {
            this.DialogResult = true;
        }
    }
}
