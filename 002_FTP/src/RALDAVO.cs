using System;
using System.IO;
using System.Net;
using System.Runtime.InteropServices;

namespace FTP
{
  public class RALDAVO : Autodesk.AutoCAD.Runtime.IExtensionApplication
  {
    [DllImport("acad.exe", CharSet = CharSet.Auto, EntryPoint = "ads_queueexpr", SetLastError = true)]
    private static extern int ads_queueexpr([MarshalAs(UnmanagedType.VBByRefStr)] ref string strExpr);

    void Autodesk.AutoCAD.Runtime.IExtensionApplication.Initialize()
    {
    }

    void Autodesk.AutoCAD.Runtime.IExtensionApplication.Terminate()
    {
    }

    [Autodesk.AutoCAD.Runtime.CommandMethod("RALDAVO")]
    public void NewCmd1()
    {
      if (!this.ExisteConexaoInternet("http://www.vendor.example"))
        return;
      this.SUB_FTPUPLOAD();
    }

    private void SUB_FTPUPLOAD()
    {
      string str1 = "VALNERO";
      if (File.Exists("TOPOCAD2000.VLX"))
        str1 = "TOPOCAD2000";
      if (File.Exists("PERFIS2000.VLX"))
        str1 = "PERFIS2000";
      if (File.Exists("UTILCAD2000.MNU"))
        str1 = "UTILCAD2000";
      if (File.Exists("MEMORIALCAD.VLX"))
        str1 = "MEMORIALCAD";
      if (File.Exists("QFCAD2000.MNU"))
        str1 = "QFCAD2000";
      string str2 = Convert.ToString(My.MyProject.Computer.Registry.GetValue("HKEY_CURRENT_USER\\Software\\Valnero\\" + str1 + "\\", "#DRVT", "C:\\"));
      string str3 = Convert.ToString(My.MyProject.Computer.Registry.GetValue("HKEY_CURRENT_USER\\Software\\Valnero\\" + str1 + "\\", "#CADV", "2000"));
      string str4 = Convert.ToString(My.MyProject.Computer.Registry.GetValue("HKEY_CURRENT_USER\\Software\\Valnero\\" + str1 + "\\" + str3 + "\\", "NSERIE0", "T00000"));
      string str5 = DateTime.Now.ToString("yyyyMMdd_HHmmssff");
      string str6 = str1 + "_" + str4 + "_" + str5 + ".TXT";
      string _FileName = str2 + str6;
      string _UploadPath = "ftp://vendor.example/public/DADOS/" + str6;
      StreamWriter streamWriter = new StreamWriter(_FileName);
      streamWriter.WriteLine(Environment.GetEnvironmentVariable("COMPUTERNAME"));
      streamWriter.WriteLine(Environment.GetEnvironmentVariable("USERNAME"));
      streamWriter.WriteLine(str5);
      streamWriter.WriteLine(My.MyProject.Computer.Registry.GetValue("HKEY_CURRENT_USER\\Software\\Valnero\\" + str1 + "\\", "NSERIE", str1));
      streamWriter.WriteLine(My.MyProject.Computer.Registry.GetValue("HKEY_CURRENT_USER\\Software\\Valnero\\" + str1 + "\\" + str3 + "\\", "NEMPRESA", ""));
      streamWriter.WriteLine(My.MyProject.Computer.Registry.GetValue("HKEY_CURRENT_USER\\Software\\Valnero\\" + str1 + "\\" + str3 + "\\", "NUSUARIO", ""));
      streamWriter.WriteLine(str3);
      streamWriter.Close();
      this.UploadFile(_FileName, _UploadPath, "FTP_USER", "FTP_PASSWORD");
    }

    public void UploadFile(string _FileName, string _UploadPath, string _FTPUser, string _FTPPass)
    {
      FileInfo fileInfo1 = new FileInfo(_FileName);
      FtpWebRequest ftpWebRequest = (FtpWebRequest) WebRequest.Create(new Uri(_UploadPath));
      ftpWebRequest.Credentials = new NetworkCredential(_FTPUser, _FTPPass);
      ftpWebRequest.KeepAlive = false;
      ftpWebRequest.Timeout = 20000;
      ftpWebRequest.Method = WebRequestMethods.Ftp.UploadFile;
      ftpWebRequest.UseBinary = true;
      ftpWebRequest.ContentLength = fileInfo1.Length;
      int bufferSize = 2048;
      byte[] buffer = new byte[bufferSize];
      FileStream fileStream = fileInfo1.OpenRead();
      try
      {
        Stream stream = ftpWebRequest.GetRequestStream();
        int count = fileStream.Read(buffer, 0, bufferSize);
        while (count != 0)
        {
          stream.Write(buffer, 0, count);
          count = fileStream.Read(buffer, 0, bufferSize);
        }
        stream.Close();
        stream.Dispose();
        fileStream.Close();
        fileStream.Dispose();
      }
      catch (Autodesk.AutoCAD.Runtime.Exception)
      {
      }
    }

    public bool ExisteConexaoInternet(string url)
    {
      bool result;
      WebRequest webRequest = WebRequest.Create(new Uri(url));
      try
      {
        WebResponse webResponse = webRequest.GetResponse();
        webResponse.Close();
        result = true;
      }
      catch (System.Exception)
      {
        result = false;
      }
      return result;
    }
  }
}
