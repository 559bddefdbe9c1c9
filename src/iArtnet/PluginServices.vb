Imports System.Reflection

''' <summary>
''' Finds plug-ins: the public classes of a folder's DLLs that implement an interface, named by its
''' full name.
''' </summary>
Public Class PluginServices
    Public Structure AvailablePlugin
        Public AssemblyPath As String
        Public ClassName As String
    End Structure

    Public Shared Function FindPlugins(ByVal Folder As String, ByVal InterfaceName As String) As AvailablePlugin()
        Dim Plugins As New List(Of AvailablePlugin)
        For Each DllFile As String In IO.Directory.GetFiles(Folder, "*.dll")
            Try
                For Each PluginType As Type In Assembly.LoadFrom(DllFile).GetExportedTypes()
                    ' The interface is asked first: Mono overflows its stack on IsClass for some outside types.
                    If PluginType.GetInterface(InterfaceName) IsNot Nothing AndAlso PluginType.IsClass AndAlso Not PluginType.IsAbstract Then
                        Plugins.Add(New AvailablePlugin With {.AssemblyPath = DllFile, .ClassName = PluginType.FullName})
                    End If
                Next
            Catch ex As Exception
                ' A DLL that cannot be loaded holds no plug-in.
            End Try
        Next
        Return Plugins.ToArray()
    End Function

    Public Shared Function CreateInstance(ByVal Plugin As AvailablePlugin) As Object
        Return Assembly.LoadFrom(Plugin.AssemblyPath).CreateInstance(Plugin.ClassName)
    End Function
End Class
