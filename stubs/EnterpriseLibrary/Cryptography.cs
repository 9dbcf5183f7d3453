// Stand-in for Enterprise Library's Security.Cryptography block (not served on NuGet): the members that
// CryptGalveTorConnection calls. A key written through KeyManager.Write becomes the key of the named
// symmetric provider ("RC2CryptoServiceProvider" -> RC2); the cipher text is Base64(IV || data).
using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace Microsoft.Practices.EnterpriseLibrary.Security.Cryptography
{
    public class ProtectedKey
    {
        private readonly byte[] encryptedKey;
        private readonly DataProtectionScope scope;

        private ProtectedKey(byte[] encryptedKey, DataProtectionScope scope)
        {
            this.encryptedKey = encryptedKey;
            this.scope = scope;
        }

        public static ProtectedKey CreateFromPlaintextKey(byte[] plaintextKey, DataProtectionScope dataProtectionScope)
        {
            return new ProtectedKey(ProtectedData.Protect(plaintextKey, null, dataProtectionScope), dataProtectionScope);
        }

        public byte[] EncryptedKey { get { return (byte[])encryptedKey.Clone(); } }

        public byte[] DecryptedKey { get { return ProtectedData.Unprotect(encryptedKey, null, scope); } }
    }

    public static class KeyManager
    {
        internal static ProtectedKey CurrentKey;

        public static void Write(Stream outputStream, ProtectedKey key)
        {
            var bytes = key.EncryptedKey;
            outputStream.Write(bytes, 0, bytes.Length);
            CurrentKey = key;
        }
    }

    public static class Cryptographer
    {
        public static string EncryptSymmetric(string symmetricInstance, string plaintext)
        {
            using (var algorithm = Create(symmetricInstance))
            using (var encryptor = algorithm.CreateEncryptor())
            {
                var data = Encoding.UTF8.GetBytes(plaintext ?? "");
                var cipher = encryptor.TransformFinalBlock(data, 0, data.Length);
                var result = new byte[algorithm.IV.Length + cipher.Length];
                algorithm.IV.CopyTo(result, 0);
                cipher.CopyTo(result, algorithm.IV.Length);
                return Convert.ToBase64String(result);
            }
        }

        public static string DecryptSymmetric(string symmetricInstance, string ciphertextBase64)
        {
            var all = Convert.FromBase64String(ciphertextBase64);
            using (var algorithm = Create(symmetricInstance))
            {
                var iv = new byte[algorithm.BlockSize / 8];
                Array.Copy(all, iv, iv.Length);
                algorithm.IV = iv;
                using (var decryptor = algorithm.CreateDecryptor())
                    return Encoding.UTF8.GetString(decryptor.TransformFinalBlock(all, iv.Length, all.Length - iv.Length));
            }
        }

        private static SymmetricAlgorithm Create(string symmetricInstance)
        {
            // The real Cryptographer finds the provider and its key file through application
            // configuration, while here only the last key passed to KeyManager.Write counts.
            if (KeyManager.CurrentKey == null)
                throw new InvalidOperationException("No key has been written for " + symmetricInstance + ".");
            var algorithm = SymmetricAlgorithm.Create(symmetricInstance.Replace("CryptoServiceProvider", ""));
            if (algorithm == null)
                throw new ArgumentException("Unknown symmetric provider " + symmetricInstance + ".");
            using (var sha = SHA256.Create())
            {
                // The real provider uses the key bytes as given, while this one hashes them with
                // SHA-256 and keeps as many bytes as the largest legal key size, e.g. 16 of the 32
                // for RC2's 128-bit maximum.
                var hash = sha.ComputeHash(KeyManager.CurrentKey.DecryptedKey);
                var key = new byte[algorithm.LegalKeySizes[0].MaxSize / 8];
                Array.Copy(hash, key, Math.Min(key.Length, hash.Length));
                algorithm.Key = key;
            }
            return algorithm;
        }
    }
}
