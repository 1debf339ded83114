using System;
using System.Collections.Concurrent;
using System.IO;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Text;
using System.Threading.Tasks;
using log4net;
using SelleTor.Model;

namespace SelleTor.Uploaders
{
    public class FtpUploader : ICollectorUploader
    {
        private readonly object UploadingOldFilesFromFolder = new object();
        private static readonly ILog Log =
            LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
        private bool m_bIsDuringUploadOldFiles;

        public FTPConnectionResult TestConnection(CollectorSettings settings)
        {
            FTPConnectionResult runResult = new FTPConnectionResult();

            try
            {
                // Create a test file name.
                string testFileName = Guid.NewGuid().ToString().Substring(0, 10) + ".txt";
                Log.Debug("Test file name is " + testFileName);

                // Try to upload the test file to folder.
                runResult = UploadFile(settings, testFileName, true);

                // If succeeded, delete the test file.
                if (runResult.Success)
                {
                    runResult = DeleteTestFile(settings, testFileName);
                }

                // Return the result.
                return runResult;
            }
            catch (Exception exc)
            {
                Log.Error("Failed to test FTP connection, returning false.", exc);
                runResult.Success = false;
                runResult.ErrorMessage = FTPErrorMessageEnum.FailedToTestFTPConnection;
                runResult.ErrorType = FTPErrorTypeEnum.Exception;
                runResult.ExceptionMessage = exc.Message;
            }

            return runResult;
        }

        public FTPConnectionResult UploadFile(CollectorSettings settings, string fileName, bool isTestFile)
        {
            var runResult = new FTPConnectionResult();
            try
            {
                // Get all configurations.
                string targetFolder = settings.FtpTargetFolder;
                Log.Debug("Target folder is: " + targetFolder);
                string targetFileName = Path.GetFileName(fileName);
                Log.Debug("Target file name is: " + targetFileName);
                
                // If port is not valid.
                if (settings.FtpPortNumber == 0)
                {
                    settings.FtpPortNumber = 21;
                }

                Log.Debug($"Port is: {settings.FtpPortNumber}");
                var request = WebRequest.Create(new Uri(
                        $"ftp://{settings.FtpHostAddress}:{settings.FtpPortNumber}/{targetFolder}/{targetFileName}")) as
                    FtpWebRequest;
                Log.Debug($"URI for connection is: ftp://{settings.FtpHostAddress}:{settings.FtpPortNumber}/{targetFolder}/{targetFileName}");

                if (request != null)
                {
                    request.Method = "STOR";
                    request.UseBinary = true;
                    request.UsePassive = true;
                    request.KeepAlive = false;
                    request.Credentials = new NetworkCredential(settings.FtpUserName, settings.FtpPassword);
                    Log.Debug("Credentials are user:" + settings.FtpUserName + " , password:**** ");
                    request.ConnectionGroupName = "group";

                    if (isTestFile)
                    {
                        // Run test file.
                        Log.Debug("Running as test connection.");
                        request.ContentLength = "Test File".Length;
                        using (var requestStream = request.GetRequestStream())
                        {
                            var testFileContext = Encoding.UTF8.GetBytes("Test File");
                            requestStream.Write(testFileContext, 0, "Test File".Length);
                            requestStream.Flush();
                            requestStream.Close();
                        }

                        Log.Debug("Uploaded test file successfully.");
                    }
                    else
                    {
                        // Run the original file.
                        using (var fileStream = File.OpenRead(fileName))
                        {
                            var buffer = new byte[fileStream.Length];
                            fileStream.Read(buffer, 0, buffer.Length);
                            fileStream.Close();

                            var requestStream = request.GetRequestStream();
                            requestStream.Write(buffer, 0, buffer.Length);
                            requestStream.Flush();
                            requestStream.Close();
                        }

                        Log.Debug("Uploaded file successfully.");
                    }
                    
                    var response = (FtpWebResponse)request.GetResponse();
                    response.Close();
                }
            }
            catch (WebException wexc)
            {
                Log.Error("Failed to upload file, returning false.", wexc);
                runResult.Success = false;
                runResult.ErrorType = FTPErrorTypeEnum.WebException;
                runResult.ExceptionMessage = wexc.Message;
                runResult.ErrorMessage = FTPErrorMessageEnum.None;
                return runResult;
            }
            catch (Exception exc)
            {
                Log.Error("Failed to upload file, returning false.", exc);
                runResult.Success = false;
                runResult.ErrorType = FTPErrorTypeEnum.Exception;
                runResult.ExceptionMessage = exc.Message;
                runResult.ErrorMessage = FTPErrorMessageEnum.None;
                return runResult;
            }

            runResult.Success = true;
            runResult.ErrorType = FTPErrorTypeEnum.None;
            runResult.ExceptionMessage = string.Empty;
            runResult.ErrorMessage = FTPErrorMessageEnum.None;

            // Remove file in local folder.
            if (File.Exists(fileName))
            {
                File.Delete(fileName);
            }

            // Send all files that didnt succeeded to send before
            if (!m_bIsDuringUploadOldFiles)
            {
                SendAllFilesToServer(settings);
            }
            return runResult;
        }

