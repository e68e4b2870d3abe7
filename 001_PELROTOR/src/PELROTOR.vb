' A ZwCAD plug-in that exposes one command and several LISP functions. It turns drive volume
' serial numbers into "XXXX-XXXX" codes, opens web links, relabels a volume and queries an
' elevation web service. It also builds temp-file and upload names in shared fields before showing
' a form. Each LISP function reads its arguments by position from the ResultBuffer, casts each one
' to TypedValue, and returns a text ResultBuffer to the caller. The functions share no state
' within this class, except that the shared name fields are overwritten by each call that sets
' them.
Imports Microsoft.VisualBasic
Imports System.IO
Imports System.Security.Cryptography
Imports System

Imports ZwSoft.ZwCAD.Runtime
Imports ZwSoft.ZwCAD.Geometry
Imports ZwSoft.ZwCAD.ApplicationServices
Imports ZwSoft.ZwCAD.EditorInput
Imports ZwSoft.ZwCAD.DatabaseServices


''' <summary>
''' Implements IExtensionApplication so ZwCAD can load the class. The CommandMethod and LispFunction
''' attributes register each public method under the quoted name.
''' </summary>
Public Class PELROTOR
    Implements ZwSoft.ZwCAD.Runtime.IExtensionApplication

    ''' <summary>
    ''' The ANSI variant of the kernel32 call. The name buffers are passed as preallocated strings,
    ''' with their lengths, so the API can write into them in place; the serial number comes back
    ''' through the ByRef Integer.
    ''' </summary>
    Private Declare Function GetVolumeInformation Lib "kernel32" Alias "GetVolumeInformationA" _
    (ByVal lpRootPathName As String, _
     ByVal lpVolumeNameBuffer As String, _
     ByVal nVolumeNameSize As Integer, _
     ByRef lpVolumeSerialNumber As Integer, _
     ByRef lpMaximumComponentLength As Integer, _
     ByRef lpFileSystemFlags As Integer, _
     ByVal lpFileSystemNameBuffer As String, _
     ByVal nFileSystemNameSize As Integer) As Integer

    ''' <summary>
    ''' Sets a volume's label through kernel32, taking a root path such as "E:\" and the new label
    ''' text.
    ''' </summary>
    Private Declare Function SetVolumeLabel Lib "kernel32" Alias "SetVolumeLabelA" _
    (ByVal lpRootPathName As String, _
     ByVal lpVolumeName As String) As Long
    'Aplicação pode inicializar algo aqui...
    Sub Initialize() Implements IExtensionApplication.Initialize

    End Sub
    'Aplicação pode terminar algo aqui...
    Sub Terminate() Implements IExtensionApplication.Terminate

    End Sub

    <CommandMethod("VALNEROCHAVEX")> _
    Public Sub NewCmdMCX()
        ' ShowModalDialog blocks until the user closes the form, so Close runs only after the
        ' dialog has ended.
        Dim frmX As New FormCHAVEX
        Application.ShowModalDialog(frmX)
        frmX.Close()
    End Sub

    <LispFunction("VALNEROINFONCHAVEX")> _
    Public Function VALNEROINFONCHAVEX(ByVal rbfArgs As ResultBuffer) As ResultBuffer
        ' Arguments arrive in the order the LISP call passed them; index 0 is the version tag
        ' compared below.
        Dim lispValueArray As Array = rbfArgs.AsArray
        Dim VL1 As String
        VL1 = CType(lispValueArray(0), ZwSoft.ZwCAD.DatabaseServices.TypedValue).Value

        Dim DirNAME As String, vlvname As String
        Dim vlSerial As Integer, vlmaxlen As Integer, vlflags As Integer
        Dim vlSN As String, vlS1 As String, vlS2 As String, vlS3 As String
        Dim ST1 As String, ST2 As String, DSN As String


        ' Picks the executable-name prefix. V5, V6 and V7 share one prefix, and any other tag, or
        ' none, gets the default.
        DSN = "TOPOCAD2000"
        If VL1 = "V5" Then DSN = "MEMORIALCAD"
        If VL1 = "V6" Then DSN = "MEMORIALCAD"
        If VL1 = "V7" Then DSN = "MEMORIALCAD"

        vlS2 = ""
        ' Scans every drive except C:\ that is ready and is removable or fixed. The result ends up
        ' as whatever the last such drive left in vlS2.
        For Each MyDrive As System.IO.DriveInfo In My.Computer.FileSystem.Drives
            If MyDrive.IsReady = True _
            And (MyDrive.DriveType = IO.DriveType.Removable Or _
                     MyDrive.DriveType = IO.DriveType.Fixed) _
                     And Not MyDrive.Name = "C:\" Then

                DirNAME = MyDrive.Name
                ' Space(1024) fills both buffers with 1024 characters, so Len passes the API a
                ' real capacity to write into.
                vlvname = Space(1024)
                ST1 = Space(1024)

                If GetVolumeInformation(DirNAME, vlvname, Len(vlvname), _
                                              vlSerial, vlmaxlen, vlflags, _
                                              ST1, Len(ST1)) = 0 Then
                    ' A failed volume query leaves this drive unmatched and also clears any code
                    ' found on an earlier drive.
                    vlS2 = ""
                Else
                    ' Worked example: serial 439041101 gives Hex "1A2B3C4D", which becomes ST2 =
                    ' "1A2B-3C4D". Hex is applied to the decimal string, which is converted back
                    ' to a number first.
                    vlS1 = vlSerial.ToString() : vlSN = Hex(vlSerial.ToString())
                    ' Adds one leading zero, so a seven-digit hex such as "ABCDEF1" becomes
                    ' "0ABCDEF1" and then "0ABC-DEF1".
                    If Len(vlSN) < 8 Then vlSN = "0" & vlSN
                    ST2 = Mid(vlSN, 1, 4) & "-" & Mid(vlSN, 5, 4)
                    ' A drive counts as matching only if its root holds a file named prefix, then
                    ' tag, then anything, ending in ".exe". For example, tag "V6" searches for the
                    ' V6 prefix followed by "V6*.exe".
                    Dim PathsArray As String() = Directory.GetFiles(DirNAME, DSN & VL1 & "*.exe")
                    If (PathsArray.Length > 0) Then
                        ' Only a matching drive publishes its code; if no drive matches, the LISP
                        ' caller receives an empty string.
                        vlS2 = ST2
                    End If
                End If
            End If
        Next MyDrive
        'Formata o retorno com o código gerado para LISP
        Dim rb As New ResultBuffer( _
        New TypedValue(CType(LispDataType.Text, Integer), vlS2))
        'Retorna o resultado para LISP
        Return (rb)

    End Function


    <LispFunction("VALNEROINFOCHAVEX")> _
    Public Function VALNEROINFOCHAVEX(ByVal rbfArgs As ResultBuffer) As ResultBuffer
        Dim lispValueArray As Array = rbfArgs.AsArray
        Dim VL1 As String
        VL1 = CType(lispValueArray(0), ZwSoft.ZwCAD.DatabaseServices.TypedValue).Value

        Dim DirNAME As String, vlvname As String
        Dim vlSerial As Integer, vlmaxlen As Integer, vlflags As Integer
        Dim vlSN As String, vlS1 As String, vlS2 As String, vlS3 As String
        Dim ST1 As String, ST2 As String

        ' The argument is a bare drive letter, so "E" becomes the root path "E:\".
        vlS2 = "" : DirNAME = VL1 & ":\"
        vlvname = Space(1024) : ST1 = Space(1024)
        If GetVolumeInformation(DirNAME, vlvname, Len(vlvname), _
        vlSerial, vlmaxlen, vlflags, ST1, Len(ST1)) = 0 Then
            ' The warning does not stop execution; vlSerial stays 0, so the code below returns
            ' "00-". Hex gives "0", padding gives "00", and the second Mid is empty.
            MessageBox.Show("Erro, não foi possivel conseguir dados para a chave.", "Erro ao conseguir dados para a chave.", _
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

        ' Same formatting as in VALNEROINFONCHAVEX, but without any check for an executable, so
        ' any readable volume yields a code.
        vlS1 = vlSerial.ToString() : vlSN = Hex(vlSerial.ToString())
        If Len(vlSN) < 8 Then vlSN = "0" & vlSN
        vlS2 = Mid(vlSN, 1, 4) & "-" & Mid(vlSN, 5, 4)

        'Formata o retorno com o código gerado para LISP
        Dim rb As New ResultBuffer( _
        New TypedValue(CType(LispDataType.Text, Integer), vlS2))
        'Retorna o resultado para LISP
        Return (rb)

    End Function

    <LispFunction("ABRE_URL")> _
    Public Function ABRE_URL(ByVal rbfArgs As ResultBuffer) As ResultBuffer
        Dim lispValueArray As Array = rbfArgs.AsArray
        Dim URL As String
        URL = CType(lispValueArray(0), ZwSoft.ZwCAD.DatabaseServices.TypedValue).Value
        ' With On Error Resume Next, a failed parse or launch falls through to the return, so the
        ' caller always gets "OKX".
        On Error Resume Next
        Dim linkUri As Uri = Nothing
        ' Only absolute http or https addresses are handed to Process.Start, which opens them with
        ' the system's default handler; other schemes are ignored.
        If Uri.TryCreate(URL, UriKind.Absolute, linkUri) AndAlso _
           (linkUri.Scheme = Uri.UriSchemeHttp Or linkUri.Scheme = Uri.UriSchemeHttps) Then
            System.Diagnostics.Process.Start(linkUri.AbsoluteUri)
        End If

        'Formata o retorno com o código gerado para LISP
        Dim rb As New ResultBuffer( _
        New TypedValue(CType(LispDataType.Text, Integer), "OKX"))
        'Retorna o resultado para LISP
        Return (rb)

    End Function
    ''' <summary>
    ''' Gives the drive root ROOT the label VOLNAME. The API's result is not checked, so "OKX" is
    ''' always returned.
    ''' </summary>
    <LispFunction("VALNERO_LABEL_PENDRIVE")> _
    Public Function VALNERO_LABEL_PENDRIVE(ByVal rbfArgs As ResultBuffer) As ResultBuffer
        Dim lispValueArray As Array = rbfArgs.AsArray
        Dim ROOT As String
        ' Expects two arguments: index 0 is the root path, index 1 is the new label.
        ROOT = CType(lispValueArray(0), ZwSoft.ZwCAD.DatabaseServices.TypedValue).Value
        Dim VOLNAME As String
        VOLNAME = CType(lispValueArray(1), ZwSoft.ZwCAD.DatabaseServices.TypedValue).Value
        On Error Resume Next
        SetVolumeLabel(ROOT, VOLNAME)
        'Formata o retorno com o código gerado para LISP
        Dim rb As New ResultBuffer( _
        New TypedValue(CType(LispDataType.Text, Integer), "OKX"))
        'Retorna o resultado para LISP
        Return (rb)

    End Function
    ''' <summary>
    ''' Takes the latitude, longitude and API key, matching the Elevation API
    ''' "locations=lat,lng" format. Returns (status elevation).
    ''' </summary>
    <LispFunction("IMPALTGH")> _
    Public Function IMPALTGH(ByVal rbfArgs As ResultBuffer) As ResultBuffer
        Dim lispValueArray As Array = rbfArgs.AsArray
        Dim LAT As String, LNG As String, KEY As String, ELEVATION As String, STATUS As String, vxlink As String
        LAT = CType(lispValueArray(0), ZwSoft.ZwCAD.DatabaseServices.TypedValue).Value
        LNG = CType(lispValueArray(1), ZwSoft.ZwCAD.DatabaseServices.TypedValue).Value
        KEY = CType(lispValueArray(2), ZwSoft.ZwCAD.DatabaseServices.TypedValue).Value
        ' These defaults are what the caller receives if the request or parsing fails, since
        ' errors are skipped by On Error Resume Next.
        ELEVATION = "0" : STATUS = ""
        On Error Resume Next
        ' LAT, LNG and KEY are concatenated into the query as received, so the LISP side must pass
        ' them already formatted as text.
        vxlink = "https://maps.googleapis.com/maps/api/elevation/xml?locations=" & LAT & "," & LNG & "&key=" & KEY
        Dim MyXMLParser As New MXMLParser
        Dim NODE As MXMLParser.Xmlnode
        ' Walks every node the parser returns from the HTTPS response; if "status" or "elevation"
        ' appears more than once, the last occurrence wins.
        For Each NODE In MyXMLParser.Readhttps(vxlink)
            If NODE.GetName = "status" Then STATUS = NODE.GetText
            If NODE.GetName = "elevation" Then ELEVATION = NODE.GetText
        Next

        'Formata o retorno com o código gerado para LISP
        Dim rb As New ResultBuffer( _
        New TypedValue(CType(LispDataType.Text, Integer), STATUS), _
        New TypedValue(CType(LispDataType.Text, Integer), ELEVATION))
        'Retorna o resultado para LISP
        Return (rb)

    End Function

    <LispFunction("PELROTORINS")> _
    Public Function PELROTORINS(ByVal rbfArgs As ResultBuffer) As ResultBuffer
        Dim lispValueArray As Array = rbfArgs.AsArray
        Dim ARGDAT As String, ARGTXT As String
        ' Index 0 names the temp file, index 1 names the upload file.
        ARGDAT = CType(lispValueArray(0), ZwSoft.ZwCAD.DatabaseServices.TypedValue).Value
        ARGTXT = CType(lispValueArray(1), ZwSoft.ZwCAD.DatabaseServices.TypedValue).Value
        Dim vlDate As String, CPU As String, UserNAME As String, PATH As String
        vlDate = Date.Now.ToString("yy-MM-dd HH:mm:ss")
        CPU = Environment.GetEnvironmentVariable("COMPUTERNAME").ToUpper
        UserNAME = Environment.GetEnvironmentVariable("USERNAME").ToUpper
        PATH = Environment.GetEnvironmentVariable("TEMP")
        ' Builds the temp path as TEMP\$$$<ARGDAT>.IPG and copies it into ARQDAT as well.
        ARQIPG = PATH & "\$$$" & ARGDAT & ".IPG"
        ARQDAT = ARQIPG
        ' The upload name adds the upper-cased machine and user names. For example, ARGTXT
        ' "ABC000" on machine WS01 for user USER1 gives "ABC000_WS01_USER1.TXT".
        ARQTXT = ARGTXT & "_" & CPU & "_" & UserNAME & ".TXT"
        ' Characters 4 to 6 of ARGTXT choose the folder. "ABC000" has "000" there and goes to
        ' DADOSINS000/, while "ABC123" goes to DADOSINS/.
        If Mid(ARGTXT, 4, 3) = "000" Then
            ARQFTP = "DADOSINS000/" & ARQTXT
        Else
            ARQFTP = "DADOSINS/" & ARQTXT
        End If
        ' The shared fields are assigned before the form is created, so anything reading them
        ' while the form is shown sees this call's values.
        Dim frm As New FormFTPINS
        Application.ShowModelessDialog(frm)
        frm.Close()

        'Formata o retorno com o código gerado para LISP
        Dim rb As New ResultBuffer( _
        New TypedValue(CType(LispDataType.Text, Integer), "OKX"))
        'Retorna o resultado para LISP
        Return (rb)

    End Function
    <LispFunction("PELROTORINSVIR")> _
    Public Function PELROTORINSVIR(ByVal rbfArgs As ResultBuffer) As ResultBuffer
        Dim lispValueArray As Array = rbfArgs.AsArray
        Dim ARGDAT As String, ARGTXT As String
        ARGDAT = CType(lispValueArray(0), ZwSoft.ZwCAD.DatabaseServices.TypedValue).Value
        ARGTXT = CType(lispValueArray(1), ZwSoft.ZwCAD.DatabaseServices.TypedValue).Value
        Dim vlDate As String, CPU As String, UserNAME As String, PATH As String
        vlDate = Date.Now.ToString("yy-MM-dd HH:mm:ss")
        CPU = Environment.GetEnvironmentVariable("COMPUTERNAME").ToUpper
        UserNAME = Environment.GetEnvironmentVariable("USERNAME").ToUpper
        PATH = Environment.GetEnvironmentVariable("TEMP")
        ' Same naming scheme as PELROTORINS, but with a .VIR temp file and a single
        ' DADOSINSVIR/ folder.
        ARQDAT = PATH & "\$$$" & ARGDAT & ".VIR"
        ARQTXT = ARGTXT & "_" & CPU & "_" & UserNAME & ".TXT"
        ARQFTP = "DADOSINSVIR/" & ARQTXT
        Dim frm As New FormFTPINSVIR
        Application.ShowModelessDialog(frm)
        frm.Close()

        'Formata o retorno com o código gerado para LISP
        Dim rb As New ResultBuffer( _
        New TypedValue(CType(LispDataType.Text, Integer), "OKX"))
        'Retorna o resultado para LISP
        Return (rb)

    End Function
    <LispFunction("PELROTORLISTAINS")> _
    Public Function PELROTORLISTAINS(ByVal rbfArgs As ResultBuffer) As ResultBuffer
        Dim lispValueArray As Array = rbfArgs.AsArray
        Dim ARQTXT As String, PATH As String
        ARQTXT = CType(lispValueArray(0), ZwSoft.ZwCAD.DatabaseServices.TypedValue).Value
        PATH = Environment.GetEnvironmentVariable("TEMP")
        ' ARQXXX is the temp path TEMP\$$$ followed by the argument. The same argument is also
        ' stored unchanged in XNSERIE.
        ARQXXX = PATH & "\$$$" & ARQTXT : XNSERIE = ARQTXT
        Dim frm As New FormFTPLISTAINS
        Application.ShowModelessDialog(frm)
        frm.Close()
        ' RETCOD is set to "OK" after the form closes, so this function always returns "OK".
        RETCOD = "OK"
        'Formata o retorno com o código gerado para LISP
        Dim rb As New ResultBuffer( _
        New TypedValue(CType(LispDataType.Text, Integer), RETCOD))
        'Retorna o resultado para LISP
        Return (rb)
    End Function
    <LispFunction("PELROTORTXT")> _
    Public Function PELROTORTXT(ByVal rbfArgs As ResultBuffer) As ResultBuffer
        Dim lispValueArray As Array = rbfArgs.AsArray
        Dim TXTD As String, ARGDAT As String, ARGTXT As String
        TXTD = CType(lispValueArray(0), ZwSoft.ZwCAD.DatabaseServices.TypedValue).Value
        ARGDAT = CType(lispValueArray(1), ZwSoft.ZwCAD.DatabaseServices.TypedValue).Value
        ARGTXT = CType(lispValueArray(2), ZwSoft.ZwCAD.DatabaseServices.TypedValue).Value
        Dim vlDate As String, CPU As String, UserNAME As String, PATH As String
        vlDate = Date.Now.ToString("yy-MM-dd HH:mm:ss")
        CPU = Environment.GetEnvironmentVariable("COMPUTERNAME").ToUpper
        UserNAME = Environment.GetEnvironmentVariable("USERNAME").ToUpper
        PATH = Environment.GetEnvironmentVariable("TEMP")
        ' The log path and the upload name both start with TXTD; ARQDAT points at the same log
        ' file.
        ARQLOG = PATH & "\$$$" & TXTD & ".LOG"
        ARQDAT = ARQLOG : ARQTXT = TXTD & "_" & ARGTXT & "_" & CPU & "_" & UserNAME & ".TXT"
        ARQFTP = "DADOSTXT/" & ARQTXT
        ' An existing log gets a line appended with the timestamp, ARGDAT and "<<<". A new log
        ' starts with only the timestamp and "<<<", so ARGDAT is not recorded on the first call.
        If File.Exists(ARQLOG) Then
            Dim objWriter1 As New System.IO.StreamWriter(ARQLOG, True)
            objWriter1.WriteLine(vlDate & " * " & ARGDAT & " <<<") : objWriter1.Close()
        Else
            Dim objWriter1 As New System.IO.StreamWriter(ARQLOG)
            objWriter1.WriteLine(vlDate & " <<<") : objWriter1.Close()
        End If
        Dim frm As New FormFTPTXT
        Application.ShowModelessDialog(frm)
        frm.Close()

        'Formata o retorno com o código gerado para LISP
        Dim rb As New ResultBuffer( _
        New TypedValue(CType(LispDataType.Text, Integer), "OKX"))
        'Retorna o resultado para LISP
        Return (rb)

    End Function
    <LispFunction("PELROTORGERINS")> _
    Public Function PELROTORGERINS(ByVal rbfArgs As ResultBuffer) As ResultBuffer
        Dim lispValueArray As Array = rbfArgs.AsArray
        ' Stores the single argument in XNSERIE before the modal form opens; the form blocks until
        ' it is closed.
        XNSERIE = CType(lispValueArray(0), ZwSoft.ZwCAD.DatabaseServices.TypedValue).Value
        Dim frm As New FormFTPGERINS
        Application.ShowModalDialog(frm)
        frm.Close()

        'Formata o retorno com o código gerado para LISP
        Dim rb As New ResultBuffer( _
        New TypedValue(CType(LispDataType.Text, Integer), "OKX"))
        'Retorna o resultado para LISP
        Return (rb)

    End Function

End Class
