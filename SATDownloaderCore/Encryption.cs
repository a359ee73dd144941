/*
 * Turns strings into Base64 ciphertext and back through three separate schemes. Encrypt and
 * Decrypt use a password-derived Rijndael key in CBC mode. DecryptReverse applies a per-character
 * offset shift and then reverses the text. DecryptAES uses an AES key and IV hashed from text. The
 * one-argument overloads only forward to the full overloads with a fixed pass phrase, salt, hash
 * name, two iterations, IV text and a 256-bit key size, so output of Encrypt(text) decrypts only
 * through Decrypt(text) or a call with identical arguments. The class holds no state, and every
 * call builds its own key, transform and streams.
 */
using System;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Text;

namespace SATDownloaderCore.Classes
{
    public static class Encryption
    {
        public static string Encrypt(string text)
        {
            return Encrypt(
                       text,
                       "PASS_PHRASE_PLACEHOLDER",
                       "SALT_VALUE_PLACEHOLDER",
                       Encoding.UTF8.GetString(new byte[] { 83, 72, 65, 49 }),
                       2,
                       "IV_PLACEHOLDER16",
                       256);
        }

        public static string Encrypt(string text, string PassPhrase, string SaltValue, string HashAlgorithm, int PasswordIterations, string InitVector, int KeySize)
        {
            // The IV's ASCII bytes must be as long as the cipher block, which is 16 bytes for the
            // default 128-bit Rijndael block, or CreateEncryptor rejects them.
            var initVectorBytes = Encoding.ASCII.GetBytes(InitVector);
            var saltValueBytes = Encoding.ASCII.GetBytes(SaltValue);
            var plainTextBytes = Encoding.UTF8.GetBytes(text);
            var password = new PasswordDeriveBytes(PassPhrase, saltValueBytes, HashAlgorithm, PasswordIterations);
            // KeySize is in bits, so 256 gives 32 key bytes; Rijndael accepts only 16, 24 or 32
            // bytes, meaning KeySize 128, 192 or 256.
            var keyBytes = password.GetBytes(KeySize / 8);
            // Only the mode is set and padding stays at the default PKCS7, so a 5-byte input
            // yields one 16-byte block and a 16-byte input yields two blocks.
            var symmetricKey = new RijndaelManaged { Mode = CipherMode.CBC };

            ICryptoTransform encryptor = symmetricKey.CreateEncryptor(keyBytes, initVectorBytes);

            var memoryStream = new MemoryStream();
            var cryptoStream = new CryptoStream(memoryStream, encryptor, CryptoStreamMode.Write);
            cryptoStream.Write(plainTextBytes, 0, plainTextBytes.Length);
            // FlushFinalBlock writes the padded last block; reading memoryStream before it would
            // lose the tail of the ciphertext.
            cryptoStream.FlushFinalBlock();

            var cipherTextBytes = memoryStream.ToArray();
            memoryStream.Close();
            cryptoStream.Close();

            return Convert.ToBase64String(cipherTextBytes);
        }


        public static string DecryptReverse(string cipherText)
        {
            // A null argument throws here on Length; an empty one returns an empty string.
            if (cipherText.Length > 0)
            {
                // The offset starts at 121 and grows by one per character, so index 0 loses 121
                // and index 3 loses 124; a character with code 218 at index 0 becomes 97.
                int s = 121;
                char[] cArray = cipherText.ToCharArray();
                for (int i = 0; i < cArray.Length; i++)
                {
                    // The difference is computed as int and cast back to char, so codes below the
                    // offset wrap modulo 65536 instead of going negative.
                    cArray[i] = (char)(cArray[i] - s);
                    s++;
                }
                // Reversal happens after shifting, so each offset is tied to the position in the
                // input, not in the result.
                Array.Reverse(cArray);
                return string.Join("", cArray);
            }
            else
            {
                return string.Empty;
            }

        }

        public static string Decrypt(string cipherText)
        {
            return Decrypt(
                       cipherText,
                       "PASS_PHRASE_PLACEHOLDER",
                       "SALT_VALUE_PLACEHOLDER",
                       Encoding.UTF8.GetString(new byte[] { 83, 72, 65, 49 }),
                       2,
                       "IV_PLACEHOLDER16",
                       256);
        }

