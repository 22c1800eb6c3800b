' Drives a serial-attached timing device. Outgoing commands are framed as SOH, header, STX,
' payload and EOT, or sent as bare characters for some device types. They are queued and written
' in order by one background thread. Incoming bytes go from DataReceived into a shared buffer and
' through the ParseBuffer state machine, which raises EVBEVELRunningTime or EVBEVELTrigger with
' the two event-argument classes below. OpenSerialPort must succeed before anything queued is
' actually written, and the send queue, guarded by queueLockObj, is the state both threads share.
Imports System.ComponentModel
Imports System.IO.Ports
Imports System.Threading


Public Class EVBEVELControllerClass
    Private WithEvents serialPort As New SerialPort()
    ''' <summary>
    ''' Parser state persists between DataReceived calls, so a frame split across two reads resumes
    ''' where it stopped.
    ''' </summary>
    Private parseState As Int32 = ralriviaChar
    Const ralriviaChar As Int32 = 1
    Const ralriviaSOH As Int32 = 2
    Const ralriviaESC As Int32 = 3
    Dim comState As Int32
    Const stateRalrivia As Int32 = 1
    Const stateConfig As Int32 = 2
    Const stateUNT4 As Int32 = 3
    Dim SOH As String = Chr(1)
    Dim STX As String = Chr(2)
    Dim EOT As String = Chr(4)
    Dim ETX As String = Chr(3)
    Dim ESC As String = Chr(27)
    Dim LF As String = vbLf
    Dim CR As String = vbCr
    Dim DC4 As String = Chr(20)
    Dim BS As String = Chr(8)
    ''' <summary>
    ''' Shared, so every instance appends to and parses the same buffer; it holds the unparsed tail
    ''' between reads.
    ''' </summary>
    Private Shared sDataBuffer As String = ""

    Public Event EVBEVELRunningTime(sender As Object, e As EVBEVELRunningTimeEventArgs)
    Public Event EVBEVELTrigger(sender As Object, e As EVBEVELTriggerEventArgs)

    ' Send output queue
    Private sendMessageQueue As New List(Of String)
    ''' <summary>
    ''' Guards sendMessageQueue: SendSerial adds at the end and SendMessages removes index 0 under
    ''' this lock, giving first-in, first-out order.
    ''' </summary>
    Private queueLockObj As New Object
    Private threadSendMessages As Thread

    Public Sub New()
        ' The sender thread starts in the constructor, before any port is opened, and is a
        ' background thread so it does not keep the process alive.
        threadSendMessages = New Thread(AddressOf SendMessages)
        threadSendMessages.IsBackground = True
        threadSendMessages.Start()
    End Sub

    ''' <summary>
    ''' Loops forever, taking at most one message per pass under the lock and writing it outside the
    ''' lock so callers are not blocked during the write. It pauses 50 ms after a write and 5 ms
    ''' after each dequeued message. A write that throws is swallowed and that message is lost. It
    ''' also refreshes EVBEVELWatchdogTimestamp once at least one second has passed since the last
    ''' refresh.
    ''' </summary>
    Private Sub SendMessages()
        Dim message As String = ""
        Dim messageAvailable As Boolean = False

        Dim lastTime As Date = DateTime.UtcNow

        EVBEVELWatchdogTimestamp = DateTime.UtcNow
        Do
            SyncLock queueLockObj
                If sendMessageQueue.Count > 0 Then
                    messageAvailable = True

                    message = sendMessageQueue(0)
                    sendMessageQueue.RemoveAt(0)
                End If
            End SyncLock

            If messageAvailable Then
                messageAvailable = False
                Try
                    ' A message taken while the port is closed is dropped, not requeued.
                    If serialPort.IsOpen Then
                        serialPort.Write(message)
                        Thread.Sleep(50)
                    End If
                Catch ex As Exception

                End Try
                Thread.Sleep(5)
            End If
            Dim timeSpan As TimeSpan = DateTime.UtcNow - lastTime
            If timeSpan.TotalSeconds >= 1 Then
                EVBEVELWatchdogTimestamp = DateTime.UtcNow
                lastTime = DateTime.UtcNow
            End If
        Loop
    End Sub


    Public ReadOnly Property Connected As Boolean
        Get
            Return serialPort.IsOpen
        End Get
    End Property

    Public Sub CloseSerialPort()
        Try
            serialPort.Close()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the port opened. Any open port is closed first so the new baud rate
    ''' and port name take effect.
    ''' </summary>
    Public Function OpenSerialPort() As Boolean

        Try
            ' Si está abierto, cerramos
            Try
                If serialPort.IsOpen Then
                    serialPort.Close()
                End If
            Catch ex As Exception
                ' No hay puerta serial
            End Try

            ' Cambiar baudratio
            If My.Settings.EVBEVELType = 1 Then
                ' Type 1 uses 57600 baud; every other type uses 9600.
                serialPort.BaudRate = 57600
            Else
                serialPort.BaudRate = 9600
            End If

            Dim txt As String = My.Settings.EVBEVELSerialPort

            If InStr(txt, "COM") = 0 Then
                Return False
            End If
            ' Expects the setting to end in a parenthesised port name, e.g. "USB Serial Port
            ' (COM3)": "(COM" at 17 gives i = 18, ")" at 22 gives cc = 4, so Mid returns "COM3".
            Dim i As Integer = InStrRev(txt, "(COM") + 1
            Dim cc As Integer = InStr(txt, ")") - i

            Dim str As String = Mid(txt, i, cc)

            Try
                serialPort.PortName = str.Trim
                serialPort.Open()
            Catch ex As Exception
                Return False
            End Try

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Sub RequestRSSI()
        Dim message As String

        ' Request with an empty payload; the reply is handled by the "RSSI" case in ParseBuffer.
        message = SOH & "RSSI" & STX & EOT
        SendSerial(message)

    End Sub

    ''' <summary>
    ''' EVBEVELType 1 wraps the character in a TRIGGER frame, while types 2 and 3 send it bare. Any
    ''' other type queues an empty string.
    ''' </summary>
    Public Sub TrigInput(input As String)
        ' Only send 1 char of input
        input = Left(input, 1)

        Dim message As String = ""
        Select Case My.Settings.EVBEVELType
            Case 1
                message = SOH & "TRIGGER" & STX & input & EOT
            Case 2
                message = input
            Case 3
                message = input
        End Select

        SendSerial(message)
    End Sub

    ''' <summary>
    ''' Sends the local wall-clock time in a ZZZ frame, then asks the device to start its running
    ''' time.
    ''' </summary>
    Public Sub SyncComputerTime()

        Dim t As String = ""
        Dim h As Integer
        Dim m As Integer
        Dim s As Integer
        Dim message As String

        Dim theTime As DateTime = DateTime.Now
        h = theTime.Hour
        m = theTime.Minute
        s = theTime.Second
        Dim thousandths As String = theTime.Millisecond.ToString("000")

        ' Str puts a leading space before non-negative numbers, hence Trim; values below 10 get a
        ' leading zero, so 9:05:07.042 becomes the payload "   09:05:07.042".
        If h < 10 Then
            t = "0" & Str(h).Trim
        Else
            t = Str(h).Trim
        End If

        If m < 10 Then
            t = t & ":0" & Str(m).Trim
        Else
            t = t & ":" & Str(m).Trim
        End If

        If s < 10 Then
            t = t & ":0" & Str(s).Trim
        Else
            t = t & ":" & Str(s).Trim
        End If

        message = SOH & "ZZZ" & STX & "   " & t & "." & thousandths & EOT
        SendSerial(message)

        If My.Settings.EVBEVELType = 1 Then
            message = SOH & "RUNNINGTIME" & STX & "1" & EOT
            SendSerial(message)
        Else
            ' Devices other than type 1 get "R" and "V" as two separate queue entries, so the
            ' sender pauses 50 ms after each.
            message = "R"
            SendSerial(message)
            message = "V"
            SendSerial(message)
        End If


    End Sub

    Public Sub SendScoreboard(sTime As String, row As Integer)
        Dim message As String

        ' Rows are 1-based for the caller and 0-based on the wire: row 3 is sent as "2;".
        row -= 1 ' Start actual counting at row='0'

        ' If SS300 then time format is as stated, otherwise their per 11 format (mm:ss.ThS)
        If sTime.Length = 11 Then sTime &= " "

        ' An 11-character time was padded above to 12 with a trailing space; the payload is the
        ' row, ";" and the time.
        message = SOH & "SENDUNT4" & STX
        message += row.ToString & ";"
        message += sTime
        message += EOT
        SendSerial(message)
    End Sub

    ''' <summary>
    ''' Only enqueues; nothing is written until the sender thread picks the message up.
    ''' </summary>
    Private Sub SendSerial(text As String)
        SyncLock queueLockObj
            sendMessageQueue.Add(text)
        End SyncLock
    End Sub

    ''' <summary>
    ''' SerialPort raises this on a worker thread, so ParseBuffer and the events it raises run there
    ''' too; handlers that touch the UI must marshal back to it.
    ''' </summary>
    Private Sub SerialPort_DataReceived(sender As Object, e As SerialDataReceivedEventArgs) Handles serialPort.DataReceived

        sDataBuffer = sDataBuffer & serialPort.ReadExisting()

        ParseBuffer()

    End Sub


    ''' <summary>
    ''' In character state, bytes are consumed one at a time: SOH switches to frame state, ESC to
    ''' escape state, and anything else is discarded. Frame state waits for EOT, and escape state
    ''' discards through the next CR. When a terminator has not arrived yet, the method exits and
    ''' keeps both state and buffer, so the next read continues the same frame.
    ''' </summary>
    Private Sub ParseBuffer()
        Dim endchar As Long
        Dim startChar As Int64
        Dim sHeader As String
        Dim sResult As String
        Dim c As String
        Dim cmdEnd As Long
        Dim stillLooking As Boolean = True
        While stillLooking
            Select Case Me.parseState
                Case ralriviaChar
                    c = Mid$(sDataBuffer, 1, 1)
                    sDataBuffer = Mid$(sDataBuffer, 2)
                    If (c = SOH) Then
                        Me.parseState = ralriviaSOH
                    ElseIf (c = ESC) Then
                        Me.parseState = ralriviaESC
                    End If
                    If sDataBuffer.Length = 0 Then stillLooking = False
                Case ralriviaSOH

                    ' on collecte jusqu'à EOT
                    cmdEnd = InStr(1, sDataBuffer, EOT)
                    ' No EOT yet: the partial frame stays in the buffer and the state stays on
                    ' frame.
                    If cmdEnd = 0 Then
                        stillLooking = False
                        Exit Sub
                    End If

                    sResult = Mid$(sDataBuffer, 1, cmdEnd - 1)
                    ' Removes the frame and its EOT from the buffer.
                    sDataBuffer = Mid$(sDataBuffer, cmdEnd + 1)

                    startChar = InStr(1, sResult, STX)
                    ' A frame without STX is discarded and scanning resumes in character state.
                    If startChar = 0 Then Me.parseState = ralriviaChar : Continue While
                    sHeader = Mid$(sResult, 1, startChar - 1)
                    ' The text between SOH and STX selects the frame type.
                    ' A frame too short for its type, or with fields that do not parse, is dropped
                    ' here, so the state below is reset and the frames after it are still parsed.
                    Try
                        Select Case sHeader
                            Case "@ F"
                                ' The length passed exceeds what remains, so Mid returns
                                ' everything after STX. The first three payload characters are
                                ' then dropped, and an 11-character remainder is padded to 12 with
                                ' "0": a 14-character payload gives 11, then 12.
                                sResult = Mid$(sResult, startChar + 1, cmdEnd - startChar + 1)

                                sResult = sResult.Substring(3)
                                If sResult.Length = 11 Then
                                    sResult = sResult & "0"
                                End If

                                Dim ea As New EVBEVELRunningTimeEventArgs(sResult)
                                RaiseEvent EVBEVELRunningTime(Me, ea)
                            Case "RSSI"
                                ' cmdEnd is the EOT position in the old buffer, which is the
                                ' length of sResult plus 1, so this requires at least one
                                ' character after STX. The first two are read as hex, so "3F"
                                ' gives 63; non-hex text throws and the frame is dropped.
                                If cmdEnd > startChar + 1 Then
                                    sResult = Mid$(sResult, startChar + 1, 2)
                                    Dim Rssi As Integer = Convert.ToInt32(sResult, 16)

                                End If
                            Case "RVOLT"
                                If cmdEnd > startChar + 1 Then
                                    sResult = Mid$(sResult, startChar + 1, 2)
                                    Dim Volt As Integer = Convert.ToInt32(sResult, 16)

                                End If
                            Case "EVBEVEL10", "ATUX"
                                sResult = Mid$(sResult, startChar + 1, cmdEnd - startChar + 1)
                            Case "RT"
                                ' The RT payload is passed through unchanged.
                                sResult = Mid$(sResult, startChar + 1, cmdEnd - startChar + 1)

                                Dim ea As New EVBEVELRunningTimeEventArgs(sResult)
                                RaiseEvent EVBEVELRunningTime(Me, ea)
                            Case "TRIGGER"
                                sResult = Mid$(sResult, startChar + 1, cmdEnd - startChar + 1)

                                ' At least nine ";"-separated fields are required; fewer throws at
                                ' the missing index, and no event is raised. The fields map in
                                ' order to day time, node, RSSI, battery, resends, time, lane,
                                ' rank and laps.
                                Dim words() As String = sResult.Split(";"c)
                                Dim ea As New EVBEVELTriggerEventArgs()
                                ea.sDayTime = words(0)
                                ea.sNode = words(1)
                                ea.sRSSI = words(2)
                                ea.sBattery = words(3)
                                ea.sResends = words(4)
                                ea.sTime = words(5)
                                ea.sLane = words(6)
                                ea.sRank = words(7)
                                ea.sLaps = words(8)
                                RaiseEvent EVBEVELTrigger(Me, ea)
                            Case Else
                                ' Headers such as "1 F": three characters ending in " F". The first
                                ' character becomes the node only for EVBEVELType 2.
                                If sHeader.Length = 3 AndAlso sHeader.Substring(1) = " F" Then
                                    Dim sNode As String = ""

                                    Dim ea As New EVBEVELTriggerEventArgs
                                    sResult = Mid$(sResult, startChar + 1, cmdEnd - startChar + 1)

                                    ' Same trimming as "@ F", and a trailing space also becomes
                                    ' "0": "12:34:56.78 " becomes "12:34:56.780". An empty
                                    ' remainder makes Last throw, so the frame is dropped.
                                    sResult = sResult.Substring(3)
                                    If sResult.Length = 11 Then
                                        sResult = sResult & "0"
                                    ElseIf sResult.Last = " " Then
                                        sResult = sResult.Substring(0, sResult.Length - 1) & "0"
                                    End If

                                    If My.Settings.EVBEVELType = 2 Then
                                        sNode = sHeader.Substring(0, 1)
                                    End If

                                    ' Only the time and, for type 2, the node carry data; the same
                                    ' string fills both sDayTime and sTime.
                                    With ea
                                        .sDayTime = sResult
                                        .sNode = sNode
                                        .sRSSI = ""
                                        .sBattery = ""
                                        .sResends = ""
                                        .sTime = sResult
                                        .sLane = ""
                                        .sRank = ""
                                        .sLaps = ""
                                    End With

                                    RaiseEvent EVBEVELTrigger(Me, ea)
                                End If
                        End Select
                    Catch ex As Exception
                    End Try
                    ' Reset after every complete frame, including frames with unknown headers and
                    ' frames that were dropped.
                    Me.parseState = ralriviaChar
                    'STX, mais pas encore de ESC un peu après j'espère
                    If sDataBuffer.Length = 0 Then stillLooking = False

                Case ralriviaESC
                    endchar = InStr(1, sDataBuffer, CR)
                    ' No CR yet: stay in escape state and wait for more data.
                    If endchar = 0 Then stillLooking = False : Exit Sub
                    sDataBuffer = Mid$(sDataBuffer, endchar + 1)
                    Me.parseState = ralriviaChar
                    If sDataBuffer.Length = 0 Then stillLooking = False
            End Select
        End While

    End Sub

    ''' <summary>
    ''' Does nothing unless UseExtendedPrint is set. Messages over 32 characters are cut to 32
    ''' unless limitChars is False, in which case they are sent whole.
    ''' </summary>
    Public Sub Print(message As String, Optional limitChars As Boolean = True)
        If My.Settings.UseExtendedPrint = True Then
            ' Serial buffer of 1024. SendSerial is in a queue which is fine.
            If message.Length > 32 Then
                If limitChars Then message = message.Substring(0, 32)
            End If

            Dim m As String = SOH & "PRINT" & STX & message & EOT
            SendSerial(m)
        End If
    End Sub


End Class

''' <summary>
''' Carries the running-time text exactly as ParseBuffer produced it.
''' </summary>
Public Class EVBEVELRunningTimeEventArgs
    Inherits System.EventArgs

    Public sTime As String

    Public Sub New(time As String
                  )
        sTime = time
    End Sub
End Class

''' <summary>
''' Every field defaults to "", so frames that fill only some fields leave the rest empty rather
''' than Nothing.
''' </summary>
Public Class EVBEVELTriggerEventArgs
    Inherits System.EventArgs

    Public sDayTime As String = ""
    Public sNode As String = ""
    Public sRSSI As String = ""
    Public sBattery As String = ""
    Public sResends As String = ""
    Public sTime As String = ""
    Public sLane As String = ""
    Public sRank As String = ""
    Public sLaps As String = ""

    Public Sub New()
    End Sub
End Class
