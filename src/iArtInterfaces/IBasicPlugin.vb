''' <summary>
''' Name and version text shared by every plugin interface.
''' </summary>
Public Interface IBasicPlugin
    ReadOnly Property Name() As String
    Function GetVersion() As String
End Interface
