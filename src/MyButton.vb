''' <summary>
''' A button with a string-typed Text property that is stored in the button's Content.
''' </summary>
Public Class MyButton
    Inherits Button

    ''' <summary>
    ''' 按钮上显示的文本。
    ''' </summary>
    Public Property Text As String
        Get
            Return Content
        End Get
        Set(value As String)
            Content = value
        End Set
    End Property
End Class
