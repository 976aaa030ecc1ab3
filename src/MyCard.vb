''' <summary>
''' 卡片：顶部显示标题，XAML 中的内容显示在其下方（内容的上边距为标题留出位置）。
''' </summary>
Public Class MyCard
    Inherits Grid

    Private ReadOnly LabTitle As New TextBlock With {.Margin = New Thickness(25, 17, 25, 0), .FontSize = 14, .FontWeight = FontWeights.Bold}

    Public Sub New()
        LabTitle.SetResourceReference(TextBlock.ForegroundProperty, "ColorBrush3")
        Children.Add(LabTitle)
    End Sub

    Public Property Title As String
        Get
            Return LabTitle.Text
        End Get
        Set(value As String)
            LabTitle.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Only ever False: the card does not fold.
    ''' </summary>
    Public Property CanSwap As Boolean
End Class
