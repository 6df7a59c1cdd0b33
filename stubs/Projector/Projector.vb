' Stand-in for the projector, a device that can't be had here: a plain TCP server on port 23
' that keeps a projector's state and answers the text protocol as the controller uses it
' (../shared/JOBS.md). Not the device's own software.
' Start: dotnet run --project stubs/Projector [address]   (address 127.0.0.1 when none is given)
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Module Projector
    ''' <summary>
    ''' The values each set accepts; the first one is held at start.
    ''' </summary>
    ReadOnly Accepted As New Dictionary(Of String, String()) From {
        {"POWER", {"OFF", "ON"}},
        {"INPUT", {"HDMI1", "HDMI2", "DISPLAYPORT", "HDBASET", "SDI"}},
        {"MUTE", {"OFF", "ON"}},
        {"PICTURE", {"STANDARD", "BRIGHT", "SRGB", "DICOM"}},
        {"ASPECT", {"AUTO", "4:3", "16:9", "16:10", "REAL"}},
        {"PROJECTION", {"NONE", "REAR", "CEILING", "REAR_CEIL"}},
        {"QAS", {"OFF", "ON"}},
        {"LIGHT", {"NORMAL", "ECO"}},
        {"FREEZE", {"OFF", "ON"}}}

    ''' <summary>
    ''' The projector's state, shared by every connection. AVOL runs from 0 to 10.
    ''' </summary>
    ReadOnly State As New Dictionary(Of String, String) From {{"AVOL", "5"}}

    Sub Main(args As String())
        For Each key As String In Accepted.Keys
            State(key) = Accepted(key)(0)
        Next

        Dim address As IPAddress = IPAddress.Parse(If(args.Length > 0, args(0), "127.0.0.1"))
        Dim listener As New TcpListener(address, 23)
        listener.Start()
        Console.WriteLine("Projector stand-in on " & address.ToString & ":23")

        ' Each connection is served on its own task, so a new one is taken while an old one closes.
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Task.Run(Sub() Serve(client))
        Loop
    End Sub

    '--- 1接続の処理: CRまでを1コマンドとして読み、1回の書き込みで応答する
    Private Sub Serve(client As TcpClient)
        Dim command As New StringBuilder
        Dim buffer(255) As Byte
        Try
            Using client
                Dim stream As NetworkStream = client.GetStream()
                Do
                    Dim count As Integer = stream.Read(buffer, 0, buffer.Length)
                    If count = 0 Then Exit Do
                    For i As Integer = 0 To count - 1
                        If buffer(i) = 13 Then
                            Dim reply As String = Answer(command.ToString().Trim())
                            Console.WriteLine(command.ToString() & " -> " & reply)
                            Dim sendByte As Byte() = Encoding.ASCII.GetBytes(reply & vbCr)
                            stream.Write(sendByte, 0, sendByte.Length)
                            command.Clear()
                        ElseIf buffer(i) <> 10 Then
                            command.Append(ChrW(buffer(i)))
                        End If
                    Next
                Loop
            End Using
        Catch ex As IOException
        End Try
    End Sub

    '--- コマンドへの応答
    Private Function Answer(command As String) As String
        Dim parts As String() = command.Split("="c, 2)
        If parts.Length = 2 Then
            Dim key As String = parts(0)
            Dim value As String = parts(1)
            SyncLock State
                Select Case key
                    Case "GET"
                        If State.ContainsKey(value) Then Return value & "=" & State(value)
                    Case "RC"
                        Select Case value
                            Case "VOL_P", "VOL_M"
                                Dim level As Integer = CInt(State("AVOL")) + If(value = "VOL_P", 1, -1)
                                State("AVOL") = Math.Min(10, Math.Max(0, level)).ToString()
                                Return "AVOL=" & State("AVOL")
                            Case "UP", "DOWN", "LEFT", "RIGHT", "STOP", "ENTER", "BACK"
                                Return command
                        End Select
                    Case "MENU"
                        If value = "ON" OrElse value = "OFF" Then Return command
                    Case Else
                        If Accepted.ContainsKey(key) AndAlso Accepted(key).Contains(value) Then
                            ' The REAL aspect is reported as ASPECT=TRUE.
                            State(key) = If(key = "ASPECT" AndAlso value = "REAL", "TRUE", value)
                            Return key & "=" & State(key)
                        End If
                End Select
            End SyncLock
        End If
        Return "ERR"
    End Function
End Module
