' Exception whose Message is always the fixed text about QueryPerformanceCounter in coredll
' returning 0.
Imports System

Namespace Stopwatch
Public Class StopwatchException
    Inherits ApplicationException

    Public Overrides ReadOnly Property Message() As String
        Get
            Dim msg As String

            msg = "Stopwatch: QueryPerformanceCounter[coredll] returned 0"
            Return msg
        End Get
    End Property
End Class
End Namespace
