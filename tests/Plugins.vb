Imports System.Net

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the plug-ins as the CAD program does, through the host stand-in, in a folder of their own
''' that is TEMP and the current folder, holding the stand-in drive E.
''' </summary>
Public Module Plugins
    Public ReadOnly TEMP As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName

    Sub New()
        Environment.SetEnvironmentVariable("TEMP", TEMP)
        Environment.SetEnvironmentVariable("COMPUTERNAME", "pc1")
        Environment.SetEnvironmentVariable("USERNAME", "user1")
        Directory.SetCurrentDirectory(TEMP)
        Directory.CreateDirectory("E:")
    End Sub

    Public Function Lisp(name As String, ParamArray words As String()) As Object()
        Return Host.Run(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PELROTOR.dll"), name, words)
    End Function

    Public Function Raldavo() As Object()
        Return Host.Run(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "FTP.dll"), "RALDAVO")
    End Function

    ''' <summary>The text of a file on the FTP stand-in, under public/.</summary>
    Public Function NoFTP(name As String) As String
        Dim client As New WebClient With {.Credentials = New NetworkCredential("FTP_USER", "FTP_PASSWORD")}
        Return client.DownloadString("ftp://vendor.example/public/" & name)
    End Function

    ''' <summary>
    ''' Hands the first window that opens to action and then closes it, so that a modal window
    ''' doesn't wait for a person.
    ''' </summary>
    Public Sub Drive(action As Action(Of Form))
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                If Application.OpenForms.Count = 0 Then Return
                timer.Stop()
                Dim form = Application.OpenForms(0)
                Try
                    action(form)
                Finally
                    form.Close()
                End Try
            End Sub
        timer.Start()
    End Sub
End Module
