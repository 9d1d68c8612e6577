Imports CalculationLib

Partial Public Class Calculator
    Implements ICalculator

    ''' <summary>
    ''' This method converts the host's context into the plug-in's own types, passes them to
    ''' ExecuteCalculate, and converts the outcome back into a ResultContext. No verdict is computed
    ''' in this method itself. The source, processed and filtered sets are each rebuilt by separate
    ''' copies of the same rules. A change to how one set is read has to be repeated in the other
    ''' two, or ExecuteCalculate will receive three differently shaped inputs.
    ''' </summary>
    Public Function Calculate(ByVal context As CalculationLib.CalculationContext) As CalculationLib.ResultContext Implements CalculationLib.ICalculator.Calculate


        '***************************************
        'Вот здесь начинается перезагрузка данны
        '***************************************

        Dim Serie As New SerieData

        ' Each series value is copied only when the host supplies its key. An absent key leaves
        ' the SerieData field at its default, and ExecuteCalculate sees that default rather than
        ' an error. The text settings go through CType to String: Nothing stays Nothing, and any
        ' other value is turned into its string form.
        If context.SerieValues.ContainsKey("SampleVKOCommentEng") Then
            ' The keys are tested independently and in no set order. Each If writes its own
            ' SerieData field, and no assignment reads another field. Adding, removing or
            ' reordering these blocks therefore never changes a value copied by another block. A
            ' present key is looked up twice, once by ContainsKey and once by the indexer, so both
            ' spellings of a key must be edited together or the value is silently skipped.
            Serie.SampleVKOCommentEng = CType(context.SerieValues("SampleVKOCommentEng"), String)
        End If
        ' Same rule as above: this comment text is copied only when present, so a missing key
        ' leaves SerieData's default in place.
        If context.SerieValues.ContainsKey("SampleReorderCommentRus") Then
            ' The text is not trimmed or cleaned up in any way. Leading and trailing spaces or
            ' line breaks that the host stored under this key reach ExecuteCalculate exactly as
            ' they were supplied.
            Serie.SampleReorderCommentRus = CType(context.SerieValues("SampleReorderCommentRus"), String)
        End If
        ' The Russian and English texts of each comment are read under separate keys, so a host
        ' can supply one without the other. For example, a context with SampleVKOCommentEng but no
        ' SampleVKOCommentRus sets only the English field and leaves this one at the SerieData
        ' default.
        If context.SerieValues.ContainsKey("SampleVKOCommentRus") Then
            Serie.SampleVKOCommentRus = CType(context.SerieValues("SampleVKOCommentRus"), String)
        End If
        ' The English BminusVKO text is read here, and its Russian counterpart is read at the end
        ' of the text settings. The two blocks are not linked, so moving or deleting one has no
        ' effect on the other field.
        If context.SerieValues.ContainsKey("BminusVKOCommentEng") Then
            Serie.BminusVKOCommentEng = CType(context.SerieValues("BminusVKOCommentEng"), String)
        End If
        ' The error message texts are read like the comment texts. None of them is checked for
        ' Nothing or empty here, so whatever the host supplies is passed on unchanged.
        If context.SerieValues.ContainsKey("NoDataErrorMessageEng") Then
            ' The message is stored exactly as the host supplied it. This method never substitutes
            ' a fallback wording. Any default text for a missing key has to come from SerieData
            ' itself or be chosen inside ExecuteCalculate.
            Serie.NoDataErrorMessageEng = CType(context.SerieValues("NoDataErrorMessageEng"), String)
        End If
        If context.SerieValues.ContainsKey("NoDataErrorMessageRus") Then
            ' The Russian no-data message does not depend on the English one above. Either can be
            ' missing on its own, and only the missing one keeps its default.
            Serie.NoDataErrorMessageRus = CType(context.SerieValues("NoDataErrorMessageRus"), String)
        End If
        If context.SerieValues.ContainsKey("SampleReorderCommentEng") Then
            ' SampleReorderCommentEng is read after the Russian reorder comment and the VKO
            ' comments. Its position has no effect, because each block only assigns its own field.
            Serie.SampleReorderCommentEng = CType(context.SerieValues("SampleReorderCommentEng"), String)
        End If
        If context.SerieValues.ContainsKey("BminusVKOCommentRus") Then
            ' After this block the reads switch from String conversions to Double conversions. The
            ' exceptions are FailureNeg and FailurePos further down, which stay text.
            Serie.BminusVKOCommentRus = CType(context.SerieValues("BminusVKOCommentRus"), String)
        End If
        ' From here on, the numeric limits go through CType to Double. The VB runtime converts
        ' numbers and numeric text. Anything it cannot convert throws InvalidCastException, which
        ' leaves Calculate without returning a result. A key present with a Nothing value becomes
        ' 0 instead of being skipped.
        If context.SerieValues.ContainsKey("CtMin_Res2") Then
            ' The conversion goes through the Visual Basic runtime. Text is parsed according to
            ' the current culture's number format, and a Boolean True becomes -1. A value of 15
            ' stored as an Integer arrives as 15.0. No Try surrounds any read in this method, so
            ' one failed conversion ends the whole Calculate call before ExecuteCalculate runs.
            Serie.CtMin_Res2 = CType(context.SerieValues("CtMin_Res2"), Double)
        End If
        If context.SerieValues.ContainsKey("CtMax_Res1") Then
            ' Each limit is stored as given. This method does not compare CtMin_Res1 with
            ' CtMax_Res1 and does not reject negative values. A pair given as minimum 40 and
            ' maximum 15 therefore reaches ExecuteCalculate unchanged, and any range check has to
            ' happen there.
            Serie.CtMax_Res1 = CType(context.SerieValues("CtMax_Res1"), Double)
        End If
        ' FailureNeg and FailurePos are read as text, unlike the Ct limits around them. A numeric
        ' value stored under these keys is converted to its string form, not rejected.
        If context.SerieValues.ContainsKey("FailureNeg") Then
            ' FailureNeg is not parsed or validated here. Any interpretation of the text is left
            ' to ExecuteCalculate, which receives it as a plain String field of Serie.
            Serie.FailureNeg = CType(context.SerieValues("FailureNeg"), String)
        End If
        If context.SerieValues.ContainsKey("FailurePos") Then
            ' FailurePos is read independently of FailureNeg. One can be set while the other keeps
            ' its SerieData default, and nothing here requires both to be present.
            Serie.FailurePos = CType(context.SerieValues("FailurePos"), String)
        End If
        If context.SerieValues.ContainsKey("CtMin_Res1") Then
            ' CtMin_Res1 is read after CtMax_Res1 and after the two Failure texts. The order does
            ' no harm, because these are plain assignments to separate fields with no dependency
            ' between them.
            Serie.CtMin_Res1 = CType(context.SerieValues("CtMin_Res1"), Double)
        End If
        If context.SerieValues.ContainsKey("CtMax_Res2") Then
            ' With CtMax_Res2 read, all four Res1 and Res2 limits have been handled. A host that
            ' supplies only one limit of a pair gets that limit set and the other left at its
            ' default, and this method reports nothing about the gap.
            Serie.CtMax_Res2 = CType(context.SerieValues("CtMax_Res2"), Double)
        End If
        ' The positive-control Ct values follow the Double rule above. A missing key leaves the
        ' SerieData default, and a Nothing value gives 0.
        If context.SerieValues.ContainsKey("CtKplus_Res2") Then
            ' These positive-control values come from the series settings, not from the Kplus1 or
            ' Kplus2 measures read further down. A change to how those measures are read does not
            ' change these fields.
            Serie.CtKplus_Res2 = CType(context.SerieValues("CtKplus_Res2"), Double)
        End If
        If context.SerieValues.ContainsKey("CtKplus_Res1") Then
            ' CtKplus_Res1 and CtKplus_Res2 are separate keys with no link between them, so either
            ' can be absent while the other is copied.
            Serie.CtKplus_Res1 = CType(context.SerieValues("CtKplus_Res1"), Double)
        End If
        ' CtVKO and CtBKPlus are read under the same rules as the other Ct limits.
        If context.SerieValues.ContainsKey("CtVKO") Then
            ' CtVKO is a single value, not a pair split by Res1 and Res2 like the limits above it.
            Serie.CtVKO = CType(context.SerieValues("CtVKO"), Double)
        End If
        If context.SerieValues.ContainsKey("CtBKPlus") Then
            ' CtBKPlus is the last series setting. Serie is not changed again after this block;
            ' its next use is as the first argument to ExecuteCalculate.
            Serie.CtBKPlus = CType(context.SerieValues("CtBKPlus"), Double)
        End If

        ' This holds the source measurements. It is filled reagent by reagent and then sample by
        ' sample, and only for the keys and channels named below.
        Dim SourceMeasuredValues As New RunResultsData

        ' Kminus is read only when the key exists, its list is not Nothing and the list has at
        ' least one measure. The nested If keeps the Nothing and Count tests from running on a key
        ' that is absent.
        If context.SourceMeasuredValues.ReagentValues.ContainsKey("Kminus") Then
            ' AndAlso is required here rather than And. And evaluates both sides, so a Nothing
            ' list would have its Count read and throw NullReferenceException. With AndAlso, the
            ' Count test runs only after the Nothing test has passed.
            If Not context.SourceMeasuredValues.ReagentValues("Kminus") Is Nothing AndAlso context.SourceMeasuredValues.ReagentValues("Kminus").Count > 0 Then
                ' VB array declarations take the upper index, so Count - 1 gives exactly Count
                ' slots. For example, Count = 3 gives indexes 0 To 2, and cnt runs 0, 1, 2. The
                ' Count > 0 test keeps an empty host list from producing an array. An empty list,
                ' a Nothing list and a missing key all leave Kminus as RunResultsData set it up.
                SourceMeasuredValues.Reagents.Kminus = New MeasureData(context.SourceMeasuredValues.ReagentValues("Kminus").Count - 1) {}
                ' cnt is declared inside this If, so it exists only for Kminus. Each reagent block
                ' below declares its own cnt starting at 0, and no count carries over from one
                ' control type to the next.
                Dim cnt As Integer = 0
                ' cnt advances by hand next to For Each, so array order follows the host list's
                ' enumeration order. cnt cannot pass Count - 1, because the array was sized from
                ' the same list.
                For Each m As CalculationLib.MeasureContext In context.SourceMeasuredValues.ReagentValues("Kminus")
                    ' Each measure gets a new dictionary, so no two MeasureData objects built here
                    ' share a Points dictionary. It also means the single Add of "mix1" further
                    ' down never meets an existing key.
                    Dim Points As New Dictionary(Of String, PointData)
                    ' Only the mix1 point is read. Any other point on the measure is dropped and
                    ' never reaches ExecuteCalculate.
                    If m.Points.ContainsKey("mix1") Then
                        ' Channels is created only inside the mix1 branch. A measure without mix1
                        ' never builds one, and the PointData constructor is never reached for
                        ' that measure.
                        Dim Channels As New Dictionary(Of String, ChannelData)
                        ' Only Green, Orange and Yellow are copied, and any other channel on mix1
                        ' is ignored. A colour the measure lacks is absent from Channels, not
                        ' present with empty values. Code that indexes Channels by colour must
                        ' allow for a missing key.
                        If m.Points("mix1").Channels.ContainsKey("Green") Then
                            ' Each colour gets its own ChannelData, so values read for Green stay
                            ' apart from those read later for Orange and Yellow. Nothing written
                            ' in the following blocks can alter the Green entry.
                            Dim Channel As New ChannelData
                            ' Info is attached only when ChannelsInfo has both the mix1 entry and
                            ' this colour; otherwise the channel keeps ChannelData's default Info.
                            ' Both levels are checked, so a missing key at either level is skipped
                            ' instead of indexed.
                            If context.ChannelsInfo.ContainsKey("mix1") Then
                                If context.ChannelsInfo("mix1").ContainsKey("Green") Then
                                    ' ChannelsInfo is indexed only by mix and colour, not by
                                    ' reagent, measure or set. Every Green channel in every
                                    ' measure of all three sets therefore receives the entry
                                    ' stored for mix1 and Green.
                                    Channel.Info = context.ChannelsInfo("mix1")("Green")
                                End If
                            End If
                            ' Each value key is tested on its own, so a channel can carry a Ct
                            ' without a curve or a threshold, and each missing part keeps its own
                            ' default. For example, Values holding only "Ct" = 24.3 gives
                            ' Channel.Ct = 24.3 and leaves FluorescenceValues and Threashold
                            ' untouched.
                            If m.Points("mix1").Channels("Green").Values.ContainsKey("Ct") Then
                                ' A Ct present under the key but not convertible to Double throws
                                ' InvalidCastException. A Nothing Ct becomes 0, which differs from
                                ' a missing key, where Ct keeps its default.
                                Channel.Ct = CType(m.Points("mix1").Channels("Green").Values("Ct"), Double)
                            End If
                            ' The curve is read under its own test, so it may be present while Ct
                            ' is absent. Its length is not compared with anything here. An array
                            ' of any length, including zero, passes the cast and is stored.
                            If m.Points("mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                                ' This is a cast, not a conversion. The stored value must already
                                ' be a Double array or Nothing. Any other type throws
                                ' InvalidCastException, and Nothing leaves FluorescenceValues as
                                ' Nothing.
                                Channel.FluorescenceValues = CType(m.Points("mix1").Channels("Green").Values("FluorescenceValues"), Double())
                            End If
                            ' The key is spelled "Threashold" here and in every block below. A key
                            ' spelled differently is simply not found by ContainsKey. Changing the
                            ' spelling in one place only would silently skip the threshold there
                            ' and leave Channel.Threashold at its default, with no error.
                            If m.Points("mix1").Channels("Green").Values.ContainsKey("Threashold") Then
                                ' A threshold stored as text is parsed by the same VB runtime
                                ' conversion as the Ct above, so it follows the current culture's
                                ' number format. A threshold stored as a Double passes through
                                ' with its value unchanged.
                                Channel.Threashold = CType(m.Points("mix1").Channels("Green").Values("Threashold"), Double)
                            End If
                            ' The channel is added under the same colour name it was read from.
                            ' ChannelData lookups elsewhere depend on these exact keys.
                            Channels.Add("Green", Channel)
                        End If
                        ' Orange is read exactly like Green. Info, Ct, fluorescence and threshold
                        ' are each optional and fall back to ChannelData's defaults.
                        If m.Points("mix1").Channels.ContainsKey("Orange") Then
                            ' Orange starts from a fresh ChannelData. Any field not supplied for
                            ' Orange therefore stays at its default, rather than showing a value
                            ' read for Green.
                            Dim Channel As New ChannelData
                            If context.ChannelsInfo.ContainsKey("mix1") Then
                                If context.ChannelsInfo("mix1").ContainsKey("Orange") Then
                                    ' Orange takes its Info from the same mix1 table as Green. A
                                    ' table that holds Green but not Orange leaves this channel
                                    ' without Info, while Green still gets one.
                                    Channel.Info = context.ChannelsInfo("mix1")("Orange")
                                End If
                            End If
                            ' Orange Ct is read only from the measure's Orange channel. A Ct
                            ' present under Green does not fill a missing Orange Ct, so each
                            ' colour falls back to its default on its own.
                            If m.Points("mix1").Channels("Orange").Values.ContainsKey("Ct") Then
                                Channel.Ct = CType(m.Points("mix1").Channels("Orange").Values("Ct"), Double)
                            End If
                            ' The Orange curve is cast exactly like the Green one. Calculate has
                            ' no Try block, so a failed cast here ends the whole call, not just
                            ' this channel or this measure.
                            If m.Points("mix1").Channels("Orange").Values.ContainsKey("FluorescenceValues") Then
                                Channel.FluorescenceValues = CType(m.Points("mix1").Channels("Orange").Values("FluorescenceValues"), Double())
                            End If
                            If m.Points("mix1").Channels("Orange").Values.ContainsKey("Threashold") Then
                                ' Orange's threshold is read from Orange's own Values. The three
                                ' colours of one measure can therefore carry three different
                                ' thresholds.
                                Channel.Threashold = CType(m.Points("mix1").Channels("Orange").Values("Threashold"), Double)
                            End If
                            ' Orange is added only after its Info, Ct, curve and threshold have
                            ' all been read. An exception in any of those reads leaves Orange out
                            ' of Channels, and Calculate ends.
                            Channels.Add("Orange", Channel)
                        End If
                        ' Yellow is read exactly like Green and Orange.
                        If m.Points("mix1").Channels.ContainsKey("Yellow") Then
                            ' A colour the measure lacks is skipped, so Channels holds between
                            ' zero and three entries. A mix1 point whose channels are all other
                            ' colours still becomes a PointData, with an empty Channels
                            ' dictionary.
                            Dim Channel As New ChannelData
                            If context.ChannelsInfo.ContainsKey("mix1") Then
                                If context.ChannelsInfo("mix1").ContainsKey("Yellow") Then
                                    ' Yellow makes its own two-level Info check, like Green and
                                    ' Orange. A table missing only Yellow affects only this
                                    ' channel.
                                    Channel.Info = context.ChannelsInfo("mix1")("Yellow")
                                End If
                            End If
                            ' Yellow's Ct uses the same conversion as the other colours. A Ct
                            ' stored as Nothing becomes 0, and ExecuteCalculate cannot tell that 0
                            ' apart from a measured Ct of 0.
                            If m.Points("mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                                Channel.Ct = CType(m.Points("mix1").Channels("Yellow").Values("Ct"), Double)
                            End If
                            If m.Points("mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                                Channel.FluorescenceValues = CType(m.Points("mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                            End If
                            If m.Points("mix1").Channels("Yellow").Values.ContainsKey("Threashold") Then
                                Channel.Threashold = CType(m.Points("mix1").Channels("Yellow").Values("Threashold"), Double)
                            End If
                            ' Channels.Add would throw on a repeated key. Each colour is added at
                            ' most once to a dictionary created for this point, so none of the
                            ' three Adds can fail.
                            Channels.Add("Yellow", Channel)
                        End If
                        ' The mix name is stored on the point and also used as its dictionary key,
                        ' and both must stay "mix1". The point is built only after its channel
                        ' dictionary is complete.
                        Dim Point As New PointData(Channels)
                        ' MixName is set after the constructor runs. Whatever value PointData's
                        ' constructor gives it is replaced by "mix1" here.
                        Point.MixName = "mix1"
                        ' Points was empty until this line, so this is its only entry. Each
                        ' MeasureData built in this method holds either no point or exactly the
                        ' mix1 point.
                        Points.Add("mix1", Point)
                    End If
                    ' This slot is written even when the measure had no mix1 point, in which case
                    ' Points is empty. That keeps one entry per host measure, so index cnt here is
                    ' the same position as the control in the host's list.
                    SourceMeasuredValues.Reagents.Kminus(cnt) = New MeasureData(Points)
                    ' cnt advances once per host measure, whether or not mix1 was found. For a
                    ' list of three measures, slots 0, 1 and 2 are written and cnt ends at 3, one
                    ' past the array's upper bound, just as the loop runs out of items.
                    cnt += 1
                Next
            End If
        End If


        ' This block uses the same rules as Kminus, applied to Kplus1: only mix1, only Green,
        ' Orange and Yellow, one MeasureData per host measure. A missing key, a Nothing list or an
        ' empty list all leave Kplus1 unset here.
        If context.SourceMeasuredValues.ReagentValues.ContainsKey("Kplus1") Then
            ' Each control type is decided by its own key and list, independently of the others.
            ' If Kminus is present and Kplus1 is absent, only Kminus is filled.
            If Not context.SourceMeasuredValues.ReagentValues("Kplus1") Is Nothing AndAlso context.SourceMeasuredValues.ReagentValues("Kplus1").Count > 0 Then
                ' The array has Count slots, indexed 0 To Count - 1 as for Kminus.
                SourceMeasuredValues.Reagents.Kplus1 = New MeasureData(context.SourceMeasuredValues.ReagentValues("Kplus1").Count - 1) {}
                Dim cnt As Integer = 0
                ' Items are read in the host's enumeration order. Kplus1(0) is the first Kplus1
                ' measure the host lists, and Kplus1(Count - 1) is the last.
                For Each m As CalculationLib.MeasureContext In context.SourceMeasuredValues.ReagentValues("Kplus1")
                    Dim Points As New Dictionary(Of String, PointData)
                    ' Example: with two Kplus1 measures where only the second has mix1, Kplus1(0)
                    ' gets a MeasureData with an empty Points dictionary. Kplus1(1) gets one with
                    ' a single mix1 point holding whichever of the three colours that measure
                    ' carries.
                    If m.Points.ContainsKey("mix1") Then
                        Dim Channels As New Dictionary(Of String, ChannelData)
                        If m.Points("mix1").Channels.ContainsKey("Green") Then
                            Dim Channel As New ChannelData
                            If context.ChannelsInfo.ContainsKey("mix1") Then
                                If context.ChannelsInfo("mix1").ContainsKey("Green") Then
                                    ' The lookup uses only "mix1" and the colour, so the Green
                                    ' channel of Kplus1 gets the same Info entry as the Green
                                    ' channel of Kminus.
                                    Channel.Info = context.ChannelsInfo("mix1")("Green")
                                End If
                            End If
                            If m.Points("mix1").Channels("Green").Values.ContainsKey("Ct") Then
                                ' A Ct that arrives as numeric text is parsed here the same way as
                                ' the series limits. A Kplus1 Ct and a CtKplus setting given as
                                ' the same text therefore produce the same Double.
                                Channel.Ct = CType(m.Points("mix1").Channels("Green").Values("Ct"), Double)
                            End If
                            If m.Points("mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                                Channel.FluorescenceValues = CType(m.Points("mix1").Channels("Green").Values("FluorescenceValues"), Double())
                            End If
                            If m.Points("mix1").Channels("Green").Values.ContainsKey("Threashold") Then
                                Channel.Threashold = CType(m.Points("mix1").Channels("Green").Values("Threashold"), Double)
                            End If
                            ' Each Kplus1 measure gets its own Channels dictionary, so adding
                            ' Green here cannot collide with the Green of an earlier Kplus1
                            ' measure.
                            Channels.Add("Green", Channel)
                        End If
                        If m.Points("mix1").Channels.ContainsKey("Orange") Then
                            Dim Channel As New ChannelData
                            If context.ChannelsInfo.ContainsKey("mix1") Then
                                If context.ChannelsInfo("mix1").ContainsKey("Orange") Then
                                    Channel.Info = context.ChannelsInfo("mix1")("Orange")
                                End If
                            End If
                            If m.Points("mix1").Channels("Orange").Values.ContainsKey("Ct") Then
                                Channel.Ct = CType(m.Points("mix1").Channels("Orange").Values("Ct"), Double)
                            End If
                            If m.Points("mix1").Channels("Orange").Values.ContainsKey("FluorescenceValues") Then
                                Channel.FluorescenceValues = CType(m.Points("mix1").Channels("Orange").Values("FluorescenceValues"), Double())
                            End If
                            If m.Points("mix1").Channels("Orange").Values.ContainsKey("Threashold") Then
                                Channel.Threashold = CType(m.Points("mix1").Channels("Orange").Values("Threashold"), Double)
                            End If
                            ' Orange joins the dictionary only after all of its value reads have
                            ' succeeded. The Kplus1 dictionary never holds a half-read Orange
                            ' channel that ExecuteCalculate could see.
                            Channels.Add("Orange", Channel)
                        End If
                        If m.Points("mix1").Channels.ContainsKey("Yellow") Then
                            Dim Channel As New ChannelData
                            If context.ChannelsInfo.ContainsKey("mix1") Then
                                If context.ChannelsInfo("mix1").ContainsKey("Yellow") Then
                                    Channel.Info = context.ChannelsInfo("mix1")("Yellow")
                                End If
                            End If
                            If m.Points("mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                                Channel.Ct = CType(m.Points("mix1").Channels("Yellow").Values("Ct"), Double)
                            End If
                            If m.Points("mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                                Channel.FluorescenceValues = CType(m.Points("mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                            End If
                            If m.Points("mix1").Channels("Yellow").Values.ContainsKey("Threashold") Then
                                Channel.Threashold = CType(m.Points("mix1").Channels("Yellow").Values("Threashold"), Double)
                            End If
                            Channels.Add("Yellow", Channel)
                        End If
                        Dim Point As New PointData(Channels)
                        Point.MixName = "mix1"
                        Points.Add("mix1", Point)
                    End If
                    ' As for Kminus, a measure without mix1 still takes its slot, with an empty
                    ' Points dictionary.
                    SourceMeasuredValues.Reagents.Kplus1(cnt) = New MeasureData(Points)
                    ' After the loop, cnt equals the number of Kplus1 measures, which is also the
                    ' length of the Kplus1 array. It is not used again, because the next block
                    ' declares a fresh counter.
                    cnt += 1
                Next
            End If
        End If


        ' Kplus2 is read with the same rules as Kplus1.
        If context.SourceMeasuredValues.ReagentValues.ContainsKey("Kplus2") Then
            If Not context.SourceMeasuredValues.ReagentValues("Kplus2") Is Nothing AndAlso context.SourceMeasuredValues.ReagentValues("Kplus2").Count > 0 Then
                ' For a single Kplus2 measure, Count - 1 = 0 declares a one-slot array whose only
                ' index is 0.
                SourceMeasuredValues.Reagents.Kplus2 = New MeasureData(context.SourceMeasuredValues.ReagentValues("Kplus2").Count - 1) {}
                Dim cnt As Integer = 0
                ' This loop is the only place Kplus2 slots are written in the source set. Each
                ' slot is filled exactly once, in host order.
                For Each m As CalculationLib.MeasureContext In context.SourceMeasuredValues.ReagentValues("Kplus2")
                    Dim Points As New Dictionary(Of String, PointData)
                    If m.Points.ContainsKey("mix1") Then
                        Dim Channels As New Dictionary(Of String, ChannelData)
                        ' Green is checked first, but the three colour blocks do not depend on
                        ' each other. A Kplus2 point with only Yellow still gets its Yellow
                        ' channel.
                        If m.Points("mix1").Channels.ContainsKey("Green") Then
                            Dim Channel As New ChannelData
                            If context.ChannelsInfo.ContainsKey("mix1") Then
                                If context.ChannelsInfo("mix1").ContainsKey("Green") Then
                                    Channel.Info = context.ChannelsInfo("mix1")("Green")
                                End If
                            End If
                            If m.Points("mix1").Channels("Green").Values.ContainsKey("Ct") Then
                                Channel.Ct = CType(m.Points("mix1").Channels("Green").Values("Ct"), Double)
                            End If
                            If m.Points("mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                                ' The curve is taken per measure. No averaging or merging of
                                ' curves across Kplus2 measures happens here, so ExecuteCalculate
                                ' sees each measure's curve on its own.
                                Channel.FluorescenceValues = CType(m.Points("mix1").Channels("Green").Values("FluorescenceValues"), Double())
                            End If
                            If m.Points("mix1").Channels("Green").Values.ContainsKey("Threashold") Then
                                Channel.Threashold = CType(m.Points("mix1").Channels("Green").Values("Threashold"), Double)
                            End If
                            Channels.Add("Green", Channel)
                        End If
                        If m.Points("mix1").Channels.ContainsKey("Orange") Then
                            Dim Channel As New ChannelData
                            If context.ChannelsInfo.ContainsKey("mix1") Then
                                If context.ChannelsInfo("mix1").ContainsKey("Orange") Then
                                    Channel.Info = context.ChannelsInfo("mix1")("Orange")
                                End If
                            End If
                            If m.Points("mix1").Channels("Orange").Values.ContainsKey("Ct") Then
                                Channel.Ct = CType(m.Points("mix1").Channels("Orange").Values("Ct"), Double)
                            End If
                            If m.Points("mix1").Channels("Orange").Values.ContainsKey("FluorescenceValues") Then
                                Channel.FluorescenceValues = CType(m.Points("mix1").Channels("Orange").Values("FluorescenceValues"), Double())
                            End If
                            If m.Points("mix1").Channels("Orange").Values.ContainsKey("Threashold") Then
                                Channel.Threashold = CType(m.Points("mix1").Channels("Orange").Values("Threashold"), Double)
                            End If
                            Channels.Add("Orange", Channel)
                        End If
                        If m.Points("mix1").Channels.ContainsKey("Yellow") Then
                            Dim Channel As New ChannelData
                            If context.ChannelsInfo.ContainsKey("mix1") Then
                                If context.ChannelsInfo("mix1").ContainsKey("Yellow") Then
                                    Channel.Info = context.ChannelsInfo("mix1")("Yellow")
                                End If
                            End If
                            If m.Points("mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                                Channel.Ct = CType(m.Points("mix1").Channels("Yellow").Values("Ct"), Double)
                            End If
                            If m.Points("mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                                Channel.FluorescenceValues = CType(m.Points("mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                            End If
                            If m.Points("mix1").Channels("Yellow").Values.ContainsKey("Threashold") Then
                                Channel.Threashold = CType(m.Points("mix1").Channels("Yellow").Values("Threashold"), Double)
                            End If
                            ' Yellow is the last entry added to Channels before the point is
                            ' built. PointData receives the dictionary only after every colour
                            ' present has been read.
                            Channels.Add("Yellow", Channel)
                        End If
                        Dim Point As New PointData(Channels)
                        Point.MixName = "mix1"
                        ' The dictionary key and MixName use the same literal. Changing one
                        ' without the other would produce a point whose MixName does not match the
                        ' key it is stored under.
                        Points.Add("mix1", Point)
                    End If
                    ' Each host measure gets one slot, so the index matches the host position.
                    SourceMeasuredValues.Reagents.Kplus2(cnt) = New MeasureData(Points)
                    ' The increment comes after the assignment, so the first measure lands in slot
                    ' 0. With the increment moved above the assignment, slots would start at 1 and
                    ' the last measure would index one past the end of the array.
                    cnt += 1
                Next
            End If
        End If


        ' BKplus is read with the same rules as the other controls.
        If context.SourceMeasuredValues.ReagentValues.ContainsKey("BKplus") Then
            ' A BKplus entry that is present but holds Nothing is handled exactly like a missing
            ' key. Neither case raises an error, and BKplus keeps what RunResultsData gave it.
            If Not context.SourceMeasuredValues.ReagentValues("BKplus") Is Nothing AndAlso context.SourceMeasuredValues.ReagentValues("BKplus").Count > 0 Then
                ' For four BKplus measures, Count - 1 = 3 declares indexes 0 To 3, which is four
                ' slots.
                SourceMeasuredValues.Reagents.BKplus = New MeasureData(context.SourceMeasuredValues.ReagentValues("BKplus").Count - 1) {}
                Dim cnt As Integer = 0
                ' Each BKplus measure is visited once. The loop does not filter, sort or remove
                ' duplicates, so a measure the host lists twice appears twice in the array.
                For Each m As CalculationLib.MeasureContext In context.SourceMeasuredValues.ReagentValues("BKplus")
                    Dim Points As New Dictionary(Of String, PointData)
                    If m.Points.ContainsKey("mix1") Then
                        Dim Channels As New Dictionary(Of String, ChannelData)
                        If m.Points("mix1").Channels.ContainsKey("Green") Then
                            Dim Channel As New ChannelData
                            If context.ChannelsInfo.ContainsKey("mix1") Then
                                If context.ChannelsInfo("mix1").ContainsKey("Green") Then
                                    Channel.Info = context.ChannelsInfo("mix1")("Green")
                                End If
                            End If
                            If m.Points("mix1").Channels("Green").Values.ContainsKey("Ct") Then
                                Channel.Ct = CType(m.Points("mix1").Channels("Green").Values("Ct"), Double)
                            End If
                            If m.Points("mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                                Channel.FluorescenceValues = CType(m.Points("mix1").Channels("Green").Values("FluorescenceValues"), Double())
                            End If
                            If m.Points("mix1").Channels("Green").Values.ContainsKey("Threashold") Then
                                Channel.Threashold = CType(m.Points("mix1").Channels("Green").Values("Threashold"), Double)
                            End If
                            Channels.Add("Green", Channel)
                        End If
                        If m.Points("mix1").Channels.ContainsKey("Orange") Then
                            Dim Channel As New ChannelData
                            If context.ChannelsInfo.ContainsKey("mix1") Then
                                If context.ChannelsInfo("mix1").ContainsKey("Orange") Then
                                    Channel.Info = context.ChannelsInfo("mix1")("Orange")
                                End If
                            End If
                            If m.Points("mix1").Channels("Orange").Values.ContainsKey("Ct") Then
                                Channel.Ct = CType(m.Points("mix1").Channels("Orange").Values("Ct"), Double)
                            End If
                            If m.Points("mix1").Channels("Orange").Values.ContainsKey("FluorescenceValues") Then
                                Channel.FluorescenceValues = CType(m.Points("mix1").Channels("Orange").Values("FluorescenceValues"), Double())
                            End If
                            If m.Points("mix1").Channels("Orange").Values.ContainsKey("Threashold") Then
                                Channel.Threashold = CType(m.Points("mix1").Channels("Orange").Values("Threashold"), Double)
                            End If
                            Channels.Add("Orange", Channel)
                        End If
                        If m.Points("mix1").Channels.ContainsKey("Yellow") Then
                            Dim Channel As New ChannelData
                            If context.ChannelsInfo.ContainsKey("mix1") Then
                                If context.ChannelsInfo("mix1").ContainsKey("Yellow") Then
                                    Channel.Info = context.ChannelsInfo("mix1")("Yellow")
                                End If
                            End If
                            If m.Points("mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                                Channel.Ct = CType(m.Points("mix1").Channels("Yellow").Values("Ct"), Double)
                            End If
                            If m.Points("mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                                Channel.FluorescenceValues = CType(m.Points("mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                            End If
                            If m.Points("mix1").Channels("Yellow").Values.ContainsKey("Threashold") Then
                                Channel.Threashold = CType(m.Points("mix1").Channels("Yellow").Values("Threashold"), Double)
                            End If
                            Channels.Add("Yellow", Channel)
                        End If
                        Dim Point As New PointData(Channels)
                        Point.MixName = "mix1"
                        ' After this Add, the point can be reached only through Points, which is
                        ' handed to MeasureData on the next statement.
                        Points.Add("mix1", Point)
                    End If
                    ' Empty points still occupy a slot here, keeping positions aligned with the
                    ' host list.
                    SourceMeasuredValues.Reagents.BKplus(cnt) = New MeasureData(Points)
                    ' This cnt only indexes BKplus. The sample loop later uses cnt2, so the final
                    ' value here never affects sample positions.
                    cnt += 1
                Next
            End If
        End If


        ' OKO is read with the same rules. It is the last control type in the source set.
        If context.SourceMeasuredValues.ReagentValues.ContainsKey("OKO") Then
            ' OKO is the fifth and last reagent key tried. Any other key in ReagentValues is not
            ' read by this method at all.
            If Not context.SourceMeasuredValues.ReagentValues("OKO") Is Nothing AndAlso context.SourceMeasuredValues.ReagentValues("OKO").Count > 0 Then
                ' As with the other controls, an array is created only when the list has at least
                ' one measure. An OKO array that this method hands to ExecuteCalculate is
                ' therefore never zero-length.
                SourceMeasuredValues.Reagents.OKO = New MeasureData(context.SourceMeasuredValues.ReagentValues("OKO").Count - 1) {}
                Dim cnt As Integer = 0
                ' The loop variable m is scoped to this For Each, so the m in each reagent block
                ' is a separate variable with no value carried between blocks.
                For Each m As CalculationLib.MeasureContext In context.SourceMeasuredValues.ReagentValues("OKO")
                    Dim Points As New Dictionary(Of String, PointData)
                    If m.Points.ContainsKey("mix1") Then
                        Dim Channels As New Dictionary(Of String, ChannelData)
                        If m.Points("mix1").Channels.ContainsKey("Green") Then
                            Dim Channel As New ChannelData
                            If context.ChannelsInfo.ContainsKey("mix1") Then
                                If context.ChannelsInfo("mix1").ContainsKey("Green") Then
                                    Channel.Info = context.ChannelsInfo("mix1")("Green")
                                End If
                            End If
                            If m.Points("mix1").Channels("Green").Values.ContainsKey("Ct") Then
                                Channel.Ct = CType(m.Points("mix1").Channels("Green").Values("Ct"), Double)
                            End If
                            If m.Points("mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                                Channel.FluorescenceValues = CType(m.Points("mix1").Channels("Green").Values("FluorescenceValues"), Double())
                            End If
                            If m.Points("mix1").Channels("Green").Values.ContainsKey("Threashold") Then
                                Channel.Threashold = CType(m.Points("mix1").Channels("Green").Values("Threashold"), Double)
                            End If
                            Channels.Add("Green", Channel)
                        End If
                        If m.Points("mix1").Channels.ContainsKey("Orange") Then
                            Dim Channel As New ChannelData
                            If context.ChannelsInfo.ContainsKey("mix1") Then
                                If context.ChannelsInfo("mix1").ContainsKey("Orange") Then
                                    Channel.Info = context.ChannelsInfo("mix1")("Orange")
                                End If
                            End If
                            If m.Points("mix1").Channels("Orange").Values.ContainsKey("Ct") Then
                                Channel.Ct = CType(m.Points("mix1").Channels("Orange").Values("Ct"), Double)
                            End If
                            If m.Points("mix1").Channels("Orange").Values.ContainsKey("FluorescenceValues") Then
                                Channel.FluorescenceValues = CType(m.Points("mix1").Channels("Orange").Values("FluorescenceValues"), Double())
                            End If
                            If m.Points("mix1").Channels("Orange").Values.ContainsKey("Threashold") Then
                                Channel.Threashold = CType(m.Points("mix1").Channels("Orange").Values("Threashold"), Double)
                            End If
                            Channels.Add("Orange", Channel)
                        End If
                        If m.Points("mix1").Channels.ContainsKey("Yellow") Then
                            Dim Channel As New ChannelData
                            If context.ChannelsInfo.ContainsKey("mix1") Then
                                If context.ChannelsInfo("mix1").ContainsKey("Yellow") Then
                                    Channel.Info = context.ChannelsInfo("mix1")("Yellow")
                                End If
                            End If
                            If m.Points("mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                                Channel.Ct = CType(m.Points("mix1").Channels("Yellow").Values("Ct"), Double)
                            End If
                            If m.Points("mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                                Channel.FluorescenceValues = CType(m.Points("mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                            End If
                            If m.Points("mix1").Channels("Yellow").Values.ContainsKey("Threashold") Then
                                Channel.Threashold = CType(m.Points("mix1").Channels("Yellow").Values("Threashold"), Double)
                            End If
                            Channels.Add("Yellow", Channel)
                        End If
                        Dim Point As New PointData(Channels)
                        Point.MixName = "mix1"
                        Points.Add("mix1", Point)
                    End If
                    ' Each host OKO measure takes one slot in host order.
                    SourceMeasuredValues.Reagents.OKO(cnt) = New MeasureData(Points)
                    ' When this loop ends, every reagent array that exists in the source set is
                    ' fully filled. The sample section that follows reads nothing from them.
                    cnt += 1
                Next
            End If
        End If
        ' Unlike the reagent lists, Samples is used with no ContainsKey or Nothing check, so the
        ' host must always supply it. An empty list is allowed. An upper bound of Count - 1 = -1
        ' declares a zero-length array, and the loop below then does not run.
        SourceMeasuredValues.Samples = New SampleMeasureData(context.SourceMeasuredValues.Samples.Count - 1) {}
        ' cnt2 is declared in the body of Calculate rather than inside an If, so it stays in scope
        ' after the loop. It serves only as the sample index.
        Dim cnt2 As Integer = 0
        ' Samples are read with the same point and channel rules as the controls. In addition,
        ' Age, Sex and Biomaterial are carried over for each sample.
        For Each s As CalculationLib.MeasureContext In context.SourceMeasuredValues.Samples
            ' A fresh dictionary per sample keeps each SampleMeasureData's points separate, as it
            ' does for the controls.
            Dim Points As New Dictionary(Of String, PointData)
            ' As with the controls, only mix1 is read. A sample without it keeps an empty Points
            ' dictionary.
            If s.Points.ContainsKey("mix1") Then
                ' The sample channel blocks match the control ones but index s instead of m. A
                ' change to how a channel is read must be made in both shapes and in all three
                ' sets.
                Dim Channels As New Dictionary(Of String, ChannelData)
                If s.Points("mix1").Channels.ContainsKey("Green") Then
                    Dim Channel As New ChannelData
                    If context.ChannelsInfo.ContainsKey("mix1") Then
                        If context.ChannelsInfo("mix1").ContainsKey("Green") Then
                            ' Samples take Info from the same mix1 table as the controls. A sample
                            ' channel and a control channel of the same colour therefore carry the
                            ' same Info entry.
                            Channel.Info = context.ChannelsInfo("mix1")("Green")
                        End If
                    End If
                    If s.Points("mix1").Channels("Green").Values.ContainsKey("Ct") Then
                        ' For example, a Green Ct stored as the Double 31.7 is copied as 31.7. A
                        ' Ct stored as text that cannot be parsed throws, and Calculate stops
                        ' before any later sample is read.
                        Channel.Ct = CType(s.Points("mix1").Channels("Green").Values("Ct"), Double)
                    End If
                    If s.Points("mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                        Channel.FluorescenceValues = CType(s.Points("mix1").Channels("Green").Values("FluorescenceValues"), Double())
                    End If
                    If s.Points("mix1").Channels("Green").Values.ContainsKey("Threashold") Then
                        Channel.Threashold = CType(s.Points("mix1").Channels("Green").Values("Threashold"), Double)
                    End If
                    Channels.Add("Green", Channel)
                End If
                If s.Points("mix1").Channels.ContainsKey("Orange") Then
                    Dim Channel As New ChannelData
                    If context.ChannelsInfo.ContainsKey("mix1") Then
                        If context.ChannelsInfo("mix1").ContainsKey("Orange") Then
                            Channel.Info = context.ChannelsInfo("mix1")("Orange")
                        End If
                    End If
                    If s.Points("mix1").Channels("Orange").Values.ContainsKey("Ct") Then
                        Channel.Ct = CType(s.Points("mix1").Channels("Orange").Values("Ct"), Double)
                    End If
                    If s.Points("mix1").Channels("Orange").Values.ContainsKey("FluorescenceValues") Then
                        Channel.FluorescenceValues = CType(s.Points("mix1").Channels("Orange").Values("FluorescenceValues"), Double())
                    End If
                    If s.Points("mix1").Channels("Orange").Values.ContainsKey("Threashold") Then
                        Channel.Threashold = CType(s.Points("mix1").Channels("Orange").Values("Threashold"), Double)
                    End If
                    Channels.Add("Orange", Channel)
                End If
                If s.Points("mix1").Channels.ContainsKey("Yellow") Then
                    Dim Channel As New ChannelData
                    If context.ChannelsInfo.ContainsKey("mix1") Then
                        If context.ChannelsInfo("mix1").ContainsKey("Yellow") Then
                            Channel.Info = context.ChannelsInfo("mix1")("Yellow")
                        End If
                    End If
                    If s.Points("mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                        Channel.Ct = CType(s.Points("mix1").Channels("Yellow").Values("Ct"), Double)
                    End If
                    If s.Points("mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                        Channel.FluorescenceValues = CType(s.Points("mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                    End If
                    If s.Points("mix1").Channels("Yellow").Values.ContainsKey("Threashold") Then
                        Channel.Threashold = CType(s.Points("mix1").Channels("Yellow").Values("Threashold"), Double)
                    End If
                    Channels.Add("Yellow", Channel)
                End If
                Dim Point As New PointData(Channels)
                ' The sample point again gets the literal "mix1" as its MixName. This matches the
                ' key used both in the host's Points and in the dictionary built here.
                Point.MixName = "mix1"
                Points.Add("mix1", Point)
            End If
            ' The sample is stored even when it had no mix1 point, so index cnt2 stays equal to
            ' the sample's position in the host list. Skipping empty samples would shift every
            ' later sample against the host's order.
            SourceMeasuredValues.Samples(cnt2) = New SampleMeasureData(Points)
            ' Age and Sex are copied without change or validation. Any range check is left to
            ' ExecuteCalculate.
            SourceMeasuredValues.Samples(cnt2).Age = s.Age
            SourceMeasuredValues.Samples(cnt2).Sex = s.Sex
            ' Biomaterial arrives as text and is compared against eight fixed names. Any other
            ' text, including Nothing, matches no branch and leaves Biomaterial at the default
            ' SampleMeasureData gives it. No error is reported for an unknown name.
            If s.Biomaterial = "NotDetermined" Then
                ' The tests run top to bottom and stop at the first match. The eight names are
                ' distinct, so at most one branch can apply, and their order has no effect on the
                ' result.
                SourceMeasuredValues.Samples(cnt2).Biomaterial = E_Biomaterials.NotDetermined
            ElseIf s.Biomaterial = "Tissue" Then
                ' For example, s.Biomaterial = "Tissue" fails the first test and matches here,
                ' setting E_Biomaterials.Tissue. No later branch is tested after that.
                SourceMeasuredValues.Samples(cnt2).Biomaterial = E_Biomaterials.Tissue
            ElseIf s.Biomaterial = "Smear" Then
                SourceMeasuredValues.Samples(cnt2).Biomaterial = E_Biomaterials.Smear
            ElseIf s.Biomaterial = "Sputum" Then
                SourceMeasuredValues.Samples(cnt2).Biomaterial = E_Biomaterials.Sputum
            ElseIf s.Biomaterial = "Lavage" Then
                SourceMeasuredValues.Samples(cnt2).Biomaterial = E_Biomaterials.Lavage
            ElseIf s.Biomaterial = "Alveolarwash" Then
                ' The text must match the full name as written, such as "Alveolarwash" as one
                ' word. A spelling with a space or a hyphen matches nothing and leaves the default
                ' in place.
                SourceMeasuredValues.Samples(cnt2).Biomaterial = E_Biomaterials.Alveolarwash
            ElseIf s.Biomaterial = "Aspirate" Then
                SourceMeasuredValues.Samples(cnt2).Biomaterial = E_Biomaterials.Aspirate
            ElseIf s.Biomaterial = "Other" Then
                ' "Other" is the last name tested. Unlike a Case Else, it catches only the literal
                ' text "Other", not every unknown value.
                SourceMeasuredValues.Samples(cnt2).Biomaterial = E_Biomaterials.Other
            End If
            ' cnt2 ends equal to the number of samples, which is the length of the array above.
            cnt2 += 1
        Next




        ' The processed set is rebuilt with the same rules as the source set, and cnt3 plays the
        ' role of cnt2. Each array's length comes from its own host list. The three sample arrays
        ' therefore have equal lengths only if the host's three lists do.
        Dim ProcessedMeasuredValues As New RunResultsData

        ' Processed Kminus follows the same presence, Nothing and Count rules as the source
        ' Kminus.
        If context.ProcessedMeasuredValues.ReagentValues.ContainsKey("Kminus") Then
            ' The processed Kminus list is checked independently of the source list. The processed
            ' set can hold Kminus measures while the source set holds none, and the reverse is
            ' also possible.
            If Not context.ProcessedMeasuredValues.ReagentValues("Kminus") Is Nothing AndAlso context.ProcessedMeasuredValues.ReagentValues("Kminus").Count > 0 Then
                ' The array has Count slots, indexed 0 To Count - 1.
                ProcessedMeasuredValues.Reagents.Kminus = New MeasureData(context.ProcessedMeasuredValues.ReagentValues("Kminus").Count - 1) {}
                ' This cnt belongs to the processed Kminus block. The source counter with the same
                ' name went out of scope when its If ended, so the two never interact.
                Dim cnt As Integer = 0
                ' This loop reads context.ProcessedMeasuredValues. That prefix is the only
                ' difference from the source block, so a copied block that kept the old prefix
                ' would silently load the source data into this set.
                For Each m As CalculationLib.MeasureContext In context.ProcessedMeasuredValues.ReagentValues("Kminus")
                    Dim Points As New Dictionary(Of String, PointData)
                    ' A processed measure without mix1 yields an empty MeasureData here, even if
                    ' the source measure at the same position had mix1. The two sets are built
                    ' from their own host lists and are never compared.
                    If m.Points.ContainsKey("mix1") Then
                        Dim Channels As New Dictionary(Of String, ChannelData)
                        If m.Points("mix1").Channels.ContainsKey("Green") Then
                            Dim Channel As New ChannelData
                            If context.ChannelsInfo.ContainsKey("mix1") Then
                                If context.ChannelsInfo("mix1").ContainsKey("Green") Then
                                    Channel.Info = context.ChannelsInfo("mix1")("Green")
                                End If
                            End If
                            If m.Points("mix1").Channels("Green").Values.ContainsKey("Ct") Then
                                Channel.Ct = CType(m.Points("mix1").Channels("Green").Values("Ct"), Double)
                            End If
                            If m.Points("mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                                Channel.FluorescenceValues = CType(m.Points("mix1").Channels("Green").Values("FluorescenceValues"), Double())
                            End If
                            If m.Points("mix1").Channels("Green").Values.ContainsKey("Threashold") Then
                                Channel.Threashold = CType(m.Points("mix1").Channels("Green").Values("Threashold"), Double)
                            End If
                            Channels.Add("Green", Channel)
                        End If
                        If m.Points("mix1").Channels.ContainsKey("Orange") Then
                            Dim Channel As New ChannelData
                            If context.ChannelsInfo.ContainsKey("mix1") Then
                                If context.ChannelsInfo("mix1").ContainsKey("Orange") Then
                                    Channel.Info = context.ChannelsInfo("mix1")("Orange")
                                End If
                            End If
                            If m.Points("mix1").Channels("Orange").Values.ContainsKey("Ct") Then
                                Channel.Ct = CType(m.Points("mix1").Channels("Orange").Values("Ct"), Double)
                            End If
                            If m.Points("mix1").Channels("Orange").Values.ContainsKey("FluorescenceValues") Then
                                Channel.FluorescenceValues = CType(m.Points("mix1").Channels("Orange").Values("FluorescenceValues"), Double())
                            End If
                            If m.Points("mix1").Channels("Orange").Values.ContainsKey("Threashold") Then
                                Channel.Threashold = CType(m.Points("mix1").Channels("Orange").Values("Threashold"), Double)
                            End If
                            Channels.Add("Orange", Channel)
                        End If
                        If m.Points("mix1").Channels.ContainsKey("Yellow") Then
                            Dim Channel As New ChannelData
                            If context.ChannelsInfo.ContainsKey("mix1") Then
                                If context.ChannelsInfo("mix1").ContainsKey("Yellow") Then
                                    Channel.Info = context.ChannelsInfo("mix1")("Yellow")
                                End If
                            End If
                            If m.Points("mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                                Channel.Ct = CType(m.Points("mix1").Channels("Yellow").Values("Ct"), Double)
                            End If
                            If m.Points("mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                                Channel.FluorescenceValues = CType(m.Points("mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                            End If
                            If m.Points("mix1").Channels("Yellow").Values.ContainsKey("Threashold") Then
                                Channel.Threashold = CType(m.Points("mix1").Channels("Yellow").Values("Threashold"), Double)
                            End If
                            Channels.Add("Yellow", Channel)
                        End If
                        Dim Point As New PointData(Channels)
                        Point.MixName = "mix1"
                        Points.Add("mix1", Point)
                    End If
                    ' Every processed measure takes one slot, with or without mix1.
                    ProcessedMeasuredValues.Reagents.Kminus(cnt) = New MeasureData(Points)
                    ' For example, a processed Kminus list of 2 measures writes slots 0 and 1, and
                    ' the array length stays 2 whatever the length of the source Kminus list.
                    cnt += 1
                Next
            End If
        End If


        ' Processed Kplus1 is read with the same rules.
        If context.ProcessedMeasuredValues.ReagentValues.ContainsKey("Kplus1") Then
            ' Processed Kplus1 has its own presence test. A key that is missing here but present
            ' in the source set leaves only the processed Kplus1 unset.
            If Not context.ProcessedMeasuredValues.ReagentValues("Kplus1") Is Nothing AndAlso context.ProcessedMeasuredValues.ReagentValues("Kplus1").Count > 0 Then
                ' For example, five processed Kplus1 measures give an array with indexes 0 To 4.
                ProcessedMeasuredValues.Reagents.Kplus1 = New MeasureData(context.ProcessedMeasuredValues.ReagentValues("Kplus1").Count - 1) {}
                Dim cnt As Integer = 0
                For Each m As CalculationLib.MeasureContext In context.ProcessedMeasuredValues.ReagentValues("Kplus1")
                    Dim Points As New Dictionary(Of String, PointData)
                    If m.Points.ContainsKey("mix1") Then
                        Dim Channels As New Dictionary(Of String, ChannelData)
                        If m.Points("mix1").Channels.ContainsKey("Green") Then
                            Dim Channel As New ChannelData
                            If context.ChannelsInfo.ContainsKey("mix1") Then
                                If context.ChannelsInfo("mix1").ContainsKey("Green") Then
                                    Channel.Info = context.ChannelsInfo("mix1")("Green")
                                End If
                            End If
                            If m.Points("mix1").Channels("Green").Values.ContainsKey("Ct") Then
                                Channel.Ct = CType(m.Points("mix1").Channels("Green").Values("Ct"), Double)
                            End If
                            If m.Points("mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                                Channel.FluorescenceValues = CType(m.Points("mix1").Channels("Green").Values("FluorescenceValues"), Double())
                            End If
                            If m.Points("mix1").Channels("Green").Values.ContainsKey("Threashold") Then
                                Channel.Threashold = CType(m.Points("mix1").Channels("Green").Values("Threashold"), Double)
                            End If
                            Channels.Add("Green", Channel)
                        End If
                        If m.Points("mix1").Channels.ContainsKey("Orange") Then
                            Dim Channel As New ChannelData
                            If context.ChannelsInfo.ContainsKey("mix1") Then
                                If context.ChannelsInfo("mix1").ContainsKey("Orange") Then
                                    Channel.Info = context.ChannelsInfo("mix1")("Orange")
                                End If
                            End If
                            If m.Points("mix1").Channels("Orange").Values.ContainsKey("Ct") Then
                                Channel.Ct = CType(m.Points("mix1").Channels("Orange").Values("Ct"), Double)
                            End If
                            If m.Points("mix1").Channels("Orange").Values.ContainsKey("FluorescenceValues") Then
                                Channel.FluorescenceValues = CType(m.Points("mix1").Channels("Orange").Values("FluorescenceValues"), Double())
                            End If
                            If m.Points("mix1").Channels("Orange").Values.ContainsKey("Threashold") Then
                                Channel.Threashold = CType(m.Points("mix1").Channels("Orange").Values("Threashold"), Double)
                            End If
                            Channels.Add("Orange", Channel)
                        End If
                        If m.Points("mix1").Channels.ContainsKey("Yellow") Then
                            Dim Channel As New ChannelData
                            If context.ChannelsInfo.ContainsKey("mix1") Then
                                If context.ChannelsInfo("mix1").ContainsKey("Yellow") Then
                                    Channel.Info = context.ChannelsInfo("mix1")("Yellow")
                                End If
                            End If
                            If m.Points("mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                                Channel.Ct = CType(m.Points("mix1").Channels("Yellow").Values("Ct"), Double)
                            End If
                            If m.Points("mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                                Channel.FluorescenceValues = CType(m.Points("mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                            End If
                            If m.Points("mix1").Channels("Yellow").Values.ContainsKey("Threashold") Then
                                Channel.Threashold = CType(m.Points("mix1").Channels("Yellow").Values("Threashold"), Double)
                            End If
                            Channels.Add("Yellow", Channel)
                        End If
                        Dim Point As New PointData(Channels)
                        Point.MixName = "mix1"
                        Points.Add("mix1", Point)
                    End If
                    ' Slot cnt in the processed Kplus1 array matches the position in the processed
                    ' host list, not the position in the source list.
                    ProcessedMeasuredValues.Reagents.Kplus1(cnt) = New MeasureData(Points)
                    cnt += 1
                Next
            End If
        End If


        ' Processed Kplus2 is read with the same rules.
        If context.ProcessedMeasuredValues.ReagentValues.ContainsKey("Kplus2") Then
            If Not context.ProcessedMeasuredValues.ReagentValues("Kplus2") Is Nothing AndAlso context.ProcessedMeasuredValues.ReagentValues("Kplus2").Count > 0 Then
                ProcessedMeasuredValues.Reagents.Kplus2 = New MeasureData(context.ProcessedMeasuredValues.ReagentValues("Kplus2").Count - 1) {}
                Dim cnt As Integer = 0
                For Each m As CalculationLib.MeasureContext In context.ProcessedMeasuredValues.ReagentValues("Kplus2")
                    Dim Points As New Dictionary(Of String, PointData)
                    If m.Points.ContainsKey("mix1") Then
                        Dim Channels As New Dictionary(Of String, ChannelData)
                        If m.Points("mix1").Channels.ContainsKey("Green") Then
                            Dim Channel As New ChannelData
                            If context.ChannelsInfo.ContainsKey("mix1") Then
                                If context.ChannelsInfo("mix1").ContainsKey("Green") Then
                                    Channel.Info = context.ChannelsInfo("mix1")("Green")
                                End If
                            End If
                            If m.Points("mix1").Channels("Green").Values.ContainsKey("Ct") Then
                                Channel.Ct = CType(m.Points("mix1").Channels("Green").Values("Ct"), Double)
                            End If
                            If m.Points("mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                                Channel.FluorescenceValues = CType(m.Points("mix1").Channels("Green").Values("FluorescenceValues"), Double())
                            End If
                            If m.Points("mix1").Channels("Green").Values.ContainsKey("Threashold") Then
                                Channel.Threashold = CType(m.Points("mix1").Channels("Green").Values("Threashold"), Double)
                            End If
                            Channels.Add("Green", Channel)
                        End If
                        If m.Points("mix1").Channels.ContainsKey("Orange") Then
                            Dim Channel As New ChannelData
                            If context.ChannelsInfo.ContainsKey("mix1") Then
                                If context.ChannelsInfo("mix1").ContainsKey("Orange") Then
                                    Channel.Info = context.ChannelsInfo("mix1")("Orange")
                                End If
                            End If
                            If m.Points("mix1").Channels("Orange").Values.ContainsKey("Ct") Then
                                Channel.Ct = CType(m.Points("mix1").Channels("Orange").Values("Ct"), Double)
                            End If
                            If m.Points("mix1").Channels("Orange").Values.ContainsKey("FluorescenceValues") Then
                                Channel.FluorescenceValues = CType(m.Points("mix1").Channels("Orange").Values("FluorescenceValues"), Double())
                            End If
                            If m.Points("mix1").Channels("Orange").Values.ContainsKey("Threashold") Then
                                Channel.Threashold = CType(m.Points("mix1").Channels("Orange").Values("Threashold"), Double)
                            End If
                            Channels.Add("Orange", Channel)
                        End If
                        If m.Points("mix1").Channels.ContainsKey("Yellow") Then
                            Dim Channel As New ChannelData
                            If context.ChannelsInfo.ContainsKey("mix1") Then
                                If context.ChannelsInfo("mix1").ContainsKey("Yellow") Then
                                    Channel.Info = context.ChannelsInfo("mix1")("Yellow")
                                End If
                            End If
                            If m.Points("mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                                Channel.Ct = CType(m.Points("mix1").Channels("Yellow").Values("Ct"), Double)
                            End If
                            If m.Points("mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                                Channel.FluorescenceValues = CType(m.Points("mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                            End If
                            If m.Points("mix1").Channels("Yellow").Values.ContainsKey("Threashold") Then
                                Channel.Threashold = CType(m.Points("mix1").Channels("Yellow").Values("Threashold"), Double)
                            End If
                            Channels.Add("Yellow", Channel)
                        End If
                        Dim Point As New PointData(Channels)
                        Point.MixName = "mix1"
                        Points.Add("mix1", Point)
                    End If
                    ProcessedMeasuredValues.Reagents.Kplus2(cnt) = New MeasureData(Points)
                    cnt += 1
                Next
            End If
        End If


        ' Processed BKplus is read with the same rules.
        If context.ProcessedMeasuredValues.ReagentValues.ContainsKey("BKplus") Then
            If Not context.ProcessedMeasuredValues.ReagentValues("BKplus") Is Nothing AndAlso context.ProcessedMeasuredValues.ReagentValues("BKplus").Count > 0 Then
                ProcessedMeasuredValues.Reagents.BKplus = New MeasureData(context.ProcessedMeasuredValues.ReagentValues("BKplus").Count - 1) {}
                Dim cnt As Integer = 0
                For Each m As CalculationLib.MeasureContext In context.ProcessedMeasuredValues.ReagentValues("BKplus")
                    Dim Points As New Dictionary(Of String, PointData)
                    If m.Points.ContainsKey("mix1") Then
                        Dim Channels As New Dictionary(Of String, ChannelData)
                        If m.Points("mix1").Channels.ContainsKey("Green") Then
                            Dim Channel As New ChannelData
                            If context.ChannelsInfo.ContainsKey("mix1") Then
                                If context.ChannelsInfo("mix1").ContainsKey("Green") Then
                                    Channel.Info = context.ChannelsInfo("mix1")("Green")
                                End If
                            End If
                            If m.Points("mix1").Channels("Green").Values.ContainsKey("Ct") Then
                                Channel.Ct = CType(m.Points("mix1").Channels("Green").Values("Ct"), Double)
                            End If
                            If m.Points("mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                                Channel.FluorescenceValues = CType(m.Points("mix1").Channels("Green").Values("FluorescenceValues"), Double())
                            End If
                            If m.Points("mix1").Channels("Green").Values.ContainsKey("Threashold") Then
                                Channel.Threashold = CType(m.Points("mix1").Channels("Green").Values("Threashold"), Double)
                            End If
                            Channels.Add("Green", Channel)
                        End If
                        If m.Points("mix1").Channels.ContainsKey("Orange") Then
                            Dim Channel As New ChannelData
                            If context.ChannelsInfo.ContainsKey("mix1") Then
                                If context.ChannelsInfo("mix1").ContainsKey("Orange") Then
                                    Channel.Info = context.ChannelsInfo("mix1")("Orange")
                                End If
                            End If
                            If m.Points("mix1").Channels("Orange").Values.ContainsKey("Ct") Then
                                Channel.Ct = CType(m.Points("mix1").Channels("Orange").Values("Ct"), Double)
                            End If
                            If m.Points("mix1").Channels("Orange").Values.ContainsKey("FluorescenceValues") Then
                                Channel.FluorescenceValues = CType(m.Points("mix1").Channels("Orange").Values("FluorescenceValues"), Double())
                            End If
                            If m.Points("mix1").Channels("Orange").Values.ContainsKey("Threashold") Then
                                Channel.Threashold = CType(m.Points("mix1").Channels("Orange").Values("Threashold"), Double)
                            End If
                            Channels.Add("Orange", Channel)
                        End If
                        If m.Points("mix1").Channels.ContainsKey("Yellow") Then
                            Dim Channel As New ChannelData
                            If context.ChannelsInfo.ContainsKey("mix1") Then
                                If context.ChannelsInfo("mix1").ContainsKey("Yellow") Then
                                    Channel.Info = context.ChannelsInfo("mix1")("Yellow")
                                End If
                            End If
                            If m.Points("mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                                Channel.Ct = CType(m.Points("mix1").Channels("Yellow").Values("Ct"), Double)
                            End If
                            If m.Points("mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                                Channel.FluorescenceValues = CType(m.Points("mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                            End If
                            If m.Points("mix1").Channels("Yellow").Values.ContainsKey("Threashold") Then
                                Channel.Threashold = CType(m.Points("mix1").Channels("Yellow").Values("Threashold"), Double)
                            End If
                            Channels.Add("Yellow", Channel)
                        End If
                        Dim Point As New PointData(Channels)
                        Point.MixName = "mix1"
                        Points.Add("mix1", Point)
                    End If
                    ProcessedMeasuredValues.Reagents.BKplus(cnt) = New MeasureData(Points)
                    cnt += 1
                Next
            End If
        End If


        ' Processed OKO is read with the same rules.
        If context.ProcessedMeasuredValues.ReagentValues.ContainsKey("OKO") Then
            If Not context.ProcessedMeasuredValues.ReagentValues("OKO") Is Nothing AndAlso context.ProcessedMeasuredValues.ReagentValues("OKO").Count > 0 Then
                ProcessedMeasuredValues.Reagents.OKO = New MeasureData(context.ProcessedMeasuredValues.ReagentValues("OKO").Count - 1) {}
                Dim cnt As Integer = 0
                For Each m As CalculationLib.MeasureContext In context.ProcessedMeasuredValues.ReagentValues("OKO")
                    Dim Points As New Dictionary(Of String, PointData)
                    If m.Points.ContainsKey("mix1") Then
                        Dim Channels As New Dictionary(Of String, ChannelData)
                        If m.Points("mix1").Channels.ContainsKey("Green") Then
                            Dim Channel As New ChannelData
                            If context.ChannelsInfo.ContainsKey("mix1") Then
                                If context.ChannelsInfo("mix1").ContainsKey("Green") Then
                                    Channel.Info = context.ChannelsInfo("mix1")("Green")
                                End If
                            End If
                            If m.Points("mix1").Channels("Green").Values.ContainsKey("Ct") Then
                                Channel.Ct = CType(m.Points("mix1").Channels("Green").Values("Ct"), Double)
                            End If
                            If m.Points("mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                                Channel.FluorescenceValues = CType(m.Points("mix1").Channels("Green").Values("FluorescenceValues"), Double())
                            End If
                            If m.Points("mix1").Channels("Green").Values.ContainsKey("Threashold") Then
                                Channel.Threashold = CType(m.Points("mix1").Channels("Green").Values("Threashold"), Double)
                            End If
                            Channels.Add("Green", Channel)
                        End If
                        If m.Points("mix1").Channels.ContainsKey("Orange") Then
                            Dim Channel As New ChannelData
                            If context.ChannelsInfo.ContainsKey("mix1") Then
                                If context.ChannelsInfo("mix1").ContainsKey("Orange") Then
                                    Channel.Info = context.ChannelsInfo("mix1")("Orange")
                                End If
                            End If
                            If m.Points("mix1").Channels("Orange").Values.ContainsKey("Ct") Then
                                Channel.Ct = CType(m.Points("mix1").Channels("Orange").Values("Ct"), Double)
                            End If
                            If m.Points("mix1").Channels("Orange").Values.ContainsKey("FluorescenceValues") Then
                                Channel.FluorescenceValues = CType(m.Points("mix1").Channels("Orange").Values("FluorescenceValues"), Double())
                            End If
                            If m.Points("mix1").Channels("Orange").Values.ContainsKey("Threashold") Then
                                Channel.Threashold = CType(m.Points("mix1").Channels("Orange").Values("Threashold"), Double)
                            End If
                            Channels.Add("Orange", Channel)
                        End If
                        If m.Points("mix1").Channels.ContainsKey("Yellow") Then
                            Dim Channel As New ChannelData
                            If context.ChannelsInfo.ContainsKey("mix1") Then
                                If context.ChannelsInfo("mix1").ContainsKey("Yellow") Then
                                    Channel.Info = context.ChannelsInfo("mix1")("Yellow")
                                End If
                            End If
                            If m.Points("mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                                Channel.Ct = CType(m.Points("mix1").Channels("Yellow").Values("Ct"), Double)
                            End If
                            If m.Points("mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                                Channel.FluorescenceValues = CType(m.Points("mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                            End If
                            If m.Points("mix1").Channels("Yellow").Values.ContainsKey("Threashold") Then
                                Channel.Threashold = CType(m.Points("mix1").Channels("Yellow").Values("Threashold"), Double)
                            End If
                            Channels.Add("Yellow", Channel)
                        End If
                        Dim Point As New PointData(Channels)
                        Point.MixName = "mix1"
                        Points.Add("mix1", Point)
                    End If
                    ' Each processed OKO measure gets one slot. No measure is matched to or merged
                    ' with its source counterpart here.
                    ProcessedMeasuredValues.Reagents.OKO(cnt) = New MeasureData(Points)
                    cnt += 1
                Next
            End If
        End If
        ' As with the source samples, this list must not be Nothing, and an empty list gives a
        ' zero-length array.
        ProcessedMeasuredValues.Samples = New SampleMeasureData(context.ProcessedMeasuredValues.Samples.Count - 1) {}
        ' cnt3 starts at 0 on its own, separate from cnt2. Processed sample positions therefore
        ' restart from 0 and follow the processed list.
        Dim cnt3 As Integer = 0
        ' For example, three processed samples give ProcessedMeasuredValues.Samples a length of 3,
        ' even if the source set held five. Nothing here aligns processed samples with source
        ' samples.
        For Each s As CalculationLib.MeasureContext In context.ProcessedMeasuredValues.Samples
            Dim Points As New Dictionary(Of String, PointData)
            If s.Points.ContainsKey("mix1") Then
                Dim Channels As New Dictionary(Of String, ChannelData)
                If s.Points("mix1").Channels.ContainsKey("Green") Then
                    Dim Channel As New ChannelData
                    If context.ChannelsInfo.ContainsKey("mix1") Then
                        If context.ChannelsInfo("mix1").ContainsKey("Green") Then
                            Channel.Info = context.ChannelsInfo("mix1")("Green")
                        End If
                    End If
                    If s.Points("mix1").Channels("Green").Values.ContainsKey("Ct") Then
                        Channel.Ct = CType(s.Points("mix1").Channels("Green").Values("Ct"), Double)
                    End If
                    If s.Points("mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                        Channel.FluorescenceValues = CType(s.Points("mix1").Channels("Green").Values("FluorescenceValues"), Double())
                    End If
                    If s.Points("mix1").Channels("Green").Values.ContainsKey("Threashold") Then
                        Channel.Threashold = CType(s.Points("mix1").Channels("Green").Values("Threashold"), Double)
                    End If
                    Channels.Add("Green", Channel)
                End If
                If s.Points("mix1").Channels.ContainsKey("Orange") Then
                    Dim Channel As New ChannelData
                    If context.ChannelsInfo.ContainsKey("mix1") Then
                        If context.ChannelsInfo("mix1").ContainsKey("Orange") Then
                            Channel.Info = context.ChannelsInfo("mix1")("Orange")
                        End If
                    End If
                    If s.Points("mix1").Channels("Orange").Values.ContainsKey("Ct") Then
                        Channel.Ct = CType(s.Points("mix1").Channels("Orange").Values("Ct"), Double)
                    End If
                    If s.Points("mix1").Channels("Orange").Values.ContainsKey("FluorescenceValues") Then
                        Channel.FluorescenceValues = CType(s.Points("mix1").Channels("Orange").Values("FluorescenceValues"), Double())
                    End If
                    If s.Points("mix1").Channels("Orange").Values.ContainsKey("Threashold") Then
                        Channel.Threashold = CType(s.Points("mix1").Channels("Orange").Values("Threashold"), Double)
                    End If
                    Channels.Add("Orange", Channel)
                End If
                If s.Points("mix1").Channels.ContainsKey("Yellow") Then
                    Dim Channel As New ChannelData
                    If context.ChannelsInfo.ContainsKey("mix1") Then
                        If context.ChannelsInfo("mix1").ContainsKey("Yellow") Then
                            Channel.Info = context.ChannelsInfo("mix1")("Yellow")
                        End If
                    End If
                    If s.Points("mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                        Channel.Ct = CType(s.Points("mix1").Channels("Yellow").Values("Ct"), Double)
                    End If
                    If s.Points("mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                        Channel.FluorescenceValues = CType(s.Points("mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                    End If
                    If s.Points("mix1").Channels("Yellow").Values.ContainsKey("Threashold") Then
                        Channel.Threashold = CType(s.Points("mix1").Channels("Yellow").Values("Threashold"), Double)
                    End If
                    Channels.Add("Yellow", Channel)
                End If
                Dim Point As New PointData(Channels)
                Point.MixName = "mix1"
                Points.Add("mix1", Point)
            End If
            ' Each processed sample keeps its host position, even without mix1.
            ProcessedMeasuredValues.Samples(cnt3) = New SampleMeasureData(Points)
            ' Age and Sex are taken from the processed sample itself, not from the source sample
            ' at the same index. A value the host sets only on source samples does not reach this
            ' set.
            ProcessedMeasuredValues.Samples(cnt3).Age = s.Age
            ProcessedMeasuredValues.Samples(cnt3).Sex = s.Sex
            ' Unknown Biomaterial text leaves the default here too, as in the source set.
            If s.Biomaterial = "NotDetermined" Then
                ProcessedMeasuredValues.Samples(cnt3).Biomaterial = E_Biomaterials.NotDetermined
            ElseIf s.Biomaterial = "Tissue" Then
                ProcessedMeasuredValues.Samples(cnt3).Biomaterial = E_Biomaterials.Tissue
            ElseIf s.Biomaterial = "Smear" Then
                ProcessedMeasuredValues.Samples(cnt3).Biomaterial = E_Biomaterials.Smear
            ElseIf s.Biomaterial = "Sputum" Then
                ProcessedMeasuredValues.Samples(cnt3).Biomaterial = E_Biomaterials.Sputum
            ElseIf s.Biomaterial = "Lavage" Then
                ProcessedMeasuredValues.Samples(cnt3).Biomaterial = E_Biomaterials.Lavage
            ElseIf s.Biomaterial = "Alveolarwash" Then
                ProcessedMeasuredValues.Samples(cnt3).Biomaterial = E_Biomaterials.Alveolarwash
            ElseIf s.Biomaterial = "Aspirate" Then
                ProcessedMeasuredValues.Samples(cnt3).Biomaterial = E_Biomaterials.Aspirate
            ElseIf s.Biomaterial = "Other" Then
                ProcessedMeasuredValues.Samples(cnt3).Biomaterial = E_Biomaterials.Other
            End If
            ' cnt3 finishes equal to the processed sample count, which is the length of
            ' ProcessedMeasuredValues.Samples.
            cnt3 += 1
        Next




        ' The filtered set is the third copy of the same reading rules, with cnt4 as its sample
        ' index. It is passed to ExecuteCalculate alongside the other two.
        Dim FilteredMeasuredValues As New RunResultsData

        ' Filtered Kminus is read only when the key exists, its list is not Nothing and the list
        ' is not empty.
        If context.FilteredMeasuredValues.ReagentValues.ContainsKey("Kminus") Then
            ' The filtered controls are read even if the processed set had none. The three sets
            ' are filled one after another with no dependency between them.
            If Not context.FilteredMeasuredValues.ReagentValues("Kminus") Is Nothing AndAlso context.FilteredMeasuredValues.ReagentValues("Kminus").Count > 0 Then
                ' The array has Count slots, indexed 0 To Count - 1.
                FilteredMeasuredValues.Reagents.Kminus = New MeasureData(context.FilteredMeasuredValues.ReagentValues("Kminus").Count - 1) {}
                Dim cnt As Integer = 0
                ' This loop reads context.FilteredMeasuredValues. As in the processed set, that
                ' prefix is the only difference from the source block.
                For Each m As CalculationLib.MeasureContext In context.FilteredMeasuredValues.ReagentValues("Kminus")
                    Dim Points As New Dictionary(Of String, PointData)
                    If m.Points.ContainsKey("mix1") Then
                        Dim Channels As New Dictionary(Of String, ChannelData)
                        If m.Points("mix1").Channels.ContainsKey("Green") Then
                            Dim Channel As New ChannelData
                            If context.ChannelsInfo.ContainsKey("mix1") Then
                                If context.ChannelsInfo("mix1").ContainsKey("Green") Then
                                    Channel.Info = context.ChannelsInfo("mix1")("Green")
                                End If
                            End If
                            If m.Points("mix1").Channels("Green").Values.ContainsKey("Ct") Then
                                Channel.Ct = CType(m.Points("mix1").Channels("Green").Values("Ct"), Double)
                            End If
                            If m.Points("mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                                Channel.FluorescenceValues = CType(m.Points("mix1").Channels("Green").Values("FluorescenceValues"), Double())
                            End If
                            If m.Points("mix1").Channels("Green").Values.ContainsKey("Threashold") Then
                                Channel.Threashold = CType(m.Points("mix1").Channels("Green").Values("Threashold"), Double)
                            End If
                            Channels.Add("Green", Channel)
                        End If
                        If m.Points("mix1").Channels.ContainsKey("Orange") Then
                            Dim Channel As New ChannelData
                            If context.ChannelsInfo.ContainsKey("mix1") Then
                                If context.ChannelsInfo("mix1").ContainsKey("Orange") Then
                                    Channel.Info = context.ChannelsInfo("mix1")("Orange")
                                End If
                            End If
                            If m.Points("mix1").Channels("Orange").Values.ContainsKey("Ct") Then
                                Channel.Ct = CType(m.Points("mix1").Channels("Orange").Values("Ct"), Double)
                            End If
                            If m.Points("mix1").Channels("Orange").Values.ContainsKey("FluorescenceValues") Then
                                Channel.FluorescenceValues = CType(m.Points("mix1").Channels("Orange").Values("FluorescenceValues"), Double())
                            End If
                            If m.Points("mix1").Channels("Orange").Values.ContainsKey("Threashold") Then
                                Channel.Threashold = CType(m.Points("mix1").Channels("Orange").Values("Threashold"), Double)
                            End If
                            Channels.Add("Orange", Channel)
                        End If
                        If m.Points("mix1").Channels.ContainsKey("Yellow") Then
                            Dim Channel As New ChannelData
                            If context.ChannelsInfo.ContainsKey("mix1") Then
                                If context.ChannelsInfo("mix1").ContainsKey("Yellow") Then
                                    Channel.Info = context.ChannelsInfo("mix1")("Yellow")
                                End If
                            End If
                            If m.Points("mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                                Channel.Ct = CType(m.Points("mix1").Channels("Yellow").Values("Ct"), Double)
                            End If
                            If m.Points("mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                                Channel.FluorescenceValues = CType(m.Points("mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                            End If
                            If m.Points("mix1").Channels("Yellow").Values.ContainsKey("Threashold") Then
                                Channel.Threashold = CType(m.Points("mix1").Channels("Yellow").Values("Threashold"), Double)
                            End If
                            Channels.Add("Yellow", Channel)
                        End If
                        Dim Point As New PointData(Channels)
                        Point.MixName = "mix1"
                        Points.Add("mix1", Point)
                    End If
                    ' Measures without mix1 still fill their slot here, so positions stay aligned.
                    FilteredMeasuredValues.Reagents.Kminus(cnt) = New MeasureData(Points)
                    cnt += 1
                Next
            End If
        End If


        ' Filtered Kplus1 is read with the same rules.
        If context.FilteredMeasuredValues.ReagentValues.ContainsKey("Kplus1") Then
            If Not context.FilteredMeasuredValues.ReagentValues("Kplus1") Is Nothing AndAlso context.FilteredMeasuredValues.ReagentValues("Kplus1").Count > 0 Then
                FilteredMeasuredValues.Reagents.Kplus1 = New MeasureData(context.FilteredMeasuredValues.ReagentValues("Kplus1").Count - 1) {}
                Dim cnt As Integer = 0
                For Each m As CalculationLib.MeasureContext In context.FilteredMeasuredValues.ReagentValues("Kplus1")
                    Dim Points As New Dictionary(Of String, PointData)
                    If m.Points.ContainsKey("mix1") Then
                        Dim Channels As New Dictionary(Of String, ChannelData)
                        If m.Points("mix1").Channels.ContainsKey("Green") Then
                            Dim Channel As New ChannelData
                            If context.ChannelsInfo.ContainsKey("mix1") Then
                                If context.ChannelsInfo("mix1").ContainsKey("Green") Then
                                    Channel.Info = context.ChannelsInfo("mix1")("Green")
                                End If
                            End If
                            If m.Points("mix1").Channels("Green").Values.ContainsKey("Ct") Then
                                Channel.Ct = CType(m.Points("mix1").Channels("Green").Values("Ct"), Double)
                            End If
                            If m.Points("mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                                Channel.FluorescenceValues = CType(m.Points("mix1").Channels("Green").Values("FluorescenceValues"), Double())
                            End If
                            If m.Points("mix1").Channels("Green").Values.ContainsKey("Threashold") Then
                                Channel.Threashold = CType(m.Points("mix1").Channels("Green").Values("Threashold"), Double)
                            End If
                            Channels.Add("Green", Channel)
                        End If
                        If m.Points("mix1").Channels.ContainsKey("Orange") Then
                            Dim Channel As New ChannelData
                            If context.ChannelsInfo.ContainsKey("mix1") Then
                                If context.ChannelsInfo("mix1").ContainsKey("Orange") Then
                                    Channel.Info = context.ChannelsInfo("mix1")("Orange")
                                End If
                            End If
                            If m.Points("mix1").Channels("Orange").Values.ContainsKey("Ct") Then
                                Channel.Ct = CType(m.Points("mix1").Channels("Orange").Values("Ct"), Double)
                            End If
                            If m.Points("mix1").Channels("Orange").Values.ContainsKey("FluorescenceValues") Then
                                Channel.FluorescenceValues = CType(m.Points("mix1").Channels("Orange").Values("FluorescenceValues"), Double())
                            End If
                            If m.Points("mix1").Channels("Orange").Values.ContainsKey("Threashold") Then
                                Channel.Threashold = CType(m.Points("mix1").Channels("Orange").Values("Threashold"), Double)
                            End If
                            Channels.Add("Orange", Channel)
                        End If
                        If m.Points("mix1").Channels.ContainsKey("Yellow") Then
                            Dim Channel As New ChannelData
                            If context.ChannelsInfo.ContainsKey("mix1") Then
                                If context.ChannelsInfo("mix1").ContainsKey("Yellow") Then
                                    Channel.Info = context.ChannelsInfo("mix1")("Yellow")
                                End If
                            End If
                            If m.Points("mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                                Channel.Ct = CType(m.Points("mix1").Channels("Yellow").Values("Ct"), Double)
                            End If
                            If m.Points("mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                                Channel.FluorescenceValues = CType(m.Points("mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                            End If
                            If m.Points("mix1").Channels("Yellow").Values.ContainsKey("Threashold") Then
                                Channel.Threashold = CType(m.Points("mix1").Channels("Yellow").Values("Threashold"), Double)
                            End If
                            Channels.Add("Yellow", Channel)
                        End If
                        Dim Point As New PointData(Channels)
                        Point.MixName = "mix1"
                        Points.Add("mix1", Point)
                    End If
                    FilteredMeasuredValues.Reagents.Kplus1(cnt) = New MeasureData(Points)
                    cnt += 1
                Next
            End If
        End If


        ' Filtered Kplus2 is read with the same rules.
        If context.FilteredMeasuredValues.ReagentValues.ContainsKey("Kplus2") Then
            If Not context.FilteredMeasuredValues.ReagentValues("Kplus2") Is Nothing AndAlso context.FilteredMeasuredValues.ReagentValues("Kplus2").Count > 0 Then
                FilteredMeasuredValues.Reagents.Kplus2 = New MeasureData(context.FilteredMeasuredValues.ReagentValues("Kplus2").Count - 1) {}
                Dim cnt As Integer = 0
                For Each m As CalculationLib.MeasureContext In context.FilteredMeasuredValues.ReagentValues("Kplus2")
                    Dim Points As New Dictionary(Of String, PointData)
                    If m.Points.ContainsKey("mix1") Then
                        Dim Channels As New Dictionary(Of String, ChannelData)
                        If m.Points("mix1").Channels.ContainsKey("Green") Then
                            Dim Channel As New ChannelData
                            If context.ChannelsInfo.ContainsKey("mix1") Then
                                If context.ChannelsInfo("mix1").ContainsKey("Green") Then
                                    Channel.Info = context.ChannelsInfo("mix1")("Green")
                                End If
                            End If
                            If m.Points("mix1").Channels("Green").Values.ContainsKey("Ct") Then
                                Channel.Ct = CType(m.Points("mix1").Channels("Green").Values("Ct"), Double)
                            End If
                            If m.Points("mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                                Channel.FluorescenceValues = CType(m.Points("mix1").Channels("Green").Values("FluorescenceValues"), Double())
                            End If
                            If m.Points("mix1").Channels("Green").Values.ContainsKey("Threashold") Then
                                Channel.Threashold = CType(m.Points("mix1").Channels("Green").Values("Threashold"), Double)
                            End If
                            Channels.Add("Green", Channel)
                        End If
                        If m.Points("mix1").Channels.ContainsKey("Orange") Then
                            Dim Channel As New ChannelData
                            If context.ChannelsInfo.ContainsKey("mix1") Then
                                If context.ChannelsInfo("mix1").ContainsKey("Orange") Then
                                    Channel.Info = context.ChannelsInfo("mix1")("Orange")
                                End If
                            End If
                            If m.Points("mix1").Channels("Orange").Values.ContainsKey("Ct") Then
                                Channel.Ct = CType(m.Points("mix1").Channels("Orange").Values("Ct"), Double)
                            End If
                            If m.Points("mix1").Channels("Orange").Values.ContainsKey("FluorescenceValues") Then
                                Channel.FluorescenceValues = CType(m.Points("mix1").Channels("Orange").Values("FluorescenceValues"), Double())
                            End If
                            If m.Points("mix1").Channels("Orange").Values.ContainsKey("Threashold") Then
                                Channel.Threashold = CType(m.Points("mix1").Channels("Orange").Values("Threashold"), Double)
                            End If
                            Channels.Add("Orange", Channel)
                        End If
                        If m.Points("mix1").Channels.ContainsKey("Yellow") Then
                            Dim Channel As New ChannelData
                            If context.ChannelsInfo.ContainsKey("mix1") Then
                                If context.ChannelsInfo("mix1").ContainsKey("Yellow") Then
                                    Channel.Info = context.ChannelsInfo("mix1")("Yellow")
                                End If
                            End If
                            If m.Points("mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                                Channel.Ct = CType(m.Points("mix1").Channels("Yellow").Values("Ct"), Double)
                            End If
                            If m.Points("mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                                Channel.FluorescenceValues = CType(m.Points("mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                            End If
                            If m.Points("mix1").Channels("Yellow").Values.ContainsKey("Threashold") Then
                                Channel.Threashold = CType(m.Points("mix1").Channels("Yellow").Values("Threashold"), Double)
                            End If
                            Channels.Add("Yellow", Channel)
                        End If
                        Dim Point As New PointData(Channels)
                        Point.MixName = "mix1"
                        Points.Add("mix1", Point)
                    End If
                    ' For example, three filtered Kplus2 measures fill slots 0, 1 and 2, and cnt
                    ' reaches 3 when the loop ends.
                    FilteredMeasuredValues.Reagents.Kplus2(cnt) = New MeasureData(Points)
                    cnt += 1
                Next
            End If
        End If


        ' Filtered BKplus is read with the same rules.
        If context.FilteredMeasuredValues.ReagentValues.ContainsKey("BKplus") Then
            If Not context.FilteredMeasuredValues.ReagentValues("BKplus") Is Nothing AndAlso context.FilteredMeasuredValues.ReagentValues("BKplus").Count > 0 Then
                FilteredMeasuredValues.Reagents.BKplus = New MeasureData(context.FilteredMeasuredValues.ReagentValues("BKplus").Count - 1) {}
                Dim cnt As Integer = 0
                For Each m As CalculationLib.MeasureContext In context.FilteredMeasuredValues.ReagentValues("BKplus")
                    Dim Points As New Dictionary(Of String, PointData)
                    If m.Points.ContainsKey("mix1") Then
                        Dim Channels As New Dictionary(Of String, ChannelData)
                        If m.Points("mix1").Channels.ContainsKey("Green") Then
                            Dim Channel As New ChannelData
                            If context.ChannelsInfo.ContainsKey("mix1") Then
                                If context.ChannelsInfo("mix1").ContainsKey("Green") Then
                                    Channel.Info = context.ChannelsInfo("mix1")("Green")
                                End If
                            End If
                            If m.Points("mix1").Channels("Green").Values.ContainsKey("Ct") Then
                                Channel.Ct = CType(m.Points("mix1").Channels("Green").Values("Ct"), Double)
                            End If
                            If m.Points("mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                                Channel.FluorescenceValues = CType(m.Points("mix1").Channels("Green").Values("FluorescenceValues"), Double())
                            End If
                            If m.Points("mix1").Channels("Green").Values.ContainsKey("Threashold") Then
                                Channel.Threashold = CType(m.Points("mix1").Channels("Green").Values("Threashold"), Double)
                            End If
                            Channels.Add("Green", Channel)
                        End If
                        If m.Points("mix1").Channels.ContainsKey("Orange") Then
                            Dim Channel As New ChannelData
                            If context.ChannelsInfo.ContainsKey("mix1") Then
                                If context.ChannelsInfo("mix1").ContainsKey("Orange") Then
                                    Channel.Info = context.ChannelsInfo("mix1")("Orange")
                                End If
                            End If
                            If m.Points("mix1").Channels("Orange").Values.ContainsKey("Ct") Then
                                Channel.Ct = CType(m.Points("mix1").Channels("Orange").Values("Ct"), Double)
                            End If
                            If m.Points("mix1").Channels("Orange").Values.ContainsKey("FluorescenceValues") Then
                                Channel.FluorescenceValues = CType(m.Points("mix1").Channels("Orange").Values("FluorescenceValues"), Double())
                            End If
                            If m.Points("mix1").Channels("Orange").Values.ContainsKey("Threashold") Then
                                Channel.Threashold = CType(m.Points("mix1").Channels("Orange").Values("Threashold"), Double)
                            End If
                            Channels.Add("Orange", Channel)
                        End If
                        If m.Points("mix1").Channels.ContainsKey("Yellow") Then
                            Dim Channel As New ChannelData
                            If context.ChannelsInfo.ContainsKey("mix1") Then
                                If context.ChannelsInfo("mix1").ContainsKey("Yellow") Then
                                    Channel.Info = context.ChannelsInfo("mix1")("Yellow")
                                End If
                            End If
                            If m.Points("mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                                Channel.Ct = CType(m.Points("mix1").Channels("Yellow").Values("Ct"), Double)
                            End If
                            If m.Points("mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                                Channel.FluorescenceValues = CType(m.Points("mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                            End If
                            If m.Points("mix1").Channels("Yellow").Values.ContainsKey("Threashold") Then
                                Channel.Threashold = CType(m.Points("mix1").Channels("Yellow").Values("Threashold"), Double)
                            End If
                            Channels.Add("Yellow", Channel)
                        End If
                        Dim Point As New PointData(Channels)
                        Point.MixName = "mix1"
                        Points.Add("mix1", Point)
                    End If
                    FilteredMeasuredValues.Reagents.BKplus(cnt) = New MeasureData(Points)
                    cnt += 1
                Next
            End If
        End If


        ' Filtered OKO is read with the same rules.
        If context.FilteredMeasuredValues.ReagentValues.ContainsKey("OKO") Then
            If Not context.FilteredMeasuredValues.ReagentValues("OKO") Is Nothing AndAlso context.FilteredMeasuredValues.ReagentValues("OKO").Count > 0 Then
                FilteredMeasuredValues.Reagents.OKO = New MeasureData(context.FilteredMeasuredValues.ReagentValues("OKO").Count - 1) {}
                Dim cnt As Integer = 0
                For Each m As CalculationLib.MeasureContext In context.FilteredMeasuredValues.ReagentValues("OKO")
                    Dim Points As New Dictionary(Of String, PointData)
                    If m.Points.ContainsKey("mix1") Then
                        Dim Channels As New Dictionary(Of String, ChannelData)
                        If m.Points("mix1").Channels.ContainsKey("Green") Then
                            Dim Channel As New ChannelData
                            If context.ChannelsInfo.ContainsKey("mix1") Then
                                If context.ChannelsInfo("mix1").ContainsKey("Green") Then
                                    Channel.Info = context.ChannelsInfo("mix1")("Green")
                                End If
                            End If
                            If m.Points("mix1").Channels("Green").Values.ContainsKey("Ct") Then
                                Channel.Ct = CType(m.Points("mix1").Channels("Green").Values("Ct"), Double)
                            End If
                            If m.Points("mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                                Channel.FluorescenceValues = CType(m.Points("mix1").Channels("Green").Values("FluorescenceValues"), Double())
                            End If
                            If m.Points("mix1").Channels("Green").Values.ContainsKey("Threashold") Then
                                Channel.Threashold = CType(m.Points("mix1").Channels("Green").Values("Threashold"), Double)
                            End If
                            Channels.Add("Green", Channel)
                        End If
                        If m.Points("mix1").Channels.ContainsKey("Orange") Then
                            Dim Channel As New ChannelData
                            If context.ChannelsInfo.ContainsKey("mix1") Then
                                If context.ChannelsInfo("mix1").ContainsKey("Orange") Then
                                    Channel.Info = context.ChannelsInfo("mix1")("Orange")
                                End If
                            End If
                            If m.Points("mix1").Channels("Orange").Values.ContainsKey("Ct") Then
                                Channel.Ct = CType(m.Points("mix1").Channels("Orange").Values("Ct"), Double)
                            End If
                            If m.Points("mix1").Channels("Orange").Values.ContainsKey("FluorescenceValues") Then
                                Channel.FluorescenceValues = CType(m.Points("mix1").Channels("Orange").Values("FluorescenceValues"), Double())
                            End If
                            If m.Points("mix1").Channels("Orange").Values.ContainsKey("Threashold") Then
                                Channel.Threashold = CType(m.Points("mix1").Channels("Orange").Values("Threashold"), Double)
                            End If
                            Channels.Add("Orange", Channel)
                        End If
                        If m.Points("mix1").Channels.ContainsKey("Yellow") Then
                            Dim Channel As New ChannelData
                            If context.ChannelsInfo.ContainsKey("mix1") Then
                                If context.ChannelsInfo("mix1").ContainsKey("Yellow") Then
                                    Channel.Info = context.ChannelsInfo("mix1")("Yellow")
                                End If
                            End If
                            If m.Points("mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                                Channel.Ct = CType(m.Points("mix1").Channels("Yellow").Values("Ct"), Double)
                            End If
                            If m.Points("mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                                Channel.FluorescenceValues = CType(m.Points("mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                            End If
                            If m.Points("mix1").Channels("Yellow").Values.ContainsKey("Threashold") Then
                                Channel.Threashold = CType(m.Points("mix1").Channels("Yellow").Values("Threashold"), Double)
                            End If
                            Channels.Add("Yellow", Channel)
                        End If
                        Dim Point As New PointData(Channels)
                        Point.MixName = "mix1"
                        Points.Add("mix1", Point)
                    End If
                    FilteredMeasuredValues.Reagents.OKO(cnt) = New MeasureData(Points)
                    cnt += 1
                Next
            End If
        End If
        ' This list must be present, as for the other two sets. An empty list gives an array of
        ' length zero.
        FilteredMeasuredValues.Samples = New SampleMeasureData(context.FilteredMeasuredValues.Samples.Count - 1) {}
        ' cnt4 is the filtered set's sample index. It starts at 0 like cnt2 and cnt3, and the
        ' three counters are never combined.
        Dim cnt4 As Integer = 0
        ' The filtered samples are enumerated in host order, so FilteredMeasuredValues.Samples(i)
        ' corresponds to the host's i-th filtered sample.
        For Each s As CalculationLib.MeasureContext In context.FilteredMeasuredValues.Samples
            Dim Points As New Dictionary(Of String, PointData)
            ' A filtered sample whose only point is another mix still takes its slot. It gets an
            ' empty Points dictionary, and its Age, Sex and Biomaterial are copied as usual,
            ' because those steps sit outside this If.
            If s.Points.ContainsKey("mix1") Then
                Dim Channels As New Dictionary(Of String, ChannelData)
                If s.Points("mix1").Channels.ContainsKey("Green") Then
                    Dim Channel As New ChannelData
                    If context.ChannelsInfo.ContainsKey("mix1") Then
                        If context.ChannelsInfo("mix1").ContainsKey("Green") Then
                            Channel.Info = context.ChannelsInfo("mix1")("Green")
                        End If
                    End If
                    If s.Points("mix1").Channels("Green").Values.ContainsKey("Ct") Then
                        Channel.Ct = CType(s.Points("mix1").Channels("Green").Values("Ct"), Double)
                    End If
                    If s.Points("mix1").Channels("Green").Values.ContainsKey("FluorescenceValues") Then
                        Channel.FluorescenceValues = CType(s.Points("mix1").Channels("Green").Values("FluorescenceValues"), Double())
                    End If
                    If s.Points("mix1").Channels("Green").Values.ContainsKey("Threashold") Then
                        Channel.Threashold = CType(s.Points("mix1").Channels("Green").Values("Threashold"), Double)
                    End If
                    Channels.Add("Green", Channel)
                End If
                If s.Points("mix1").Channels.ContainsKey("Orange") Then
                    Dim Channel As New ChannelData
                    If context.ChannelsInfo.ContainsKey("mix1") Then
                        If context.ChannelsInfo("mix1").ContainsKey("Orange") Then
                            Channel.Info = context.ChannelsInfo("mix1")("Orange")
                        End If
                    End If
                    If s.Points("mix1").Channels("Orange").Values.ContainsKey("Ct") Then
                        Channel.Ct = CType(s.Points("mix1").Channels("Orange").Values("Ct"), Double)
                    End If
                    If s.Points("mix1").Channels("Orange").Values.ContainsKey("FluorescenceValues") Then
                        Channel.FluorescenceValues = CType(s.Points("mix1").Channels("Orange").Values("FluorescenceValues"), Double())
                    End If
                    If s.Points("mix1").Channels("Orange").Values.ContainsKey("Threashold") Then
                        Channel.Threashold = CType(s.Points("mix1").Channels("Orange").Values("Threashold"), Double)
                    End If
                    Channels.Add("Orange", Channel)
                End If
                If s.Points("mix1").Channels.ContainsKey("Yellow") Then
                    Dim Channel As New ChannelData
                    If context.ChannelsInfo.ContainsKey("mix1") Then
                        If context.ChannelsInfo("mix1").ContainsKey("Yellow") Then
                            Channel.Info = context.ChannelsInfo("mix1")("Yellow")
                        End If
                    End If
                    If s.Points("mix1").Channels("Yellow").Values.ContainsKey("Ct") Then
                        Channel.Ct = CType(s.Points("mix1").Channels("Yellow").Values("Ct"), Double)
                    End If
                    If s.Points("mix1").Channels("Yellow").Values.ContainsKey("FluorescenceValues") Then
                        Channel.FluorescenceValues = CType(s.Points("mix1").Channels("Yellow").Values("FluorescenceValues"), Double())
                    End If
                    If s.Points("mix1").Channels("Yellow").Values.ContainsKey("Threashold") Then
                        Channel.Threashold = CType(s.Points("mix1").Channels("Yellow").Values("Threashold"), Double)
                    End If
                    Channels.Add("Yellow", Channel)
                End If
                Dim Point As New PointData(Channels)
                Point.MixName = "mix1"
                Points.Add("mix1", Point)
            End If
            ' Each filtered sample keeps its host position, even with an empty Points dictionary.
            FilteredMeasuredValues.Samples(cnt4) = New SampleMeasureData(Points)
            FilteredMeasuredValues.Samples(cnt4).Age = s.Age
            FilteredMeasuredValues.Samples(cnt4).Sex = s.Sex
            ' Text other than the eight names leaves Biomaterial at its default, with no error.
            If s.Biomaterial = "NotDetermined" Then
                FilteredMeasuredValues.Samples(cnt4).Biomaterial = E_Biomaterials.NotDetermined
            ElseIf s.Biomaterial = "Tissue" Then
                FilteredMeasuredValues.Samples(cnt4).Biomaterial = E_Biomaterials.Tissue
            ElseIf s.Biomaterial = "Smear" Then
                FilteredMeasuredValues.Samples(cnt4).Biomaterial = E_Biomaterials.Smear
            ElseIf s.Biomaterial = "Sputum" Then
                FilteredMeasuredValues.Samples(cnt4).Biomaterial = E_Biomaterials.Sputum
            ElseIf s.Biomaterial = "Lavage" Then
                FilteredMeasuredValues.Samples(cnt4).Biomaterial = E_Biomaterials.Lavage
            ElseIf s.Biomaterial = "Alveolarwash" Then
                FilteredMeasuredValues.Samples(cnt4).Biomaterial = E_Biomaterials.Alveolarwash
            ElseIf s.Biomaterial = "Aspirate" Then
                FilteredMeasuredValues.Samples(cnt4).Biomaterial = E_Biomaterials.Aspirate
            ElseIf s.Biomaterial = "Other" Then
                FilteredMeasuredValues.Samples(cnt4).Biomaterial = E_Biomaterials.Other
            End If
            ' When this loop ends, all three sets are complete. None of them is modified again
            ' before ExecuteCalculate is called.
            cnt4 += 1
        Next


        '**************************************
        'Вот здесь заканчивается перезагрузка данных
        '**************************************


        Dim RunRes As EndResultsData = ExecuteCalculate(Serie, SourceMeasuredValues, ProcessedMeasuredValues, FilteredMeasuredValues)
        ' RunRes comes from ExecuteCalculate, which receives the series settings and all three
        ' rebuilt sets. Everything below only reshapes RunRes into the host's result types.
        Dim res As New ResultContext

        ' The run status and both run comments are passed through unchanged. The comments are
        ' stored as the ResultContext error messages.
        res.RunStatus = RunRes.RunStatus
        ' RunComment1 becomes ErrorMessage1 and RunComment2 becomes ErrorMessage2. The two texts
        ' are not merged, trimmed or checked for Nothing on the way.
        res.ErrorMessage1 = RunRes.RunComment1
        res.ErrorMessage2 = RunRes.RunComment2

        ' A "Kminus" key is added to ReagentResults only when ExecuteCalculate returned an array
        ' for it. Nothing means no key for this control type. An empty array gives a key with an
        ' empty list.
        If Not RunRes.Reagents.Kminus Is Nothing Then
            ' resList is declared inside this If, so each reagent type gets its own list. No List
            ' object is shared between two ReagentResults keys.
            Dim resList As New List(Of EndResult)
            ' The list is registered before it is filled. The dictionary holds this same list
            ' object, so the items added in the loop below appear in the result without being
            ' stored again.
            res.ReagentResults.Add("Kminus", resList)

            ' The loop below runs whenever the key was added. For a zero-length array it adds
            ' nothing, and the "Kminus" list stays empty.
            If Not RunRes.Reagents.Kminus Is Nothing Then
                ' The array is walked in index order, so resList(i) is built from
                ' RunRes.Reagents.Kminus(i). The number of EndResults equals the array length that
                ' ExecuteCalculate chose. This method does not compare that length with the number
                ' of Kminus measures read in.
                For Each m As EndResultData In RunRes.Reagents.Kminus

                    ' Each EndResultData yields exactly one EndResult, added before it is filled,
                    ' so list positions follow RunRes order.
                    Dim kminus As New EndResult
                    ' The result is added before it is filled. If a later step in this iteration
                    ' throws, the partly filled EndResult is already in the list, but Calculate
                    ' then ends without returning res.
                    resList.Add(kminus)
                    ' When Res1 is Nothing, this control gets no "Res1" key at all. The host then
                    ' sees the test as absent rather than as an empty verdict.
                    If Not m.Res1 Is Nothing Then
                        Dim t1 As New EnumTestResult
                        ' This reuses an entry the EndResult constructor may already hold, so
                        ' "Res1" is never added twice; otherwise the new t1 is stored. Either way,
                        ' t1 is the object inside TestResults, and the assignments below fill it
                        ' in place through that shared reference.
                        If kminus.TestResults.ContainsKey("Res1") Then
                            ' This CType is a cast. An existing "Res1" entry of another type
                            ' throws InvalidCastException.
                            t1 = CType(kminus.TestResults("Res1"), EnumTestResult)
                        Else
                            kminus.TestResults.Add("Res1", t1)
                        End If
                        ' Both error texts and IsError are copied field by field from Res1.
                        ' IsError is taken as given and is not derived from Result, so a Result of
                        ' Ok can arrive with IsError set if ExecuteCalculate set it that way.
                        t1.ErrorMessage1 = m.Res1.ErrorMessage1
                        t1.ErrorMessage2 = m.Res1.ErrorMessage2
                        t1.IsError = m.Res1.IsError

                        ' Each case writes the enum member's own name as text. A Result outside
                        ' these seven members matches no Case, so t1.Result keeps the value
                        ' EnumTestResult started with and no error is raised.
                        Select Case m.Res1.Result
                            ' Example: a Res1 Result of Res1AvailableValues.Contamination matches
                            ' the sixth Case and stores the text "Contamination". The host
                            ' receives text, not the enum value.
                            Case Res1AvailableValues.Positive : t1.Result = "Positive"
                            Case Res1AvailableValues.Negative : t1.Result = "Negative"
                            Case Res1AvailableValues.Controversial : t1.Result = "Controversial"
                            Case Res1AvailableValues.Ok : t1.Result = "Ok"
                            Case Res1AvailableValues.Failure : t1.Result = "Failure"
                            Case Res1AvailableValues.Contamination : t1.Result = "Contamination"
                            Case Res1AvailableValues.Invalid : t1.Result = "Invalid"
                        End Select
                    End If
                    ' Res2 is mapped like Res1, but through a separate Select on
                    ' Res2AvailableValues. The two are distinct enum types even though their
                    ' member names match. When Res2 is Nothing, there is no "Res2" key.
                    If Not m.Res2 Is Nothing Then
                        ' t3 is a separate object from t1, so Res1 and Res2 for the same control
                        ' never share one EnumTestResult.
                        Dim t3 As New EnumTestResult
                        ' An existing "Res2" entry is reused, and a new one is stored only when
                        ' none is there. This keeps the key from being added twice.
                        If kminus.TestResults.ContainsKey("Res2") Then
                            t3 = CType(kminus.TestResults("Res2"), EnumTestResult)
                        Else
                            kminus.TestResults.Add("Res2", t3)
                        End If
                        t3.ErrorMessage1 = m.Res2.ErrorMessage1
                        t3.ErrorMessage2 = m.Res2.ErrorMessage2
                        ' IsError for Res2 is copied from Res2 only. An error on Res1 does not
                        ' mark Res2 as an error, and the reverse also holds.
                        t3.IsError = m.Res2.IsError

                        ' A Res2 value outside these cases leaves t3.Result at its initial value.
                        Select Case m.Res2.Result
                            Case Res2AvailableValues.Positive : t3.Result = "Positive"
                            Case Res2AvailableValues.Negative : t3.Result = "Negative"
                            Case Res2AvailableValues.Controversial : t3.Result = "Controversial"
                            Case Res2AvailableValues.Ok : t3.Result = "Ok"
                            Case Res2AvailableValues.Failure : t3.Result = "Failure"
                            Case Res2AvailableValues.Contamination : t3.Result = "Contamination"
                            Case Res2AvailableValues.Invalid : t3.Result = "Invalid"
                        End Select
                    End If

                    '***************************************
                    'Вот здесь начинается передача второстепенных результатов
                    '***************************************

                    Dim mx1 As New AdditionalResultForMix
                    ' The mix1 entry and its three channel entries are written for every control.
                    ' This happens whether or not the input measure had a mix1 point or those
                    ' channels. The host always receives Green, Yellow and Orange keys, and their
                    ' Ct values are whatever ExecuteCalculate put into AdditionalResults.
                    kminus.AdditionalMixResults.Add("mix1", mx1)

                    ' Green is written first, then Yellow, then Orange. The input was read as
                    ' Green, Orange, Yellow. Lookups by key do not depend on this order.
                    Dim ch1 As New AdditionalResultForChannel
                    ' mx1 is new for this control, so Green, Yellow and Orange are each added once
                    ' to an empty ChannelResults. None of these Adds can meet an existing key.
                    mx1.ChannelResults.Add("Green", ch1)
                    ' Both branches end with exactly one Ct entry. The indexer overwrites an entry
                    ' the constructor may have supplied, and Add creates the entry otherwise.
                    If ch1.Results.ContainsKey("Ct") Then
                        ' This reads through AdditionalResults, Mixes, mix1, Channels and Green
                        ' without checking for Nothing. ExecuteCalculate must therefore fill the
                        ' whole chain for every control it returns. A single Nothing link throws
                        ' NullReferenceException, and that aborts the whole Calculate call, not
                        ' just this control.
                        ch1.Results("Ct") = m.AdditionalResults.Mixes.mix1.Channels.Green.Ct
                    Else
                        ' For example, if ExecuteCalculate set this control's Green Ct to 27.4,
                        ' the host finds 27.4 under AdditionalMixResults("mix1"), then
                        ' ChannelResults("Green"), then Results("Ct").
                        ch1.Results.Add("Ct", m.AdditionalResults.Mixes.mix1.Channels.Green.Ct)
                    End If

                    ' Reassigning ch1 leaves the Green entry intact, because the dictionary keeps
                    ' its own reference to the first object. Each channel gets a separate
                    ' AdditionalResultForChannel. If one object were reused instead of a New one,
                    ' all three channels would share the last Ct written.
                    ch1 = New AdditionalResultForChannel
                    mx1.ChannelResults.Add("Yellow", ch1)
                    If ch1.Results.ContainsKey("Ct") Then
                        ch1.Results("Ct") = m.AdditionalResults.Mixes.mix1.Channels.Yellow.Ct
                    Else
                        ch1.Results.Add("Ct", m.AdditionalResults.Mixes.mix1.Channels.Yellow.Ct)
                    End If

                    ' Orange gets its own new object for the same reason as Yellow.
                    ch1 = New AdditionalResultForChannel
                    mx1.ChannelResults.Add("Orange", ch1)
                    If ch1.Results.ContainsKey("Ct") Then
                        ch1.Results("Ct") = m.AdditionalResults.Mixes.mix1.Channels.Orange.Ct
                    Else
                        ch1.Results.Add("Ct", m.AdditionalResults.Mixes.mix1.Channels.Orange.Ct)
                    End If

                    '***************************************
                    'Вот здесь заканчивается передача второстепенных результатов
                    '***************************************

                Next
            End If
        End If

        ' The Kplus1 output follows the same shape as the Kminus output. The key is added only
        ' when ExecuteCalculate returned an array, and there is one EndResult per element, in
        ' order.
        If Not RunRes.Reagents.Kplus1 Is Nothing Then
            Dim resList As New List(Of EndResult)
            ' Each key is added in its own block, once per call, because res was created fresh
            ' above. When both exist, "Kplus1" is added after "Kminus".
            res.ReagentResults.Add("Kplus1", resList)

            If Not RunRes.Reagents.Kplus1 Is Nothing Then
                For Each m As EndResultData In RunRes.Reagents.Kplus1

                    Dim kplus1 As New EndResult
                    resList.Add(kplus1)
                    ' When Res1 is Nothing, this control gets no "Res1" key.
                    If Not m.Res1 Is Nothing Then
                        Dim t1 As New EnumTestResult
                        If kplus1.TestResults.ContainsKey("Res1") Then
                            t1 = CType(kplus1.TestResults("Res1"), EnumTestResult)
                        Else
                            kplus1.TestResults.Add("Res1", t1)
                        End If
                        t1.ErrorMessage1 = m.Res1.ErrorMessage1
                        t1.ErrorMessage2 = m.Res1.ErrorMessage2
                        t1.IsError = m.Res1.IsError

                        ' An unlisted Result leaves t1.Result at its initial value.
                        Select Case m.Res1.Result
                            ' Example: Res1AvailableValues.Negative gives t1.Result = "Negative".
                            ' The Res2 Select below uses its own enum and never sees this value.
                            Case Res1AvailableValues.Positive : t1.Result = "Positive"
                            Case Res1AvailableValues.Negative : t1.Result = "Negative"
                            Case Res1AvailableValues.Controversial : t1.Result = "Controversial"
                            Case Res1AvailableValues.Ok : t1.Result = "Ok"
                            Case Res1AvailableValues.Failure : t1.Result = "Failure"
                            Case Res1AvailableValues.Contamination : t1.Result = "Contamination"
                            Case Res1AvailableValues.Invalid : t1.Result = "Invalid"
                        End Select
                    End If
                    ' Res2 is mapped through its own enum, like Res1.
                    If Not m.Res2 Is Nothing Then
                        Dim t3 As New EnumTestResult
                        If kplus1.TestResults.ContainsKey("Res2") Then
                            t3 = CType(kplus1.TestResults("Res2"), EnumTestResult)
                        Else
                            kplus1.TestResults.Add("Res2", t3)
                        End If
                        t3.ErrorMessage1 = m.Res2.ErrorMessage1
                        t3.ErrorMessage2 = m.Res2.ErrorMessage2
                        t3.IsError = m.Res2.IsError

                        Select Case m.Res2.Result
                            Case Res2AvailableValues.Positive : t3.Result = "Positive"
                            Case Res2AvailableValues.Negative : t3.Result = "Negative"
                            Case Res2AvailableValues.Controversial : t3.Result = "Controversial"
                            Case Res2AvailableValues.Ok : t3.Result = "Ok"
                            Case Res2AvailableValues.Failure : t3.Result = "Failure"
                            Case Res2AvailableValues.Contamination : t3.Result = "Contamination"
                            Case Res2AvailableValues.Invalid : t3.Result = "Invalid"
                        End Select
                    End If


                    '***************************************
                    'Вот здесь начинается передача второстепенных результатов
                    '***************************************

                    Dim mx1 As New AdditionalResultForMix
                    ' As for Kminus, mix1 and all three channels are always written for each
                    ' Kplus1 result.
                    kplus1.AdditionalMixResults.Add("mix1", mx1)

                    Dim ch1 As New AdditionalResultForChannel
                    mx1.ChannelResults.Add("Green", ch1)
                    ' This relies on the same unchecked AdditionalResults chain as Kminus, so
                    ' every Kplus1 element needs it fully built.
                    If ch1.Results.ContainsKey("Ct") Then
                        ch1.Results("Ct") = m.AdditionalResults.Mixes.mix1.Channels.Green.Ct
                    Else
                        ch1.Results.Add("Ct", m.AdditionalResults.Mixes.mix1.Channels.Green.Ct)
                    End If

                    ' A new object per channel keeps each channel's Ct separate.
                    ch1 = New AdditionalResultForChannel
                    mx1.ChannelResults.Add("Yellow", ch1)
                    If ch1.Results.ContainsKey("Ct") Then
                        ch1.Results("Ct") = m.AdditionalResults.Mixes.mix1.Channels.Yellow.Ct
                    Else
                        ch1.Results.Add("Ct", m.AdditionalResults.Mixes.mix1.Channels.Yellow.Ct)
                    End If

                    ch1 = New AdditionalResultForChannel
                    mx1.ChannelResults.Add("Orange", ch1)
                    If ch1.Results.ContainsKey("Ct") Then
                        ch1.Results("Ct") = m.AdditionalResults.Mixes.mix1.Channels.Orange.Ct
                    Else
                        ch1.Results.Add("Ct", m.AdditionalResults.Mixes.mix1.Channels.Orange.Ct)
                    End If

                    '***************************************
                    'Вот здесь заканчивается передача второстепенных результатов
                    '***************************************


                Next
            End If
        End If

        ' Kplus2 is mapped exactly as Kplus1. A Nothing array means there is no "Kplus2" key.
        If Not RunRes.Reagents.Kplus2 Is Nothing Then
            Dim resList As New List(Of EndResult)
            res.ReagentResults.Add("Kplus2", resList)

            If Not RunRes.Reagents.Kplus2 Is Nothing Then
                For Each m As EndResultData In RunRes.Reagents.Kplus2

                    ' Each Kplus2 element gets its own EndResult. TestResults and
                    ' AdditionalMixResults are therefore never shared between two Kplus2 results.
                    Dim kplus2 As New EndResult
                    resList.Add(kplus2)
                    ' A Nothing Res1 leaves the key out.
                    If Not m.Res1 Is Nothing Then
                        Dim t1 As New EnumTestResult
                        If kplus2.TestResults.ContainsKey("Res1") Then
                            t1 = CType(kplus2.TestResults("Res1"), EnumTestResult)
                        Else
                            kplus2.TestResults.Add("Res1", t1)
                        End If
                        t1.ErrorMessage1 = m.Res1.ErrorMessage1
                        t1.ErrorMessage2 = m.Res1.ErrorMessage2
                        t1.IsError = m.Res1.IsError

                        Select Case m.Res1.Result
                            Case Res1AvailableValues.Positive : t1.Result = "Positive"
                            Case Res1AvailableValues.Negative : t1.Result = "Negative"
                            Case Res1AvailableValues.Controversial : t1.Result = "Controversial"
                            Case Res1AvailableValues.Ok : t1.Result = "Ok"
                            Case Res1AvailableValues.Failure : t1.Result = "Failure"
                            Case Res1AvailableValues.Contamination : t1.Result = "Contamination"
                            Case Res1AvailableValues.Invalid : t1.Result = "Invalid"
                        End Select
                    End If
                    ' A Nothing Res2 leaves the key out.
                    If Not m.Res2 Is Nothing Then
                        Dim t3 As New EnumTestResult
                        If kplus2.TestResults.ContainsKey("Res2") Then
                            t3 = CType(kplus2.TestResults("Res2"), EnumTestResult)
                        Else
                            kplus2.TestResults.Add("Res2", t3)
                        End If
                        t3.ErrorMessage1 = m.Res2.ErrorMessage1
                        t3.ErrorMessage2 = m.Res2.ErrorMessage2
                        t3.IsError = m.Res2.IsError

                        Select Case m.Res2.Result
                            Case Res2AvailableValues.Positive : t3.Result = "Positive"
                            Case Res2AvailableValues.Negative : t3.Result = "Negative"
                            Case Res2AvailableValues.Controversial : t3.Result = "Controversial"
                            Case Res2AvailableValues.Ok : t3.Result = "Ok"
                            Case Res2AvailableValues.Failure : t3.Result = "Failure"
                            Case Res2AvailableValues.Contamination : t3.Result = "Contamination"
                            Case Res2AvailableValues.Invalid : t3.Result = "Invalid"
                        End Select
                    End If


                    '***************************************
                    'Вот здесь начинается передача второстепенных результатов
                    '***************************************

                    Dim mx1 As New AdditionalResultForMix
                    ' mix1 and its channels are always written here, whatever the input held.
                    kplus2.AdditionalMixResults.Add("mix1", mx1)

                    Dim ch1 As New AdditionalResultForChannel
                    mx1.ChannelResults.Add("Green", ch1)
                    ' AdditionalResults must be fully built for each Kplus2 element, or this read
                    ' throws.
                    If ch1.Results.ContainsKey("Ct") Then
                        ch1.Results("Ct") = m.AdditionalResults.Mixes.mix1.Channels.Green.Ct
                    Else
                        ch1.Results.Add("Ct", m.AdditionalResults.Mixes.mix1.Channels.Green.Ct)
                    End If

                    ch1 = New AdditionalResultForChannel
                    mx1.ChannelResults.Add("Yellow", ch1)
                    If ch1.Results.ContainsKey("Ct") Then
                        ch1.Results("Ct") = m.AdditionalResults.Mixes.mix1.Channels.Yellow.Ct
                    Else
                        ch1.Results.Add("Ct", m.AdditionalResults.Mixes.mix1.Channels.Yellow.Ct)
                    End If

                    ch1 = New AdditionalResultForChannel
                    mx1.ChannelResults.Add("Orange", ch1)
                    If ch1.Results.ContainsKey("Ct") Then
                        ch1.Results("Ct") = m.AdditionalResults.Mixes.mix1.Channels.Orange.Ct
                    Else
                        ch1.Results.Add("Ct", m.AdditionalResults.Mixes.mix1.Channels.Orange.Ct)
                    End If

                    '***************************************
                    'Вот здесь заканчивается передача второстепенных результатов
                    '***************************************


                Next
            End If
        End If

        ' BKplus is mapped exactly as the other controls.
        If Not RunRes.Reagents.BKplus Is Nothing Then
            Dim resList As New List(Of EndResult)
            res.ReagentResults.Add("BKplus", resList)

            If Not RunRes.Reagents.BKplus Is Nothing Then
                For Each m As EndResultData In RunRes.Reagents.BKplus

                    Dim BKplus As New EndResult
                    resList.Add(BKplus)
                    ' A Nothing Res1 leaves the key out.
                    If Not m.Res1 Is Nothing Then
                        Dim t1 As New EnumTestResult
                        If BKplus.TestResults.ContainsKey("Res1") Then
                            t1 = CType(BKplus.TestResults("Res1"), EnumTestResult)
                        Else
                            BKplus.TestResults.Add("Res1", t1)
                        End If
                        t1.ErrorMessage1 = m.Res1.ErrorMessage1
                        t1.ErrorMessage2 = m.Res1.ErrorMessage2
                        t1.IsError = m.Res1.IsError

                        Select Case m.Res1.Result
                            Case Res1AvailableValues.Positive : t1.Result = "Positive"
                            Case Res1AvailableValues.Negative : t1.Result = "Negative"
                            Case Res1AvailableValues.Controversial : t1.Result = "Controversial"
                            Case Res1AvailableValues.Ok : t1.Result = "Ok"
                            Case Res1AvailableValues.Failure : t1.Result = "Failure"
                            Case Res1AvailableValues.Contamination : t1.Result = "Contamination"
                            Case Res1AvailableValues.Invalid : t1.Result = "Invalid"
                        End Select
                    End If
                    ' A Nothing Res2 leaves the key out.
                    If Not m.Res2 Is Nothing Then
                        Dim t3 As New EnumTestResult
                        If BKplus.TestResults.ContainsKey("Res2") Then
                            t3 = CType(BKplus.TestResults("Res2"), EnumTestResult)
                        Else
                            BKplus.TestResults.Add("Res2", t3)
                        End If
                        t3.ErrorMessage1 = m.Res2.ErrorMessage1
                        t3.ErrorMessage2 = m.Res2.ErrorMessage2
                        t3.IsError = m.Res2.IsError

                        Select Case m.Res2.Result
                            Case Res2AvailableValues.Positive : t3.Result = "Positive"
                            Case Res2AvailableValues.Negative : t3.Result = "Negative"
                            Case Res2AvailableValues.Controversial : t3.Result = "Controversial"
                            Case Res2AvailableValues.Ok : t3.Result = "Ok"
                            Case Res2AvailableValues.Failure : t3.Result = "Failure"
                            Case Res2AvailableValues.Contamination : t3.Result = "Contamination"
                            Case Res2AvailableValues.Invalid : t3.Result = "Invalid"
                        End Select
                    End If


                    '***************************************
                    'Вот здесь начинается передача второстепенных результатов
                    '***************************************

                    Dim mx1 As New AdditionalResultForMix
                    ' mix1 and its channels are always written for BKplus.
                    BKplus.AdditionalMixResults.Add("mix1", mx1)

                    Dim ch1 As New AdditionalResultForChannel
                    mx1.ChannelResults.Add("Green", ch1)
                    ' This needs the full AdditionalResults chain for each BKplus element.
                    If ch1.Results.ContainsKey("Ct") Then
                        ch1.Results("Ct") = m.AdditionalResults.Mixes.mix1.Channels.Green.Ct
                    Else
                        ch1.Results.Add("Ct", m.AdditionalResults.Mixes.mix1.Channels.Green.Ct)
                    End If

                    ch1 = New AdditionalResultForChannel
                    mx1.ChannelResults.Add("Yellow", ch1)
                    If ch1.Results.ContainsKey("Ct") Then
                        ch1.Results("Ct") = m.AdditionalResults.Mixes.mix1.Channels.Yellow.Ct
                    Else
                        ch1.Results.Add("Ct", m.AdditionalResults.Mixes.mix1.Channels.Yellow.Ct)
                    End If

                    ch1 = New AdditionalResultForChannel
                    mx1.ChannelResults.Add("Orange", ch1)
                    If ch1.Results.ContainsKey("Ct") Then
                        ch1.Results("Ct") = m.AdditionalResults.Mixes.mix1.Channels.Orange.Ct
                    Else
                        ch1.Results.Add("Ct", m.AdditionalResults.Mixes.mix1.Channels.Orange.Ct)
                    End If

                    '***************************************
                    'Вот здесь заканчивается передача второстепенных результатов
                    '***************************************


                Next
            End If
        End If

        ' OKO is mapped exactly as the other controls. It is the last reagent written to
        ' ReagentResults.
        If Not RunRes.Reagents.OKO Is Nothing Then
            Dim resList As New List(Of EndResult)
            res.ReagentResults.Add("OKO", resList)

            If Not RunRes.Reagents.OKO Is Nothing Then
                ' For example, an OKO array of length 2 yields a ReagentResults("OKO") list of two
                ' EndResults. Each has its own mix1 entry with Green, Yellow and Orange Ct values.
                For Each m As EndResultData In RunRes.Reagents.OKO

                    Dim OKO As New EndResult
                    resList.Add(OKO)
                    ' A Nothing Res1 leaves the key out.
                    If Not m.Res1 Is Nothing Then
                        Dim t1 As New EnumTestResult
                        If OKO.TestResults.ContainsKey("Res1") Then
                            t1 = CType(OKO.TestResults("Res1"), EnumTestResult)
                        Else
                            OKO.TestResults.Add("Res1", t1)
                        End If
                        t1.ErrorMessage1 = m.Res1.ErrorMessage1
                        t1.ErrorMessage2 = m.Res1.ErrorMessage2
                        t1.IsError = m.Res1.IsError

                        Select Case m.Res1.Result
                            Case Res1AvailableValues.Positive : t1.Result = "Positive"
                            Case Res1AvailableValues.Negative : t1.Result = "Negative"
                            Case Res1AvailableValues.Controversial : t1.Result = "Controversial"
                            Case Res1AvailableValues.Ok : t1.Result = "Ok"
                            Case Res1AvailableValues.Failure : t1.Result = "Failure"
                            Case Res1AvailableValues.Contamination : t1.Result = "Contamination"
                            Case Res1AvailableValues.Invalid : t1.Result = "Invalid"
                        End Select
                    End If
                    ' A Nothing Res2 leaves the key out.
                    If Not m.Res2 Is Nothing Then
                        Dim t3 As New EnumTestResult
                        If OKO.TestResults.ContainsKey("Res2") Then
                            t3 = CType(OKO.TestResults("Res2"), EnumTestResult)
                        Else
                            OKO.TestResults.Add("Res2", t3)
                        End If
                        t3.ErrorMessage1 = m.Res2.ErrorMessage1
                        t3.ErrorMessage2 = m.Res2.ErrorMessage2
                        t3.IsError = m.Res2.IsError

                        Select Case m.Res2.Result
                            Case Res2AvailableValues.Positive : t3.Result = "Positive"
                            Case Res2AvailableValues.Negative : t3.Result = "Negative"
                            Case Res2AvailableValues.Controversial : t3.Result = "Controversial"
                            Case Res2AvailableValues.Ok : t3.Result = "Ok"
                            Case Res2AvailableValues.Failure : t3.Result = "Failure"
                            Case Res2AvailableValues.Contamination : t3.Result = "Contamination"
                            Case Res2AvailableValues.Invalid : t3.Result = "Invalid"
                        End Select
                    End If


                    '***************************************
                    'Вот здесь начинается передача второстепенных результатов
                    '***************************************

                    Dim mx1 As New AdditionalResultForMix
                    ' mix1 and its channels are always written for OKO.
                    OKO.AdditionalMixResults.Add("mix1", mx1)

                    Dim ch1 As New AdditionalResultForChannel
                    mx1.ChannelResults.Add("Green", ch1)
                    ' This needs the full AdditionalResults chain for each OKO element.
                    If ch1.Results.ContainsKey("Ct") Then
                        ch1.Results("Ct") = m.AdditionalResults.Mixes.mix1.Channels.Green.Ct
                    Else
                        ch1.Results.Add("Ct", m.AdditionalResults.Mixes.mix1.Channels.Green.Ct)
                    End If

                    ch1 = New AdditionalResultForChannel
                    mx1.ChannelResults.Add("Yellow", ch1)
                    If ch1.Results.ContainsKey("Ct") Then
                        ch1.Results("Ct") = m.AdditionalResults.Mixes.mix1.Channels.Yellow.Ct
                    Else
                        ch1.Results.Add("Ct", m.AdditionalResults.Mixes.mix1.Channels.Yellow.Ct)
                    End If

                    ch1 = New AdditionalResultForChannel
                    mx1.ChannelResults.Add("Orange", ch1)
                    If ch1.Results.ContainsKey("Ct") Then
                        ch1.Results("Ct") = m.AdditionalResults.Mixes.mix1.Channels.Orange.Ct
                    Else
                        ch1.Results.Add("Ct", m.AdditionalResults.Mixes.mix1.Channels.Orange.Ct)
                    End If

                    '***************************************
                    'Вот здесь заканчивается передача второстепенных результатов
                    '***************************************


                Next
            End If
        End If

        ' One EndResult is produced per element of RunRes.Samples, in array order, so position var
        ' here matches position var in SamplesResults. If the array is Nothing, there are no
        ' sample results. There is no per-element check, so every element must be set.
        If Not RunRes.Samples Is Nothing Then
            ' For an array of length 0, the loop runs 0 To -1 and adds nothing, so SamplesResults
            ' stays as ResultContext created it. ExecuteCalculate sets the length, and this method
            ' does not compare it with any of the three input sample arrays.
            For var As Integer = 0 To RunRes.Samples.Length - 1

                ' The sample result is added before it is filled, so its position is fixed by var
                ' even if a later step throws.
                Dim smpl As New EndResult
                ' smpl is added to SamplesResults with no per-sample key. The host can match a
                ' result to its sample only by position.
                res.SamplesResults.Add(smpl)
                ' Per-sample Res1 follows the control rule: Nothing means no "Res1" key for this
                ' sample.
                If Not RunRes.Samples(var).Res1 Is Nothing Then
                    Dim t1 As New EnumTestResult
                    If smpl.TestResults.ContainsKey("Res1") Then
                        t1 = CType(smpl.TestResults("Res1"), EnumTestResult)
                    Else
                        smpl.TestResults.Add("Res1", t1)
                    End If
                    ' Every access here goes through RunRes.Samples(var). Reading the element once
                    ' into a local would give the same values, because nothing in this loop
                    ' modifies RunRes.
                    t1.ErrorMessage1 = RunRes.Samples(var).Res1.ErrorMessage1
                    t1.ErrorMessage2 = RunRes.Samples(var).Res1.ErrorMessage2
                    t1.IsError = RunRes.Samples(var).Res1.IsError

                    ' An unlisted Result leaves t1.Result at its initial value, as for the
                    ' controls.
                    Select Case RunRes.Samples(var).Res1.Result
                        Case Res1AvailableValues.Positive : t1.Result = "Positive"
                        Case Res1AvailableValues.Negative : t1.Result = "Negative"
                        Case Res1AvailableValues.Controversial : t1.Result = "Controversial"
                        Case Res1AvailableValues.Ok : t1.Result = "Ok"
                        Case Res1AvailableValues.Failure : t1.Result = "Failure"
                        Case Res1AvailableValues.Contamination : t1.Result = "Contamination"
                        Case Res1AvailableValues.Invalid : t1.Result = "Invalid"
                    End Select
                End If
                ' Per-sample Res2 is mapped separately through Res2AvailableValues.
                If Not RunRes.Samples(var).Res2 Is Nothing Then
                    ' A sample's Res2 can exist while its Res1 is Nothing. The two tests are
                    ' independent, so a sample can end up with only a "Res2" key.
                    Dim t3 As New EnumTestResult
                    If smpl.TestResults.ContainsKey("Res2") Then
                        t3 = CType(smpl.TestResults("Res2"), EnumTestResult)
                    Else
                        smpl.TestResults.Add("Res2", t3)
                    End If
                    t3.ErrorMessage1 = RunRes.Samples(var).Res2.ErrorMessage1
                    t3.ErrorMessage2 = RunRes.Samples(var).Res2.ErrorMessage2
                    t3.IsError = RunRes.Samples(var).Res2.IsError

                    Select Case RunRes.Samples(var).Res2.Result
                        Case Res2AvailableValues.Positive : t3.Result = "Positive"
                        Case Res2AvailableValues.Negative : t3.Result = "Negative"
                        Case Res2AvailableValues.Controversial : t3.Result = "Controversial"
                        Case Res2AvailableValues.Ok : t3.Result = "Ok"
                        Case Res2AvailableValues.Failure : t3.Result = "Failure"
                        Case Res2AvailableValues.Contamination : t3.Result = "Contamination"
                        Case Res2AvailableValues.Invalid : t3.Result = "Invalid"
                    End Select
                End If


                '***************************************
                'Вот здесь начинается передача второстепенных результатов
                '***************************************

                Dim mx1 As New AdditionalResultForMix
                ' Every sample gets mix1 with Green, Yellow and Orange, even one whose input had
                ' no mix1 point.
                smpl.AdditionalMixResults.Add("mix1", mx1)

                Dim ch1 As New AdditionalResultForChannel
                mx1.ChannelResults.Add("Green", ch1)
                If ch1.Results.ContainsKey("Ct") Then
                    ' Every sample needs a fully built AdditionalResults chain; one Nothing link
                    ' throws and loses the whole result.
                    ch1.Results("Ct") = RunRes.Samples(var).AdditionalResults.Mixes.mix1.Channels.Green.Ct
                Else
                    ch1.Results.Add("Ct", RunRes.Samples(var).AdditionalResults.Mixes.mix1.Channels.Green.Ct)
                End If

                ' A new object per channel keeps each sample's channel values separate.
                ch1 = New AdditionalResultForChannel
                mx1.ChannelResults.Add("Yellow", ch1)
                If ch1.Results.ContainsKey("Ct") Then
                    ch1.Results("Ct") = RunRes.Samples(var).AdditionalResults.Mixes.mix1.Channels.Yellow.Ct
                Else
                    ch1.Results.Add("Ct", RunRes.Samples(var).AdditionalResults.Mixes.mix1.Channels.Yellow.Ct)
                End If

                ch1 = New AdditionalResultForChannel
                mx1.ChannelResults.Add("Orange", ch1)
                If ch1.Results.ContainsKey("Ct") Then
                    ch1.Results("Ct") = RunRes.Samples(var).AdditionalResults.Mixes.mix1.Channels.Orange.Ct
                Else
                    ' Orange is the last value written for a sample. After it, smpl is complete
                    ' and is not touched again before res is returned.
                    ch1.Results.Add("Ct", RunRes.Samples(var).AdditionalResults.Mixes.mix1.Channels.Orange.Ct)
                End If

                '***************************************
                'Вот здесь заканчивается передача второстепенных результатов
                '***************************************


            Next
        End If

        ' res is returned even when some control types or all samples produced nothing. A missing
        ' key means nothing was reported for that part.
        Return res
    End Function

End Class
