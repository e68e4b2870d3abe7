Public Class PELROTORTests
    Const CHAVE = "^[0-9A-F]{4}-[0-9A-F]{4}$"

    <Fact>
    Public Sub ValnerochavexShowsTheKeyOfTheLetterTyped()
        Dim key As String = Nothing
        Drive(Sub(form)
                  form.Controls("TXTLETRA").Text = "E"
                  CType(form.Controls("BTNCHAVE"), Button).PerformClick()
                  key = form.Controls("LBLCHAVE").Text
              End Sub)
        Assert.Empty(Lisp("VALNEROCHAVEX"))
        Assert.Matches(CHAVE, key)
        Assert.Equal(Lisp("VALNEROINFOCHAVEX", "E")(0), key)
    End Sub

    <Fact>
    Public Sub ValneroinfochavexWarnsWhenTheDriveCantBeRead()
        Dim caption As String = Nothing
        Drive(Sub(form) caption = form.Text)
        Assert.Equal({"00-"}, Lisp("VALNEROINFOCHAVEX", "Q"))
        Assert.Equal("Erro ao conseguir dados para a chave.", caption)
    End Sub

    <Fact>
    Public Sub ValneroinfonchavexFindsTheVersionsExecutableAtADriveRoot()
        Dim root = DriveInfo.GetDrives().First(Function(d) d.IsReady AndAlso d.DriveType = DriveType.Fixed).Name
        Dim exe = Path.Combine(root, "MEMORIALCADV6_TESTE.exe")
        File.WriteAllText(exe, "")
        Try
            Assert.Matches(CHAVE, Lisp("VALNEROINFONCHAVEX", "V6")(0))
            Assert.Equal({""}, Lisp("VALNEROINFONCHAVEX", "V8"))
            Dim renamed = Path.Combine(root, "TOPOCAD2000V8_TESTE.exe")
            File.Move(exe, renamed)
            exe = renamed
            Assert.Matches(CHAVE, Lisp("VALNEROINFONCHAVEX", "V8")(0))
            Assert.Equal({""}, Lisp("VALNEROINFONCHAVEX", "V6"))
        Finally
            File.Delete(exe)
        End Try
    End Sub

    ''' <summary>
    ''' Mono 6.8 doesn't hand a URL on to xdg-open; it only starts a program that the URL names on
    ''' PATH. The test puts such programs there to see which URLs ABRE_URL started.
    ''' </summary>
    <Fact>
    Public Sub AbreUrlStartsOnlyHttpAndHttpsUrls()
        Dim programs = Path.Combine(TEMP, "path"), opened = Path.Combine(TEMP, "opened")
        For Each scheme In {"http", "ftp"}
            Dim program = Path.Combine(programs, scheme & ":", "vendor.example", "abre")
            Directory.CreateDirectory(Path.GetDirectoryName(program))
            File.WriteAllText(program, "#!/bin/sh" & vbLf & "echo ""$0"" >> " & opened & vbLf)
            Process.Start("chmod", "+x " & program).WaitForExit()
        Next
        Dim searchPath = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", programs & ":" & searchPath)
        Try
            For Each url In {"ftp://vendor.example/abre", "", "http://vendor.example/abre"}
                Assert.Equal({"OKX"}, Lisp("ABRE_URL", url))
            Next
        Finally
            Environment.SetEnvironmentVariable("PATH", searchPath)
        End Try
        For i = 1 To 50
            If File.Exists(opened) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.Equal({programs & "/http://vendor.example/abre"}, File.ReadAllLines(opened))
    End Sub

    <Fact>
    Public Sub ValneroLabelPendriveLabelsTheDrive()
        Assert.Equal({"OKX"}, Lisp("VALNERO_LABEL_PENDRIVE", "E:\", "NOVO"))
        Assert.Equal("NOVO", File.ReadAllText("E:/.label").Trim())
    End Sub

    <Fact>
    Public Sub ImpaltghGivesTheStatusAndTheElevation()
        Assert.Equal({"OK", "532.00"}, Lisp("IMPALTGH", "-23.5", "-46.6", "KEY"))
        Assert.Equal({"OK", "1200.00"}, Lisp("IMPALTGH", "10", "20", "KEY"))
        Assert.Equal({"REQUEST_DENIED", "0"}, Lisp("IMPALTGH", "10", "20", ""))
    End Sub

    <Fact>
    Public Sub PelrotorinsUploadsByTheSerialsFolderAndTheListsNameThem()
        File.WriteAllText(Path.Combine(TEMP, "$$$D1.IPG"), "instalacao")
        Assert.Equal({"OKX"}, Lisp("PELROTORINS", "D1", "ABC000X"))
        Assert.Equal({"OKX"}, Lisp("PELROTORINS", "D1", "ABC123X"))
        Assert.Equal("instalacao", NoFTP("DADOSINS000/ABC000X_PC1_USER1.TXT"))
        Assert.Equal("instalacao", NoFTP("DADOSINS/ABC123X_PC1_USER1.TXT"))

        For Each serial In {"ABC000X", "ABC123X"}
            Assert.Equal({"OK"}, Lisp("PELROTORLISTAINS", serial))
            Assert.Equal({serial & "_PC1_USER1.TXT"}, File.ReadAllLines(Path.Combine(TEMP, "$$$" & serial)))
        Next
        Assert.Equal({"OK"}, Lisp("PELROTORLISTAINS", "NONE000"))
        Assert.Empty(File.ReadAllLines(Path.Combine(TEMP, "$$$NONE000")))

        Dim shown As String() = Nothing
        Drive(Sub(form) shown = CType(form.Controls("LSTINS"), ListBox).Items.Cast(Of String)().ToArray())
        Assert.Equal({"OKX"}, Lisp("PELROTORGERINS", "ABC000X"))
        Assert.Equal({"ABC000X_PC1_USER1.TXT"}, shown)
    End Sub

    <Fact>
    Public Sub PelrotorinsvirUploadsToDADOSINSVIR()
        File.WriteAllText(Path.Combine(TEMP, "$$$D2.VIR"), "virtual")
        Assert.Equal({"OKX"}, Lisp("PELROTORINSVIR", "D2", "ABC000X"))
        Assert.Equal("virtual", NoFTP("DADOSINSVIR/ABC000X_PC1_USER1.TXT"))
    End Sub

    <Fact>
    Public Sub PelrotortxtAppendsToTheLogAndUploadsIt()
        Assert.Equal({"OKX"}, Lisp("PELROTORTXT", "T1", "primeiro", "S03"))
        Assert.Equal({"OKX"}, Lisp("PELROTORTXT", "T1", "segundo", "S03"))
        Dim log = File.ReadAllLines(Path.Combine(TEMP, "$$$T1.LOG"))
        Assert.Matches("^\d\d-\d\d-\d\d \d\d:\d\d:\d\d <<<$", log(0))
        Assert.Matches("^\d\d-\d\d-\d\d \d\d:\d\d:\d\d \* segundo <<<$", log(1))
        Assert.Equal(log, NoFTP("DADOSTXT/T1_S03_PC1_USER1.TXT").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries))
    End Sub
End Class
