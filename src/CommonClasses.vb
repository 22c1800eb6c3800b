' Shared logging and eventing for the program, plus a data holder for timing output. The module
' exposes log4net loggers, a function to point a named file appender at a new file, and a function
' to change the main logger's level. It also holds one event hub whose Raise methods pass the hub
' as sender and forward their Object argument to a typed event, converting it on the way.
' OutputClass carries the values for one timed display, mostly as text. It keeps the running time
' and the countdown both as strings and as parsed doubles.
Imports System.Globalization
Imports log4net
Imports log4net.Appender
Imports log4net.Repository.Hierarchy

Module GlobalEventHandler
    ''Global Event handling area
    Public GlobalEventManager As New GlobalEventMangerClass
    ''' <summary>
    ''' Logger named after the type that declares the current method, which here is this module.
    ''' </summary>
    Public ReadOnly ilog As log4net.ILog = log4net.LogManager.GetLogger(Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    
    ''Special Trace Log file
    Public ReadOnly ilogTimekeeping As log4net.ILog = log4net.LogManager.GetLogger("TimekeepingRollingLogFileAppender")

    ''' <summary>
    ''' Walks every appender in the default repository and retargets the first whose name matches
    ''' exactly and that is a FileAppender. It returns False when none matches, including when the
    ''' name belongs to an appender of another type.
    ''' </summary>
    Function ChangeLogFileName(appenderName As String, newFilename As String) As Boolean
        'ilog.Logger.Name <- not appendername Do not use as changes the ilogger - can not log events _once changed
        ''' restricted to File Appender Logger -otherwise modify the function to accomodate other logger types
        For Each iAppender As IAppender In LogManager.GetRepository().GetAppenders()
            If iAppender.Name.Equals(appenderName) AndAlso TypeOf iAppender Is FileAppender Then
                TryCast(iAppender, FileAppender).File = newFilename
                ' Applies the new File value; without this call the appender keeps writing to its
                ' old file.
                TryCast(iAppender, FileAppender).ActivateOptions()
                Return True
            End If
        Next
        Return False
    End Function

    Public Class PrintEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' Message starts as a single space rather than an empty string.
        ''' </summary>
        Public Sub New()
            Message = " "
        End Sub
        Public Property Message() As String
    End Class

    ''' <summary>
    ''' The text is looked up by name in the repository's level map, so it must name a level the
    ''' repository knows, such as "DEBUG" or "INFO". Only ilog's logger is changed; ilogTimekeeping
    ''' keeps its own level.
    ''' </summary>
    Sub SetLoggingLevel(logType As String)

        Dim l As Logger = CType(ilog.Logger, Logger)
        l.Level = l.Hierarchy.LevelMap(logType)
        Return
    End Sub
    Public Class GlobalEventMangerClass

        Public Event Trigger(sender As Object, e As TriggerEventArgs)
        Public Event Output(sender As Object, e As OutputEventArgs)
        Public Event Result(sender As Object, e As ResultEventArgs)
        Public Event NewRider(sender As Object, e As RiderEventArgs)
        Public Event RiderConfirmed(sender As Object, e As RiderConfirmedEventArgs)
        Public Event Print(sender As Object, e As PrintEventArgs)
        Public Event WebsocketConnected(sender As Object, e As EventArgs)
        Public Event WebsocketSITBConnected(sender As Object, e As EventArgs)
        ''' <summary>
        ''' Each Raise method converts its argument to the event's argument type when raising, so a
        ''' caller passing some other type fails here rather than in the handler.
        ''' </summary>
        Public Sub RaiseTriggerEvent(e As Object)
            RaiseEvent Trigger(Me, e)
        End Sub
        Public Sub RaiseOutputEvent(e As Object)
            RaiseEvent Output(Me, e)
        End Sub
        Public Sub RaiseResultEvent(e As Object)
            RaiseEvent Result(Me, e)
        End Sub
        Public Sub RaiseNewRiderEvent(e As Object)
            RaiseEvent NewRider(Me, e)
        End Sub
        Public Sub RaiseRiderConfirmedEvent(e As Object)
            RaiseEvent RiderConfirmed(Me, e)
        End Sub
        Public Sub RaisePrintEvent(e As Object)
            RaiseEvent Print(Me, e)
        End Sub
        ''' <summary>
        ''' Raises WebsocketConnected.
        ''' </summary>
        Public Sub RaiseConnectedEvent(e As Object)
            RaiseEvent WebsocketConnected(Me, e)
        End Sub

    End Class
End Module

