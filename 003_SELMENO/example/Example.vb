''' <summary>
''' Prints the digits of its argument, as SomenteNumeros gives them.
''' </summary>
Module Example
    Sub Main(ByVal args As String())
        Console.WriteLine(SomenteNumeros(args(0)))
    End Sub
End Module
