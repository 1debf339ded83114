/*
 * Declares the exporter contract: Export turns ExportParams into a string result, and Dispose
 * releases the exporter.
 */
using System.Data.OleDb;
using SelleTor.Model;
using Excel = Microsoft.Office.Interop.Excel;
using System.Security.Cryptography.X509Certificates;
using System.Security.Authentication;

namespace SelleTor.Exporters
{
	public interface ICollectorExporter
	{
		string Export(ExportParams exportParams);

		void Dispose();
	}
}
