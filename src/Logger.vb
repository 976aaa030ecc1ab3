Namespace Global.MeloongCore

    ''' <summary>
    ''' Chooses whether a log entry is also shown on screen as well as written to the file.
    ''' </summary>
    Public Enum LogBehavior
        None
        ''' <summary>
        ''' In a Debug build, the text is also shown with Hint.
        ''' </summary>
        ToastIfDebug
    End Enum

    ''' <summary>
    ''' 日志：写入 IXNOLOR\Log（日期）.txt。
    ''' </summary>
    Public Module Logger

        Public Sub Info(Text As String, Behavior As LogBehavior)
            Write("Info", Text, Behavior, PCL.HintType.Blue)
        End Sub

        Public Sub Warn(Text As String, Behavior As LogBehavior)
            Write("Warn", Text, Behavior, PCL.HintType.Red)
        End Sub

        Private Sub Write(Level As String, Text As String, Behavior As LogBehavior, Type As PCL.HintType)
            ' Creating the folder first keeps AppendAllText from failing on a missing directory;
            ' the call does nothing if the folder exists, and the relative path follows the
            ' working directory.
            Directory.CreateDirectory("IXNOLOR")
            ' A new file is started each day, and an Info entry written at 14:05:09 reads
            ' "[14:05:09] [Info] text".
            File.AppendAllText($"IXNOLOR\Log{Date.Now:yyyy-MM-dd}.txt", $"[{Date.Now:HH:mm:ss}] [{Level}] {Text}{Environment.NewLine}")
#If DEBUG Then
            ' Only Debug builds compile this line, so Release builds ignore Behavior.
            If Behavior = LogBehavior.ToastIfDebug Then PCL.Hint(Text, Type)
#End If
        End Sub

    End Module

End Namespace
