/*
 * Enumerations for delivery channels and FTP error messages and types. Both FTP enums start at
 * None (zero).
 */
using System;

namespace SelleTor.Model
{
		public enum DeliveryTypeEnum
		{
			Email, Ftp, SFtp
		}

		public enum FTPErrorMessageEnum
		{
			 None, 
			 NoConnection,
			 FailedToTestFTPConnection,
			 InvalidLicense
		}

		public enum FTPErrorTypeEnum
		{
			None, 
			Unavailable,
			Exception,
			 WebException
		}

}
