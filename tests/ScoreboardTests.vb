''' <summary>
''' The rows that SendToSCB builds for each scoreboard type and mode, as the row labels show them.
''' </summary>
<Collection("App")>
Public Class ScoreboardTests
    ''' <summary>
    ''' The collection fixture holds one running app that every test in the "App" collection reuses,
    ''' so each test must leave the settings and board as it found them or restore them.
    ''' </summary>
    Private ReadOnly app As AppFixture

    Public Sub New(app As AppFixture)
        Me.app = app
    End Sub

    <Fact>
    Public Sub TwoRowBoardShowsRunningStoppedAndCountdownRows()
        ' Type 1 is a two-row board. Row 0 carries the start number and the time, and row 1
        ' carries the rank and the total faults.
        app.WithSettings(Sub() ObneTra.My.Settings.SCBType = 1,
                         Sub()
                             app.RaiseOutput(New OutputClass With {.startNo = "7", .running = True, .time = "45.6"})
                             ' The running time moves on between the raise and the read, so only
                             ' the shape of the row is matched: a two-digit seconds value with one
                             ' decimal.
                             Assert.Matches("^  7   \d\d\.\d  $", app.BoardRows()(0))

                             ' A stopped output keeps the time's two decimals as raised, so
                             ' "45.60" appears exactly.
                             app.RaiseOutput(New OutputClass With {.startNo = "7", .time = "45.60", .rank = "1", .totalFaults = "4"})
                             Assert.Equal({"  7   45.60 ", "  1       4"}, app.BoardRows())

                             ' A countdown value of "-45.00" shows as "- 4" followed by one digit,
                             ' because the value may already have moved from 45 to 44. The second
                             ' row is blank while counting down.
                             app.RaiseOutput(New OutputClass With {.startNo = "7", .countDown = True, .countDownValue = "-45.00"})
                             Dim rows = app.BoardRows()
                             Assert.Matches("^  7 - 4\d   $", rows(0))
                             Assert.Equal(AppFixture.Blank, rows(1))
                         End Sub)
    End Sub

    <Fact>
    Public Sub SixDigitBoardAlternatesTimeWithRankAndFaults()
        ' Type 5 is a single-row board. While running it shows the total faults, 4, in front of
        ' the two-digit seconds.
        app.WithSettings(Sub() ObneTra.My.Settings.SCBType = 5,
                         Sub()
                             app.RaiseOutput(New OutputClass With {.startNo = "7", .running = True, .time = "45.6", .totalFaults = "4"})
                             Assert.Matches("^   4     \d\d $", app.BoardRows()(0))

                             app.RaiseOutput(New OutputClass With {.startNo = "7", .time = "45.60", .rank = "1", .totalFaults = "4"})
                             ' The stopped row alternates between a rank-and-faults frame and a
                             ' start-number-and-time frame. Sixty reads sample both frames, and
                             ' the set drops the repeats.
                             Dim shown As New HashSet(Of String)
                             For i = 1 To 60
                                 shown.Add(app.BoardRows()(0))
                             Next
                             ' Sorting makes the comparison independent of which frame happened to
                             ' be read first.
                             Assert.Equal({"   1      4 ", "  7   45.60 "}, shown.OrderBy(Function(r) r).ToArray())

                             app.RaiseOutput(New OutputClass With {.startNo = "7", .countDown = True, .countDownValue = "-45.00"})
                             Assert.Matches("^   7   - 4\d $", app.BoardRows()(0))
                         End Sub)
    End Sub

    <Fact>
    Public Sub DaytimeShowsTheTimeOfDayAndBlackShowsNothing()
        app.OnUi(Sub() app.Form.chkSCBDaytime.Checked = True)
        ' The clock row is built asynchronously, so the test polls until row 0 matches "
        ' ##:##:## ", where each # is one digit.
        Assert.True(AppFixture.WaitUntil(Function() app.BoardRows()(0) Like "   ##:##:## "))
        Assert.Equal(AppFixture.Blank, app.BoardRows()(1))
        ' Black overrides Daytime and blanks both rows.
        app.OnUi(Sub() app.Form.chkSCBBlack.Checked = True)
        Assert.Equal({AppFixture.Blank, AppFixture.Blank}, app.BoardRows())
    End Sub

    <Fact>
    Public Sub GalacticaShowsFaultCodesAsWords()
        ' Type 3 turns the special fault codes into words. An ordinary count such as "8" passes
        ' through unchanged.
        app.WithSettings(Sub() ObneTra.My.Settings.SCBType = 3,
                         Sub()
                             Dim words As New List(Of String)
                             For Each code In {"555", "666", "777", "888", "889", "998", "999", "8"}
                                 app.RaiseOutput(New OutputClass With {.startNo = "7", .faults = code, .totalFaults = code})
                                 ' The rows are read so that the board is built for this output
                                 ' before the form's private oldFaults field is inspected.
                                 app.BoardRows()
                                 words.Add(CStr(app.FormField("oldFaults")))
                             Next
                             Assert.Equal({"NS", "RET", "RESET", "WDN", "NO-SHOW", "DSQ", "ELI", "8"}, words.ToArray())
                         End Sub)
    End Sub
End Class
