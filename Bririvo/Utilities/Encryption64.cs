/*
 * Encrypts a string with DES into Base64 text and decrypts it back, using the first eight
 * characters of the given key as the DES key and a fixed initialization vector held in the
 * instance.
 */
namespace Bririvo.Utilities
{
    using System;
    using System.Security.Cryptography;
    using System.IO;
    using System.Text;

    //This class implements the encryption and decryption methods
    public class Encryption64
    {
        /// <summary>
        /// Replaced on every call by the latest key's bytes.
        /// </summary>
        private byte[] key = { };
        private byte[] IV = { 0x12, 0x34, 0x56, 0x78, 0x90, 0xab, 0xcd, 0xef };

        public string DecryptFromBase64String(string stringToDecrypt, string sEncryptionKey)
        {
            byte[] inputByteArray = new byte[stringToDecrypt.Length + 1];
            try
            {
                // The key string needs at least eight characters or Substring throws, and they
                // must encode to one UTF-8 byte each to give the eight bytes DES needs.
                key = System.Text.Encoding.UTF8.GetBytes(sEncryptionKey.Substring(0, 8));
                DESCryptoServiceProvider des = new DESCryptoServiceProvider();
                // Invalid Base64 input throws FormatException here.
                inputByteArray = Convert.FromBase64String(stringToDecrypt);
                MemoryStream ms = new MemoryStream();
                CryptoStream cs = new CryptoStream(ms, des.CreateDecryptor(key, IV), CryptoStreamMode.Write);
                cs.Write(inputByteArray, 0, inputByteArray.Length);
                cs.FlushFinalBlock();
                return Encoding.UTF8.GetString(ms.ToArray());
            }
            catch (Exception)
            {
                throw;
            }
        }

        public string EncryptToBase64String(string stringToEncrypt, string SEncryptionKey)
        {
            try
            {
                key = System.Text.Encoding.UTF8.GetBytes(SEncryptionKey.Substring(0, 8));
                DESCryptoServiceProvider des = new DESCryptoServiceProvider();
                byte[] inputByteArray = Encoding.UTF8.GetBytes(stringToEncrypt);
                MemoryStream ms = new MemoryStream();
                CryptoStream cs = new CryptoStream(ms, des.CreateEncryptor(key, IV), CryptoStreamMode.Write);
                cs.Write(inputByteArray, 0, inputByteArray.Length);
                cs.FlushFinalBlock();
                // Padding fills the last 8-byte block, so 5 input bytes give 8 output bytes and 12
                // Base64 characters.
                return Convert.ToBase64String(ms.ToArray());
            }
            catch (Exception)
            {
                throw;
            }
        }
    }
}
