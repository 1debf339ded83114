using System;
using System.Configuration;
using System.IO;
using System.Reflection;
using System.Security.Cryptography;
using System.Text;
using log4net;
using Renci.SshNet;
using Renci.SshNet.Common;
using SelleTor.Model;

namespace SelleTor.Uploaders
{
    public class SftpUploader : ICollectorUploader
    {
        private static readonly ILog Log =
            LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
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
                Log.Error("Failed to test SFTP connection, returning false.", exc);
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
                string targetFolder = (string.IsNullOrWhiteSpace(settings.FtpTargetFolder)) ? "/" : settings.FtpTargetFolder;
                Log.Debug("Target folder is: " + targetFolder);
                string targetFileName = Path.GetFileName(fileName);
                Log.Debug("Target file name is: " + targetFileName);

                // If port is not valid.
                if (settings.FtpPortNumber == 0)
                {
                    settings.FtpPortNumber = 22;
                }

                Log.Debug($"Port is: {settings.FtpPortNumber}");
                Log.Debug($"Host address is: {settings.FtpHostAddress}");
                Log.Debug("Credentials are user:" + settings.FtpUserName + " , password:**** ");

                using (var sftp = new SftpClient(settings.FtpHostAddress, settings.FtpPortNumber, settings.FtpUserName,
                    settings.FtpPassword))
                {
                    sftp.ErrorOccurred += FtpClient_ErrorOccurred;
                    sftp.HostKeyReceived += SftpClient_HostKeyReceived;
                    sftp.Connect();
                    sftp.ChangeDirectory(targetFolder);

                    try
                    {

                        if (isTestFile)
                        {
                            // Run test file.
                            var stream = new MemoryStream(Encoding.UTF8.GetBytes("Test File"));
                            sftp.UploadFile(stream, targetFileName);
                            stream.Flush();
                            stream.Close();
                            Log.Debug("Uploaded test file successfully.");
                        }
                        else
                        {
                            using (var stream = new FileStream(fileName, FileMode.Open))
                            {
                                sftp.UploadFile(stream, targetFileName);
                                Log.Debug("Uploaded file successfully.");
                            }
                        }
                    }
                    catch (Exception exc)
                    {
                        Log.Error("Failed to upload the file, returning false.", exc);
                        runResult.Success = false;
                        runResult.ErrorType = FTPErrorTypeEnum.Exception;
                        runResult.ExceptionMessage = exc.Message;
                        runResult.ErrorMessage = FTPErrorMessageEnum.None;
                        return runResult;
                    }

                    sftp.Disconnect();
                    sftp.ErrorOccurred -= FtpClient_ErrorOccurred;
                }
            }
            catch (Exception exc)
            {
                Log.Error("Failed to upload the file, returning false.", exc);
                runResult.Success = false;
                runResult.ErrorType = FTPErrorTypeEnum.Exception;
                runResult.ExceptionMessage = exc.Message;
                runResult.ErrorMessage = FTPErrorMessageEnum.None;
                return runResult;
            }

            // Remove file in local folder.
            if (File.Exists(fileName))
            {
                File.Delete(fileName);
            }

            runResult.Success = true;
            runResult.ErrorType = FTPErrorTypeEnum.None;
            runResult.ExceptionMessage = string.Empty;
            runResult.ErrorMessage = FTPErrorMessageEnum.None;
            return runResult;
        }

        private void FtpClient_ErrorOccurred(object sender, ExceptionEventArgs e)
        {
            Log.Error($"SFTP client error occurred, {e.Exception}");
        }

        private void SftpClient_HostKeyReceived(object sender, HostKeyEventArgs e)
        {
            // Trust only a host whose key's SHA256 fingerprint, as ssh-keygen -l prints it ("SHA256:..."), is among those the host's
            // appSettings "SftpHostKeyFingerprints" lists, separated by spaces.
            string fingerPrint = "SHA256:" + Convert.ToBase64String(SHA256.Create().ComputeHash(e.HostKey)).TrimEnd('=');
            e.CanTrust = Array.IndexOf((ConfigurationManager.AppSettings["SftpHostKeyFingerprints"] ?? string.Empty).Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries), fingerPrint) >= 0;
        }

        private FTPConnectionResult DeleteTestFile(CollectorSettings settings, string testFileName)
        {
            var runResult = new FTPConnectionResult();

            Log.Debug("Starting to delete test file.");

            try
            {
                // Get all configurations.
                var targetFolder = (string.IsNullOrWhiteSpace(settings.FtpTargetFolder)) ? "/" : settings.FtpTargetFolder;
                Log.Debug("Target folder is: " + targetFolder);
                var targetFileName = Path.GetFileName(testFileName);
                Log.Debug("Target file name is: " + targetFileName);

                // If port is not valid.
                if (settings.FtpPortNumber == 0)
                {
                    settings.FtpPortNumber = 22;
                }

                Log.Debug($"Port is: {settings.FtpPortNumber}");
                Log.Debug($"Host address is: {settings.FtpHostAddress}");
                Log.Debug("Credentials are user:" + settings.FtpUserName + " , password:**** ");

                using (var sftp = new SftpClient(settings.FtpHostAddress, settings.FtpPortNumber, settings.FtpUserName,
                    settings.FtpPassword))
                {
                    sftp.ErrorOccurred += FtpClient_ErrorOccurred;
                    sftp.HostKeyReceived += SftpClient_HostKeyReceived;
                    sftp.Connect();
                    sftp.ChangeDirectory(targetFolder);

                    try
                    {
                        sftp.DeleteFile(testFileName);
                        Log.Debug("Deleted file successfully.");
                    }
                    catch (Exception exc)
                    {
                        Log.Error("Failed to delete the file, returning false.", exc);
                        runResult.Success = false;
                        runResult.ErrorType = FTPErrorTypeEnum.Exception;
                        runResult.ExceptionMessage = exc.Message;
                        runResult.ErrorMessage = FTPErrorMessageEnum.None;
                        return runResult;
                    }

                    sftp.Disconnect();
                    sftp.ErrorOccurred -= FtpClient_ErrorOccurred;
                }

                    
            }
            catch (Exception exc)
            {
                Log.Error("Failed to delete the file, returning false.", exc);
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
            return runResult;
        }


        public void Dispose()
        {
            
        }
    }
}
