' Lays out SingleArt children in a grid of equal-width columns, with about one column per 220
' pixels of available width. MeasureOverride sets each child's Width, measures it, and adds up the
' height of each row's tallest child. ArrangeOverride then places children left to right at their
' DesiredSize, wraps after the column count, and moves down by each row's tallest height. Both
' passes use the same helpers, so they agree on where rows break. Children of other types are
' neither measured nor arranged, and a zero or infinite width falls back to the base Panel
' behavior.
Imports System.Windows
Imports System.Windows.Controls

Public Class ArtPanel : Inherits Panel

    Protected Overrides Function MeasureOverride(ByVal constraint As System.Windows.Size) As System.Windows.Size
        If constraint.Width = 0 Or Double.IsInfinity(constraint.Width) Then
            Return MyBase.MeasureOverride(constraint)
        End If
        ' Converting the Double to Integer rounds it, so 700.6 becomes 701.
        Dim width As Integer = constraint.Width
        Dim childWidth As Integer = GetChildWidth(width)
        Dim columns As Integer = CalculateNumCols(width)
        Dim colCount As Integer = 0
        Dim totalHeight As Integer = 0
        Dim rowHeight As Integer = 0
        For Each child As SingleArt In Me.Children.OfType(Of SingleArt)()
            child.Width = childWidth
            child.Measure(constraint)
            If colCount = columns Then
                colCount = 0
            End If
            ' Each row is as tall as its tallest child, as ArrangeOverride lays it out.
            If colCount = 0 Then
                totalHeight += child.DesiredSize.Height
                rowHeight = child.DesiredSize.Height
            ElseIf rowHeight < child.DesiredSize.Height Then
                totalHeight += child.DesiredSize.Height - rowHeight
                rowHeight = child.DesiredSize.Height
            End If
            colCount += 1
        Next
        Return New Size(constraint.Width, totalHeight)
    End Function

    Private Function CalculateNumCols(ByVal width As Integer) As Integer
        ' Integer division turns 700 into 3 columns, and any width under 440 gives 1 column, never
        ' 0.
        Return Math.Max(1, width \ 220)
    End Function

    Private Function GetChildWidth(ByVal width As Integer) As Integer
        Dim columns As Integer = CalculateNumCols(width)
        ' The / operator divides as floating point and the result is rounded on return, so 700
        ' over 3 gives 233, and a row may end a pixel or two short of the full width.
        Return width / columns
    End Function

    Protected Overrides Function ArrangeOverride(ByVal finalSize As Size) As System.Windows.Size
        If CType(finalSize.Width, Integer) = 0 Or finalSize.Width = 0 Or Double.IsInfinity(finalSize.Width) Then
            Return MyBase.ArrangeOverride(finalSize)
        End If
        Dim childWidth As Integer = GetChildWidth(finalSize.Width)
        Dim columns As Integer = CalculateNumCols(finalSize.Width)
        Dim childLeft As Integer = 0
        Dim rowTop As Integer = 0
        Dim colCount As Integer = 0
        Dim maxHeight As Integer
        For Each child As SingleArt In Me.Children.OfType(Of SingleArt)()
            Dim childSize As Size = child.DesiredSize
            child.Arrange(New Rect(New Point(childLeft, rowTop), childSize))
            If maxHeight < childSize.Height Then
                maxHeight = CType(childSize.Height, Integer)
            End If
            childLeft += childWidth
            colCount += 1
            If colCount = columns Then
                childLeft = 0
                rowTop += maxHeight
                colCount = 0
                maxHeight = 0
            End If
        Next
        ' Adding maxHeight counts a last row that did not fill every column; after a full row it
        ' is already zero.
        Return New Size(finalSize.Width, rowTop + maxHeight)
    End Function
End Class
