' Stand-in for the maker's general library (IXVINOR_ClassLib), which is not here: the small types
' the project calls (stopwatch, pair, log categories), written from their callers.

''' <summary>Stopwatch. With pLapMode each reading of ValueSeconds or ToString starts a new lap.</summary>
Public Class clsChrono
    Private ReadOnly _Watch As New Stopwatch
    Private ReadOnly _LapMode As Boolean

    Public Sub New(Optional ByVal pStart As Boolean = True, Optional ByVal pLapMode As Boolean = False)
        _LapMode = pLapMode
        If pStart Then _Watch.Start()
    End Sub

    Public Sub Start()
        _Watch.Start()
    End Sub

    Public Sub [Stop]()
        _Watch.Stop()
    End Sub

    ''' <summary>Seconds elapsed since the start (in lap mode, since the last reading).</summary>
    Public ReadOnly Property ValueSeconds As Double
        Get
            Dim s As Double = _Watch.Elapsed.TotalSeconds
            If _LapMode Then _Watch.Restart()
            Return s
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return ValueSeconds.ToString("0.000") & " s"
    End Function
End Class

''' <summary>A code and its value.</summary>
Public Class Duplet
    Public Property Code As String
    Public Property Value As String

    Public Sub New(ByVal pCode As String, ByVal pValue As String)
        Code = pCode : Value = pValue
    End Sub
End Class

''' <summary>Log levels (lower is more important, as the callers' log levels).</summary>
Public Enum IXVINOR_LogType
    CRITICAL_ERROR = 0
    EXECUTE = 4
End Enum

''' <summary>Log categories, used as log levels (lower is more important).</summary>
Public Enum en_CategoryLog
    InstallFeatures = 2
    InstallDBComponents = 3
    TechnicalFeatures = 4
    InfoLogs_Low = 6
    TechnicalFeatures_Low = 6
End Enum

''' <summary>Message levels, used as log levels (0 error, 1 warning, as the callers' log levels).</summary>
Public Enum BIS
    MES_ERROR = 0
    MES_WARNING = 1
End Enum
