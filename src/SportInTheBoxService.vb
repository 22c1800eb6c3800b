' Drives a serial-port scoreboard by building frames of control characters and writing them to one
' shared SerialPort. The file also holds a WebSocketSharp behavior class and a protobuf-net
' contract of result fields. OpenSerialPort must run first: it sets the line settings from
' My.Settings.SCBType, takes the COM name from My.Settings.SCBSerialPort and resets the timeout
' state. The Send and Clear methods hand their frames to SendSerial, which writes only while the
' port is open and not timed out. The scoreboard type is read from settings on each call, but line
' settings change only when the port is reopened.
Imports WebSocketSharp
Imports WebSocketSharp.Server
Imports System.Windows.Forms
Imports System.Threading
Imports ProtoBuf


''' <summary>
''' Derives from WebSocketBehavior so a WebSocketSharp server can host it; this class body adds
''' nothing to the base behavior.
''' </summary>
Public Class SportInTheBoxService
    Inherits WebSocketBehavior

    Public Sub New()
    End Sub

End Class

''' <summary>
''' protobuf-net contract whose tag numbers 1 to 9 set the wire layout, so renumbering a member
''' breaks data serialized with the old tags.
''' </summary>
<ProtoContract()> Public Class RalriviaSportInTheBoxData
    <ProtoMember(1)> Public Property Competition As String
    <ProtoMember(2)> Public Property JumpClass As String
    <ProtoMember(3)> Public Property Bib As String
    <ProtoMember(4)> Public Property RiderName As String
    <ProtoMember(5)> Public Property HorseName As String
    <ProtoMember(6)> Public Property Time As String
    <ProtoMember(7)> Public Property Faults As String
    <ProtoMember(8)> Public Property Rank As String
    <ProtoMember(9)> Public Property XmlData As String
End Class

