''' <summary>
''' 设置：IXNOLOR\Setup.ini 中每行一项，格式为 Key:Value。
''' </summary>
Public Module Settings

    Public Function [Get](Of T)(Key As String, DefaultValue As T) As T
        Dim FilePath As String = "IXNOLOR\Setup.ini"
        ' The relative path follows the working directory, and DefaultValue is returned when the
        ' file is missing.
        If Not File.Exists(FilePath) Then Return DefaultValue
        For Each Line As String In File.ReadAllLines(FilePath)
            ' The split limit of 2 keeps later colons in the value, so "a:b:c" gives key "a" and
            ' value "b:c".
            Dim Parts() As String = Line.Split({":"c}, 2)
            ' The first matching line wins, and ChangeType turns "5" into 5 for an Integer.
            If Parts.Length = 2 AndAlso Parts(0).Trim() = Key Then Return CType(Convert.ChangeType(Parts(1).Trim(), GetType(T)), T)
        Next
        Return DefaultValue
    End Function

End Module
