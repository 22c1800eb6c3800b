Imports System.Collections.Concurrent
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports Newtonsoft.Json.Linq
Imports WebSocketSharp

''' <summary>
''' The main window, started once for all tests as the program starts it, on a UI thread of its own.
''' </summary>
Public Class AppFixture
    Public Form As frmMain
    Public StartError As Exception

    Public Shared ReadOnly LogFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "Contoso Timing", "Ralrivia EVBEVEL Connector")
    Public Const Blank As String = "            "

    Public Sub New()
        ObneTra.My.Settings.Reset()
        Dim shown As New ManualResetEventSlim
        Dim ui As New Thread(Sub()
                                 Application.SetUnhandledExceptionMode(UnhandledExceptionMode.ThrowException)
                                 Try
                                     Form = New frmMain
                                     AddHandler Form.Shown, Sub() shown.Set()
                                     Application.Run(Form)
                                 Catch ex As Exception
                                     StartError = ex
                                     shown.Set()
                                 End Try
                             End Sub)
        ui.SetApartmentState(ApartmentState.STA)
        ui.IsBackground = True
        ui.Start()
        shown.Wait(TimeSpan.FromSeconds(60))
    End Sub

    Public Function OnUi(Of T)(f As Func(Of T)) As T
        Return DirectCast(Form.Invoke(f), T)
    End Function

    Public Sub OnUi(a As Action)
        Form.Invoke(a)
    End Sub

    ''' <summary>
    ''' Calls a private method of the main window on its UI thread.
    ''' </summary>
    Public Function CallForm(name As String, ParamArray args() As Object) As Object
        Dim method = GetType(frmMain).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance)
        Return OnUi(Function() method.Invoke(Form, args))
    End Function

    Public Function FormField(name As String) As Object
        Return GetType(frmMain).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Form)
    End Function

    ''' <summary>
    ''' Changes settings on the UI thread, which reads them on every tick, and re-initialises the main
    ''' window, as Save in the settings dialog does.
    ''' </summary>
    Public Sub Apply(change As Action)
        OnUi(change)
        CallForm("InitEVBEVEL")
        CallForm("InitSCB")
    End Sub

    Public Sub ResetSettings()
        Apply(Sub() ObneTra.My.Settings.Reset())
    End Sub

    ''' <summary>
    ''' Runs a check with changed settings, then puts the defaults back.
    ''' </summary>
    Public Sub WithSettings(change As Action, check As Action)
        Apply(change)
        Try
            check()
        Finally
            ResetSettings()
        End Try
    End Sub

    ''' <summary>
    ''' Raises an output as the page's parser does. A running output goes first, so that a countdown
    ''' latched by an earlier test ends as it does in the program.
    ''' </summary>
    Public Sub RaiseOutput(output As OutputClass)
        GlobalEventManager.RaiseOutputEvent(New OutputEventArgs(New OutputClass With {.running = True}, ""))
        BoardRows()
        GlobalEventManager.RaiseOutputEvent(New OutputEventArgs(output, ""))
    End Sub

    ''' <summary>
    ''' Builds the scoreboard rows now and returns them as the two row labels show them.
    ''' </summary>
    Public Function BoardRows() As String()
        Dim sendToScb = GetType(frmMain).GetMethod("SendToSCB", BindingFlags.NonPublic Or BindingFlags.Instance)
        Return OnUi(Function()
                        sendToScb.Invoke(Form, Nothing)
                        Return {Form.lblSCBRow1.Text, Form.lblSCBRow2.Text}
                    End Function)
    End Function

    Public Shared Function ReadLog(name As String) As String
        Using reader As New StreamReader(New FileStream(Path.Combine(LogFolder, name), FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            Return reader.ReadToEnd()
        End Using
    End Function

    Public Shared Function CountInLog(name As String, text As String) As Integer
        Dim log = ReadLog(name)
        Return (log.Length - log.Replace(text, "").Length) \ text.Length
    End Function

    Public Shared Function WaitUntil(condition As Func(Of Boolean), Optional seconds As Double = 5) As Boolean
        Dim deadline = Now.AddSeconds(seconds)
        Do
            If condition() Then Return True
            Thread.Sleep(50)
        Loop While Now < deadline
        Return condition()
    End Function

    Public Shared Function Unique(prefix As String) As String
        Return prefix & " " & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function
End Class

<CollectionDefinition("App")>
Public Class AppCollection
    Implements ICollectionFixture(Of AppFixture)
End Class

''' <summary>
''' A WebSocket client of the program's server that keeps what it receives.
''' </summary>
Public Class PageClient
    Implements IDisposable

    Public ReadOnly Socket As WebSocket
    Public ReadOnly Texts As New ConcurrentQueue(Of JObject)
    Public ReadOnly Binaries As New ConcurrentQueue(Of Byte())

    Public Sub New(Optional path As String = "/")
        Socket = New WebSocket("ws://localhost:21000" & path)
        AddHandler Socket.OnMessage, Sub(s, e)
                                         If e.IsText Then Texts.Enqueue(JObject.Parse(e.Data)) Else Binaries.Enqueue(e.RawData)
                                     End Sub
        Socket.Connect()
    End Sub

    Public Sub Send(json As String)
        Socket.Send(json)
    End Sub

    ''' <summary>
    ''' Waits for a text message of that type whose payload fits, or returns Nothing.
    ''' </summary>
    Public Function WaitFor(type As String, Optional fits As Func(Of JToken, Boolean) = Nothing) As JObject
        Dim found As JObject = Nothing
        AppFixture.WaitUntil(Function()
                                 Dim message As JObject = Nothing
                                 While found Is Nothing AndAlso Texts.TryDequeue(message)
                                     If CStr(message("type")) = type AndAlso (fits Is Nothing OrElse fits(message("payload"))) Then found = message
                                 End While
                                 Return found IsNot Nothing
                             End Function)
        Return found
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Socket.Close()
    End Sub
End Class
