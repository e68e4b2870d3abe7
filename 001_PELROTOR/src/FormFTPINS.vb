''' <summary>
''' Shown modeless and closed right after, so the work is done as the window loads: the local
''' file ARQDAT is uploaded to ftp://vendor.example/public/ &amp; ARQFTP.
''' </summary>
Public Class FormFTPINS
    Inherits Form

    Private Sub FormFTPINS_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim RAL As New FTP.RALDAVO
        RAL.UploadFile(ARQDAT, "ftp://vendor.example/public/" & ARQFTP, "FTP_USER", "FTP_PASSWORD")
    End Sub

End Class

''' <summary>
''' The upload of FormFTPINS, for PELROTORINSVIR.
''' </summary>
Public Class FormFTPINSVIR
    Inherits FormFTPINS
End Class

''' <summary>
''' The upload of FormFTPINS, for PELROTORTXT.
''' </summary>
Public Class FormFTPTXT
    Inherits FormFTPINS
End Class
