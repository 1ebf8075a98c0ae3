Namespace RenleTro
    ''' <summary>
    ''' Writes one line, the level and the formatted message, to standard error.
    ''' </summary>
    Friend Module Logger
        Public Enum LogLevel
            Warning
            [Error]
        End Enum

        Public Sub Log(ByVal level As LogLevel, ByVal format As String, ByVal ParamArray args() As Object)
            Console.Error.WriteLine("{0}: {1}", level, String.Format(format, args))
        End Sub
    End Module
End Namespace
