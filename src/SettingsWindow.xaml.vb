''' <summary>
''' Shows the four pj_addr strings and the two startup check boxes from My.Settings when the window
''' loads. OK copies every field back, persists them with My.Settings.Save(), and only then sets
''' DialogResult to True, which closes the dialog and makes the caller's ShowDialog return True.
''' </summary>
Class SettingsWindow
    ' Cancel (IsCancel) closes the dialog with DialogResult False and changes nothing.

    '--- 設定値表示
    Private Sub SettingsWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        TB_pj_addr1.Text = My.Settings.pj_addr1
        TB_pj_addr2.Text = My.Settings.pj_addr2
        TB_pj_addr3.Text = My.Settings.pj_addr3
        TB_pj_addr4.Text = My.Settings.pj_addr4
        CB_StartupMaxWindow.IsChecked = My.Settings.StartupMaxWindow
        CB_StartupSettingWindow.IsChecked = My.Settings.StartupSettingWindow
    End Sub

    '--- 設定変更 OK
    Private Sub Btn_OK_Click(sender As Object, e As RoutedEventArgs) Handles Btn_OK.Click
        My.Settings.pj_addr1 = TB_pj_addr1.Text
        My.Settings.pj_addr2 = TB_pj_addr2.Text
        My.Settings.pj_addr3 = TB_pj_addr3.Text
        My.Settings.pj_addr4 = TB_pj_addr4.Text
        My.Settings.StartupMaxWindow = CB_StartupMaxWindow.IsChecked
        My.Settings.StartupSettingWindow = CB_StartupSettingWindow.IsChecked
        My.Settings.Save()

        Me.DialogResult = True
    End Sub
End Class
