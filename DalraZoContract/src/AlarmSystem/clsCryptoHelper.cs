using System;
using Microsoft.Win32;
using System.Data;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace DalraZo.Contract.AlarmSystem
{
    /// <summary>
    /// The payloads between the gateway web site, the web app and the communicator service: a data set written as XML
    /// with its schema, encrypted with AES (CBC, a new IV before each message), in Base64.
    /// The key is made from the passphrase that both ends read from the registry (HKEY_LOCAL_MACHINE\SOFTWARE\AlarmSystem, value CryptoKey).
    /// </summary>
    public static class clsCryptoHelper
    {
        public const string KeyPath = @"HKEY_LOCAL_MACHINE\SOFTWARE\AlarmSystem";
        public const string KeyName = "CryptoKey";
        private static readonly byte[] Salt = Encoding.ASCII.GetBytes("AlarmSystemSalt1");

        private static byte[] Key()
        {
            string passphrase = Registry.GetValue(KeyPath, KeyName, null) as string;
            if (string.IsNullOrEmpty(passphrase))
                throw new InvalidOperationException("No encryption key in the registry: " + KeyPath + "\\" + KeyName);
            using (var derive = new Rfc2898DeriveBytes(passphrase, Salt, 1000))
                return derive.GetBytes(32);
        }

        public static string EncryptFromDataSet(DataSet dataSet)
        {
            byte[] plain;
            using (var xml = new MemoryStream())
            {
                dataSet.WriteXml(xml, XmlWriteMode.WriteSchema);
                plain = xml.ToArray();
            }
            using (var aes = Aes.Create())
            {
                aes.Key = Key();
                aes.GenerateIV();
                using (var output = new MemoryStream())
                {
                    output.Write(aes.IV, 0, aes.IV.Length);
                    using (var crypto = new CryptoStream(output, aes.CreateEncryptor(), CryptoStreamMode.Write))
                        crypto.Write(plain, 0, plain.Length);
                    return Convert.ToBase64String(output.ToArray());
                }
            }
        }

        public static DataSet DecryptToDataSet(string encrypted)
        {
            byte[] data = Convert.FromBase64String(encrypted);
            using (var aes = Aes.Create())
            {
                aes.Key = Key();
                byte[] iv = new byte[aes.BlockSize / 8];
                Array.Copy(data, iv, iv.Length);
                aes.IV = iv;
                using (var input = new MemoryStream(data, iv.Length, data.Length - iv.Length))
                using (var crypto = new CryptoStream(input, aes.CreateDecryptor(), CryptoStreamMode.Read))
                {
                    var dataSet = new DataSet();
                    dataSet.ReadXml(crypto, XmlReadMode.ReadSchema);
                    return dataSet;
                }
            }
        }
    }
}
