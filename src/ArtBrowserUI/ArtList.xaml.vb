' Fills two dependency properties with sample data when the control loads: a list of album records
' and a matching list of their names. Each list holds six entries, numbered 0 to 5. The CLR
' properties read and write those dependency properties through GetValue and SetValue.
Imports System.Windows
Imports System.Windows.Controls
Public Partial Class ArtList : Inherits UserControl
    ''' <summary>
    ''' This is a value type, so reading an entry from AlbumList gives a copy, and changing that
    ''' copy leaves the stored entry unchanged.
    ''' </summary>
    Public Structure AlbumType
        Public Sub New(ByVal name As String, ByVal image As String)
            AlbumName = name
            _AlbumImage = image
        End Sub
        Public Property AlbumName As String
            Get
                Return _AlbumName
            End Get
            Set(ByVal value As String)
                _AlbumName = value
            End Set
        End Property
        Public _AlbumName As String
        Public _AlbumImage As String
    End Structure
    Public Shared ReadOnly AlbumListProperty As DependencyProperty = DependencyProperty.Register("AlbumList", GetType(List(Of AlbumType)), GetType(ArtList))
    Public Shared ReadOnly CustomListProperty As DependencyProperty = DependencyProperty.Register("Custom", GetType(List(Of String)), GetType(ArtList))

    Private Sub ArtList_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Dim Albums As New List(Of AlbumType)
        Dim CustList As New List(Of String)
        ' The bounds are inclusive, so six albums are made, and both lists get the same text for
        ' each number, for example "Album 3".
        For albumnumber As Integer = 0 To 5

            Albums.Add(New AlbumType("Album " & albumnumber, ""))
            CustList.Add("Album " & albumnumber)
        Next
        ' Assigning a new list object is what raises the property change; adding items to a list
        ' already assigned would not.
        AlbumList = Albums
        CustomList = CustList
    End Sub

    Public Property CustomList As List(Of String)
        Get
            Return GetValue(CustomListProperty)
        End Get
        Set(value As List(Of String))
            SetValue(CustomListProperty, value)
        End Set
    End Property


    Public Property AlbumList As List(Of AlbumType)
        Get
            Return GetValue(AlbumListProperty)
        End Get
        Set(ByVal value As List(Of AlbumType))
            SetValue(AlbumListProperty, value)
        End Set
    End Property
End Class
