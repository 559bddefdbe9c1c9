''' <summary>
''' Orders list items as text, ignoring letter case and a leading lowercase "the ". Two items
''' starting with "#" order by the number after it, so "#2" sorts before "#10" because 2 − 10 is
''' negative.
''' </summary>
Public Class clsListSort : Implements IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim s1 As String = x.ToString
        If s1.StartsWith("the ") Then s1 = s1.Remove(0, 4)
        Dim s2 As String = y.ToString
        If s2.StartsWith("the ") Then s2 = s2.Remove(0, 4)
        ' Only two "#" items compare by number; any other pair compares as text.
        If s1.StartsWith("#") And s2.StartsWith("#") Then
            s1 = s1.Remove(0, 1)
            s2 = s2.Remove(0, 1)
            Return CInt(Val(s1) - Val(s2))
        Else
            Return StrComp(s1, s2, CompareMethod.Text)
        End If

    End Function
End Class
