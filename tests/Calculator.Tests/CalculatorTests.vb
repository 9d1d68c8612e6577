' Each test hands a run to the plug-in as the host does, through ICalculator.Calculate, and reads
' the ResultContext it gets back. The settings' texts are their own key names.
Public Class CalculatorTests

    ' A measure with a mix1 point; a channel given as Nothing is left out of it.
    Private Shared Function Measure(ByVal Green As Double?, ByVal Yellow As Double?, ByVal Orange As Double?) As MeasureContext
        ' Nothing leaves the channel key out, which Check treats as NoData, whereas 0 adds a
        ' channel with no Ct.
        Dim Point As New PointContext
        For Each Channel In {("Green", Green), ("Yellow", Yellow), ("Orange", Orange)}
            If Channel.Item2.HasValue Then
                Dim Values As New ChannelContext
                Values.Values.Add("Ct", Channel.Item2.Value)
                Point.Channels.Add(Channel.Item1, Values)
            End If
        Next
        Dim Result As New MeasureContext
        Result.Points.Add("mix1", Point)
        Return Result
    End Function

    ' One measure of each control, each passing its check.
    Private Shared Function GoodControls() As Dictionary(Of String, MeasureContext)
        ' Each value sits within the limits Calculate sets: Green and Orange 20 are under CtKplus
        ' 30 and 32 and CtBKPlus 30, and Yellow 25 is under CtVKO 30.
        Return New Dictionary(Of String, MeasureContext) From {
            {"Kminus", Measure(0, 25, 0)}, {"Kplus1", Measure(20, 25, 0)}, {"Kplus2", Measure(0, 25, 20)},
            {"BKplus", Measure(20, 25, 20)}, {"OKO", Measure(0, 25, 0)}}
    End Function

    ' The same controls and samples in all three sets, as the host gives them.
    Private Shared Function Calculate(ByVal Controls As Dictionary(Of String, MeasureContext), ByVal ParamArray Samples As MeasureContext()) As ResultContext
        Dim Context As New CalculationContext
        ' Each text setting holds its own key name, so AssertResult can rebuild the expected
        ' messages by appending Eng and Rus.
        For Each Key In {"SampleVKOCommentEng", "SampleVKOCommentRus", "SampleReorderCommentEng", "SampleReorderCommentRus",
                         "BminusVKOCommentEng", "BminusVKOCommentRus", "NoDataErrorMessageEng", "NoDataErrorMessageRus", "FailureNeg", "FailurePos"}
            Context.SerieValues.Add(Key, Key)
        Next
        ' The Res2 limits differ from those of Res1 (16 to 36 against 15 to 35, and 32 against
        ' 30), so a test can tell which limit a verdict used.
        For Each Limit In {("CtMin_Res1", 15), ("CtMax_Res1", 35), ("CtMin_Res2", 16), ("CtMax_Res2", 36),
                           ("CtKplus_Res1", 30), ("CtKplus_Res2", 32), ("CtBKPlus", 30), ("CtVKO", 30)}
            Context.SerieValues.Add(Limit.Item1, CDbl(Limit.Item2))
        Next
        ' The data is the same in all three sets; only the processed set affects verdicts.
        For Each MeasuredValues In {Context.SourceMeasuredValues, Context.ProcessedMeasuredValues, Context.FilteredMeasuredValues}
            For Each Reagent In Controls
                MeasuredValues.ReagentValues.Add(Reagent.Key, New List(Of MeasureContext) From {Reagent.Value})
            Next
            MeasuredValues.Samples.AddRange(Samples)
        Next
        Dim Plugin As ICalculator = New Calculator.Calculator()
        Return Plugin.Calculate(Context)
    End Function

    Private Shared Sub AssertResult(ByVal Expected As String, ByVal IsError As Boolean, ByVal Message As String, ByVal Result As EndResult, ByVal Test As String)
        Dim Actual = CType(Result.TestResults(Test), EnumTestResult)
        Assert.Equal(Expected, Actual.Result)
        Assert.Equal(IsError, Actual.IsError)
        ' A Message of Nothing means both error messages must be Nothing.
        Assert.Equal(If(Message Is Nothing, Nothing, Message & "Eng"), Actual.ErrorMessage1)
        Assert.Equal(If(Message Is Nothing, Nothing, Message & "Rus"), Actual.ErrorMessage2)
    End Sub

    Private Shared Function Control(ByVal Run As ResultContext, ByVal Key As String) As EndResult
        ' Assert.Single also checks that each control type produced exactly one result.
        Return Assert.Single(Run.ReagentResults(Key))
    End Function

    <Fact>
    Public Sub GoodControlsPassTheRun()
        Dim Run = Calculate(GoodControls())

        Assert.True(Run.RunStatus)
        Assert.Null(Run.ErrorMessage1)
        Assert.Null(Run.ErrorMessage2)
        For Each Key In {"Kminus", "BKplus", "OKO"}
            AssertResult("Ok", False, Nothing, Control(Run, Key), "Res1")
            AssertResult("Ok", False, Nothing, Control(Run, Key), "Res2")
        Next
        AssertResult("Ok", False, Nothing, Control(Run, "Kplus1"), "Res1")
        ' Kplus1 has no Res2 rule, so its output has no Res2 key at all.
        Assert.False(Control(Run, "Kplus1").TestResults.ContainsKey("Res2"))
        AssertResult("Ok", False, Nothing, Control(Run, "Kplus2"), "Res2")
        Assert.False(Control(Run, "Kplus2").TestResults.ContainsKey("Res1"))
    End Sub

    <Fact>
    Public Sub SamplesGetTheirVerdictsInOrder()
        ' Sample 0 has Green 20, which lies in 15 to 35, and Orange 0 with Yellow 25, so it is
        ' Positive and Negative. Sample 1 is the reverse, with Orange 30 inside 16 to 36.
        Dim Run = Calculate(GoodControls(), Measure(20, 25, 0), Measure(0, 25, 30))

        Assert.Equal(2, Run.SamplesResults.Count)
        AssertResult("Positive", False, Nothing, Run.SamplesResults(0), "Res1")
        AssertResult("Negative", False, Nothing, Run.SamplesResults(0), "Res2")
        AssertResult("Negative", False, Nothing, Run.SamplesResults(1), "Res1")
        AssertResult("Positive", False, Nothing, Run.SamplesResults(1), "Res2")
    End Sub

    <Fact>
    Public Sub EachResultReportsTheCtOfItsChannels()
        ' The reported Cts equal the inputs for samples and controls alike.
        Dim Run = Calculate(GoodControls(), Measure(21.5, 24, 33))

        Dim Sample = Run.SamplesResults(0).AdditionalMixResults("mix1").ChannelResults
        Assert.Equal(21.5, Sample("Green").Results("Ct"))
        Assert.Equal(24.0, Sample("Yellow").Results("Ct"))
        Assert.Equal(33.0, Sample("Orange").Results("Ct"))
        Dim BKplus = Control(Run, "BKplus").AdditionalMixResults("mix1").ChannelResults
        Assert.Equal(20.0, BKplus("Green").Results("Ct"))
        Assert.Equal(25.0, BKplus("Yellow").Results("Ct"))
        Assert.Equal(20.0, BKplus("Orange").Results("Ct"))
    End Sub

    <Fact>
    Public Sub SampleCtOutsideItsRangeIsControversial()
        ' Green 35 and 15 sit on the Res1 bounds and are Positive. Orange 37 lies above 36 and
        ' Orange 15 below 16, so both are Controversial.
        Dim Run = Calculate(GoodControls(), Measure(35, 25, 37), Measure(15, 25, 15))

        AssertResult("Positive", False, Nothing, Run.SamplesResults(0), "Res1")
        AssertResult("Controversial", False, "SampleReorderComment", Run.SamplesResults(0), "Res2")
        AssertResult("Positive", False, Nothing, Run.SamplesResults(1), "Res1")
        AssertResult("Controversial", False, "SampleReorderComment", Run.SamplesResults(1), "Res2")
    End Sub

    <Fact>
    Public Sub SampleWithoutCtIsInvalidUnlessItsVKOPassed()
        ' Yellow 31 exceeds CtVKO 30, so sample 0 is Invalid on both tests. Sample 1 has Yellow 0,
        ' so its Res1 is Invalid, but Orange 20 is Positive whatever its VKO. Yellow 30 equals the
        ' limit, so sample 2 passes as Negative, and invalid samples leave the run passing.
        Dim Run = Calculate(GoodControls(), Measure(0, 31, 0), Measure(0, 0, 20), Measure(0, 30, 0))

        AssertResult("Invalid", True, "SampleVKOComment", Run.SamplesResults(0), "Res1")
        AssertResult("Invalid", True, "SampleVKOComment", Run.SamplesResults(0), "Res2")
        AssertResult("Invalid", True, "SampleVKOComment", Run.SamplesResults(1), "Res1")
        AssertResult("Positive", False, Nothing, Run.SamplesResults(1), "Res2")
        AssertResult("Negative", False, Nothing, Run.SamplesResults(2), "Res1")
        Assert.True(Run.RunStatus)
    End Sub

    <Fact>
    Public Sub OKOWithoutAPassedVKOFailsTheRun()
        Dim Controls = GoodControls()
        ' An OKO with no target Ct and Yellow 31 fails its VKO on both tests, so only the negative
        ' comment is set.
        Controls("OKO") = Measure(0, 31, 0)
        Dim Run = Calculate(Controls)

        AssertResult("Failure", True, "BminusVKOComment", Control(Run, "OKO"), "Res1")
        AssertResult("Failure", True, "BminusVKOComment", Control(Run, "OKO"), "Res2")
        Assert.False(Run.RunStatus)
        Assert.Equal("FailureNeg", Run.ErrorMessage1)
        Assert.Null(Run.ErrorMessage2)
    End Sub

    <Fact>
    Public Sub NegativeControlsWithACtAreContaminated()
        Dim Controls = GoodControls()
        ' Kminus with Green 28 is contaminated on Res1 only. OKO's Green 0 with Yellow 40 fails
        ' the VKO on Res1, while its Orange 28 makes Res2 Contamination.
        Controls("Kminus") = Measure(28, 25, 0)
        Controls("OKO") = Measure(0, 40, 28)
        Dim Run = Calculate(Controls)

        AssertResult("Contamination", True, Nothing, Control(Run, "Kminus"), "Res1")
        AssertResult("Ok", False, Nothing, Control(Run, "Kminus"), "Res2")
        AssertResult("Failure", True, "BminusVKOComment", Control(Run, "OKO"), "Res1")
        AssertResult("Contamination", True, Nothing, Control(Run, "OKO"), "Res2")
        Assert.False(Run.RunStatus)
        Assert.Equal("FailureNeg", Run.ErrorMessage1)
        Assert.Null(Run.ErrorMessage2)
    End Sub

    <Fact>
    Public Sub PositiveControlOverItsLimitFailsTheRun()
        Dim Controls = GoodControls()
        ' Kplus1's Green 31 exceeds 30 and fails, while Kplus2's Orange 31 is under 32 and is Ok.
        ' BKplus has Green 30, which passes the inclusive limit 30, and Orange 31, which fails it.
        Controls("Kplus1") = Measure(31, 25, 0)
        Controls("Kplus2") = Measure(0, 25, 31)
        Controls("BKplus") = Measure(30, 25, 31)
        Dim Run = Calculate(Controls)

        AssertResult("Failure", True, Nothing, Control(Run, "Kplus1"), "Res1")
        AssertResult("Ok", False, Nothing, Control(Run, "Kplus2"), "Res2")
        AssertResult("Ok", False, Nothing, Control(Run, "BKplus"), "Res1")
        AssertResult("Failure", True, Nothing, Control(Run, "BKplus"), "Res2")
        Assert.False(Run.RunStatus)
        Assert.Null(Run.ErrorMessage1)
        Assert.Equal("FailurePos", Run.ErrorMessage2)
    End Sub

    <Fact>
    Public Sub MeasureWithoutAllChannelsHasNoData()
        Dim Controls = GoodControls()
        ' Kplus1 lacks Yellow, so it gets NoData Failure and fails the positives. The empty
        ' MeasureContext has no mix1 and reports Ct 0 everywhere, and the second sample lacks
        ' Orange.
        Controls("Kplus1") = Measure(20, Nothing, 0)
        Dim Run = Calculate(Controls, New MeasureContext, Measure(20, 25, Nothing))

        AssertResult("Failure", True, "NoDataErrorMessage", Control(Run, "Kplus1"), "Res1")
        Assert.Equal("FailurePos", Run.ErrorMessage2)
        For Each Sample In Run.SamplesResults
            AssertResult("Invalid", True, "NoDataErrorMessage", Sample, "Res1")
            AssertResult("Invalid", True, "NoDataErrorMessage", Sample, "Res2")
        Next
        Dim Cts = Run.SamplesResults(0).AdditionalMixResults("mix1").ChannelResults
        Assert.Equal(0.0, Cts("Green").Results("Ct"))
        Assert.Equal(25.0, Run.SamplesResults(1).AdditionalMixResults("mix1").ChannelResults("Yellow").Results("Ct"))
        Assert.Equal(0.0, Run.SamplesResults(1).AdditionalMixResults("mix1").ChannelResults("Orange").Results("Ct"))
    End Sub

    <Fact>
    Public Sub ControlTypeAbsentFromTheRunGetsNoResults()
        Dim Controls = GoodControls()
        ' An absent control type produces no entry and counts as not failed, so four keys remain
        ' and the run passes.
        Controls.Remove("BKplus")
        Dim Run = Calculate(Controls)

        Assert.False(Run.ReagentResults.ContainsKey("BKplus"))
        Assert.Equal(4, Run.ReagentResults.Count)
        Assert.True(Run.RunStatus)
    End Sub

End Class
