' The plug-in's own data classes. Calculate copies the host's CalculationContext into these,
' ExecuteCalculate computes its verdicts on them, and Calculate maps the EndResultsData back.

' The series settings that Calculate copies from SerieValues, each under the name of its key.
Public Class SerieData
    Public SampleVKOCommentEng As String
    Public SampleVKOCommentRus As String
    Public SampleReorderCommentEng As String
    Public SampleReorderCommentRus As String
    Public BminusVKOCommentEng As String
    Public BminusVKOCommentRus As String
    Public NoDataErrorMessageEng As String
    Public NoDataErrorMessageRus As String
    Public FailureNeg As String
    Public FailurePos As String
    Public CtMin_Res1 As Double
    Public CtMax_Res1 As Double
    Public CtMin_Res2 As Double
    Public CtMax_Res2 As Double
    Public CtKplus_Res1 As Double
    Public CtKplus_Res2 As Double
    Public CtVKO As Double
    Public CtBKPlus As Double
End Class

' One channel of a point. Ct stays 0 where the host gave no Ct.
Public Class ChannelData
    Public Info As String
    Public Ct As Double
    Public FluorescenceValues As Double()
    Public Threashold As Double
End Class

Public Class PointData
    Public MixName As String
    Public Channels As Dictionary(Of String, ChannelData)

    Public Sub New(ByVal Channels As Dictionary(Of String, ChannelData))
        Me.Channels = Channels
    End Sub
End Class

Public Class MeasureData
    Public Points As Dictionary(Of String, PointData)

    Public Sub New(ByVal Points As Dictionary(Of String, PointData))
        Me.Points = Points
    End Sub
End Class

Public Enum E_Biomaterials
    NotDetermined
    Tissue
    Smear
    Sputum
    Lavage
    Alveolarwash
    Aspirate
    Other
End Enum

Public Class SampleMeasureData
    Inherits MeasureData

    Public Age As String
    Public Sex As String
    Public Biomaterial As E_Biomaterials = E_Biomaterials.NotDetermined

    Public Sub New(ByVal Points As Dictionary(Of String, PointData))
        MyBase.New(Points)
    End Sub
End Class

' The five control types of a run. Each array stays Nothing until the run holds that control.
Public Class ReagentsData(Of T)
    Public Kminus As T()
    Public Kplus1 As T()
    Public Kplus2 As T()
    Public BKplus As T()
    Public OKO As T()
End Class

' One set of measurements (source, processed or filtered).
Public Class RunResultsData
    Public Reagents As New ReagentsData(Of MeasureData)
    Public Samples As SampleMeasureData()
End Class

' What ExecuteCalculate returns for the run.
Public Class EndResultsData
    Public RunStatus As Boolean
    Public RunComment1 As String
    Public RunComment2 As String
    Public Reagents As New ReagentsData(Of EndResultData)
    Public Samples As EndResultData()
End Class

' The verdicts of one control or sample, and the Ct it reports. Res1 or Res2 stays Nothing where
' that test does not apply.
Public Class EndResultData
    Public Res1 As TestResultData(Of Res1AvailableValues)
    Public Res2 As TestResultData(Of Res2AvailableValues)
    Public AdditionalResults As New AdditionalResultsData
End Class

' ErrorMessage1 holds the English text, ErrorMessage2 the Russian one.
Public Class TestResultData(Of T)
    Public Result As T
    Public IsError As Boolean
    Public ErrorMessage1 As String
    Public ErrorMessage2 As String
End Class

' Both enums list the same members in the same order.
Public Enum Res1AvailableValues
    Positive
    Negative
    Controversial
    Ok
    Failure
    Contamination
    Invalid
End Enum

Public Enum Res2AvailableValues
    Positive
    Negative
    Controversial
    Ok
    Failure
    Contamination
    Invalid
End Enum

' The chain AdditionalResults.Mixes.mix1.Channels.Green/Yellow/Orange.Ct, built whole with it.
Public Class AdditionalResultsData
    Public Mixes As New MixesResultData
End Class

Public Class MixesResultData
    Public mix1 As New MixResultData
End Class

Public Class MixResultData
    Public Channels As New ChannelsResultData
End Class

Public Class ChannelsResultData
    Public Green As New ChannelResultData
    Public Yellow As New ChannelResultData
    Public Orange As New ChannelResultData
End Class

Public Class ChannelResultData
    Public Ct As Double
End Class
