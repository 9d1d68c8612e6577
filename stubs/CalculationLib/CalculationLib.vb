' Stand-in for the host program's plug-in library CalculationLib, which is not to be had here.
' It holds only the types and members that the plug-in uses, each collection created empty so
' that Add works. Nothing in it computes anything: the host fills a CalculationContext, calls
' ICalculator.Calculate and reads the ResultContext it gets back.

' What the host calls on the plug-in's Calculator class.
Public Interface ICalculator
    Function Calculate(ByVal context As CalculationContext) As ResultContext
End Interface

' One run as the host hands it over: the series settings, the description of each mix's channels
' and the measurements in three sets.
Public Class CalculationContext
    Public SerieValues As New Dictionary(Of String, Object)
    ' mix -> channel -> the host's description of that channel.
    Public ChannelsInfo As New Dictionary(Of String, Dictionary(Of String, String))
    Public SourceMeasuredValues As New MeasuredValuesContext
    Public ProcessedMeasuredValues As New MeasuredValuesContext
    Public FilteredMeasuredValues As New MeasuredValuesContext
End Class

' One set of measurements: the controls under their reagent keys, then the samples.
Public Class MeasuredValuesContext
    Public ReagentValues As New Dictionary(Of String, List(Of MeasureContext))
    Public Samples As New List(Of MeasureContext)
End Class

Public Class MeasureContext
    Public Points As New Dictionary(Of String, PointContext)
    Public Age As String
    Public Sex As String
    Public Biomaterial As String
End Class

Public Class PointContext
    Public Channels As New Dictionary(Of String, ChannelContext)
End Class

Public Class ChannelContext
    Public Values As New Dictionary(Of String, Object)
End Class

' What the plug-in gives back for the run.
Public Class ResultContext
    Public RunStatus As Boolean
    Public ErrorMessage1 As String
    Public ErrorMessage2 As String
    Public ReagentResults As New Dictionary(Of String, List(Of EndResult))
    Public SamplesResults As New List(Of EndResult)
End Class

Public Class EndResult
    Public TestResults As New Dictionary(Of String, Object)
    Public AdditionalMixResults As New Dictionary(Of String, AdditionalResultForMix)
End Class

Public Class EnumTestResult
    Public Result As String
    Public IsError As Boolean
    Public ErrorMessage1 As String
    Public ErrorMessage2 As String
End Class

Public Class AdditionalResultForMix
    Public ChannelResults As New Dictionary(Of String, AdditionalResultForChannel)
End Class

Public Class AdditionalResultForChannel
    Public Results As New Dictionary(Of String, Object)
End Class
