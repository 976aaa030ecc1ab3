' Loads a WPF resource dictionary of UI strings for one language into the application's merged
' resources, replacing the previous one on change, and looks strings up in it. Until Init or
' SetLanguage has loaded a dictionary, Translate returns the fallback text.
Imports System.Windows

Public Module ModLanguage
    Private CurrentLang As String = ""
    Private CurrentDict As ResourceDictionary = Nothing

    Public Sub Init()
        Dim lang As String = Settings.Get(Of String)("UiLanguage", Nothing)
        If String.IsNullOrEmpty(lang) Then lang = "zh-CN"
        SetLanguage(lang)
    End Sub

    Public Sub SetLanguage(ByVal lang As String)
        ' Repeating the current language returns early, so the dictionary is not reloaded.
        If lang = CurrentLang Then Return
        CurrentLang = lang
        Dim newDict As New ResourceDictionary()
        newDict.Source = New Uri("pack://application:,,,/Lang/" & lang & ".xaml")
        ' Only the dictionary this module added is removed, so one language dictionary stays
        ' merged.
        If CurrentDict IsNot Nothing AndAlso Application.Current.Resources.MergedDictionaries.Contains(CurrentDict) Then
            Application.Current.Resources.MergedDictionaries.Remove(CurrentDict)
        End If
        Application.Current.Resources.MergedDictionaries.Add(newDict)
        CurrentDict = newDict
    End Sub

    Public Function Translate(ByVal key As String) As String
        ' The key is its own fallback, so a missing key "Title" returns "Title".
        Return Translate(key, key)
    End Function

    Public Function Translate(ByVal key As String, ByVal defaultText As String) As String
        If CurrentDict Is Nothing Then Return defaultText
        If CurrentDict.Contains(key) Then
            Return CurrentDict(key).ToString()
        End If
        Return defaultText
    End Function

    Public Function GetLanguage() As String
        Return CurrentLang
    End Function

End Module
