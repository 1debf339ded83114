/*
 * Uploader contract: test a connection, upload a named file (including test files), and dispose.
 */
using SelleTor.Model;
using Renci.SshNet;
using log4net;

namespace SelleTor.Uploaders
{
	public interface ICollectorUploader
	{
		FTPConnectionResult TestConnection(CollectorSettings settings);

		FTPConnectionResult UploadFile(CollectorSettings settings, string fileName, bool isTestFile);
		void Dispose();
	}
}
