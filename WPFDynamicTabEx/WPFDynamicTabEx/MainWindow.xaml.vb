' Hosts a ribbon window whose tab strip is a List(Of TabItem) bound through tabDynamic's
' DataContext, with a "+" tab kept at the end of the list. Each way of adding a tab (selecting
' "+", the New and Open commands, the UserControl button) inserts the new tab just before "+",
' renumbers with CorrectTabHeaders, rebinds the list and selects the new tab. Closing a tab
' follows the same remove, renumber and rebind order. FileIO is given the newest RichTextBox to
' open a file into, and the selected content to save. Quick Access Toolbar buttons are removed on
' load according to saved settings, can be restored from the ribbon, and their presence is saved
' when the window closes.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media
Class MainWindow
    ''' <summary>
    ''' Shared FileIO helper used by Open_Click and SaveAs_Click.
    ''' </summary>
    Dim io As New FileIO()
    ''' <summary>
    ''' RichTextBox of the most recently created document tab; Open_Click reads it right after
    ''' adding a tab, so the file loads into that tab.
    ''' </summary>
    Dim activeRTBox As RichTextBox
    ''' <summary>
    ''' Most recently created tab, reassigned by AddTabItem and AddTabItemUC; Open_Click sets its
    ''' header.
    ''' </summary>
    Dim tab As New TabItem()
    Dim uc As New UserControl1()
    ''' <summary>
    ''' Backing list bound to tabDynamic; new tabs are inserted in front of the "+" tab so that "+"
    ''' stays last.
    ''' </summary>
    Private _tabItems As List(Of TabItem)
    ''' <summary>
    ''' Pseudo-tab; selecting it creates a new document instead of showing any content.
    ''' </summary>
    Private _tabAdd As TabItem
    Public Sub New()
        Try
            InitializeComponent()
            _tabItems = New List(Of TabItem)()
            ' Add Document 1
            _tabAdd = New TabItem()
            _tabAdd.Header = "+"
            _tabAdd.FontSize = 18
            ' "+" is added first so that AddTabItem's insert at Count - 1 puts Document 1 before
            ' it, giving [Document 1, +].
            _tabItems.Add(_tabAdd)
            AddTabItem()
            ' Binding happens only after the list is built; CorrectTabHeaders also gives each
            ' document tab its positional Name.
            tabDynamic.DataContext = CorrectTabHeaders(_tabItems)
            ' Index 0 is Document 1; selecting "+" here would create another tab.
            tabDynamic.SelectedIndex = 0
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Builds a RichTextBox tab and inserts it before "+" without rebinding; callers clear and
    ''' reset DataContext around the call. count is read before the insert, so with [Document 1, +]
    ''' it is 2, and "Document 2" lands at index 1.
    ''' </summary>
    Private Function AddTabItem() As TabItem
        Dim count As Integer = _tabItems.Count

        ' LoadUCRibbonButton_Click disables the ribbon for UserControl tabs, so a new document tab
        ' turns it back on.
        RibbonWPF.IsEnabled = True

        tab = New TabItem
        tab.Background = New SolidColorBrush(Colors.LightGoldenrodYellow)
        tab.Header = String.Format("Document {0}", count)
        tab.Name = String.Format("document{0}", count)
        tab.HeaderTemplate = TryCast(tabDynamic.FindResource("TabHeader"), DataTemplate)

        ' Double-click renames the tab; left button up enables or disables the ribbon depending on
        ' the tab's kind.
        AddHandler tab.MouseDoubleClick, AddressOf tab_MouseDoubleClick
        AddHandler tab.MouseLeftButtonUp, AddressOf tab_MouseDownClick

        Dim rtb As New RichTextBox
        rtb.Name = "txt"

        tab.Content = rtb
        ' Recorded for Open_Click, which loads a file into this box right after this call.
        activeRTBox = rtb
        _tabItems.Insert(count - 1, tab)


        Return tab
    End Function
    ''' <summary>
    ''' Works like AddTabItem but hosts a new UserControl1. The header contains no "Document", so
    ''' CorrectTabHeaders leaves it as is, while the Name "txt" is replaced by the positional name
    ''' once the caller runs CorrectTabHeaders.
    ''' </summary>
    Public Function AddTabItemUC() As TabItem
        Dim count As Integer = _tabItems.Count

            tab = New TabItem()
            tab.Background = New SolidColorBrush(Colors.LightGoldenrodYellow)
            tab.Header = String.Format("UserControl1 [Doc. {0}]", count)
            tab.HeaderTemplate = TryCast(tabDynamic.FindResource("TabHeader"), DataTemplate)
            AddHandler tab.MouseDoubleClick, AddressOf tab_MouseDoubleClick
            AddHandler tab.MouseLeftButtonUp, AddressOf tab_MouseDownClick
            Dim uc = New UserControl1()
            uc.Name = "txt"
            tab.Content = uc
            tab.Name = uc.Name

        _tabItems.Insert(count - 1, tab)
        Return tab
    End Function
    Private Sub tabAdd_MouseLeftButtonUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        ' DataContext is cleared before the same list instance is assigned again. List(Of T)
        ' raises no change notifications, and assigning an identical reference would not count as
        ' a change, so without the clear the new tab would not show.
        tabDynamic.DataContext = Nothing
        Dim i As TabItem = AddTabItem()
        tabDynamic.DataContext = CorrectTabHeaders(_tabItems)
        tabDynamic.SelectedItem = i
    End Sub
    ''' <summary>
    ''' Opens TabProperty filled with the current header; the trimmed text is written back only when
    ''' ShowDialog returns True. A header renamed without "Document" is no longer renumbered.
    ''' </summary>
    Private Sub tab_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        Dim tab As TabItem = TryCast(sender, TabItem)
        Dim tabEdit As New TabProperty
        tabEdit.txtTitle.Text = tab.Header.ToString
        If tabEdit.ShowDialog() = True Then
            tab.Header = tabEdit.txtTitle.Text.Trim()
        End If
    End Sub
    ''' <summary>
    ''' Selecting "+", by mouse or keyboard, adds a document and moves the selection to it, so "+"
    ''' does not stay selected.
    ''' </summary>
    Private Sub tabDynamic_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs)
        Dim tab As TabItem = TryCast(tabDynamic.SelectedItem, TabItem)
        If tab Is Nothing Then
            Return
        End If

        If tab.Equals(_tabAdd) Then
            tabDynamic.DataContext = Nothing
            Dim i As TabItem = AddTabItem()
            tabDynamic.DataContext = CorrectTabHeaders(_tabItems)
            tabDynamic.SelectedItem = i
        Else
            'do nothing
        End If

    End Sub
    ''' <summary>
    ''' Disables the ribbon when the clicked tab's string form contains "UserControl" and enables it
    ''' otherwise.
    ''' </summary>
    Private Sub tab_MouseDownClick(ByVal sender As Object, ByVal e As EventArgs)
        If sender.ToString.Contains("UserControl") = False Then
            RibbonWPF.IsEnabled = True
            Return
        Else
            RibbonWPF.IsEnabled = False
            Return
        End If
    End Sub
    Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        ' The sender is a close button whose CommandParameter holds the tab's Name;
        ' SingleOrDefault yields Nothing when no tab matches.
        Dim tabName As String = TryCast(sender, Button).CommandParameter.ToString

        ' The close button passes the tab's Name, which CorrectTabHeaders keeps unique.
        Dim tabToRemove As TabItem = tabDynamic.Items.Cast(Of TabItem)().Where(Function(i) i.Name.Equals(tabName)).SingleOrDefault()

        If tabToRemove IsNot Nothing Then
            ' Count includes "+", so a count below 3 means only one real tab is left; for example,
            ' [Document 1, +] has Count 2 and is refused.
            If _tabItems.Count < 3 Then
                MessageBox.Show("Cannot remove last tab.")
            ElseIf MessageBox.Show(String.Format("Are you sure you want to close '{0}'?", tabToRemove.Header.ToString()), "Close Document", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                ' The selection is captured before rebinding so it can be restored; if the closed
                ' tab was selected, or nothing was, the first tab is chosen.
                Dim selectedTab As TabItem = TryCast(tabDynamic.SelectedItem, TabItem)
                tabDynamic.DataContext = Nothing
                _tabItems.Remove(tabToRemove)
                tabDynamic.DataContext = CorrectTabHeaders(_tabItems)
                If selectedTab Is Nothing OrElse selectedTab.Equals(tabToRemove) Then
                    selectedTab = _tabItems(0)
                End If
                tabDynamic.SelectedItem = selectedTab
            End If
        End If
    End Sub
    Private Function CorrectTabHeaders(ByVal tabItemList As List(Of TabItem)) As List(Of TabItem)
        ' The last entry is the "+" tab and is skipped. Any header containing "Document" is set to
        ' its 1-based position, so closing "Document 1" in [Document 1, Document 2, +] turns the
        ' other tab into "Document 1". Each tab's Name is set by its position too, so Names stay
        ' unique.
        For i As Integer = 0 To tabItemList.Count - 1 - 1
            tabItemList(i).Name = "document" & i + 1
            If tabItemList(i).Header.ToString().ToCharArray().LastOrDefault.Equals(i + 1) = False Then
                If tabItemList(i).Header.Contains("Document") = True Then
                    tabItemList(i).Header = "Document " & i + 1
                End If
            End If
        Next
        Return tabItemList
    End Function

    ''' <summary>
    ''' Re-adds each of the four QAT buttons that is not currently loaded, meaning not on the
    ''' toolbar, so no button is added twice.
    ''' </summary>
    Private Sub RestoreQAT_Click() Handles RestoreQATRibbonButton.Click

        Try
            ' check if AppCmdNew has already been added to the QAT
            If (Not AppCmdNewQAT.IsLoaded) Then


                RibbonWPF.QuickAccessToolBar.Items.Add(AppCmdNewQAT)


            End If

            ' check if AppCmdOpen has already been added to the QAT
            If (Not AppCmdOpenQAT.IsLoaded) Then


                RibbonWPF.QuickAccessToolBar.Items.Add(AppCmdOpenQAT)
            End If

            ' check if AppCmdSaveAs has already been added to the QAT
            If (Not AppCmdSaveAsQAT.IsLoaded) Then


                RibbonWPF.QuickAccessToolBar.Items.Add(AppCmdSaveAsQAT)
            End If
            ' check if AppCmdClose has already been added to the QAT
            If (Not AppCmdCloseQAT.IsLoaded) Then
                RibbonWPF.QuickAccessToolBar.Items.Add(AppCmdCloseQAT)


            End If
        Catch ex As Exception
            MessageBox.Show("Unexpected error:" & System.Environment.NewLine & System.Environment.NewLine & ex.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Runs on window Closing and on both Close commands. Each QAT button's IsLoaded state is
    ''' stored as its visibility setting, the settings are saved, and then the application shuts
    ''' down.
    ''' </summary>
    Private Sub Exit_Click() Handles MyBase.Closing, AppCmdClose.Click, AppCmdCloseQAT.Click
        Try

            If (Not AppCmdNewQAT.IsLoaded) Then

                My.Settings.AppCmdNewQAT_Visible = False
            ElseIf AppCmdNewQAT.IsLoaded Then
                My.Settings.AppCmdNewQAT_Visible = True
            End If
            ' check if AppCmdOpen has already been added to the QAT
            If (Not AppCmdOpenQAT.IsLoaded) Then

                My.Settings.AppCmdOpenQAT_Visible = False
            ElseIf AppCmdOpenQAT.IsLoaded Then
                My.Settings.AppCmdOpenQAT_Visible = True
            End If
            ' check if AppCmdSaveAs has already been added to the QAT
            If (Not AppCmdSaveAsQAT.IsLoaded) Then
                My.Settings.AppCmdSaveAsQAT_Visible = False
            ElseIf AppCmdSaveAsQAT.IsLoaded Then
                My.Settings.AppCmdSaveAsQAT_Visible = True
            End If
            ' check if AppCmdClose has already been added to the QAT
            If (Not AppCmdCloseQAT.IsLoaded) Then
                My.Settings.AppCmdCloseQAT_Visible = False
            ElseIf AppCmdCloseQAT.IsLoaded Then
                My.Settings.AppCmdCloseQAT_Visible = True
            End If
            My.Settings.Save()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
        ' Outside the Try, so an error while saving settings still ends the application.
        Application.Current.Shutdown()
    End Sub
    ''' <summary>
    ''' Removes from the QAT each button whose saved visibility is False; comparing a Boolean to
    ''' Nothing is the same as comparing it to False, so each pair of tests acts as one.
    ''' </summary>
    Private Sub App_Loaded()

        Try
            If (My.Settings.AppCmdNewQAT_Visible = False Or My.Settings.AppCmdNewQAT_Visible = Nothing) Then

                RibbonWPF.QuickAccessToolBar.Items.Remove(AppCmdNewQAT)

            End If
            If (My.Settings.AppCmdOpenQAT_Visible = False Or My.Settings.AppCmdOpenQAT_Visible = Nothing) Then

                RibbonWPF.QuickAccessToolBar.Items.Remove(AppCmdOpenQAT)

            End If
            If (My.Settings.AppCmdSaveAsQAT_Visible = False Or My.Settings.AppCmdSaveAsQAT_Visible = Nothing) Then

                RibbonWPF.QuickAccessToolBar.Items.Remove(AppCmdSaveAsQAT)

            End If
            If (My.Settings.AppCmdCloseQAT_Visible = False Or My.Settings.AppCmdCloseQAT_Visible = Nothing) Then

                RibbonWPF.QuickAccessToolBar.Items.Remove(AppCmdCloseQAT)

            End If


        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The New commands reuse the "+" tab handler, which ignores its event args, so Nothing is
    ''' passed.
    ''' </summary>
    Private Sub Add_TabItem(sender As Object, e As RoutedEventArgs) Handles AppCmdNew.Click, AppCmdNewQAT.Click, New2.Click
        tabAdd_MouseLeftButtonUp(sender, Nothing)
    End Sub
    Private Sub BackgroundGreenRibbonButton_Click() Handles BackgroundGreenRibbonButton.Click
        RibbonWPF.Background = New SolidColorBrush(Color.FromRgb(120, 190, 96))
    End Sub


    Private Sub BackgroundWhiteRibbonButton_Click() Handles BackgroundWhiteRibbonButton.Click
        RibbonWPF.Background = New SolidColorBrush(Colors.White)
    End Sub

    Private Sub Open_Click(sender As Object, e As RoutedEventArgs) Handles AppCmdOpen.Click, AppCmdOpenQAT.Click, Open.Click
        ' The new tab is created first so that tab and activeRTBox point to it. The file dialog
        ' then fills it and sets its header; on cancel or error no name comes back and the tab
        ' keeps its "Document N" header.
        Add_TabItem(sender, Nothing)
        tab.Header = If(io.OpenFileDlg(activeRTBox), tab.Header)
    End Sub

    ''' <summary>
    ''' Same add, rebind and select sequence as tabAdd_MouseLeftButtonUp; the ribbon is disabled
    ''' afterward because the new tab holds a UserControl1.
    ''' </summary>
    Private Sub LoadUCRibbonButton_Click(sender As Object, e As RoutedEventArgs) Handles LoadUCRibbonButton.Click
        tabDynamic.DataContext = Nothing
        Dim i As TabItem = AddTabItemUC()
        tabDynamic.DataContext = CorrectTabHeaders(_tabItems)
        tabDynamic.SelectedItem = i
        RibbonWPF.IsEnabled = False
    End Sub
    Private Sub SaveAs_Click(sender As Object, e As RoutedEventArgs) Handles AppCmdSaveAs.Click, AppCmdSaveAsQAT.Click, SaveAs.Click
        ' The selected tab's content is saved; FileIO saves only a RichTextBox.
        io.SaveAsFileDlg(tabDynamic.SelectedContent)
    End Sub
    ''' <summary>
    ''' Applies the saved QAT visibility once the window has loaded.
    ''' </summary>
    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        App_Loaded()
    End Sub
End Class
