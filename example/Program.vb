' Plays the host's part for one small run: fills a CalculationContext, hands it to the plug-in
' through ICalculator.Calculate and prints what comes back.
Module Program

    ' A measure with a mix1 point holding the Ct of Green, Yellow and Orange (0: no Ct).
    Function Measure(ByVal Green As Double, ByVal Yellow As Double, ByVal Orange As Double) As MeasureContext
        ' Every channel is added, with 0 standing for no Ct, so each measure holds Green, Yellow
        ' and Orange.
        Dim Point As New PointContext
        For Each Channel In {("Green", Green), ("Yellow", Yellow), ("Orange", Orange)}
            Dim Values As New ChannelContext
            Values.Values.Add("Ct", Channel.Item2)
            Point.Channels.Add(Channel.Item1, Values)
        Next
        Dim Result As New MeasureContext
        Result.Points.Add("mix1", Point)
        Return Result
    End Function

    Sub Print(ByVal Name As String, ByVal Result As EndResult)
        Console.WriteLine(Name)
        For Each Test In {"Res1", "Res2"}
            If Result.TestResults.ContainsKey(Test) Then
                ' Only Res1 and Res2 are looked up, and a test missing from TestResults is
                ' skipped. Kplus1 gets no Res2 and Kplus2 gets no Res1.
                Dim Verdict = CType(Result.TestResults(Test), EnumTestResult)
                Console.WriteLine("  {0}: {1}{2}{3}", Test, Verdict.Result, If(Verdict.IsError, " (error)", ""),
                                  If(Verdict.ErrorMessage1 Is Nothing, "", " - " & Verdict.ErrorMessage1 & " / " & Verdict.ErrorMessage2))
            End If
        Next
        Dim Channels = Result.AdditionalMixResults("mix1").ChannelResults
        Console.WriteLine("  Ct: Green {0}, Yellow {1}, Orange {2}", Channels("Green").Results("Ct"), Channels("Yellow").Results("Ct"), Channels("Orange").Results("Ct"))
    End Sub

    Sub Main()
        Dim Context As New CalculationContext
        Dim Settings As New Dictionary(Of String, Object) From {
            {"CtMin_Res1", 15.0}, {"CtMax_Res1", 35.0}, {"CtMin_Res2", 15.0}, {"CtMax_Res2", 35.0},
            {"CtKplus_Res1", 30.0}, {"CtKplus_Res2", 30.0}, {"CtBKPlus", 30.0}, {"CtVKO", 30.0},
            {"SampleReorderCommentEng", "Repeat the test"}, {"SampleReorderCommentRus", "Повторите исследование"},
            {"SampleVKOCommentEng", "Internal control failed"}, {"SampleVKOCommentRus", "ВКО не прошёл"},
            {"BminusVKOCommentEng", "Internal control failed in OKO"}, {"BminusVKOCommentRus", "ВКО не прошёл в ОКО"},
            {"NoDataErrorMessageEng", "No data"}, {"NoDataErrorMessageRus", "Нет данных"},
            {"FailureNeg", "Negative controls failed"}, {"FailurePos", "Positive controls failed"}}
        For Each Setting In Settings
            Context.SerieValues.Add(Setting.Key, Setting.Value)
        Next
        ' One measure per control, and each passes against the limits above. Kplus1's Green 22 and
        ' Kplus2's Orange 23 are under 30, and BKplus has 24 and 25. The negatives carry no target
        ' Ct and a Yellow VKO under 30, so the run should pass.
        Dim Controls As New Dictionary(Of String, MeasureContext) From {
            {"Kminus", Measure(0, 26, 0)}, {"Kplus1", Measure(22, 26, 0)}, {"Kplus2", Measure(0, 26, 23)},
            {"BKplus", Measure(24, 26, 25)}, {"OKO", Measure(0, 27, 0)}}
        ' Under the sample rules these give, as Res1 and Res2: Positive (28.4 lies in 15 to 35)
        ' and Negative; Negative twice; Controversial (12 is below 15) and Positive (31); and
        ' Invalid twice, because a Yellow of 33 exceeds CtVKO 30.
        Dim Samples = {Measure(28.4, 26, 0), Measure(0, 25, 0), Measure(12, 26, 31), Measure(0, 33, 0)}
        ' The same controls and samples go into all three sets, though ExecuteCalculate reads only
        ' the processed one.
        For Each MeasuredValues In {Context.SourceMeasuredValues, Context.ProcessedMeasuredValues, Context.FilteredMeasuredValues}
            For Each Reagent In Controls
                ' Each reagent key gets a one-element list, so every control type yields exactly
                ' one result.
                MeasuredValues.ReagentValues.Add(Reagent.Key, New List(Of MeasureContext) From {Reagent.Value})
            Next
            MeasuredValues.Samples.AddRange(Samples)
        Next

        Dim Plugin As ICalculator = New Calculator.Calculator()
        Dim Run As ResultContext = Plugin.Calculate(Context)

        Console.WriteLine("Run status: {0}", If(Run.RunStatus, "passed", "failed"))
        ' With two arguments, If prints a dash where a comment is Nothing. The first comment is
        ' set when negative controls fail, the second when positive ones do.
        Console.WriteLine("Run comments: {0} / {1}", If(Run.ErrorMessage1, "-"), If(Run.ErrorMessage2, "-"))
        For Each Reagent In Run.ReagentResults
            For Each Result In Reagent.Value
                Print(Reagent.Key, Result)
            Next
        Next
        ' Sample results come back in the order the samples were added.
        For i As Integer = 0 To Run.SamplesResults.Count - 1
            Print("Sample " & (i + 1), Run.SamplesResults(i))
        Next
    End Sub

End Module