        private void SendAllFilesToServer(CollectorSettings settings)
        {
            // the files left from before this upload: the collector's next exports are being written beside them meanwhile
            DateTime uploadedDT = DateTime.Now;
            Task.Factory.StartNew(() =>
            {
                lock (UploadingOldFilesFromFolder)
                {
                    m_bIsDuringUploadOldFiles = true;

                    if (!Directory.Exists(settings.LocalFolderForSavedFile))
                    {
                        settings.LocalFolderForSavedFile = @"D:\\Temp";
                    }
                    // select the latest files from the pending folder with a max of 1000
                    var sortedFiles = Directory.GetFiles(settings.LocalFolderForSavedFile, "*.json")
                        .Select(x => new FileInfo(x)).Where(x => x.LastWriteTime < uploadedDT).OrderByDescending(x => x.LastWriteTime).Take(1000).ToArray();
                    // get relevant local upload settings
                    string targetFolder = settings.FtpTargetFolder;
                    // If port is not valid.
                    if (settings.FtpPortNumber == 0)
                    {
                        settings.FtpPortNumber = 21;
                    }

                    foreach (var file in sortedFiles)
                    {
                        try
                        {
                            var targetFileName = Path.GetFileName(file.FullName);
                            var request = WebRequest.Create(new Uri(
                                    $"ftp://{settings.FtpHostAddress}:{settings.FtpPortNumber}/{targetFolder}/{targetFileName}")) as
                                FtpWebRequest;
                            Log.Debug($"URI for connection is: ftp://{settings.FtpHostAddress}:{settings.FtpPortNumber}/{targetFolder}/{targetFileName}");

                            if (request != null)
                            {
                                request.Method = "STOR";
                                request.UseBinary = true;
                                request.UsePassive = true;
                                request.KeepAlive = false;
                                request.Credentials = new NetworkCredential(settings.FtpUserName, settings.FtpPassword);
                                Log.Debug("Credentials are user:" + settings.FtpUserName + " , password:**** ");
                                request.ConnectionGroupName = "group";
                                // Run the original file.
                                using (var fileStream = File.OpenRead(file.FullName))
                                {
                                    var buffer = new byte[fileStream.Length];
                                    fileStream.Read(buffer, 0, buffer.Length);
                                    fileStream.Close();

                                    var requestStream = request.GetRequestStream();
                                    requestStream.Write(buffer, 0, buffer.Length);
                                    requestStream.Flush();
                                    requestStream.Close();
                                }

                                Log.Debug("Uploaded file successfully.");
                            }

                            var response = (FtpWebResponse)request.GetResponse();
                            response.Close();
                        }
                        catch (WebException wexc)
                        {
                            Log.Error("Failed to upload file, returning false.", wexc);
                        }
                        catch (Exception exc)
                        {
                            Log.Error("Failed to upload file, returning false.", exc);
                        }

                        // Remove file in local folder.
                        if (File.Exists(file.FullName))
                        {
                            File.Delete(file.FullName);
                        }
                        Task.Delay(500).Wait();
                    }

                    // final cleanup - remove remaining files.
                    foreach (var file in Directory.GetFiles(settings.LocalFolderForSavedFile).Where(x => File.GetLastWriteTime(x) < uploadedDT))
                    {
                        File.Delete(file);
                    }
                    m_bIsDuringUploadOldFiles = false;
                }
            });

        }

        private FTPConnectionResult DeleteTestFile(CollectorSettings settings, string testFileName)
        {
            var runResult = new FTPConnectionResult();
            Log.Debug("Starting to delete test file.");
            try
            {
                // Get all configurations.
                string targetFolder = settings.FtpTargetFolder;
                Log.Debug("Target folder is: " + targetFolder);
                string targetFileName = Path.GetFileName(testFileName);
                Log.Debug("Target file name is: " + targetFileName);

                // If port is not valid.
                if (settings.FtpPortNumber == 0)
                {
                    settings.FtpPortNumber = 21;
                }

                Log.Debug($"Port is: {settings.FtpPortNumber}");
                var request = WebRequest.Create(new Uri(
                        $"ftp://{settings.FtpHostAddress}:{settings.FtpPortNumber}/{targetFolder}/{targetFileName}")) as
                    FtpWebRequest;
                Log.Debug($"URI for connection is: ftp://{settings.FtpHostAddress}:{settings.FtpPortNumber}/{targetFolder}/{targetFileName}");
                if (request != null)
                {
                    request.UsePassive = true;
                    request.KeepAlive = false;
                    request.Credentials = new NetworkCredential(settings.FtpUserName, settings.FtpPassword);
                    Log.Debug("Credentials are user:" + settings.FtpUserName + " , password:**** ");
                    request.Method = "DELE";
                    var response = (FtpWebResponse)request.GetResponse();
                    response.Close();
                }

                Log.Debug("Deleted file successfully.");
                runResult.Success = true;
                runResult.ErrorType = FTPErrorTypeEnum.None;
                runResult.ExceptionMessage = string.Empty;
                runResult.ErrorMessage = FTPErrorMessageEnum.None;
                return runResult;
            }
            catch (Exception exc)
            {
                Log.Error("Failed to delete a file from FTP, returning false.", exc);
                runResult.Success = false;
                runResult.ErrorType = FTPErrorTypeEnum.Exception;
                runResult.ExceptionMessage = exc.Message;
                runResult.ErrorMessage = FTPErrorMessageEnum.None;
                return runResult;
            }
        }


        public void Dispose()
        {
        }
    }
}