Public Class ScbControllerClass

    ' scoreboard
    Private serialPort As New IO.Ports.SerialPort()

    ''' <summary>
    ''' Values compared against My.Settings.SCBType to choose line settings and frame layouts;
    ''' SCB_None has no case anywhere, so a port opened with it keeps its previous line settings.
    ''' </summary>
    Public Const SCB_None As Integer = 0
    Public Const SCB_2Rows As Integer = 1
    Public Const SCB_Gemini As Integer = 2
    Public Const SCB_Galactica As Integer = 3
    Public Const SCB_Alge As Integer = 4
    Public Const SCB_1Row6Digits As Integer = 5

    Private SOH As String = Chr(1)
    Private STX As String = Chr(2)
    Private EOT As String = Chr(4)
    Private ETX As String = Chr(3)
    Private BS As String = Chr(8)
    Private ERL As String = Chr(11)
    Private ERP As String = Chr(12)
    Private DLE As String = Chr(16)
    Private DC3 As String = Chr(19)
    Private DC4 As String = Chr(20)
    Private ESC As String = Chr(27)
    Private LF As String = vbLf
    Private CR As String = vbCr

    Private clearGalacticaTextString As String = ""
    Private clearGalacticaTimeString As String = ""
    Private clearGalacticaFaultsString As String = ""
    Private clearGalacticaRankString As String = ""

    Private timeoutCount As Integer = 0
    Private isTimedOut As Boolean = False

    ''' <summary>
    ''' Prebuilds blank frames that reuse the headers of the matching Send methods with a payload of
    ''' the same width: 80 spaces for text, 12 for time, 7 for faults and 14 for rank. This lets one
    ''' send overwrite the whole field.
    ''' </summary>
    Public Sub New()

        ' default Galactica clear text
        clearGalacticaTextString = SOH & DC3 & "JA" & STX & DLE
        clearGalacticaTextString &= "0000" & Space(80)
        clearGalacticaTextString &= EOT

        clearGalacticaTimeString = SOH & DC3 & "R F$" & STX & DLE & "0801"
        clearGalacticaTimeString &= Space(12)
        clearGalacticaTimeString &= EOT

        clearGalacticaFaultsString = SOH & DC3 & "aA" & STX & DLE & "0001"
        clearGalacticaFaultsString &= Space(7)
        clearGalacticaFaultsString &= EOT

        Dim EnableRankString As String = SOH & DC4 & "C1" & EOT
        clearGalacticaRankString = EnableRankString & SOH & DC3 & "aA" & STX & DLE & "0002"
        clearGalacticaRankString &= Space(14)
        clearGalacticaRankString &= EOT

    End Sub

    ''' <summary>
    ''' Reports only whether the port is open; it stays True after SendSerial has latched the
    ''' timeout state and stopped writing.
    ''' </summary>
    ReadOnly Property Connected As Boolean
        Get
            Return serialPort.IsOpen

        End Get
    End Property

    Public Function OpenSerialPort() As Boolean

        Try
            ' Clears the timeout latch, so reopening is the only way to resume sending after five
            ' timeouts.
            timeoutCount = 0
            isTimedOut = False

            Try
                If serialPort.IsOpen Then
                    serialPort.Close()
                    ' Waits about one second after closing, pumping UI messages so the form stays
                    ' responsive before the port is configured again.
                    For i = 1 To 10
                        Thread.Sleep(100)
                        Application.DoEvents()
                    Next
                End If
            Catch ex As Exception

            End Try

            Select Case My.Settings.SCBType
                Case SCB_2Rows, SCB_Gemini, SCB_1Row6Digits
                    ' Gemini. Standard milliseconds 9600 baud 8 N 1
                    serialPort.DtrEnable = False
                    serialPort.RtsEnable = False
                    serialPort.BaudRate = 9600
                    serialPort.Parity = IO.Ports.Parity.None
                    serialPort.StopBits = IO.Ports.StopBits.One
                    serialPort.DataBits = 8
                    serialPort.Handshake = IO.Ports.Handshake.None

                Case SCB_Galactica
                    ' Standard milliseconds 9600 7 N 1
                    serialPort.BaudRate = 9600
                    serialPort.Parity = IO.Ports.Parity.None
                    serialPort.DtrEnable = True
                    serialPort.RtsEnable = True
                    serialPort.StopBits = IO.Ports.StopBits.One
                    serialPort.DataBits = 7
                    serialPort.Handshake = IO.Ports.Handshake.None

                Case SCB_Alge
                    serialPort.DtrEnable = True
                    serialPort.RtsEnable = True
                    serialPort.BaudRate = 9600
                    serialPort.Parity = IO.Ports.Parity.None
                    serialPort.StopBits = IO.Ports.StopBits.One
                    serialPort.DataBits = 8
                    serialPort.Handshake = IO.Ports.Handshake.None

            End Select

            ' A write blocked longer than 1000 ms raises the TimeoutException that SendSerial
            ' counts.
            serialPort.WriteTimeout = 1000

            Dim port As String = My.Settings.SCBSerialPort

            ' With no "COM" in the setting, any open port is closed and False is returned, leaving
            ' the scoreboard disconnected.
            If InStr(port, "COM") = 0 Then
                ' no com-port
                Try
                    If serialPort.IsOpen Then
                        serialPort.Close()
                        For i = 1 To 10
                            Thread.Sleep(100)
                            Application.DoEvents()
                        Next
                    End If
                Catch ex As Exception
                End Try
                Return False
            End If

            ' figure out com-port
            Dim fStart As Integer = InStrRev(port, "(COM") + 1
            Dim fLen As Integer = InStr(port, ")") - fStart
            Dim comPort As String = Mid(port, fStart, fLen)

            Try
                serialPort.PortName = comPort.Trim
                ' Any failure to open closes the port and returns False, so callers only need to
                ' check the result.
                serialPort.Open()
            Catch ex2 As Exception
                Try
                    serialPort.Close()
                Catch ex As Exception
                End Try
                Return False
            End Try

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    Public Sub SendScoreboard(ByVal sTime As String, row As Integer)
        Dim str As String = ""

        If My.Settings.SCBType = SCB_Galactica Then
            'reset time
            str = SOH & DC3 & "R F$" & STX & DLE
            str &= "080" & row
            str &= sTime
            str &= EOT
            Return
        End If

        ' Builds the frame for the non-Galactica boards. Gemini shifts the row down by one, and
        ' each row above 1 adds one line feed. For example, row 2 on SCB_2Rows, or row 1 on
        ' Gemini, gives a single line feed, while row 0 or 1 on SCB_2Rows gives none.
        str = SOH & DC4
        str &= "R02"                                            'Zuordnung
        str &= STX & BS
        If My.Settings.SCBType = SCB_Gemini Then
            row = row + 1
        End If
        While (row > 1)
            str &= vbLf                                         'Zeilenklavier
            row = row - 1
        End While
        ' Slices sTime by position: character 1, characters 2 to 3, then up to eight characters
        ' from position 4. A shorter string just yields shorter pieces.
        str &= Mid(sTime, 1, 1)                                 'Sekunden
        If My.Settings.SCBType = SCB_2Rows OrElse My.Settings.SCBType = SCB_1Row6Digits Then
            ' two row scoreboards
            str &= " " & STX
            str &= Mid(sTime, 2, 2)                                 'Hundertstel
            str &= " "
        Else
            str &= Mid(sTime, 2, 2)                                 'Hundertstel
            str &= STX                                              'nextCol
            str &= "   "                                             'Sprich Space
        End If


        str &= Mid(sTime, 4, 8) & " "                           'mm:ss:hh
        str &= EOT
        SendSerial(str)

    End Sub

    Public Sub SendGalacticaTime(ByVal sTime As String)
        Dim str As String = ""

        str = SOH & DC3 & "R F$" & STX & DLE  ' first row, first column
        str &= "0801"   ' aa 01
        ' Right-aligns the time in 12 characters, the same width that ClearGalacticaTime blanks.
        ' Longer values are sent untruncated.
        str &= sTime.PadLeft(12)
        str &= EOT
        SendSerial(str)
    End Sub

    Public Sub SendGalacticaFaults(ByVal sFaults As String, Optional row As Integer = 1)
        ' ffff = row, first column
        Dim str As String = SOH & DC3 & "aA" & STX & DLE    '  text color, attributes
        Dim sRow As String = ""
        ' Formats the row as two digits, so row 1 gives the field code "0001"; a row above 99
        ' makes the code longer.
        sRow = row.ToString("00")
        str &= "00" & sRow

        str &= sFaults.PadLeft(7)
        str &= EOT
        SendSerial(str)
    End Sub

    Public Sub SendGalacticaRank(ByVal sRank As String, Optional row As Integer = 2)
        Dim EnableRankString As String = SOH & DC4 & "C1" & EOT

        ' ffff = row, first column
        Dim str As String = EnableRankString & SOH & DC3 & "aA" & STX & DLE    '  text color, attributes
        Dim sRow As String = ""
        sRow = row.ToString("00")

        ' Pads the rank to 6 characters and adds a dot and spaces, 14 characters in all. For
        ' example, "3" becomes five spaces, "3" and a dot, plus seven spaces, which matches the
        ' blank in ClearGalacticaRank.
        Dim sRank2 As String = sRank.PadLeft(6) & ".       "
        str &= "00" & sRow
        str &= sRank2
        str &= EOT
        SendSerial(str)
    End Sub

    Public Sub SendGalacticaText(ByVal sText As String, Optional row As Integer = 0)
        ' ffff = row, first column
        Dim str As String = SOH & DC3 & "JA" & STX & DLE   ' text color, attributes
        Dim sRow As String = ""
        sRow = row.ToString("00")
        str &= "00" & sRow
        str &= sText
        str &= EOT
        SendSerial(str)
    End Sub

    Public Sub ClearGalacticaText()
        SendSerial(clearGalacticaTextString)
    End Sub

    Public Sub ClearGalacticaTime()
        SendSerial(clearGalacticaTimeString)
    End Sub

    Public Sub ClearGalacticaFaults()
        SendSerial(clearGalacticaFaultsString)
    End Sub

    Public Sub ClearGalacticaRank()
        SendSerial(clearGalacticaRankString)
    End Sub

    Public Sub ClearGalacticaScb()
        SendSerial(clearGalacticaTextString)
        SendSerial(clearGalacticaTimeString)
        SendSerial(clearGalacticaFaultsString)
        SendSerial(clearGalacticaRankString)
    End Sub

    Public Sub SendText(ByVal text As String, Optional row As Integer = 0)
        ' Pads to at least 12 characters for Gemini; Galactica pads further to 80. Text is never
        ' cut, and board types other than Gemini and Galactica send nothing.
        text = text.PadRight(12)
        If My.Settings.SCBType = SCB_Gemini Then

            ' first row, first column
            Dim str As String = SOH & DC3 & "aA" & STX & DLE
            str &= "0000"
            str &= text
            str &= EOT
            SendSerial(str)
        ElseIf My.Settings.SCBType = SCB_Galactica Then
            ' RMC Galactica
            Dim str As String = SOH & DC3 & "JA" & STX & DLE   ' first row, first column
            text = text.PadRight(80)
            str &= "0000"
            str &= text
            str &= EOT
            SendSerial(str)

        End If

    End Sub

    Private Sub SendSerial(ByVal text As String)
        ' try to send
        Try
            ' Skips writing once five timeouts in a row have set isTimedOut, so the message box
            ' appears only once until OpenSerialPort resets the state.
            If serialPort.IsOpen AndAlso isTimedOut = False Then
                serialPort.Write(text)
                ' A successful write resets the count, so only consecutive timeouts reach the
                ' limit.
                timeoutCount = 0
            End If
        Catch ex As TimeoutException
            timeoutCount += 1
            If timeoutCount >= 5 Then
                isTimedOut = True
                DevExpress.XtraEditors.XtraMessageBox.Show("The program is getting timeouts when trying to send data to serial port " & Me.serialPort.PortName & Environment.NewLine &
                                                           "Please change serial port in the settings.")
            End If
        Catch ex As Exception
        End Try

    End Sub


End Class
