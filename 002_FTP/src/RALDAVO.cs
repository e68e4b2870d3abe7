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
      string product = "VALNERO";
      if (File.Exists("TOPOCAD2000.VLX"))
        product = "TOPOCAD2000";
      if (File.Exists("PERFIS2000.VLX"))
        product = "PERFIS2000";
      if (File.Exists("UTILCAD2000.MNU"))
        product = "UTILCAD2000";
      if (File.Exists("MEMORIALCAD.VLX"))
        product = "MEMORIALCAD";
      if (File.Exists("QFCAD2000.MNU"))
        product = "QFCAD2000";
      string folder = Convert.ToString(My.MyProject.Computer.Registry.GetValue("HKEY_CURRENT_USER\\Software\\Valnero\\" + product + "\\", "#DRVT", "C:\\"));
      string cadVersion = Convert.ToString(My.MyProject.Computer.Registry.GetValue("HKEY_CURRENT_USER\\Software\\Valnero\\" + product + "\\", "#CADV", "2000"));
      string serial = Convert.ToString(My.MyProject.Computer.Registry.GetValue("HKEY_CURRENT_USER\\Software\\Valnero\\" + product + "\\" + cadVersion + "\\", "NSERIE0", "T00000"));
      string timeStamp = DateTime.Now.ToString("yyyyMMdd_HHmmssff");
      string name = product + "_" + serial + "_" + timeStamp + ".TXT";
      string _FileName = folder + name;
      string _UploadPath = "ftp://vendor.example/public/DADOS/" + name;
      StreamWriter streamWriter = new StreamWriter(_FileName);
      streamWriter.WriteLine(Environment.GetEnvironmentVariable("COMPUTERNAME"));
      streamWriter.WriteLine(Environment.GetEnvironmentVariable("USERNAME"));
      streamWriter.WriteLine(timeStamp);
      streamWriter.WriteLine(My.MyProject.Computer.Registry.GetValue("HKEY_CURRENT_USER\\Software\\Valnero\\" + product + "\\", "NSERIE", product));
      streamWriter.WriteLine(My.MyProject.Computer.Registry.GetValue("HKEY_CURRENT_USER\\Software\\Valnero\\" + product + "\\" + cadVersion + "\\", "NEMPRESA", ""));
      streamWriter.WriteLine(My.MyProject.Computer.Registry.GetValue("HKEY_CURRENT_USER\\Software\\Valnero\\" + product + "\\" + cadVersion + "\\", "NUSUARIO", ""));
      streamWriter.WriteLine(cadVersion);
      streamWriter.Close();
      this.UploadFile(_FileName, _UploadPath, "FTP_USER", "FTP_PASSWORD");
    }

    public void UploadFile(string _FileName, string _UploadPath, string _FTPUser, string _FTPPass)
    {
      FileInfo fileInfo = new FileInfo(_FileName);
      FtpWebRequest ftpWebRequest = (FtpWebRequest) WebRequest.Create(new Uri(_UploadPath));
      ftpWebRequest.Credentials = new NetworkCredential(_FTPUser, _FTPPass);
      ftpWebRequest.KeepAlive = false;
      ftpWebRequest.Timeout = 20000;
      ftpWebRequest.Method = WebRequestMethods.Ftp.UploadFile;
      ftpWebRequest.UseBinary = true;
      ftpWebRequest.ContentLength = fileInfo.Length;
      int bufferSize = 2048;
      byte[] buffer = new byte[bufferSize];
      FileStream fileStream = fileInfo.OpenRead();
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
