''' <summary>
''' 右侧页面的基类。
''' </summary>
Public Class MyPageRight
    Inherits UserControl
End Class
