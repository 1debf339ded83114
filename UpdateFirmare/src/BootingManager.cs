using System;
using System.IO;
using System.Threading;
using System.Xml;


namespace UpdateFirmare
{

    public class BootingManager
    {
        #region Members
        string m_strDebugFile = "c:\\temp\\UpdateFirmwareLog.txt";
        TextWriter tw;

        public string MyString = String.Empty;

       

        private string m_strFirmWareUpdateExePath = String.Empty;
        private string m_strFirmWareUpdateExeFile = String.Empty;
        private string m_strPowerFolder = String.Empty;
        private ManualResetEvent EventTaskFinished = new ManualResetEvent(false);
        private FileSystemWatcher m_watcher;
        private FileSystemWatcher m_watcherDump;


        #endregion
        #region CTOr

        public BootingManager()
        {
            Directory.CreateDirectory("c:\\temp");
            MyString = "FirmwareUpdate";
            tw = TextWriter.Synchronized(new StreamWriter(m_strDebugFile, false));
            tw.WriteLine("Starting the proccess !");
        }

        #endregion

 
        /// <summary>
        /// Wait for all tasks to complete
        /// </summary>
        public  void WaitForAllTasksToComplete()
        {
            
            try
            {
                if(!EventTaskFinished.WaitOne(10000))
                {
                    tw.WriteLine("EventTaskFinished was exit on time out change file to error");
                    ChangeTheUpdateFirmeWareState(bIsSuccess: false);
                }
                else
                {
                    tw.WriteLine("Do nothing some function released the event exit");
                }
                return;
            }
            catch (Exception e)
            {
                tw.WriteLine("Got exception " + e.ToString());
                return;
            }
            finally
            {
                if (m_watcher != null) m_watcher.Dispose();
                if (m_watcherDump != null) m_watcherDump.Dispose();
                tw.Close();
            }
        }

        bool CheckIfFileExist(string strFullPath)
        {
            bool bRetVal = false;
            try
            {
                bRetVal = File.Exists(strFullPath);
            }
            catch (Exception )
            {
              
            }
            return bRetVal;
        }

        public static bool SafeDelete(string fileName)
        {
            const int MAX_ATTEMPTS = 5;
            for (int i = 0; i < MAX_ATTEMPTS; i ++)
            {
                try
                {
                    if (!File.Exists(fileName))
                    {
                        return true; //file does not exists
                    }

                    File.SetAttributes(fileName, FileAttributes.Normal); //reset all attribuites set as normal
                    File.Delete(fileName); // delete once; we should not delete twice since this may end up deleting an expected file in the rare caes this method executed in parallel
                    return true;
                }
                catch (UnauthorizedAccessException)
                {
                    return false; //no permission we will not be able to delete 
                }
                catch (IOException) //delete/access error - retry (maybe another process deleted it in parallel)
                {
                    Thread.Sleep(100); //back off and retry
                }
                catch 
                {
                    return false; //any other error - give up
                }
            }
            return false; //we tried to many times and we could not delete the file
        }

        public static bool SafeWrite(string fileName, string content)
        {
            bool bRetVal = false;
            string tempFileName = null;
            try
            {
                tempFileName = Path.GetTempFileName();
                File.WriteAllText(tempFileName, content);

                if (!SafeDelete(fileName))
                {
                    SafeDelete(tempFileName);
                    return false; //just safty as we dont really care if we have deleted
                }
                
                File.Move(tempFileName, fileName);
                return true;
            }
            catch (Exception)
            {
                if (tempFileName != null) SafeDelete(tempFileName);
                bRetVal = false;
            }
            return bRetVal;
        }

       
        /// <summary>
        /// Check if new firmware update exist
        /// </summary>
        public  void CheckIfNewFirmwareExist ()
        {
            try
            {
                XmlDocument m_ConfigXmlDoc = new XmlDocument();
                string ExecutingFolderPath1 = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location);
                string strFullConfigPath = Path.Combine(ExecutingFolderPath1, "ConfigForTest.xml");
                m_ConfigXmlDoc.Load(strFullConfigPath);
                XmlNode xmlNodeFolders = m_ConfigXmlDoc.DocumentElement.SelectSingleNode("/Params/Folders");
                string strFWUpdateFolder = xmlNodeFolders["FileLocationUpdateFirmware"].InnerText;
                m_strFirmWareUpdateExePath = strFWUpdateFolder;
                string sFileName = xmlNodeFolders["FileFirmwareName"].InnerText;
                m_strFirmWareUpdateExeFile = sFileName;
                string strPFirmwareUpdate = Path.Combine(strFWUpdateFolder, sFileName);
                if (! CheckIfFileExist(strPFirmwareUpdate))
                {
                    tw.WriteLine("File Not exist, no update needed you can exit.");
                    return ;
                }

                tw.WriteLine("Found file {0} start the firmware proccess", strPFirmwareUpdate);

                // copy the request file into the poewr folder
                tw.WriteLine("Send request to insert power board to update firmware state.");
                tw.WriteLine("Wait for the reply.");
                string sFileRequest = m_ConfigXmlDoc.DocumentElement.SelectSingleNode("/Params/Phone")["TextRequest"].InnerText;
                string strFullTemplatePowerFile = Path.Combine(ExecutingFolderPath1, sFileRequest);
                XmlNode xmlNodes = m_ConfigXmlDoc.DocumentElement.SelectSingleNode("/Params/Folders");
                m_strPowerFolder = xmlNodes["powerfolder"].InnerText;
                string strReqestFullPowerFile = String.Empty;
                strReqestFullPowerFile = Path.Combine(m_strPowerFolder, "powerfolder_InBox");
                strReqestFullPowerFile = Path.Combine(strReqestFullPowerFile, sFileRequest);
                FileSystemWatcher watcher = m_watcher = new FileSystemWatcher();
                //Set file system watcher to wait to complete that is the file should complete on path powerfolder_Complete
                string strFilePathWait = Path.Combine(m_strPowerFolder, "powerfolder_Complete");
                watcher.Path = strFilePathWait;
                watcher.Created += OnChanged;
                watcher.EnableRaisingEvents = true;

                //Clean the complete folder
                DirectoryInfo directory = new DirectoryInfo(strFilePathWait);
                FileInfo[] allFiles = directory.GetFiles();
                foreach (FileInfo file in allFiles)
                {
                    file.Delete();
                }

                //Set file system watcher to wait while firmware can be update and ended with dump contact the ups
                FileSystemWatcher watcherDump = m_watcherDump = new FileSystemWatcher();
                string strFilePathWaitDump = Path.Combine(m_strPowerFolder, "powerfolder_Dumped");
                watcherDump.Path = strFilePathWaitDump;
                watcherDump.Created += OnDumped;
                watcherDump.EnableRaisingEvents = true;

                //Write the file to power computer
                SafeWrite(strReqestFullPowerFile, File.ReadAllText(strFullTemplatePowerFile));
             
            }
            catch (Exception E)
            {
                tw.WriteLine(E.ToString());

            }

        }


