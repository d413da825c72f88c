/*
 * Manages a tab control of rich-text documents backed by the list _tabItems, whose final entry is
 * the "+" tab. Selecting "+" inserts a new document tab before it. A header button removes a tab
 * after confirmation, and double-clicking a tab opens TabProperty to retitle it. After each change
 * the list is renumbered by CorrectTabHeaders and handed back to the tab control through
 * DataContext. DataContext is cleared first so the control picks up the new contents.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Input;
using System.Windows.Media;
using Microsoft.Win32;


namespace WPFDynamicTabExCs
{
    /// <summary>
    /// Interaction logic for UserControl1.xaml
    /// </summary>
    public partial class UserControl1 : UserControl
    {
        /// <summary>
        /// Holds the document tabs in display order with _tabAdd at the end; it is the list given
        /// to the tab control as its DataContext.
        /// </summary>
        private List<TabItem> _tabItems;
        private TabItem _tabAdd;
        private RichTextBox activeRTBox;
        private UserControl1 uc;
        private FileIO io = new FileIO();
        private TabItem tab = new TabItem();
        public UserControl1()
        {
            try
            {
                InitializeComponent();
                _tabItems = new List<TabItem>();

                _tabAdd = new TabItem();
                _tabAdd.Header = "+";
                _tabAdd.FontSize = 18;
                _tabItems.Add(_tabAdd); 
                // The first document is inserted before "+", and selecting index 0 picks it rather
                // than "+", which would add another tab through the selection handler.
                AddTabItem();
                tabDynamic.DataContext = CorrectTabHeaders(_tabItems);
                tabDynamic.SelectedIndex = 0;
            }
            catch(Exception e)
            {
                MessageBox.Show(e.Message);
            }
            

        }

        private TabItem AddTabItem()
        {
            // count includes the "+" tab, so with "+" and one document the new tab is "Document
            // 2", and inserting at count - 1 keeps "+" last.
            int count = _tabItems.Count;

            //Create new tab 
            tab = new TabItem();
            tab.Background = new SolidColorBrush(Colors.LightGoldenrodYellow);
            tab.Header = string.Format("Document {0}", count);
            tab.Name = string.Format("document{0}", count);
            tab.HeaderTemplate = tabDynamic.FindResource("TabHeader") as DataTemplate;
            tab.MouseDoubleClick += tab_MouseDoubleClick;

            //add controls to tab
            RichTextBox tb = new RichTextBox();
            tb.Name = "txt";
            tab.Content = tb;
            // activeRTBox follows the most recently created box, not the selected tab.
            activeRTBox = tb;

            _tabItems.Insert(count - 1, tab);
            return tab;
        }

        private void btnDelete_Click(object sender, RoutedEventArgs e)
        {
            //get the tab header item to be removed
            string tabName = (sender as Button).CommandParameter.ToString();

            // CorrectTabHeaders keeps Names unique, so SingleOrDefault finds at most one match.
            TabItem tab = tabDynamic.Items.Cast<TabItem>().Where(i => i.Name.Equals(tabName)).SingleOrDefault();

            if (tab != null)
            {
                // The count includes "+", so fewer than three means only one document is left.
                if (_tabItems.Count < 3)
                    MessageBox.Show("Cannot remove last tab.");
                else if (MessageBoxResult.Yes == MessageBox.Show(string.Format("Are you sure you want to close '{0}'?", tab.Header.ToString()), "Close Document", MessageBoxButton.YesNo))
                {
                    //get selected tab
                    TabItem selectedTab = tabDynamic.SelectedItem as TabItem;

                    // clear tab control binding
                    tabDynamic.DataContext = null;

                    _tabItems.Remove(tab);

                    //bind tab control
                    tabDynamic.DataContext = CorrectTabHeaders(_tabItems);

                    // select previously selected tab. if that is removed then select first tab
                    if (selectedTab == null || selectedTab.Equals(tab))
                    {
                        selectedTab = _tabItems[0];
                    }
                    tabDynamic.SelectedItem = selectedTab;
                }
            }
        }

        /// <summary>
        /// Renumbers "Document" headers by position, skipping the final "+" tab; e.g. after closing
        /// "Document 2" of three, "Document 3" becomes "Document 2". Tab Names are set by position
        /// too, so they stay unique.
        /// </summary>
        private List<TabItem> CorrectTabHeaders(List<TabItem> tabItemList)
        {
            // The loop stops one short of the end so the "+" tab is neither renamed nor
            // renumbered.
            for (int i = 0; i < tabItemList.Count - 1; i++)
            {
                tabItemList[i].Name = "document" + (i + 1).ToString();
                if (!tabItemList[i].Header.ToString().ToCharArray().LastOrDefault().Equals(i + 1))
                {
                    // Only headers containing "Document" are renumbered, so a title set by
                    // double-click is kept while its Name is still updated.
                    if (tabItemList[i].Header.ToString().Contains("Document"))
                    {
                        tabItemList[i].Header = "Document " + (i + 1).ToString();
                    }
                }
            }
            return tabItemList;
        }

        private void tabDynamic_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            TabItem tab = tabDynamic.SelectedItem as TabItem;

            if (tab == null)
                return;

            // _tabAdd is compared by reference, so only the "+" tab triggers a new document.
            if (tab.Equals(_tabAdd))
            {
                // clear tab control binding
                tabDynamic.DataContext = null;

                TabItem newTab = AddTabItem();

                // bind tab control
                tabDynamic.DataContext = CorrectTabHeaders(_tabItems);

                // select newly added tab item
                tabDynamic.SelectedItem = newTab;
            }
        }

        private void tab_MouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            TabItem tab = sender as TabItem;
            TabProperty tabEdit = new TabProperty();
            // The dialog starts with the current title; only OK sets DialogResult true, so closing
            // it any other way leaves the header unchanged.
            tabEdit.txtTitle.Text = tab.Header.ToString();
            if (tabEdit.ShowDialog() == true)
            {
                tab.Header = tabEdit.txtTitle.Text.Trim();
            }
        }
    }
}
