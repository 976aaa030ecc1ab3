''' <summary>
''' Gives the rest of the program a status line, a one-button dialog and background threads. Hint
''' can be called from any thread: it queues its work on the UI dispatcher without waiting, then
''' writes to the LabHint label of the main window, which must be a FormMain. The colour comes from
''' the enum member's name, so HintType.Red becomes the brush "Red". MyMsgBox builds its window in
''' code, owned by and centred on the main window. Its button is the default, so Enter closes it,
''' and ShowDialog blocks the caller until then. RunInNewThread marks its thread as background, so
''' that thread does not keep the process alive on exit.
''' </summary>
Public Module ModMain

    Public Enum HintType
        Blue
        Green
        Red
    End Enum

    ''' <summary>
    ''' 在主窗口底部显示提示。可从任意线程调用。
    ''' </summary>
    Public Sub Hint(Text As String, Type As HintType)
        Application.Current.Dispatcher.InvokeAsync(
            Sub()
                Dim Lab As TextBlock = CType(Application.Current.MainWindow, FormMain).LabHint
                Lab.Text = Text
                ' The names of HintType are WPF colour names.
                Lab.Foreground = New BrushConverter().ConvertFromString(Type.ToString())
            End Sub)
    End Sub

    ''' <summary>
    ''' 显示一个只有一个按钮的模态对话框。
    ''' </summary>
    Public Sub MyMsgBox(Caption As String, Title As String, Button1 As String)
        Dim Box As New Window With {.Title = Title, .Owner = Application.Current.MainWindow, .SizeToContent = SizeToContent.WidthAndHeight,
            .WindowStartupLocation = WindowStartupLocation.CenterOwner, .ResizeMode = ResizeMode.NoResize}
        Dim Btn As New MyButton With {.Text = Button1, .Padding = New Thickness(9, 8, 9, 8), .Margin = New Thickness(0, 15, 0, 0),
            .HorizontalAlignment = HorizontalAlignment.Right, .IsDefault = True}
        AddHandler Btn.Click, Sub() Box.Close()
        Dim Panel As New StackPanel With {.Margin = New Thickness(25, 20, 25, 20)}
        Panel.Children.Add(New TextBlock With {.Text = Caption, .MaxWidth = 400, .TextWrapping = TextWrapping.Wrap})
        Panel.Children.Add(Btn)
        Box.Content = Panel
        Box.ShowDialog()
    End Sub

    ''' <summary>
    ''' 在新的后台线程中运行。
    ''' </summary>
    Public Sub RunInNewThread(Action As Action, Name As String)
        Dim Th As New Thread(Sub() Action()) With {.Name = Name, .IsBackground = True}
        Th.Start()
    End Sub

End Module