''' <summary>
''' Display state for one timed round. Text fields start empty, so readers get "" rather than
''' Nothing until something is set.
''' </summary>
Public Class OutputClass
    Dim m_baseTime As String = ""
    Dim m_time As String = ""
    Public Property baseTime() As String
        Get
            Return m_baseTime
        End Get
        Set(ByVal value As String)
            m_baseTime = value
        End Set
    End Property
    Public Property time() As String
        Get
            Return m_time
        End Get
        Set(ByVal value As String)
            m_time = value
            ' Keeps d_time in step with the text, using invariant culture so "12.34" parses the
            ' same on any machine. If parsing fails, for example on "", d_time becomes 0 while
            ' m_time keeps the unparsable text.
            Double.TryParse(m_time, NumberStyles.Any, CultureInfo.InvariantCulture, d_time)
        End Set
    End Property
    Dim d_time As Double = 0
    Public Property dTime() As Double
        Get
            Return d_time
        End Get
        Set(value As Double)
            d_time = value
            ' Goes through the time property rather than the field, so the value is formatted to
            ' two decimals and parsed back. Setting 12.3456 stores "12.35", and dTime then also
            ' reads 12.35.
            time = d_time.ToString("0.00", CultureInfo.InvariantCulture)
        End Set
    End Property
    Dim m_timeToBeatTime As String = ""
    Public Property timeToBeatTime() As String
        Get
            Return m_timeToBeatTime
        End Get
        Set(ByVal value As String)
            m_timeToBeatTime = value
        End Set
    End Property
    Dim m_timeToBeatDiff As String = ""
    Public Property timeToBeatDiff() As String
        Get
            Return m_timeToBeatDiff
        End Get
        Set(ByVal value As String)
            m_timeToBeatDiff = value
        End Set
    End Property
    Dim m_id As String = ""
    Public Property id() As String
        Get
            Return m_id
        End Get
        Set(ByVal value As String)
            m_id = value
        End Set
    End Property
    Dim m_phase As String = ""
    Public Property phase() As String
        Get
            Return m_phase
        End Get
        Set(ByVal value As String)
            m_phase = value
        End Set
    End Property
    Dim m_round As String = ""
    Public Property round() As String
        Get
            Return m_round
        End Get
        Set(ByVal value As String)
            m_round = value
        End Set
    End Property
    Dim m_previousTime As String = ""
    Public Property previousTime() As String
        Get
            Return m_previousTime
        End Get
        Set(ByVal value As String)
            m_previousTime = value
        End Set
    End Property
    Dim m_faults As String = ""
    Public Property faults() As String
        Get
            Return m_faults
        End Get
        Set(ByVal value As String)
            m_faults = value
        End Set
    End Property
    Dim m_fenceFaults As String = ""
    Public Property fenceFaults() As String
        Get
            Return m_fenceFaults
        End Get
        Set(ByVal value As String)
            m_fenceFaults = value
        End Set
    End Property
    Dim m_timeFaults As String = ""
    Public Property timeFaults() As String
        Get
            Return m_timeFaults
        End Get
        Set(ByVal value As String)
            m_timeFaults = value
        End Set
    End Property
    Dim m_totalFaults As String = ""
    Public Property totalFaults() As String
        Get
            Return m_totalFaults
        End Get
        Set(ByVal value As String)
            m_totalFaults = value
        End Set
    End Property
    Dim m_startNo As String = ""
    Public Property startNo() As String
        Get
            Return m_startNo
        End Get
        Set(ByVal value As String)
            m_startNo = value
        End Set
    End Property
    Dim m_running As Boolean = False
    Public Property running() As Boolean
        Get
            Return m_running
        End Get
        Set(ByVal value As Boolean)
            m_running = value
        End Set
    End Property
    Dim m_countDown As Boolean
    Public Property countDown() As Boolean
        Get
            Return m_countDown
        End Get
        Set(ByVal value As Boolean)
            m_countDown = value
        End Set
    End Property
    Dim m_countDownDiff As String = ""
    Public Property countDownDiff() As String
        Get
            Return m_countDownDiff
        End Get
        Set(ByVal value As String)
            m_countDownDiff = value
        End Set
    End Property
    Dim m_action As String = ""
    Public Property action() As String
        Get
            Return m_action
        End Get
        Set(ByVal value As String)
            m_action = value
        End Set
    End Property
    Dim m_countDownValue As String = ""
    Public Property countDownValue() As String
        Get
            Return m_countDownValue
        End Get
        Set(ByVal value As String)
            m_countDownValue = value
            ' Same parsing rule as time: invariant culture, and 0 when the text does not parse.
            Double.TryParse(m_countDownValue, NumberStyles.Any, CultureInfo.InvariantCulture, d_countDownValue)
        End Set
    End Property
    Dim d_countDownValue As Double = 0
    Public Property dcountDownValue() As Double
        Get
            Return d_countDownValue
        End Get
        Set(value As Double)
            d_countDownValue = value
            ' Unlike dTime, this writes the text field directly, so the double keeps full
            ' precision while only the text is rounded. Setting 5.678 gives countDownValue "5.68"
            ' but dcountDownValue still 5.678.
            m_countDownValue = d_countDownValue.ToString("0.00", System.Globalization.CultureInfo.InvariantCulture)
        End Set
    End Property
    Dim m_rider As String = ""
    Public Property rider() As String
        Get
            Return m_rider
        End Get
        Set(ByVal value As String)
            m_rider = value
        End Set
    End Property
    Dim m_horse As String = ""
    Public Property horse() As String
        Get
            Return m_horse
        End Get
        Set(ByVal value As String)
            m_horse = value
        End Set
    End Property
    Dim m_rank As String = ""
    Public Property rank() As String
        Get
            Return m_rank
        End Get
        Set(ByVal value As String)
            m_rank = value
        End Set
    End Property

    ''' <summary>
    ''' Starts as "None" rather than empty, unlike the other text fields.
    ''' </summary>
    Dim _nodeActivated As String = "None"
    Public Property nodeActivated() As String
        Get
            Return _nodeActivated
        End Get
        Set(value As String)
            _nodeActivated = value
        End Set
    End Property
End Class
