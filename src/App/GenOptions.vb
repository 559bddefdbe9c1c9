''' <summary>
''' Reads and writes string options in the Visual Basic per-user settings store under application
''' "iArt", section "Amazon", falling back to a default.
''' </summary>
Public Module GenOptions
    Public Function GetOption(ByVal OptionName As String, Optional ByVal DefaultOption As String = "") As String
        Return GetSetting("iArt", "Amazon", OptionName, DefaultOption)
    End Function
    Public Sub SaveOption(ByVal OptionName As String, ByVal OptionValue As String)
        SaveSetting("iArt", "Amazon", OptionName, OptionValue)
    End Sub
End Module