        public static string Decrypt(string cipherText, string passPhrase, string saltValue, string hashAlgorithm, int passwordIterations, string initVector, int KeySize)
        {
            var initVectorBytes = Encoding.ASCII.GetBytes(initVector);
            var saltValueBytes = Encoding.ASCII.GetBytes(saltValue);

            // Malformed Base64 throws FormatException here, before any key is derived.
            var cipherTextBytes = Convert.FromBase64String(cipherText);
            var password = new PasswordDeriveBytes(passPhrase, saltValueBytes, hashAlgorithm, passwordIterations);
            var keyBytes = password.GetBytes(KeySize / 8);
            var symmetricKey = new RijndaelManaged { Mode = CipherMode.CBC };

            var decryptor = symmetricKey.CreateDecryptor(keyBytes, initVectorBytes);
            var memoryStream = new MemoryStream(cipherTextBytes);
            var cryptoStream = new CryptoStream(memoryStream, decryptor, CryptoStreamMode.Read);

            var plainTextBytes = new byte[0];
            // With PKCS7 padding the plaintext is always shorter than the ciphertext, so a buffer
            // of the ciphertext's length is large enough.
            Array.Resize(ref plainTextBytes, cipherTextBytes.Length);

            int decryptedByteCount = 0;
            int bytesRead;
            // Read may return fewer bytes than asked, so the loop advances the offset until Read
            // returns 0; a wrong key or damaged data usually surfaces here as a
            // CryptographicException from the padding check.
            while ((bytesRead = cryptoStream.Read(plainTextBytes, decryptedByteCount, plainTextBytes.Length - decryptedByteCount)) > 0)
            {
                decryptedByteCount += bytesRead;
            }
            memoryStream.Close();
            cryptoStream.Close();

            // Only the bytes actually decrypted are decoded; the rest of the buffer stays zeroed
            // and is ignored.
            return Encoding.UTF8.GetString(plainTextBytes, 0, decryptedByteCount);
        }

        /// <summary>
        /// Decripta el cipher text
        /// </summary>
        /// <param name="cipherText"></param>
        /// <returns></returns>
        public static string DecryptAES(string cipherText)
        {
            // Forwards with a fixed key text and IV text, which the full overload hashes into the
            // real key and IV.
            return DecryptAES(
                   cipherText,
                   "AES_KEY_PLACEHOLDER",
                   "AES_IV_PLACEHOLDER"
                );
        }

        public static string DecryptAES(string cipherText, string key, string iv)
        {
            if (cipherText == null || cipherText.Length <= 0)
            {
                throw new ArgumentNullException("cipher_text");
            }

            if (key == null || key.Length <= 0)
            {
                throw new ArgumentNullException("key");
            }

            if (iv == null || iv.Length <= 0)
            {
                throw new ArgumentNullException("iv");
            }

            string data = null;
            using (Aes aesAlg = Aes.Create())
            {
                // SHA-256 always yields 32 bytes, giving an AES-256 key whatever the length of the
                // key text.
                aesAlg.Key = SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes(key));
                // MD5 always yields 16 bytes, exactly the AES block size the IV needs.
                aesAlg.IV = MD5.Create().ComputeHash(Encoding.UTF8.GetBytes(iv));

                ICryptoTransform decryptor = aesAlg.CreateDecryptor(aesAlg.Key, aesAlg.IV);
                using (MemoryStream msDecrypt = new MemoryStream(Convert.FromBase64String(cipherText)))
                {
                    using (CryptoStream csDecrypt = new CryptoStream(msDecrypt, decryptor, CryptoStreamMode.Read))
                    {
                        using (StreamReader srDecrypt = new StreamReader(csDecrypt))
                        {
                            // Mode and padding keep the Aes defaults, CBC and PKCS7; StreamReader
                            // decodes the plaintext as UTF-8 unless a byte-order mark says
                            // otherwise.
                            data = srDecrypt.ReadToEnd();
                        }
                    }
                }
            }
            return data;
        }
    }
}
