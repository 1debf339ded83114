using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace DalraZo.Helpers.Security
{
    /// <summary>
    /// Encrypts the gateway's data files and the collector's upload settings with a pass phrase:
    /// AES-256 (CBC) under a key derived from the phrase (PBKDF2, random salt); the text is Base64 of salt, IV and cipher text.
    /// </summary>
    public static class clsMngStat_StringCipher
    {
        private const int C_SaltSize = 16;
        private const int C_KeySize = 32;
        private const int C_DerivationIterations = 1000;

        public static string Encrypt(string prmPlainText, string prmPassPhrase)
        {
            byte[] salt = new byte[C_SaltSize];
            using (RandomNumberGenerator rng = RandomNumberGenerator.Create())
            {
                rng.GetBytes(salt);
            }

            using (Aes aes = createAes(prmPassPhrase, salt))
            using (MemoryStream ms = new MemoryStream())
            {
                aes.GenerateIV();
                ms.Write(salt, 0, salt.Length);
                ms.Write(aes.IV, 0, aes.IV.Length);
                using (CryptoStream cs = new CryptoStream(ms, aes.CreateEncryptor(), CryptoStreamMode.Write))
                {
                    byte[] plainBytes = Encoding.UTF8.GetBytes(prmPlainText ?? string.Empty);
                    cs.Write(plainBytes, 0, plainBytes.Length);
                }
                return Convert.ToBase64String(ms.ToArray());
            }
        }

        public static string Decrypt(string prmCipherText, string prmPassPhrase)
        {
            byte[] allBytes = Convert.FromBase64String(prmCipherText.Trim());
            byte[] salt = new byte[C_SaltSize];
            Array.Copy(allBytes, salt, C_SaltSize);

            using (Aes aes = createAes(prmPassPhrase, salt))
            {
                byte[] iv = new byte[aes.BlockSize / 8];
                Array.Copy(allBytes, C_SaltSize, iv, 0, iv.Length);
                aes.IV = iv;
                int offset = C_SaltSize + iv.Length;
                using (MemoryStream ms = new MemoryStream(allBytes, offset, allBytes.Length - offset))
                using (CryptoStream cs = new CryptoStream(ms, aes.CreateDecryptor(), CryptoStreamMode.Read))
                using (StreamReader reader = new StreamReader(cs, Encoding.UTF8))
                {
                    return reader.ReadToEnd();
                }
            }
        }

        private static Aes createAes(string prmPassPhrase, byte[] prmSalt)
        {
            Aes aes = Aes.Create();
            aes.Mode = CipherMode.CBC;
            aes.Padding = PaddingMode.PKCS7;
            using (Rfc2898DeriveBytes keyBytes = new Rfc2898DeriveBytes(prmPassPhrase, prmSalt, C_DerivationIterations))
            {
                aes.Key = keyBytes.GetBytes(C_KeySize);
            }
            return aes;
        }
    }
}
