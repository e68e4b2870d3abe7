Imports System.IO
Imports System.Net

''' <summary>
''' Shown modeless and closed right after: as it loads, it writes the installations of the serial
''' XNSERIE into the file ARQXXX, one a line.
''' </summary>
Public Class FormFTPLISTAINS
    Inherits Form

    Private Sub FormFTPLISTAINS_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        File.WriteAllLines(ARQXXX, LISTAINS())
    End Sub

    ''' <summary>
    ''' The installations of XNSERIE: the files that PELROTORINS uploaded for it, in DADOSINS000/
    ''' when characters 4 to 6 of the serial are "000", else in DADOSINS/.
    ''' </summary>
    Public Shared Function LISTAINS() As String()
        Dim PASTA As String = "DADOSINS/"
        If Mid(XNSERIE, 4, 3) = "000" Then PASTA = "DADOSINS000/"
        Dim REQ As FtpWebRequest = WebRequest.Create("ftp://vendor.example/public/" & PASTA)
        REQ.Credentials = New NetworkCredential("FTP_USER", "FTP_PASSWORD")
        REQ.Method = WebRequestMethods.Ftp.ListDirectory
        Using LEITOR As New StreamReader(REQ.GetResponse().GetResponseStream())
            Return LEITOR.ReadToEnd().Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries) _
                .Where(Function(NOME) NOME.StartsWith(XNSERIE & "_")).ToArray()
        End Using
    End Function

End Class

''' <summary>
''' Modal window that shows the installations of the serial XNSERIE, read from the server as it
''' opens.
''' </summary>
Public Class FormFTPGERINS
    Inherits Form

    Private LSTINS As New ListBox With {.Name = "LSTINS", .Dock = DockStyle.Fill}

    Private Sub FormFTPGERINS_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Text = XNSERIE
        Controls.Add(LSTINS)
        LSTINS.Items.AddRange(FormFTPLISTAINS.LISTAINS())
    End Sub

End Class
