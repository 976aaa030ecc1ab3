''' <summary>
''' Holds the application's folder, read from the current AppDomain.
''' </summary>
Public Module Paths

    ''' <summary>
    ''' 程序所在文件夹，以分隔符结尾。
    ''' </summary>
    Public ReadOnly Base As String = AppDomain.CurrentDomain.BaseDirectory

End Module
