Partial Public Class Calculator

    ' A rule gives the verdict of one test from its target channel and the internal control (VKO).
    Private Delegate Function TestRule(ByVal Target As ChannelData, ByVal VKO As ChannelData) As TestResultData(Of Res1AvailableValues)

    ''' <summary>
    ''' Computes the verdicts of the run from the processed set: mix1, Green the target of Res1,
    ''' Orange the target of Res2, Yellow the VKO. The source and filtered sets are not read.
    ''' </summary>
    Private Function ExecuteCalculate(ByVal Serie As SerieData, ByVal Source As RunResultsData, ByVal Processed As RunResultsData, ByVal Filtered As RunResultsData) As EndResultsData
        Dim RunRes As New EndResultsData

        ' VKO is ignored here, so any Ct on the target is Contamination. Both Res1 (Green) and
        ' Res2 (Orange) use this rule, so Green 28 with Orange 0 gives Contamination and Ok.
        Dim Kminus As TestRule = Function(Target, VKO) If(HasCt(Target), Verdict(Res1AvailableValues.Contamination, True), Verdict(Res1AvailableValues.Ok))
        ' The contamination check runs before the VKO check, so a target with a Ct is
        ' Contamination whatever its VKO. Otherwise, Green 0 with Yellow 31 and CtVKO 30 gives
        ' Failure with the Bminus comments.
        Dim OKO As TestRule =
            Function(Target, VKO)
                If HasCt(Target) Then Return Verdict(Res1AvailableValues.Contamination, True)
                If Not VKOPassed(Serie, VKO) Then Return Verdict(Res1AvailableValues.Failure, True, Serie.BminusVKOCommentEng, Serie.BminusVKOCommentRus)
                Return Verdict(Res1AvailableValues.Ok)
            End Function
        ' Positive controls ignore the VKO. BKplus applies the same CtBKPlus limit to both Green
        ' and Orange.
        Dim Kplus1 As TestRule = Function(Target, VKO) PositiveControl(Target, Serie.CtKplus_Res1)
        Dim Kplus2 As TestRule = Function(Target, VKO) PositiveControl(Target, Serie.CtKplus_Res2)
        Dim BKplus As TestRule = Function(Target, VKO) PositiveControl(Target, Serie.CtBKPlus)

        ' Controls use Failure as their NoData verdict, so a control missing a channel fails the
        ' run through Failed. A Nothing rule leaves that test's field Nothing, as for Kplus1's
        ' Res2 and Kplus2's Res1.
        RunRes.Reagents.Kminus = Check(Serie, Processed.Reagents.Kminus, Res1AvailableValues.Failure, Kminus, Kminus)
        RunRes.Reagents.OKO = Check(Serie, Processed.Reagents.OKO, Res1AvailableValues.Failure, OKO, OKO)
        RunRes.Reagents.Kplus1 = Check(Serie, Processed.Reagents.Kplus1, Res1AvailableValues.Failure, Kplus1, Nothing)
        RunRes.Reagents.Kplus2 = Check(Serie, Processed.Reagents.Kplus2, Res1AvailableValues.Failure, Nothing, Kplus2)
        RunRes.Reagents.BKplus = Check(Serie, Processed.Reagents.BKplus, Res1AvailableValues.Failure, BKplus, BKplus)
        ' Samples use Invalid as their NoData verdict, and each test gets its own Ct range.
        RunRes.Samples = Check(Serie, Processed.Samples, Res1AvailableValues.Invalid,
                               Function(Target, VKO) Sample(Serie, Target, VKO, Serie.CtMin_Res1, Serie.CtMax_Res1),
                               Function(Target, VKO) Sample(Serie, Target, VKO, Serie.CtMin_Res2, Serie.CtMax_Res2))

        ' Only control results decide the run, so no sample verdict can fail it.
        Dim NegativeFailed As Boolean = Failed(RunRes.Reagents.Kminus) Or Failed(RunRes.Reagents.OKO)
        Dim PositiveFailed As Boolean = Failed(RunRes.Reagents.Kplus1) Or Failed(RunRes.Reagents.Kplus2) Or Failed(RunRes.Reagents.BKplus)
        RunRes.RunStatus = Not (NegativeFailed Or PositiveFailed)
        ' The two comments are independent: each is set only by its own group's failure, both can
        ' be set, and each otherwise stays Nothing.
        If NegativeFailed Then RunRes.RunComment1 = Serie.FailureNeg
        If PositiveFailed Then RunRes.RunComment2 = Serie.FailurePos
        Return RunRes
    End Function

    ' One EndResultData per measure, in order, or Nothing when the set holds no such measures.
    ' A measure whose mix1 lacks Green, Orange or Yellow gets NoData for each test it has.
    Private Function Check(ByVal Serie As SerieData, ByVal Measures As MeasureData(), ByVal NoData As Res1AvailableValues, ByVal Res1Rule As TestRule, ByVal Res2Rule As TestRule) As EndResultData()
        If Measures Is Nothing Then Return Nothing
        ' For an empty array, Length - 1 is -1, which declares an empty array, so an empty set
        ' returns an empty result rather than Nothing.
        Dim Results(Measures.Length - 1) As EndResultData
        For i As Integer = 0 To Measures.Length - 1
            Dim Channels As Dictionary(Of String, ChannelData) = Nothing
            ' Without a mix1 point, Channels stays Nothing; CtOf then reports 0 for every colour,
            ' and HasData is False.
            If Measures(i).Points.ContainsKey("mix1") Then Channels = Measures(i).Points("mix1").Channels
            Dim Result As New EndResultData
            ' The Cts are filled before the data check, so a measure missing Orange still reports
            ' its Green and Yellow Cts and 0 for Orange.
            Result.AdditionalResults.Mixes.mix1.Channels.Green.Ct = CtOf(Channels, "Green")
            Result.AdditionalResults.Mixes.mix1.Channels.Yellow.Ct = CtOf(Channels, "Yellow")
            Result.AdditionalResults.Mixes.mix1.Channels.Orange.Ct = CtOf(Channels, "Orange")

            ' All three channels are required even when a rule reads only one, so a Kplus1 missing
            ' Yellow gets NoData.
            Dim HasData As Boolean = Channels IsNot Nothing AndAlso Channels.ContainsKey("Green") AndAlso Channels.ContainsKey("Orange") AndAlso Channels.ContainsKey("Yellow")
            Dim NoDataResult As TestResultData(Of Res1AvailableValues) = Verdict(NoData, True, Serie.NoDataErrorMessageEng, Serie.NoDataErrorMessageRus)
            If Res1Rule IsNot Nothing Then
                Result.Res1 = If(HasData, Res1Rule(Channels("Green"), Channels("Yellow")), NoDataResult)
            End If
            If Res2Rule IsNot Nothing Then
                ' Rules always return Res1AvailableValues. CType converts through the underlying
                ' integer, which keeps the meaning only while both enums list their members in the
                ' same order.
                Dim Res2 As TestResultData(Of Res1AvailableValues) = If(HasData, Res2Rule(Channels("Orange"), Channels("Yellow")), NoDataResult)
                Result.Res2 = New TestResultData(Of Res2AvailableValues) With {
                    .Result = CType(Res2.Result, Res2AvailableValues), .IsError = Res2.IsError,
                    .ErrorMessage1 = Res2.ErrorMessage1, .ErrorMessage2 = Res2.ErrorMessage2}
            End If
            Results(i) = Result
        Next
        Return Results
    End Function

    ' A Ct in range is Positive, one outside it Controversial; without a Ct the VKO decides.
    Private Function Sample(ByVal Serie As SerieData, ByVal Target As ChannelData, ByVal VKO As ChannelData, ByVal CtMin As Double, ByVal CtMax As Double) As TestResultData(Of Res1AvailableValues)
        If HasCt(Target) Then
            ' Both bounds are inclusive: with a range of 15 to 35, Ct 15 and Ct 35 are Positive,
            ' and 12 is Controversial.
            If Target.Ct >= CtMin AndAlso Target.Ct <= CtMax Then Return Verdict(Res1AvailableValues.Positive)
            ' Controversial is not flagged as an error, yet it carries the reorder comments.
            Return Verdict(Res1AvailableValues.Controversial, False, Serie.SampleReorderCommentEng, Serie.SampleReorderCommentRus)
        End If
        ' Without a target Ct, a passing VKO makes the sample Negative, and a failing one makes it
        ' Invalid.
        If VKOPassed(Serie, VKO) Then Return Verdict(Res1AvailableValues.Negative)
        Return Verdict(Res1AvailableValues.Invalid, True, Serie.SampleVKOCommentEng, Serie.SampleVKOCommentRus)
    End Function

    Private Function PositiveControl(ByVal Target As ChannelData, ByVal CtLimit As Double) As TestResultData(Of Res1AvailableValues)
        ' The limit is inclusive, and a missing Ct also fails. With a limit of 30, a Ct of 30 is
        ' Ok and 31 is Failure, with no message.
        If HasCt(Target) AndAlso Target.Ct <= CtLimit Then Return Verdict(Res1AvailableValues.Ok)
        Return Verdict(Res1AvailableValues.Failure, True)
    End Function

    ' The host gives a Ct of 0, Nothing or no key where the curve did not cross the threshold.
    Private Function HasCt(ByVal Channel As ChannelData) As Boolean
        ' A Ct of 0 or below counts as no Ct. The channel itself must exist, which Check ensures
        ' before calling any rule.
        Return Channel.Ct > 0
    End Function

    Private Function VKOPassed(ByVal Serie As SerieData, ByVal VKO As ChannelData) As Boolean
        ' With CtVKO 30, a Yellow of 30 passes, while 31 or 0 fails.
        Return HasCt(VKO) AndAlso VKO.Ct <= Serie.CtVKO
    End Function

    Private Function CtOf(ByVal Channels As Dictionary(Of String, ChannelData), ByVal Colour As String) As Double
        ' Returning 0 here matches HasCt's convention for no Ct.
        If Channels Is Nothing OrElse Not Channels.ContainsKey(Colour) Then Return 0
        Return Channels(Colour).Ct
    End Function

    Private Function Verdict(ByVal Result As Res1AvailableValues, Optional ByVal IsError As Boolean = False, Optional ByVal ErrorMessage1 As String = Nothing, Optional ByVal ErrorMessage2 As String = Nothing) As TestResultData(Of Res1AvailableValues)
        Return New TestResultData(Of Res1AvailableValues) With {.Result = Result, .IsError = IsError, .ErrorMessage1 = ErrorMessage1, .ErrorMessage2 = ErrorMessage2}
    End Function

    ' A control failed when one of its results is Failure or Contamination.
    Private Function Failed(ByVal Results As EndResultData()) As Boolean
        ' A control type absent from the run is not a failure, so a run without BKplus can still
        ' pass.
        If Results Is Nothing Then Return False
        For Each Result As EndResultData In Results
            ' Only Failure and Contamination count, and a test left Nothing is skipped.
            If Result.Res1 IsNot Nothing AndAlso (Result.Res1.Result = Res1AvailableValues.Failure OrElse Result.Res1.Result = Res1AvailableValues.Contamination) Then Return True
            If Result.Res2 IsNot Nothing AndAlso (Result.Res2.Result = Res2AvailableValues.Failure OrElse Result.Res2.Result = Res2AvailableValues.Contamination) Then Return True
        Next
        Return False
    End Function

End Class
