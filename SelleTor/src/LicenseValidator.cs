using System;
using System.IO;
using System.Net.NetworkInformation;
using System.Security.Cryptography;
using System.Text;

namespace SelleTor
{
    internal class LicenseValidator : IDisposable
    {
        private readonly Rijndael _rijndael;
        private readonly UTF8Encoding _encoding;

        private readonly byte[] _key = new byte[32];
        
        private readonly byte[] _vector = new byte[16];

        public LicenseValidator()
        {
            _encoding = new UTF8Encoding();
            _rijndael = Rijndael.Create();
            _rijndael.Key = _key;
            _rijndael.IV = _vector;
        }


        public byte[] Encrypt(string valueToEncrypt)
        {
            var bytes = _encoding.GetBytes(valueToEncrypt);
            using (var aesTransform = _rijndael.CreateEncryptor())
            {
                using (var ms = new MemoryStream())
                {
                    using (var cs = new CryptoStream(ms, aesTransform, CryptoStreamMode.Write))
                    {
                        cs.Write(bytes, 0, bytes.Length);
                        cs.FlushFinalBlock();
                        ms.Position = 0;

                        var encrypted = new byte[ms.Length];
                        ms.Read(encrypted, 0, encrypted.Length);
                        return encrypted;
                    }
                }
            }
        }

        public string Decrypt(byte[] encryptedValue)
        {
            using (var aesTransform = _rijndael.CreateDecryptor())
            {
                using (var ms = new MemoryStream())
                {
                    using (var cs = new CryptoStream(ms, aesTransform, CryptoStreamMode.Write))
                    {
                        cs.Write(encryptedValue, 0, encryptedValue.Length);
                        cs.FlushFinalBlock();
                        ms.Position = 0;

                        var decryptedBytes = new Byte[ms.Length];
                        ms.Read(decryptedBytes, 0, decryptedBytes.Length);
                        return _encoding.GetString(decryptedBytes);
                    }
                }
            }
        }

        public string ByteArrayToString(byte[] ba)
        {
            var hex = new StringBuilder(ba.Length * 2);
            foreach (var b in ba)
            {
                hex.AppendFormat("{0:x2}", b);
            }

            return hex.ToString();
        }

        public byte[] StringToByteArray(String hex)
        {
            var numberChars = hex.Length;
            var bytes = new byte[numberChars / 2];
            for (var i = 0; i < numberChars; i += 2)
            {
                bytes[i / 2] = Convert.ToByte(hex.Substring(i, 2), 16);
            }

            return bytes;
        }

        public string GetMacAddress()
        {
            var nics = NetworkInterface.GetAllNetworkInterfaces();
            var macPhysAddr = string.Empty;
            foreach (var nic in nics)
            {
                if (macPhysAddr == string.Empty)
                {
                    macPhysAddr = nic.GetPhysicalAddress().ToString();
                }
            }

            return macPhysAddr;
        }

        public void Dispose()
        {
            _rijndael?.Dispose();
        }
    }
}