        /// <summary>
        ///  On change occured it is a callback when new file is create in the PowerFolder_Complete
        /// </summary>
        /// <param name="source"></param>
        /// <param name="e"></param>
        private void OnChanged(object source, FileSystemEventArgs e)
        {
            try
            {
                if (!e.Name.Contains("PowerBoardFirmwareUpdate"))
                {
                    return;
                }

                tw.WriteLine("Received reply to OnComplite file name {0}", e.Name);
                //just read the file etx that contain the success or fail
                //Path to the output file
                string strFilePathInPowerOutput = Path.Combine(Path.Combine(m_strPowerFolder, "powerfolder_OutBox"), e.Name);

                string strOUTFileData = File.ReadAllText(strFilePathInPowerOutput.Replace("complete", "resp"));
                if (strOUTFileData.ToLower().Contains("success"))
                {
                    //start the firmware update!
                    tw.WriteLine("Received success response start the update firmware process");
                    tw.WriteLine("Released the event");
                    ChangeTheUpdateFirmeWareState(bIsSuccess: true);
                    EventTaskFinished.Set(); //just indicate that the event ended
                }
                else
                { 
                    //no success inicate error
                    tw.WriteLine("Received NO success response exit the process");
                }
            }
            catch (Exception ex)
            {
                try
                {
                    tw.WriteLine(ex.ToString());
                }
                catch (Exception)
                {
                }
            }
        }

        /// <summary>
        /// Change the search firm start to 
        /// 1. if success ready pff failure error
        /// </summary>
        /// <param name="bIsSuccess"></param>
        void ChangeTheUpdateFirmeWareState(bool bIsSuccess)
        {
            try
            {
                string strNewNameFirmware = String.Empty;
                tw.WriteLine("Change Update file to {0}", bIsSuccess);
                string strFirmUpdatePath = Path.Combine(m_strFirmWareUpdateExePath, m_strFirmWareUpdateExeFile);
                if (bIsSuccess == false)
                {
                    tw.WriteLine("Change file {0} to extension err", strFirmUpdatePath);

                    strNewNameFirmware = strFirmUpdatePath.Replace("req", "err");
                    MoveFile(strFirmUpdatePath, strNewNameFirmware);
                    tw.WriteLine("Changed the file extension name to err");
                }
                else
                {
                    //seccess change the file extension
                    strNewNameFirmware = strFirmUpdatePath.Replace("req", "ready");
                    MoveFile(strFirmUpdatePath, strNewNameFirmware);
                    tw.WriteLine("Changed the file name extension to ready file is {0} ",strFirmUpdatePath);
                }

                do
                {
                    Thread.Sleep(100);
                    tw.WriteLine("Doing the sleep 100 mili");
                } while (!File.Exists(strNewNameFirmware) && File.Exists(strFirmUpdatePath));
                return;
            }
            catch(Exception e)
            {
                tw.WriteLine(e.ToString());
                return;
            }
            finally
            {
              //Set the event! we done
              tw.WriteLine("Signale the event EventTaskFinished");
              EventTaskFinished.Set();
            }
        }

        /// <summary>
        /// Change name of the file done a dump because firmware is control
        /// </summary>
        /// <param name="source"></param>
        /// <param name="e"></param>
        private void OnDumped(object source, FileSystemEventArgs e)
        {
            try
            {
                if (!e.Name.Contains("PowerBoardFirmwareUpdate"))
                {
                    return;
                }
                tw.WriteLine("Received reply to OnDump");
                ChangeTheUpdateFirmeWareState(bIsSuccess:false);
            }
            catch (Exception ex)
            {
                try
                {
                    tw.WriteLine(ex.ToString());
                }
                catch (Exception)
                {
                }
            }

        }


        private void MoveFile(string sourceFile, string destinationFile)
        {
            try
            {
                using (FileStream sourceStream = File.Open(sourceFile, FileMode.Open))
                {
                    using (FileStream destinationStream = File.Create(destinationFile))
                    {
                        sourceStream.CopyTo(destinationStream);
                        sourceStream.Close();
                        File.Delete(sourceFile);
                    }
                }
            }
            catch (IOException ioError)
            {
                tw.WriteLine("An IOException occured during move, " + ioError.Message);
            }
            catch (Exception error)
            {
                tw.WriteLine("An Exception occured during move, " + error.Message);
            }

        }
    }
}
