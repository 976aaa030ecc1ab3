Public Class MyScrollViewer
    Inherits ScrollViewer

    ''' <summary>
    ''' Nothing in the program leaves a page, so this setting has no behaviour to carry.
    ''' </summary>
    Public Property ScrollToTopWithLeft As Boolean
End Class
