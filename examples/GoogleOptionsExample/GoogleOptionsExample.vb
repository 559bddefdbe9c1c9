' Example for the Google plug-in's options dialog: shows it and, once it is closed, prints the
' options that are saved.
Imports System.Windows.Forms
Imports GooglePlugin

Module GoogleOptionsExample
    <STAThread()>
    Sub Main()
        Application.Run(New frmOptions)
        For Each Name As String In New String() {"SquareOnly", "SquareValue", "MinWidth", "MinHeight"}
            Console.WriteLine(Name & " = " & GenOptions.GetOption(Name, "(not saved)"))
        Next
    End Sub
End Module
