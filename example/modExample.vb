''' <summary>
''' Passes every byte of standard input to clsConsole and prints each field it reports.
''' </summary>
Module modExample
#Region "Variables"
    Private WithEvents myConsole As New clsConsole
#End Region
#Region "Read Functions"
    Sub Main()
        Dim myInput As IO.Stream = Console.OpenStandardInput()
        Dim iByte As Integer = myInput.ReadByte()
        ' ReadByte returns -1 only at the end of input, so every byte from 0 to 255 is passed on
        ' and the loop stops there.
        Do While iByte <> -1
            myConsole.PassByte(CByte(iByte))
            iByte = myInput.ReadByte()
        Loop
    End Sub
    Private Sub myConsole_DataReady(ByVal Data_Fields() As String) Handles myConsole.DataReady
        For i As Integer = 0 To Data_Fields.Length - 1
            ' Each value is labelled with the name at the same index of AvailableDataFields.
            Console.WriteLine(myConsole.AvailableDataFields(i) & "=" & Data_Fields(i))
        Next
        ' A blank line separates one report from the next.
        Console.WriteLine()
    End Sub
    Private Sub myConsole_ChangeDrawSpeed(ByVal HighSpeed As Boolean) Handles myConsole.ChangeDrawSpeed
        Console.WriteLine("HighSpeed=" & HighSpeed)
    End Sub
#End Region
End Module
