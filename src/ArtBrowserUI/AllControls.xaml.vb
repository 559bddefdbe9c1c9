Imports System.Windows.Controls

Public Partial Class AllControls : Inherits UserControl

End Class
