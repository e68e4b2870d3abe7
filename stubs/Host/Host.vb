' Stand-in for the CAD program's part that runs a plug-in (ZWCAD's or AutoCAD's): it loads the
' plug-in assembly, creates its IExtensionApplication class, calls Initialize, runs the command or
' LISP function named on the command line with the other words as Text values, prints the
' returned list and calls Terminate.
' Usage: mono CADHost.exe PLUGIN.dll NAME [WORD...]
Imports System.Reflection
Imports ZwSoft.ZwCAD.DatabaseServices

Public Module Host
    Function Main(args As String()) As Integer
        Dim values = Run(args(0), args(1), args.Skip(2).ToArray())
        If values Is Nothing Then
            Console.Error.WriteLine("Unknown command: " & args(1))
            Return 1
        End If
        Console.WriteLine("(" & String.Join(" ", values.Select(Function(v) """" & v & """")) & ")")
        Return 0
    End Function

    ''' <summary>
    ''' Runs the command or LISP function name of the plug-in at path, as the CAD program does, and
    ''' gives the values that it returns (none for a command), or Nothing when the name is unknown.
    ''' </summary>
    Public Function Run(path As String, name As String, ParamArray words As String()) As Object()
        Dim plugin = Assembly.LoadFrom(path).GetTypes().First(Function(t) t.GetInterface("IExtensionApplication") IsNot Nothing)
        Dim extension = plugin.GetInterface("IExtensionApplication")
        Dim app = Activator.CreateInstance(plugin)
        extension.GetMethod("Initialize").Invoke(app, Nothing)
        Try
            For Each method In plugin.GetMethods()
                For Each attribute As Object In method.GetCustomAttributes(False)
                    If {"CommandMethodAttribute", "LispFunctionAttribute"}.Contains(attribute.GetType().Name) AndAlso attribute.GlobalName = name Then
                        Return Invoke(app, method, words)
                    End If
                Next
            Next
            Return Nothing
        Finally
            extension.GetMethod("Terminate").Invoke(app, Nothing)
        End Try
    End Function

    Private Function Invoke(app As Object, method As MethodInfo, words As String()) As Object()
        If method.GetParameters().Length = 0 Then
            method.Invoke(app, Nothing)
            Return New Object() {}
        End If
        Dim args As New ResultBuffer(words.Select(Function(w) New TypedValue(LispDataType.Text, w)).ToArray())
        Dim result As ResultBuffer = method.Invoke(app, New Object() {args})
        Return result.AsArray().Select(Function(v) v.Value).ToArray()
    End Function
End Module
