' Drives a window that remote-controls a projector over a TCP text link on port 23, with one
' command line ended by a carriage return and one reply read back for each command. Every button,
' key and timer sends through TcpSend, which reconnects on demand and returns the reply text, or
' an empty string on failure, and the Get functions turn those replies into button styles and
' volume LEDs. PJ_Connect takes the address from one of four saved slots or from a command-line
' IP, closes the old link, connects and refreshes every indicator through GetLed. After set
' commands, one-shot DispatcherTimers wait and then re-read the changed state, and power commands
' also blink the power LED until the later full refresh. The tcp, ns, ipAddr, SelectPJ and
' TcpDownFLG fields hold the shared state, and all handlers shown run on the UI thread.
Imports System.IO.Ports
Imports System.ComponentModel
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Windows.Threading
''' <summary>
''' The window also acts as the communications controller: it owns the single TCP connection and
''' every indicator. Each handler runs synchronously on the UI thread, so a projector that does not
''' answer holds the window for up to the one-second connect wait or the two-second read timeout.
''' </summary>
Class MainWindow
    ''' <summary>
    ''' Each timer fires once. Its Start method sets the interval and attaches the tick handler, and
    ''' the tick handler stops the timer after its one refresh. PwrTimer re-reads only power, and
    ''' LedTimer does a full refresh and ends the blink. The other four re-read input, picture mode,
    ''' aspect and projection 500 ms after a set command.
    ''' </summary>
    Dim PwrTimer As DispatcherTimer = New DispatcherTimer                                           '--- タイマー定数
    Dim LedTimer As DispatcherTimer = New DispatcherTimer                                           '--- タイマー定数
    Dim InpTimer As DispatcherTimer = New DispatcherTimer                                           '--- タイマー定数
    Dim PicTimer As DispatcherTimer = New DispatcherTimer                                           '--- タイマー定数
    Dim AspTimer As DispatcherTimer = New DispatcherTimer                                           '--- タイマー定数
    Dim OprTimer As DispatcherTimer = New DispatcherTimer                                           '--- タイマー定数

    ''' <summary>
    ''' Active slot name. "PJ1" to "PJ4" map to the saved addresses pj_addr1 to pj_addr4. "PJ0"
    ''' marks an address taken from the command line, and because no Case in PJ_Connect matches it,
    ''' ipAddr keeps the value parsed at startup.
    ''' </summary>
    Dim SelectPJ As String = "PJ1"                                                                      '--- プロジェクター
    ''' <summary>
    ''' Address of the current projector. It is written at startup or by PJ_Connect, and TcpConnect
    ''' reads it on every connect and on every reconnect from TcpSend.
    ''' </summary>
    Dim ipAddr As IPAddress = Nothing                                                                           '--- TCP通信 IPアドレス
    Dim intPort As Integer = 23                                                                                 '--- TCP通信 ポート番号
    ''' <summary>
    ''' tcp and ns are replaced together by each successful TcpConnect and closed by PJ_Connect,
    ''' Disp_Setup and the closing handlers. tcp is Nothing until the first connect, and the Try
    ''' blocks around each tcp.Client access absorb the exception that causes.
    ''' </summary>
    Dim tcp As TcpClient                                                                                        '--- TcpClient
    Dim ns As NetworkStream                                                                                     '--- NetworkStream
    ''' <summary>
    ''' Only TcpSend sets this flag, when a reconnect fails, and TcpSend clears it at the start of
    ''' every call, so it describes the latest command only. Cmd_PWON and Cmd_PWOFF read it right
    ''' after sending to decide whether to start the refresh timers.
    ''' </summary>
    Dim TcpDownFLG As Boolean = False                                                                           '--- 通信不能状態フラグ

    Dim Vol As Integer = 0                                                                                      '--- ボリューム値
    ''' <summary>
    ''' Index 0 is never filled. Slots 1 to 10 hold the ten volume rectangles, so every loop runs 1
    ''' To 10 and a volume level n lights slots 1 to n.
    ''' </summary>
    Private VolLED(10) As Rectangle                                                                             '--- ボリュームLED配列
    ''' <summary>
    ''' Shared brushes for lit and unlit volume LEDs. InitLed and GetVOL_LED only swap each
    ''' rectangle's Fill between these two objects.
    ''' </summary>
    Dim ClrLedOn As SolidColorBrush = New SolidColorBrush(Color.FromArgb(&HFF, &HFF, &HCE, &H0))                '--- ボリュームLED点灯色
    Dim ClrLedOff As SolidColorBrush = New SolidColorBrush(Color.FromArgb(&HFF, &H48, &H48, &H48))              '--- ボリュームLED消灯色

    '--- ウインドウ サイズ変更
    Private Sub Window_SizeChanged(sender As Object, e As SizeChangedEventArgs)
        ' windowの幅の変化に合わせ、高さをWindowの幅と同じ比率で変化させる．    
        Me.Height = e.NewSize.Width / 510 * 535
    End Sub

    '--- コマンド受信待ち
    Private Sub DoEvents()
        ' Runs a nested message loop until the queued callback sets Continue to False. Background
        ' priority is below Input and Render, so pending layout, drawing and input are processed
        ' before the frame ends. PJ_Connect relies on this so the Connecting panel is drawn before
        ' the blocking connect.
        Dim frame As New DispatcherFrame()
        Dim callback As DispatcherOperationCallback = Function(obj)
                                                          DirectCast(obj, DispatcherFrame).[Continue] = False
                                                          Return Nothing
                                                      End Function
        ' The callback is queued before PushFrame because PushFrame only returns once the frame's
        ' Continue is False, and this callback is the only thing that sets it.
        Dispatcher.CurrentDispatcher.BeginInvoke(DispatcherPriority.Background, callback, frame)
        Dispatcher.PushFrame(frame)
    End Sub

    '--- 初期設定
    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        ' The wait cursor covers the whole setup and is cleared at the end of this handler. The
        ' first connection is made later, in MainWindow_ContentRendered.
        Me.Cursor = Cursors.Wait

        Dim ver() As String = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString().Split(".")
        Me.Title = "DRAVONOR PROJECTOR CONTROLLER" & " (" & (ver(0) & "." & ver(1) & "." & ver(2)) & ")"

        '--- ウインドウ最大化
        If My.Settings.StartupMaxWindow Then
            Me.WindowState = WindowState.Maximized
        Else
            Me.WindowState = WindowState.Normal
        End If

        '--- 設定変更処理（前バーション設定値有）
        If My.Settings.NewSetting Then
            ' Upgrade is the ApplicationSettingsBase call that carries over user settings stored
            ' for an earlier application version. Clearing NewSetting and saving it makes this
            ' migration run once instead of on every start.
            My.Settings.Upgrade()
            My.Settings.NewSetting = False
            My.Settings.Save()
        End If

        '--- プロジェクターパラメーター指定
        Dim cmd As String() = System.Environment.GetCommandLineArgs
        ' GetCommandLineArgs puts the executable path at index 0, so Count > 1 means at least one
        ' argument was passed. Only cmd(1) is examined.
        If cmd.Count > 1 Then                                                                               ' Runパラメーター有り
            ' A valid IP argument selects PJ0 with ipAddr already set, disables Grid15, hides the
            ' setup icon and puts the address in the title in place of the version. An argument
            ' that is not an IP changes nothing here, so SelectPJ stays PJ1.
            If IPAddress.TryParse(cmd(1), ipAddr) Then                                                          ' Runパラメーター IPアドレス
                SelectPJ = "PJ0"

                Grid15.IsEnabled = False

                SetupIcon.Visibility = Visibility.Hidden

                Me.Title = "DRAVONOR PROJECTOR CONTROLLER" & " (" & ipAddr.ToString & ")"
            End If
        Else                                                                                                '--- Runパラメーター無し
            ' With no arguments, ipAddr is first set from slot 1. PJ_Connect parses the selected
            ' slot again before connecting.
            IPAddress.TryParse(My.Settings.pj_addr1, ipAddr)                                                        ' 最後の通信先プロジェクター
        End If

        '--- ツールチップ設定
        Me.Btn_PWON.ToolTip = "[ I ]"
        Me.Btn_PWOFF.ToolTip = "[ O ]"

        ' The digit tooltips name the top-row keys D1 to D5, which Window_KeyDown maps to the five
        ' input commands.
        Me.Btn_HDMI1.ToolTip = "[ 1 ]"
        Me.Btn_HDMI2.ToolTip = "[ 2 ]"
        Me.Btn_DP.ToolTip = "[ 3 ]"
        Me.Btn_HDBT.ToolTip = "[ 4 ]"
        Me.Btn_SDI.ToolTip = "[ 5 ]"

        Me.Btn_UP.ToolTip = "[↑]"
        Me.Btn_LEFT.ToolTip = "[←]"
        Me.Btn_ENTER.ToolTip = "[Enter]"
        Me.Btn_RIGHT.ToolTip = "[→]"
        Me.Btn_DOWN.ToolTip = "[↓]"
        Me.Btn_MENU_ON.ToolTip = "[ M ]"
        Me.Btn_MENU_OFF.ToolTip = "[ N ]"
        Me.Btn_BACK.ToolTip = "[ B or BS ]"

        Me.Btn_SETUP.ToolTip = "[ S ] Settings"

        ' The slot tooltips show the saved address text behind F1 to F4. Disp_Setup rebuilds them
        ' after the settings dialog is confirmed.
        Me.Btn_PJ1.ToolTip = "[F1] " & My.Settings.pj_addr1
        Me.Btn_PJ2.ToolTip = "[F2] " & My.Settings.pj_addr2
        Me.Btn_PJ3.ToolTip = "[F3] " & My.Settings.pj_addr3
        Me.Btn_PJ4.ToolTip = "[F4] " & My.Settings.pj_addr4

        '--- ボリューム値配列定数
        VolLED(1) = VolLED1
        ' The array is filled before the InitLed call below, because InitLed walks VolLED(1) to
        ' VolLED(10) and needs every one of those slots assigned.
        VolLED(2) = VolLED2
        VolLED(3) = VolLED3
        VolLED(4) = VolLED4
        VolLED(5) = VolLED5
        VolLED(6) = VolLED6
        VolLED(7) = VolLED7
        VolLED(8) = VolLED8
        VolLED(9) = VolLED9
        VolLED(10) = VolLED10

        '--- 初期化
        InitLed()

        '--- 通信先プロジェクター・ボタン色
        Me.Btn_PJ1.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)
        ' All four slot buttons start in the plain style. PJ_Connect later marks the active slot
        ' with ButtonStyle0S.
        Me.Btn_PJ2.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)
        Me.Btn_PJ3.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)
        Me.Btn_PJ4.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)

        '--- 初期設定完了
        Me.SP_Connect.Visibility = Visibility.Hidden

        Me.Cursor = Nothing
    End Sub

    '--- プロジェクター・通信開始
    Private Sub MainWindow_ContentRendered(sender As Object, e As EventArgs) Handles MyBase.ContentRendered
        ' When the StartupSettingWindow setting is on, the settings dialog opens first and
        ' Disp_Setup connects when it closes. A command-line address (PJ0) skips the dialog and
        ' connects straight away. Running in ContentRendered means the window has already been
        ' drawn when the connect blocks.
        If My.Settings.StartupSettingWindow And SelectPJ <> "PJ0" Then
            Disp_Setup()
        Else
            PJ_Connect(SelectPJ)
        End If
    End Sub

    '--- ウインドウ表示終了
    Private Sub Window_Closing(sender As Object, e As CancelEventArgs)
        ' The stream and client are closed only if the socket reports connected. When tcp is still
        ' Nothing, the access throws and the empty Catch ignores it.
        Try
            If tcp.Client.Connected Then
                ns.Close()
                tcp.Close()
            End If
        Catch ex As Exception
        End Try
    End Sub

    '--- プロジェクター設定（Buton［SETUP］押下）
    Private Sub Btn_SETUP_Click(sender As Object, e As RoutedEventArgs) Handles Btn_SETUP.Click
        Disp_Setup()
    End Sub

    '--- プロジェクター設定（ShowDialog）
    Private Sub Disp_Setup()

        Me.Cursor = Cursors.Wait

        Dim win As New SettingsWindow
        win.Owner = Window.GetWindow(Me)
        win.WindowStartupLocation = WindowStartupLocation.CenterOwner
        ' ShowDialog returns a Nullable Boolean, and assigning it to a Boolean turns Nothing into
        ' False. Only an explicit OK therefore takes the reset branch.
        Dim retval As Boolean = win.ShowDialog

        ' Only an OK result resets the window. In both cases the PJ_Connect call after this block
        ' reconnects to the current slot, using whatever address that slot now holds, so
        ' cancelling the dialog also reconnects.
        If retval = True Then                                                                           '--- 設定変更 OK
            ' The controls are disabled and the indicators cleared before the old link is closed,
            ' because the slot addresses may have changed. The tooltips are then rebuilt from the
            ' newly saved addresses.
            Grid10.IsEnabled = False
            Grid20.IsEnabled = False

            '--- 初期化
            InitLed()

            '--- 前に通信していたプロジェクターのクローズ
            Try
                If tcp.Client.Connected Then
                    ns.Close()
                    tcp.Close()
                End If
            Catch ex As Exception
            End Try

            '--- ToolTipの変更
            Btn_PJ1.ToolTip = "[F1] " & My.Settings.pj_addr1
            Btn_PJ2.ToolTip = "[F2] " & My.Settings.pj_addr2
            Btn_PJ3.ToolTip = "[F3] " & My.Settings.pj_addr3
            Btn_PJ4.ToolTip = "[F4] " & My.Settings.pj_addr4
        End If

        '--- プロジェクター・通信開始
        PJ_Connect(SelectPJ)

        Me.Cursor = Nothing
    End Sub

    '--- 操作プロジェクター・選択
    Private Sub Btn_PJ_Click(sender As Object, e As RoutedEventArgs) Handles Btn_PJ1.Click, Btn_PJ2.Click, Btn_PJ3.Click, Btn_PJ4.Click
        ' The sender's Name picks the slot. A button name outside the four Cases leaves SelectPJ
        ' unchanged, and the current slot is reconnected.
        Select Case DirectCast(sender, Button).Name
            Case "Btn_PJ1"
                SelectPJ = "PJ1"
            Case "Btn_PJ2"
                SelectPJ = "PJ2"
            Case "Btn_PJ3"
                SelectPJ = "PJ3"
            Case "Btn_PJ4"
                SelectPJ = "PJ4"
        End Select

        '--- プロジェクター・通信開始
        PJ_Connect(SelectPJ)
    End Sub

    '--- プロジェクター 通信開始
    Private Sub PJ_Connect(PJ As String)

        '--- 通信先プロジェクター・ボタン色
        Me.Btn_PJ1.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)
        ' All slot buttons are reset first. If the selected slot's address then fails to parse,
        ' the method exits with no slot highlighted and with the existing link, grids and
        ' indicators untouched.
        Me.Btn_PJ2.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)
        Me.Btn_PJ3.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)
        Me.Btn_PJ4.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)

        '--- 通信先プロジェクター設定
        Select Case PJ
            ' Each slot Case parses its saved address into ipAddr and highlights its button, and a
            ' parse failure exits before anything is closed. PJ0 matches no Case and falls through
            ' with the command-line address.
            Case "PJ1"
                If IPAddress.TryParse(My.Settings.pj_addr1, ipAddr) Then
                    Btn_PJ1.Style = TryCast(Application.Current.Resources("ButtonStyle0S"), Style)
                Else
                    Exit Sub
                End If
            Case "PJ2"
                If IPAddress.TryParse(My.Settings.pj_addr2, ipAddr) Then
                    Btn_PJ2.Style = TryCast(Application.Current.Resources("ButtonStyle0S"), Style)
                Else
                    Exit Sub
                End If
            Case "PJ3"
                If IPAddress.TryParse(My.Settings.pj_addr3, ipAddr) Then
                    Btn_PJ3.Style = TryCast(Application.Current.Resources("ButtonStyle0S"), Style)
                Else
                    Exit Sub
                End If
            Case "PJ4"
                If IPAddress.TryParse(My.Settings.pj_addr4, ipAddr) Then
                    Btn_PJ4.Style = TryCast(Application.Current.Resources("ButtonStyle0S"), Style)
                Else
                    Exit Sub
                End If
        End Select

        ' From here to the end of the method, the wait cursor and disabled controls stay in place
        ' until the connect and the state refresh have finished.
        Me.Cursor = Cursors.Wait

        '--- 操作ボタン無効化
        Disabled_Button()

        '--- 前に通信していたプロジェクターのクローズ
        Try
            ' The previous client is closed before TcpConnect creates a new one. On the first call
            ' tcp is Nothing, and the Catch absorbs the resulting exception.
            If tcp.Client.Connected Then
                ns.Close()
                tcp.Close()
            End If
        Catch ex As Exception
        End Try

        '---- 通信先プロジェクター 通信開始
        Me.LB_ConnectMessage.Content = "Connecting to " & ipAddr.ToString
        Me.SP_Connect.Visibility = Visibility.Visible
        DoEvents()
        ' The control grids are enabled only after a successful connect, and GetLed then reads the
        ' projector's state. On failure both grids stay disabled, which also limits Window_KeyDown
        ' to the setup and slot keys.
        If TcpConnect() Then
            '--- 通信開始完了
            Grid10.IsEnabled = True
            Grid20.IsEnabled = True

            '--- プロジェクター状態取得
            GetLed()
        End If
        Me.SP_Connect.Visibility = Visibility.Hidden

        Me.Cursor = Nothing
    End Sub

    '--- 操作ボタン無効化
    Private Sub Disabled_Button()
        ' Called when a connection is about to change or a reconnect has failed. It disables both
        ' control grids, stops any power blink and turns every indicator off, so states read from
        ' the previous link are cleared.
        Grid10.IsEnabled = False
        Grid20.IsEnabled = False

        PwrLedBlinkStop()

        InitLed()
    End Sub

    '--- ウインドウ閉じる
    Private Sub MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles MyBase.Closing
        ' Closes both objects without a Connected check. Any exception, including the one thrown
        ' when no connect ever happened and tcp or ns is Nothing, is ignored.
        Try
            ns.Close()
            tcp.Close()
        Catch ex As Exception
        End Try
    End Sub

    '--- TCP通信ConnectAsync
    Private Function TcpConnect() As Boolean
        Try
            ' A new TcpClient is built on every call, because a closed TcpClient cannot connect
            ' again. The 1000 ms client timeouts are set here, and the stream timeouts below
            ' govern TcpSend's Write and Read.
            tcp = New System.Net.Sockets.TcpClient
            tcp.ReceiveTimeout = 1000
            tcp.SendTimeout = 1000

            ' Wait bounds ConnectAsync to 1000 ms. On timeout the function returns False, with tcp
            ' holding the unconnected client, its socket closed, and ns not reassigned. A refused
            ' or failed connect makes Wait throw, and the Catch closes the socket and returns False
            ' as well. Closing only the socket keeps tcp.Client, so TcpSend still sees it as not
            ' connected and tries again.
            If Not tcp.ConnectAsync(ipAddr.ToString, intPort).Wait(1000) Then                           ' 1000msec 接続できない場合
                tcp.Client.Close()
                Return False
            End If

            ' The stream waits up to 2000 ms for a reply. A silent projector therefore makes
            ' TcpSend's Read throw, and TcpSend returns an empty string after about two seconds.
            ns = tcp.GetStream
            ns.ReadTimeout = 2000
            ns.WriteTimeout = 1000
        Catch ex As Exception
            tcp.Client.Close()
            Return False
        End Try

        Return True
    End Function

    '--- TCP通信Send Receive
    Private Function TcpSend(PutData As String) As String
        ' Every command first clears the freeze highlight, so it stays lit only while
        ' GetFREEZE_LED keeps setting it again. TcpDownFLG is also reset, so it reflects this call
        ' alone.
        Btn_FREEZE.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)           ' FREEZE LED OFF(Hold)
        TcpDownFLG = False

        Try
            ' Socket.Connected reflects the state as of the last send or receive, so a silently
            ' dropped link is usually found here only after an earlier command failed. A
            ' disconnected link is rebuilt once. If that fails, the controls are disabled, the
            ' flag is set and the Boolean False is returned as the text "False", which no caller's
            ' Select Case lists.
            If Not tcp.Client.Connected Then
                If Not TcpConnect() Then                                                                ' 通信途切れ再通信
                    Disabled_Button()
                    TcpDownFLG = True
                    Return False                                                                            ' 通信不可
                End If
            End If

            ' Commands go out as ASCII with surrounding spaces trimmed and one carriage return
            ' appended. For example, "GET=POWER" is sent as ten bytes: nine characters plus CR.
            Dim ascii As Encoding = Encoding.GetEncoding("us-ascii")
            Dim sendByte As Byte() = ascii.GetBytes(PutData.Trim & vbCr)
            ns.Write(sendByte, 0, sendByte.Count)

            ' A single Read of up to 256 bytes is taken as the whole reply, and trailing carriage
            ' returns are removed, so "POWER=ON" followed by CR comes back as "POWER=ON". A Read
            ' that returns 0 bytes gives an empty string.
            Dim receiveByte As Byte() = New Byte(255) {}
            Dim receiveDataSize As Integer = ns.Read(receiveByte, 0, receiveByte.Length)
            Return ascii.GetString(receiveByte, 0, receiveDataSize).TrimEnd(vbCr)

        Catch ex As Exception
            ' Any exception on the send path, such as a write or read timeout or a Nothing client,
            ' returns an empty string, which the Get functions treat as no answer.
            Return ""
        End Try

    End Function

    '--- 電力タイマー 開始
    Private Sub PwrTimerStart(Sec As Integer, mSec As Integer)
        ' A running PwrTimer is left alone, so a second power command during the wait keeps the
        ' first interval instead of restarting it. Otherwise the handler is removed and added
        ' again, so exactly one PwrTimerTick stays attached however often this runs.
        If PwrTimer.IsEnabled Then                                                                          ' Pwr_Timer 処理中は終了
        Else
            ' The five-argument TimeSpan takes days, hours, minutes, seconds and milliseconds, so
            ' PwrTimerStart(2, 0) gives a two-second wait.
            PwrTimer.Interval = New TimeSpan(0, 0, 0, Sec, mSec)                                                ' System.TimeSpan(0, 0, 分, 秒, ミリ秒)
            RemoveHandler PwrTimer.Tick, AddressOf Me.PwrTimerTick
            AddHandler PwrTimer.Tick, AddressOf Me.PwrTimerTick
            PwrTimer.Start()
        End If
    End Sub

    '--- 電力タイマーTick
    Private Sub PwrTimerTick(sender As Object, e As EventArgs)
        ' Fires once: it reads only the power state, so the power indicator updates before the
        ' later full refresh, then stops the timer so it does not repeat.
        GetPWR_LED()

        '--- 電力タイマー終了
        If PwrTimer.IsEnabled = True Then
            PwrTimer.Stop()
        End If
    End Sub

    '--- LEDタイマー 開始
    Private Sub LedTimerStart(Sec As Integer, mSec As Integer)
        '--- 電力回復待ち終了
        If LedTimer.IsEnabled = True Then
            ' Unlike PwrTimer, a running LedTimer is stopped and restarted, so the full refresh
            ' waits the new interval counted from the latest power command. The blink starts at
            ' the same moment and lasts until LedTimerTick has run GetLed.
            LedTimer.Stop()
        End If

        LedTimer.Interval = New TimeSpan(0, 0, 0, Sec, mSec)                    ' System.TimeSpan(0, 0, 分, 秒, ミリ秒)
        RemoveHandler LedTimer.Tick, AddressOf Me.LedTimerTick
        AddHandler LedTimer.Tick, AddressOf Me.LedTimerTick

        '--- 電力オン待ち表示・開始（オレンジ点滅)
        PwrLedBlinkStart()

        LedTimer.Start()
    End Sub

    '--- 電力オン待ち表示・開始（オレンジ点滅)
    Private Sub PwrLedBlinkStart()
        ' Needs a Storyboard resource named EllipseBlink that is reachable from this window. While
        ' it runs, the steady LED is hidden and the blinking copy is shown.
        Dim da = TryCast(Me.FindResource("EllipseBlink"), System.Windows.Media.Animation.Storyboard) ' XAMLに記載されたStoryboardを取得する
        da.Begin()                                                                                          ' 点滅アニメーション開始

        LED_PWR.Visibility = Visibility.Hidden
        BLINKLED_PWR.Visibility = Visibility.Visible
    End Sub

    '--- LEDタイマーTick
    Private Sub LedTimerTick(sender As Object, e As EventArgs)
        '--- プロジェクター状態取得
        GetLed()

        '--- 電力オン待ち表示・停止（オレンジ点滅)
        PwrLedBlinkStop()

        '--- 電力回復待ち終了
        If LedTimer.IsEnabled = True Then
            LedTimer.Stop()
        End If
    End Sub

    '--- 電力オン待ち表示・停止（オレンジ点滅)
    Private Sub PwrLedBlinkStop()
        ' Disabled_Button also calls this, so losing the link ends any power-wait blink and
        ' restores the steady LED, even while LedTimer is still pending.
        Dim da = TryCast(Me.FindResource("EllipseBlink"), System.Windows.Media.Animation.Storyboard) ' XAMLに記載されたStoryboardを取得する
        da.Stop()                                                                                           ' 点滅アニメーション停止

        LED_PWR.Visibility = Visibility.Visible
        BLINKLED_PWR.Visibility = Visibility.Hidden
    End Sub

    '--- インプットタイマー 開始
    Private Sub InpTimerStart()
        '--- インプットタイマー 処理中は一旦終了
        If InpTimer.IsEnabled = True Then
            ' Because each call restarts the timer, several input changes in quick succession
            ' produce a single GET=INPUT, 500 ms after the last one.
            InpTimer.Stop()
        End If

        InpTimer.Interval = New TimeSpan(0, 0, 0, 0, 500)                       ' System.TimeSpan(0, 0, 分, 秒, ミリ秒)
        RemoveHandler InpTimer.Tick, AddressOf Me.InpTimerTick
        AddHandler InpTimer.Tick, AddressOf Me.InpTimerTick
        InpTimer.Start()
    End Sub

    '--- インプットタイマーTick
    Private Sub InpTimerTick(sender As Object, e As EventArgs)
        ' Re-reads only the input. GetINPUT_LED turns all five input buttons off before lighting
        ' the reported one.
        GetINPUT_LED()

        '--- インプットタイマー終了
        If InpTimer.IsEnabled = True Then
            InpTimer.Stop()
        End If
    End Sub

    '--- ピクチャータイマー 開始
    Private Sub PicTimerStart()
        If PicTimer.IsEnabled = True Then
            ' Uses the same restart pattern as InpTimerStart, so repeated picture-mode clicks push
            ' the single GET=PICTURE back to 500 ms after the last click.
            PicTimer.Stop()
        End If

        PicTimer.Interval = New TimeSpan(0, 0, 0, 0, 500)                       ' System.TimeSpan(0, 0, 分, 秒, ミリ秒)
        RemoveHandler PicTimer.Tick, AddressOf Me.PicTimerTick
        AddHandler PicTimer.Tick, AddressOf Me.PicTimerTick
        PicTimer.Start()
    End Sub

    '--- ピクチャータイマーTick
    Private Sub PicTimerTick(sender As Object, e As EventArgs)
        ' Re-reads only the picture mode, then stops the timer so the read happens once.
        GetPICTURE()

        If PicTimer.IsEnabled = True Then
            PicTimer.Stop()
        End If
    End Sub

    '--- アスペクトタイマー 開始
    Private Sub AspTimerStart()
        '--- アスペクトタイマー 処理中は一旦終了
        If AspTimer.IsEnabled = True Then
            ' GET=ASPECT is sent 500 ms after the last aspect command, not immediately after it.
            AspTimer.Stop()
        End If

        AspTimer.Interval = New TimeSpan(0, 0, 0, 0, 500)   ' System.TimeSpan(0, 0, 分, 秒, ミリ秒)
        RemoveHandler AspTimer.Tick, AddressOf Me.AspTimerTick
        AddHandler AspTimer.Tick, AddressOf Me.AspTimerTick
        AspTimer.Start()
    End Sub

    '--- アスペクトタイマーTick
    Private Sub AspTimerTick(sender As Object, e As EventArgs)
        ' One delayed aspect read, after which the timer is stopped.
        GetASP_LED()

        '--- アスペクトタイマー終了
        If AspTimer.IsEnabled = True Then
            AspTimer.Stop()
        End If
    End Sub

    '--- オペレーションタイマー 開始
    Private Sub OprTimerStart()
        '--- オペレーションタイマー 処理中は一旦終了
        If OprTimer.IsEnabled = True Then
            ' Restarts on each projection command, so only the last of several quick clicks is
            ' read back.
            OprTimer.Stop()
        End If

        OprTimer.Interval = New TimeSpan(0, 0, 0, 0, 500)   ' System.TimeSpan(0, 0, 分, 秒, ミリ秒)
        RemoveHandler OprTimer.Tick, AddressOf Me.OprTimerTick
        AddHandler OprTimer.Tick, AddressOf Me.OprTimerTick
        OprTimer.Start()
    End Sub

    '--- オペレーションタイマー Tick
    Private Sub OprTimerTick(sender As Object, e As EventArgs)
        ' One delayed projection read, after which the timer is stopped.
        GetPROJECTION()

        '--- オペレーションタイマー 終了
        If OprTimer.IsEnabled = True Then
            OprTimer.Stop()
        End If
    End Sub

    '--- プロジェクター LED初期化
    Private Sub InitLed()
        ' Resets every indicator to its off style and every volume LED to the off brush without
        ' contacting the projector. It runs at startup, after a confirmed settings change,
        ' whenever controls are disabled and right after power-off.
        LED_PWR.Style = TryCast(Application.Current.Resources("PowerButtonStyle0"), Style)                  ' LED POWER OFF
        Btn_HDMI1.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)                     ' LED INPUT1 OFF
        Btn_HDMI2.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)                     ' LED INPUT2 OFF
        Btn_DP.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)                     ' LED INPUT3 OFF
        Btn_HDBT.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)                     ' LED INPUT4 OFF
        Btn_SDI.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)                     ' LED INPUT5 OFF
        Btn_MUTE.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)                      ' LED MUTE OFF
        Btn_QAS.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)                       ' LED QAS OFF
        Btn_ECO.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)                       ' LED ECO OFF
        Btn_FREEZE.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)                    ' LED FREEZE OFF

        ' The loop starts at 1 because VolLED(0) is never assigned.
        For i As Integer = 1 To 10
            VolLED(i).Fill = ClrLedOff                                                                      ' LED VOL_01～10 OFF
        Next

        Btn_BRIGHT.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)                    ' LED PICTURE_BRIGHT OFF
        Btn_STANDARD.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)                  ' LED PICTURE_STANDARD OFF
        Btn_SRGB.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)                      ' LED PICTURE_SRGB OFF
        Btn_DICOM.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)                     ' LED PICTURE_DICOM OFF

        Btn_ASP43.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)                     ' LED ASPECT_4_3 OFF
        Btn_ASP169.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)                     ' LED ASPECT_16_9 OFF
        Btn_ASP1610.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)                  ' LED ASPECT_16_10 OFF
        Btn_ASP_AUTO.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)                  ' LED ASPECT_AUTO OFF
        Btn_ASP_REAL.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)                  ' LED ASPECT_REAL OFF

        Btn_FRONT_TABLE.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)           ' LED OPERATION_FRONT_TABLE OFF
        Btn_REAR_TABLE.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)            ' LED OPERATION_REAR_TABLE OFF
        Btn_FRONT_CELIL.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)         ' LED OPERATION_FRONT_CELIL OFF
        Btn_REAR_CEIL.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)             ' LED OPERATION_REAR_CEIL OFF
    End Sub

    '--- プロジェクター LED取得
    Private Function GetLed() As Boolean
        ' The nine other states are queried only when power reads on, so a projector that is off
        ' or silent costs one round trip instead of ten, and the other indicators keep their
        ' current styles. The function returns True in every case.
        If GetPWR_LED() Then                                                                            ' POWER
            GetINPUT_LED()                                                                                  ' INPUT
            GetMUTE_LED()                                                                                   ' MUTE
            GetVOL_LED()                                                                                    ' VOL
            GetPICTURE()                                                                                    ' PICTURE
            GetASP_LED()                                                                                    ' ASPECT
            GetPROJECTION()                                                                                 ' OPERATION
            GetQAS_LED()                                                                                    ' Quick AS
            GetECO_LED()                                                                                    ' ECO
            GetFREEZE_LED()                                                                                 ' Freeze
        End If

        Return True
    End Function

    '--- POWER LED コマンド送信
    Private Function GetPWR_LED() As Boolean
        ' The indicator is set to off before asking, so an empty, unknown or off reply leaves it
        ' off. POWER=ON and POWER=OFF2ON both count as on, and they are the only replies that
        ' return True.
        LED_PWR.Style = TryCast(Application.Current.Resources("PowerButtonStyle0"), Style)                  ' LED POWER OFF
        Select Case (TcpSend("GET=POWER"))
            Case "POWER=ON", "POWER=OFF2ON"                                                               ' LED POWER ON
                LED_PWR.Style = TryCast(Application.Current.Resources("PowerButtonStyle1"), Style)
                Return True
            Case ""                                                                                     ' 取得不可
            Case Else                                                                                   ' LED POWER OFF
        End Select
        Return False
    End Function

    '--- INPUT LED コマンド送信
    Private Function GetINPUT_LED() As Boolean
        ' All five input buttons are cleared first, so at most one is lit after the reply is read.
        Btn_HDMI1.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)                     ' LED INPUT1 OFF
        Btn_HDMI2.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)                     ' LED INPUT2 OFF
        Btn_DP.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)                     ' LED INPUT3 OFF
        Btn_HDBT.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)                     ' LED INPUT4 OFF
        Btn_SDI.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)                     ' LED INPUT5 OFF

        ' Returns True only when one of the five known inputs is reported. Empty and unknown
        ' replies both leave every input button off.
        Select Case TcpSend("GET=INPUT")
            Case "INPUT=HDMI1"                                                                              ' LED INPUT1 ON
                Btn_HDMI1.Style = TryCast(Application.Current.Resources("ButtonStyle0S"), Style)
                Return True
            Case "INPUT=HDMI2"                                                                              ' LED INPUT2 ON
                Btn_HDMI2.Style = TryCast(Application.Current.Resources("ButtonStyle0S"), Style)
                Return True
            Case "INPUT=DISPLAYPORT"                                                                              ' LED INPUT3 ON
                Btn_DP.Style = TryCast(Application.Current.Resources("ButtonStyle0S"), Style)
                Return True
            Case "INPUT=HDBASET"                                                                              ' LED INPUT4 ON
                Btn_HDBT.Style = TryCast(Application.Current.Resources("ButtonStyle0S"), Style)
                Return True
            Case "INPUT=SDI"                                                                              ' LED INPUT5 ON
                Btn_SDI.Style = TryCast(Application.Current.Resources("ButtonStyle0S"), Style)
                Return True
            Case ""                                                                                         ' LED INPUTX OFF
                Return False
            Case Else
                Return False
        End Select
    End Function

    '--- MUTE LED コマンド送信
    Private Function GetMUTE_LED() As Boolean
        ' Unlike the readers that drive several buttons, this one changes the style only on an
        ' exact ON or OFF reply, so an empty or unknown reply keeps the previous look. The Boolean
        ' result is the mute state, and Btn_MUTE_Click uses it to decide which command to send.
        Select Case (TcpSend("GET=MUTE"))
            Case "MUTE=ON"                                                                                  ' LED MUTE ON
                Btn_MUTE.Style = TryCast(Application.Current.Resources("ButtonStyle0S"), Style)
                Return True
            Case "MUTE=OFF"                                                                                 ' LED MUTE OFF
                Btn_MUTE.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)
                Return False
            Case ""                                                                                         ' 取得不可      
                Return False
            Case Else
                Return False
        End Select
    End Function

    '--- Volume LED コマンド送信
    Private Function GetVOL_LED() As Boolean

        ' volLevel stays 0 unless the number parses, so a reply with an unparsable value lights
        ' nothing but still returns True.
        Dim volLevel As Integer = 0

        For i As Integer = 1 To 10
            VolLED(i).Fill = ClrLedOff                                                                      ' LED VOL_01～10 OFF
        Next

        Dim rc As String = TcpSend("GET=AVOL")
        ' "AVOL=" is five characters, so Length > 5 requires at least one character after it. For
        ' "AVOL=7" the prefix is removed, 7 parses, and VolLED(1) to VolLED(7) are lit. The lit
        ' count assumes a level no higher than 10, the top index of VolLED.
        If rc.Length > 5 Then
            Integer.TryParse(rc.Replace("AVOL=", ""), volLevel)

            If volLevel > 0 Then
                For i As Integer = 1 To volLevel                                                                     ' LED VOL_01～vol ON
                    VolLED(i).Fill = ClrLedOn
                Next
            End If

            Return True
        ElseIf rc = "" Then                                                                             ' 取得不可 
            ' Empty (no answer) and too-short replies both return False with every volume LED left
            ' off.
            Return False
        Else
            Return False
        End If
    End Function

    '--- PICTURE LED コマンド送信
    Private Function GetPICTURE() As Boolean
        ' Clears all four picture-mode buttons and lights the one named in the reply. It returns
        ' True only for the four known modes.
        Btn_BRIGHT.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)                    ' LED PICTURE_BRIGHT OFF
        Btn_STANDARD.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)                  ' LED PICTURE_STANDARD OFF
        Btn_SRGB.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)                      ' LED PICTURE_SRGB OFF
        Btn_DICOM.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)                     ' LED PICTURE_DICOM OFF
        Select Case TcpSend("GET=PICTURE")
            Case "PICTURE=BRIGHT"                                                                           ' LED PICTURE_BRIGHT ON
                Btn_BRIGHT.Style = TryCast(Application.Current.Resources("ButtonStyle0S"), Style)
                Return True
            Case "PICTURE=STANDARD"                                                                         ' LED PICTURE_STANDARD ON
                Btn_STANDARD.Style = TryCast(Application.Current.Resources("ButtonStyle0S"), Style)
                Return True
            Case "PICTURE=SRGB"                                                                             ' LED PICTURE_SRGB ON
                Btn_SRGB.Style = TryCast(Application.Current.Resources("ButtonStyle0S"), Style)
                Return True
            Case "PICTURE=DICOM"                                                                            ' LED PICTURE_DICOM ON
                Btn_DICOM.Style = TryCast(Application.Current.Resources("ButtonStyle0S"), Style)
                Return True
            Case ""                                                                                         ' LEDOFF
                Return False
            Case Else
                Return False
        End Select
    End Function

    '--- ASPECT LED コマンド送信
    Private Function GetASP_LED() As Boolean
        ' Clears the five aspect buttons, then lights at most one according to the exact reply
        ' text. Any other reply leaves all five off.
        Btn_ASP43.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)                    ' LED ASPECT_4_3 OFF
        Btn_ASP169.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)                    ' LED ASPECT_16_9 OFF
        Btn_ASP1610.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)                  ' LED ASPECT_16_10 OFF
        Btn_ASP_AUTO.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)                  ' LED ASPECT_AUTO OFF
        Btn_ASP_REAL.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)                  ' LED ASPECT_REAL OFF
        Select Case TcpSend("GET=ASPECT")
            Case "ASPECT=4:3"                                                                               ' LED ASPECT_4_3 ON
                Btn_ASP43.Style = TryCast(Application.Current.Resources("ButtonStyle0S"), Style)
                Return True
            Case "ASPECT=16:9"                                                                              ' LED ASPECT_16_9 ON
                Btn_ASP169.Style = TryCast(Application.Current.Resources("ButtonStyle0S"), Style)
                Return True
            Case "ASPECT=16:10"                                                                             ' LED ASPECT_16_10 ON
                Btn_ASP1610.Style = TryCast(Application.Current.Resources("ButtonStyle0S"), Style)
                Return True
            Case "ASPECT=AUTO"                                                                              ' LED ASPECT_AUTO ON
                Btn_ASP_AUTO.Style = TryCast(Application.Current.Resources("ButtonStyle0S"), Style)
                Return True
            Case "ASPECT=TRUE"                                                                              ' LED ASPECT_REAL ON
                Btn_ASP_REAL.Style = TryCast(Application.Current.Resources("ButtonStyle0S"), Style)
                Return True
            Case ""                                                                                         ' LEDOFF
                Return False
            Case Else
                Return False
        End Select
    End Function

    '--- PROJECTION LED コマンド送信
    Private Function GetPROJECTION() As Boolean
        ' Maps the four projection replies to the four table and ceiling buttons, with NONE
        ' lighting Btn_FRONT_TABLE. Any other reply leaves all four off.
        Btn_FRONT_TABLE.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)           ' LED OPERATION_FRONT_TABLE OFF
        Btn_REAR_TABLE.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)            ' LED OPERATION_REAR_TABLE OFF
        Btn_FRONT_CELIL.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)         ' LED OPERATION_FRONT_CELIL OFF
        Btn_REAR_CEIL.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)             ' LED OPERATION_REAR_CEIL OFF
        Select Case TcpSend("GET=PROJECTION")
            Case "PROJECTION=NONE"                                                                          ' LED OPERATION_FRONT_TABLE ON
                Btn_FRONT_TABLE.Style = TryCast(Application.Current.Resources("ButtonStyle0S"), Style)
                Return True
            Case "PROJECTION=REAR"                                                                          ' LED OPERATION_REAR_TABLE ON
                Btn_REAR_TABLE.Style = TryCast(Application.Current.Resources("ButtonStyle0S"), Style)
                Return True
            Case "PROJECTION=CEILING"                                                                       ' LED OPERATION_FRONT_CELIL ON
                Btn_FRONT_CELIL.Style = TryCast(Application.Current.Resources("ButtonStyle0S"), Style)
                Return True
            Case "PROJECTION=REAR_CEIL"                                                                     ' LED OPERATION_REAR_CEIL ON
                Btn_REAR_CEIL.Style = TryCast(Application.Current.Resources("ButtonStyle0S"), Style)
                Return True
            Case ""                                                                                         ' LEDOFF
                Return False
            Case Else
                Return False
        End Select
    End Function

    '--- QAS LED コマンド送信
    Private Function GetQAS_LED() As Boolean
        ' Follows the same pattern as GetMUTE_LED: the style changes only on QAS=ON or QAS=OFF,
        ' and True means QAS is on, which Btn_QAS_Click uses to pick the opposite command.
        Select Case (TcpSend("GET=QAS"))
            Case "QAS=ON"                                                                                   ' LED QAS ON
                Btn_QAS.Style = TryCast(Application.Current.Resources("ButtonStyle0S"), Style)
                Return True
            Case "QAS=OFF"                                                                                  ' LED QAS OFF
                Btn_QAS.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)
                Return False
            Case ""                                                                                         ' 取得不可
                Return False
            Case Else
                Return False
        End Select
    End Function

    '--- ECO LED コマンド送信
    Private Function GetECO_LED() As Boolean
        ' Reads the light mode. LIGHT=ECO lights the ECO button and returns True, and LIGHT=NORMAL
        ' turns it off. Anything else keeps the current style and returns False.
        Select Case (TcpSend("GET=LIGHT"))
            Case "LIGHT=ECO"                                                                                ' LED ECO ON
                Btn_ECO.Style = TryCast(Application.Current.Resources("ButtonStyle0S"), Style)
                Return True
            Case "LIGHT=NORMAL"                                                                             ' LED ECO OFF
                Btn_ECO.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)
                Return False
            Case ""                                                                                         ' 取得不可      
                Return False
            Case Else
                Return False
        End Select
    End Function

    '--- FREEZE LED コマンド送信
    Private Function GetFREEZE_LED() As Boolean
        ' TcpSend clears the freeze style before sending GET=FREEZE, so an empty or unknown reply
        ' leaves freeze shown as off. Mute, QAS and ECO instead keep their last look in that case.
        Select Case (TcpSend("GET=FREEZE"))
            Case "FREEZE=ON"                                                                                ' LED FREEZE ONE
                Btn_FREEZE.Style = TryCast(Application.Current.Resources("ButtonStyle0S"), Style)
                Return True
            Case "FREEZE=OFF"                                                                               ' LED FREEZE OFF
                Btn_FREEZE.Style = TryCast(Application.Current.Resources("ButtonStyle0"), Style)
                Return False
            Case ""                                                                                         ' 取得不可       
                Return False
            Case Else
                Return False
        End Select
    End Function

    '--- キーボードの操作 開始
    Private Sub Window_KeyDown(sender As Object, e As KeyEventArgs)
        ' Grid10 serves as the connected indicator here. While it is disabled, only S (setup) and
        ' F1 to F4 (slot switch) are handled, and every other key is ignored.
        If Not Grid10.IsEnabled Then
            ' PJ and Setup
            Select Case e.Key
                Case Key.S                '--- [ S ]                                               Setup
                    Disp_Setup()
                Case Key.F1             '--- [ F1 ]
                    SelectPJ = "PJ1"
                    PJ_Connect(SelectPJ)
                Case Key.F2             '--- [ F2 ]
                    SelectPJ = "PJ2"
                    PJ_Connect(SelectPJ)
                Case Key.F3             '--- [ F3 ]
                    SelectPJ = "PJ3"
                    PJ_Connect(SelectPJ)
                Case Key.F4             '--- [ F4 ]
                    SelectPJ = "PJ4"
                    PJ_Connect(SelectPJ)
            End Select

            Exit Sub
        End If

        ' Once connected, keys mirror the buttons. D1 to D5 are the top-row digits, so
        ' numeric-keypad digits are not mapped. The arrow keys start a remote-control move that
        ' Window_KeyUp ends with RC=STOP.
        Select Case e.Key
            Case Key.B, Key.Back      '--- [ B / Back ]                                    Back Menu
                Cmd_BACK()
            Case Key.I                '--- [ I ]       Power On
                Cmd_PWON()
            Case Key.O                '--- [ O ]       Power Off
                Cmd_PWOFF()

            Case Key.D1               '--- [ 1 ]       Input 1
                Cmd_HDMI1()
            Case Key.D2               '--- [ 2 ]       Input 2
                Cmd_HDMI2()
            Case Key.D3               '--- [ 3 ]       Input 3
                Cmd_DP()
            Case Key.D4               '--- [ 4 ]       Input 4
                Cmd_HDBT()
            Case Key.D5               '--- [ 5 ]       Input 5
                Cmd_SDI()

            Case Key.Up               '--- [↑↓←→]                                       Cursor Up, Down, Left, Right
                Cmd_UP()
            Case Key.Left
                Cmd_LEFT()
            Case Key.Enter
                Cmd_ENTER()
            Case Key.Right
                Cmd_RIGHT()
            Case Key.Down
                Cmd_DOWN()
            Case Key.M                '--- [ M ]       Menu On
                Cmd_MENU_ON()
            Case Key.N                '--- [ N ]       Menu Off
                Cmd_MENU_OFF()

            Case Key.S                '--- [ S ]       Setup
                Disp_Setup()

            Case Key.F1               '--- [ F1 ]
                SelectPJ = "PJ1"
                PJ_Connect(SelectPJ)
            Case Key.F2               '--- [ F2 ]
                SelectPJ = "PJ2"
                PJ_Connect(SelectPJ)
            Case Key.F3               '--- [ F3 ]
                SelectPJ = "PJ3"
                PJ_Connect(SelectPJ)
            Case Key.F4               '--- [ F4 ]
                SelectPJ = "PJ4"
                PJ_Connect(SelectPJ)
        End Select
    End Sub

    '--- キーボードの操作 終了
    Private Sub Window_KeyUp(sender As Object, e As KeyEventArgs)
        ' Only arrow-key releases matter. Each sends RC=STOP to end the move started by KeyDown,
        ' and Enter and other keys send nothing on release.
        If Not Grid10.IsEnabled Then Exit Sub

        Select Case e.Key
            Case Key.Up, Key.Left, Key.Right, Key.Down
                Cmd_STOP()
        End Select
    End Sub

    '--- ボタンの操作 POWER ON
    Private Sub Btn_PWON_Click(sender As Object, e As RoutedEventArgs) Handles Btn_PWON.Click
        Cmd_PWON()
    End Sub

    Private Sub Cmd_PWON()
        ' POWER=ON is sent only when the projector does not already report ON or OFF2ON. An empty
        ' or unknown reply also leads to sending it.
        Select Case TcpSend("GET=POWER")
            Case "POWER=ON", "POWER=OFF2ON"

            Case Else
                TcpSend("POWER=ON")
                ' If the link held, power is re-read after 2 s and the full refresh, with the
                ' blinking LED, follows after 10 s. A failed link skips both timers, since
                ' Disabled_Button has already cleared the window.
                If Not TcpDownFLG Then
                    PwrTimerStart(2, 0)                                                                     ' PWR_Timer 開始（インターバル 0分2秒）
                    LedTimerStart(10, 0)                                                                    ' Led_Timer 開始　（インターバル 0分10秒）
                End If
        End Select
    End Sub

    '--- ボタンの操作 POWER OFF
    Private Sub Btn_PWOFF_Click(sender As Object, e As RoutedEventArgs) Handles Btn_PWOFF.Click
        Cmd_PWOFF()
    End Sub

    Private Sub Cmd_PWOFF()
        ' POWER=OFF is sent without checking the current state. On a live link, power is re-read
        ' after 2 s and the full refresh follows after 3 s, shorter than the 10 s used for
        ' power-on.
        TcpSend("POWER=OFF")
        If Not TcpDownFLG Then
            PwrTimerStart(2, 0)                                                                             ' PWR_Timer 開始（インターバル 0分2秒）
            LedTimerStart(3, 0)                                                                             ' Led_Timer 開始　（インターバル 0分3秒）
        End If

        ' The indicators are cleared at once, before either timer fires, so the window shows
        ' everything off while the projector powers down.
        InitLed()                                                                                           ' LED 消灯　（電力停止で 全てOFF)
    End Sub

    '--- ボタンの操作 IMPUT 1 
    Private Sub Btn_HDMI1_Click(sender As Object, e As RoutedEventArgs) Handles Btn_HDMI1.Click
        Cmd_HDMI1()
    End Sub

    Private Sub Cmd_HDMI1()
        ' Each input command ignores its reply. InpTimerStart re-reads the input 500 ms later, and
        ' that read is what moves the highlight to the new input button.
        TcpSend("INPUT=HDMI1")
        InpTimerStart()                                                                                     ' Inp_Timer 開始　（インターバル 0秒500msec）
    End Sub

    '--- ボタンの操作 IMPUT 2 
    Private Sub Btn_HDMI2_Click(sender As Object, e As RoutedEventArgs) Handles Btn_HDMI2.Click
        Cmd_HDMI2()
    End Sub

    Private Sub Cmd_HDMI2()
        TcpSend("INPUT=HDMI2")
        InpTimerStart()                                                                                     ' Inp_Timer 開始　（インターバル 0秒500msec）
    End Sub

    '--- ボタンの操作 IMPUT 3 
    Private Sub Btn_DP_Click(sender As Object, e As RoutedEventArgs) Handles Btn_DP.Click
        Cmd_DP()
    End Sub

    Private Sub Cmd_DP()
        TcpSend("INPUT=DISPLAYPORT")
        InpTimerStart()                                                                                     ' Inp_Timer 開始　（インターバル 0秒500msec）
    End Sub

    '--- ボタンの操作 IMPUT 4 
    Private Sub Btn_HDBT_Click(sender As Object, e As RoutedEventArgs) Handles Btn_HDBT.Click
        Cmd_HDBT()
    End Sub

    Private Sub Cmd_HDBT()
        TcpSend("INPUT=HDBASET")
        InpTimerStart()                                                                                     ' Inp_Timer 開始　（インターバル 0秒500msec）
    End Sub

    '--- ボタンの操作 IMPUT 5 
    Private Sub Btn_SDI_Click(sender As Object, e As RoutedEventArgs) Handles Btn_SDI.Click
        Cmd_SDI()
    End Sub

    Private Sub Cmd_SDI()
        TcpSend("INPUT=SDI")
        InpTimerStart()                                                                                     ' Inp_Timer 開始　（インターバル 0秒500msec）
    End Sub

    '--- ボタンの操作 UP
    Private Sub Btn_UP_Click(sender As Object, e As RoutedEventArgs) Handles Btn_UP.Click
        Cmd_UP()
    End Sub

    ''' <summary>
    ''' Releasing the mouse on this button sends RC=STOP, the same stop that the arrow keys send
    ''' from Window_KeyUp. The LEFT, RIGHT and DOWN buttons have matching handlers.
    ''' </summary>
    Private Sub Btn_UP_PreviewMouseUp(sender As Object, e As MouseButtonEventArgs) Handles Btn_UP.PreviewMouseUp
        Cmd_STOP()
    End Sub

    Private Sub Cmd_UP()
        TcpSend("RC=UP")
    End Sub

    '--- ボタンの操作 LEFT
    Private Sub Btn_LEFT_Click(sender As Object, e As RoutedEventArgs) Handles Btn_LEFT.Click
        Cmd_LEFT()
    End Sub

    Private Sub Btn_LEFT_PreviewMouseUp(sender As Object, e As MouseButtonEventArgs) Handles Btn_LEFT.PreviewMouseUp
        Cmd_STOP()
    End Sub

    Private Sub Cmd_LEFT()
        TcpSend("RC=LEFT")
    End Sub

    '--- ボタンの操作 ENTER
    Private Sub Btn_ENTER_Click(sender As Object, e As RoutedEventArgs) Handles Btn_ENTER.Click
        Cmd_ENTER()
    End Sub

    Private Sub Cmd_ENTER()
        TcpSend("RC=ENTER")
    End Sub

    '--- ボタンの操作 RIGHT
    Private Sub Btn_RIGHT_Click(sender As Object, e As RoutedEventArgs) Handles Btn_RIGHT.Click
        Cmd_RIGHT()
    End Sub

    Private Sub Btn_RIGHT_PreviewMouseUp(sender As Object, e As MouseButtonEventArgs) Handles Btn_RIGHT.PreviewMouseUp
        Cmd_STOP()
    End Sub

    Private Sub Cmd_RIGHT()
        TcpSend("RC=RIGHT")
    End Sub

    '--- ボタンの操作 DOWN
    Private Sub Btn_DOWN_Click(sender As Object, e As RoutedEventArgs) Handles Btn_DOWN.Click
        Cmd_DOWN()
    End Sub

    Private Sub Btn_DOWN_PreviewMouseUp(sender As Object, e As MouseButtonEventArgs) Handles Btn_DOWN.PreviewMouseUp
        Cmd_STOP()
    End Sub

    Private Sub Cmd_DOWN()
        TcpSend("RC=DOWN")
    End Sub

    ''' <summary>
    ''' Shared by the arrow buttons' mouse-up handlers and Window_KeyUp. ENTER has no matching stop.
    ''' </summary>
    Private Sub Cmd_STOP()
        TcpSend("RC=STOP")
    End Sub

    '--- ボタンの操作 MENU ON
    Private Sub Btn_MENU_ON_Click(sender As Object, e As RoutedEventArgs) Handles Btn_MENU_ON.Click
        Cmd_MENU_ON()
    End Sub

    Private Sub Cmd_MENU_ON()
        TcpSend("MENU=ON")
    End Sub

    '--- ボタンの操作 MENU OFF
    Private Sub Btn_MENU_OFF_Click(sender As Object, e As RoutedEventArgs) Handles Btn_MENU_OFF.Click
        Cmd_MENU_OFF()
    End Sub

    Private Sub Cmd_MENU_OFF()
        TcpSend("MENU=OFF")
    End Sub

    '--- ボタンの操作 BACK
    Private Sub Btn_BACK_Click(sender As Object, e As RoutedEventArgs) Handles Btn_BACK.Click
        Cmd_BACK()
    End Sub

    Private Sub Cmd_BACK()
        TcpSend("RC=BACK")                                                                              ' 戻る
    End Sub

    '--- ショートカットの操作 MUTE
    Private Sub Btn_MUTE_Click(sender As Object, e As RoutedEventArgs) Handles Btn_MUTE.Click
        ' Toggles mute by reading the current state first: True from GetMUTE_LED sends MUTE=OFF,
        ' and anything else, including no answer, sends MUTE=ON. A second read then updates the
        ' button, so each click costs three round trips.
        If GetMUTE_LED() Then                                                                           ' MUTE_ON
            TcpSend("MUTE=OFF")
        Else                                                                                            ' MUTE_OFF
            TcpSend("MUTE=ON")
        End If
        GetMUTE_LED()
    End Sub

    '--- ショートカットの操作 VOLUME MINUS
    Private Sub Btn_VOL_M_Click(sender As Object, e As RoutedEventArgs) Handles Btn_VOL_M.Click
        ' Mute and volume are both re-read immediately after the step, with no timer delay, unlike
        ' the picture, aspect and projection commands.
        TcpSend("RC=VOL_M")                                                                             ' VOLUME MINUS
        GetMUTE_LED()
        GetVOL_LED()
    End Sub

    '--- ショートカットの操作 VOLUME PLUS
    Private Sub Btn_VOL_P_Click(sender As Object, e As RoutedEventArgs) Handles Btn_VOL_P.Click
        TcpSend("RC=VOL_P")                                                                             ' VOLUME PLUS
        GetMUTE_LED()
        GetVOL_LED()
    End Sub

    '--- ショートカットの操作 PICTURE BRIGHT
    Private Sub Btn_BRIGHT_Click(sender As Object, e As RoutedEventArgs) Handles Btn_BRIGHT.Click
        ' Picture-mode buttons send the mode and leave PicTimerStart to re-read it 500 ms later.
        ' The highlight changes only after that read.
        TcpSend("PICTURE=BRIGHT")                                                                       ' PICTURE BRIGHT 
        PicTimerStart()                                                                                     ' Pic_Timer 開始　（インターバル 0秒500msec）
    End Sub

    '--- ショートカットの操作 PICTURE STANDARD
    Private Sub Btn_STANDARD_Click(sender As Object, e As RoutedEventArgs) Handles Btn_STANDARD.Click
        TcpSend("PICTURE=STANDARD")                                                                     ' PICTURE STANDARD 
        PicTimerStart()                                                                                     ' Pic_Timer 開始　（インターバル 0秒500msec）
    End Sub

    '--- ショートカットの操作 PICTURE sRGB
    Private Sub Btn_SRGB_Click(sender As Object, e As RoutedEventArgs) Handles Btn_SRGB.Click
        TcpSend("PICTURE=SRGB")                                                                         ' PICTURE sRGB
        PicTimerStart()                                                                                     ' Pic_Timer 開始　（インターバル 0秒500msec）
    End Sub

    '--- ショートカットの操作 PICTURE DICOM
    Private Sub Btn_DICOM_Click(sender As Object, e As RoutedEventArgs) Handles Btn_DICOM.Click
        TcpSend("PICTURE=DICOM")                                                                        ' PICTURE DICOM
        PicTimerStart()                                                                                     ' Pic_Timer 開始　（インターバル 0秒500msec）
    End Sub

    '--- ショートカットの操作 ASPECT 4 : 3
    Private Sub Btn_ASP43_Click(sender As Object, e As RoutedEventArgs) Handles Btn_ASP43.Click
        ' Aspect buttons follow the same send-then-delayed-read pattern through AspTimerStart. The
        ' immediate reply is ignored.
        TcpSend("ASPECT=4:3")                                                                           ' ASPECT 4:3
        AspTimerStart()                                                                                     ' Asp_Timer 開始　（インターバル 0秒500msec）
    End Sub

    '--- ショートカットの操作 ASPECT 16 : 9
    Private Sub Btn_ASP169_Click(sender As Object, e As RoutedEventArgs) Handles Btn_ASP169.Click
        TcpSend("ASPECT=16:9")                                                                          ' ASPECT 16:9
        AspTimerStart()                                                                                     ' Asp_Timer 開始　（インターバル 0秒500msec）
    End Sub

    '--- ショートカットの操作 ASPECT 16 : 10
    Private Sub Btn_ASP1610_Click(sender As Object, e As RoutedEventArgs) Handles Btn_ASP1610.Click
        TcpSend("ASPECT=16:10")                                                                         ' ASPECT 16:10
        AspTimerStart()                                                                                     ' Asp_Timer 開始　（インターバル 0秒500msec）
    End Sub

    '--- ショートカットの操作 ASPECT AUTO
    Private Sub Btn_ASP_AUTO_Click(sender As Object, e As RoutedEventArgs) Handles Btn_ASP_AUTO.Click
        TcpSend("ASPECT=AUTO")                                                                          ' ASPECT AUTO
        AspTimerStart()                                                                                     ' Asp_Timer 開始　（インターバル 0秒500msec）
    End Sub

    '--- ショートカットの操作 ASPECT REAL
    Private Sub Btn_ASP_REAL_Click(sender As Object, e As RoutedEventArgs) Handles Btn_ASP_REAL.Click
        TcpSend("ASPECT=REAL")                                                                          ' ASPECT REAL
        AspTimerStart()                                                                                     ' Asp_Timer 開始　（インターバル 0秒500msec）
    End Sub

    '--- ショートカットの操作　OPERATION　FRONT TABEL (DOWN)
    Private Sub Btn_FRONT_TABLE_Click(sender As Object, e As RoutedEventArgs) Handles Btn_FRONT_TABLE.Click
        ' PROJECTION=NONE is the same text whose reply GetPROJECTION maps to Btn_FRONT_TABLE.
        ' OprTimerStart re-reads it 500 ms later.
        TcpSend("PROJECTION=NONE")
        OprTimerStart()                                                                                     ' Opr_Timer 開始　（インターバル 0秒500msec）
    End Sub

    '--- ショートカットの操作　OPERATION　REAR TABEL (DOWN-REAR)
    Private Sub Btn_REAR_TABLE_Click(sender As Object, e As RoutedEventArgs) Handles Btn_REAR_TABLE.Click
        TcpSend("PROJECTION=REAR")
        OprTimerStart()                                                                                     ' Opr_Timer 開始　（インターバル 0秒500msec）
    End Sub

    '--- ショートカットの操作　OPERATION　FRONT CELIL (UP)
    Private Sub Btn_FRONT_CELIL_Click(sender As Object, e As RoutedEventArgs) Handles Btn_FRONT_CELIL.Click
        TcpSend("PROJECTION=CEILING")
        OprTimerStart()                                                                                     ' Opr_Timer 開始　（インターバル 0秒500msec）
    End Sub

    '--- ショートカットの操作　OPERATION　REAR CEIL (UP-REAR)
    Private Sub Btn_REAR_CEIL_Click(sender As Object, e As RoutedEventArgs) Handles Btn_REAR_CEIL.Click
        TcpSend("PROJECTION=REAR_CEIL")
        OprTimerStart()                                                                                     ' Opr_Timer 開始　（インターバル 0秒500msec）
    End Sub

    '--- ショートカットの操作 QAS
    Private Sub Btn_QAS_Click(sender As Object, e As RoutedEventArgs) Handles Btn_QAS.Click
        ' Toggles QAS the same way as mute: read the state, send the opposite command, then read
        ' again to set the style.
        If GetQAS_LED() Then
            TcpSend("QAS=OFF")
        Else
            TcpSend("QAS=ON")
        End If
        GetQAS_LED()
    End Sub

    '--- ショートカットの操作 ECO
    Private Sub Btn_ECO_Click(sender As Object, e As RoutedEventArgs) Handles Btn_ECO.Click
        ' True from GetECO_LED means ECO is active, so the click switches to NORMAL. Any other
        ' reply, including none, switches to ECO.
        If GetECO_LED() Then
            TcpSend("LIGHT=NORMAL")
        Else
            TcpSend("LIGHT=ECO")
        End If
        GetECO_LED()
    End Sub

    '--- ショートカットの操作 Freeze
    Private Sub Btn_FREEZE_Click(sender As Object, e As RoutedEventArgs) Handles Btn_FREEZE.Click
        ' Toggles freeze. The final read is what relights the button, because TcpSend clears the
        ' freeze style on every command, including the FREEZE command itself.
        If GetFREEZE_LED() Then
            TcpSend("FREEZE=OFF")
        Else
            TcpSend("FREEZE=ON")
        End If
        GetFREEZE_LED()
    End Sub
End Class
