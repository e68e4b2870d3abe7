Imports Microsoft.Win32

Public Class RALDAVOTests
    <Fact>
    Public Sub RaldavoUploadsTheInformationFileToDADOS()
        Dim key = "HKEY_CURRENT_USER\Software\Valnero\MEMORIALCAD"
        Dim drvt = Directory.CreateDirectory(Path.Combine(TEMP, "drvt")).FullName & "/"
        Registry.SetValue(key, "#DRVT", drvt)
        Registry.SetValue(key, "#CADV", "2021")
        Registry.SetValue(key, "NSERIE", "MC12345")
        Registry.SetValue(key & "\2021", "NSERIE0", "S00042")
        Registry.SetValue(key & "\2021", "NEMPRESA", "Empresa")
        Registry.SetValue(key & "\2021", "NUSUARIO", "Fulano")
        File.WriteAllText("MEMORIALCAD.VLX", "")
        Try
            Raldavo()
        Finally
            File.Delete("MEMORIALCAD.VLX")
        End Try
        Dim name = Path.GetFileName(Directory.GetFiles(drvt).Single())
        Assert.Matches("^MEMORIALCAD_S00042_\d{8}_\d{8}\.TXT$", name)
        Assert.Equal({"pc1", "user1", name.Substring(19, 17), "MC12345", "Empresa", "Fulano", "2021"},
                     NoFTP("DADOS/" & name).Split({vbLf}, StringSplitOptions.RemoveEmptyEntries))
    End Sub

    <Fact>
    Public Sub NoConnectionWhereNothingAnswers()
        Assert.False(New FTP.RALDAVO().ExisteConexaoInternet("http://localhost:9/"))
    End Sub
End Class
