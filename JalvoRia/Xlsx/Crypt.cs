/*
 * Turns an encrypted workbook into its plain zip package, or copies a file that is already a zip.
 * DecryptToPackage reads the EncryptionInfo and EncryptedPackage streams whole with ReadStream. It
 * then picks DecryptAgile or DecryptStandard from the version numbers at the start of
 * EncryptionInfo. Both decryptors derive a key from the password with IteratedHash, decrypt a
 * stored verifier through Aes and check it with Same, and return null on a mismatch before
 * touching the package. Helpers throw freely, because DecryptToPackage turns any exception into
 * false, and they share no state.
 */
using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;
using System.Xml;
using OpenMcdf;

namespace JalvoRia.Xlsx
{
    /// <summary>
    /// Opens password-protected workbooks (ECMA-376 document encryption). Such a file is a
    /// compound file holding the streams EncryptionInfo and EncryptedPackage; the compound file
    /// is read with OpenMcdf. Agile encryption (version 4.4, AES with SHA-1/SHA-256/SHA-384/
    /// SHA-512) and standard encryption (version 3.2/4.2, AES-ECB with SHA-1) are supported.
    /// </summary>
    internal class Crypt
    {
        /// <summary>
        /// Size of each separately encrypted agile chunk; segment n begins at byte 8 + n * 4096,
        /// after the 8-byte size prefix.
        /// </summary>
        private const int SEGMENT_LENGTH = 4096;
        /// <summary>
        /// Fixed block keys appended to the iterated password hash, one for each of the three
        /// encrypted values in the password key encryptor, so each value is decrypted with its own
        /// key.
        /// </summary>
        private static readonly byte[] BlockKeyVerifierHashInput = { 0xfe, 0xa7, 0xd2, 0x76, 0x3b, 0x4b, 0x9e, 0x79 };
        private static readonly byte[] BlockKeyVerifierHashValue = { 0xd7, 0xaa, 0x0f, 0x6d, 0x30, 0x61, 0x34, 0x4e };
        private static readonly byte[] BlockKeyEncryptedKey = { 0x14, 0x6e, 0x0b, 0xe7, 0xab, 0xac, 0xd0, 0xd6 };

        public Crypt()
        {
        }

        /// <summary>
        /// Decrypts the protected workbook fileName with password and writes the plain package
        /// (the zip) to outFileName. A file that is already a plain package is copied. Returns
        /// false for a wrong password or a file that cannot be read.
        /// </summary>
        internal bool DecryptToPackage(string fileName, string outFileName, string password)
        {
            try
            {
                // Only the first two bytes are tested against the zip signature PK; a file shorter
                // than four bytes goes on to the compound-file path.
                byte[] head = new byte[4];
                using (FileStream fs = new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read))
                {
                    if (fs.Read(head, 0, 4) == 4 && head[0] == 'P' && head[1] == 'K')
                    {
                        fs.Close();
                        // Overwrite is allowed, so an existing outFileName is replaced.
                        File.Copy(fileName, outFileName, true);
                        return true;
                    }
                }
                byte[] info;
                byte[] package;
                // Both streams are copied into arrays so the storage can be closed before any
                // decryption work.
                using (RootStorage root = RootStorage.OpenRead(fileName))
                {
                    info = ReadStream(root, "EncryptionInfo");
                    package = ReadStream(root, "EncryptedPackage");
                }
                // Eight bytes is the minimum for both streams: the info needs its version header
                // and the package its 64-bit size prefix.
                if (info == null || package == null || info.Length < 8 || package.Length < 8)
                {
                    return false;
                }
                // A null password is treated as empty, so Encoding.Unicode.GetBytes in
                // IteratedHash always gets a string.
                if (password == null)
                {
                    password = "";
                }
                // Version 4.4 selects agile; 3.2 and 4.2 select standard; any other pair is
                // rejected.
                int major = BitConverter.ToUInt16(info, 0);
                int minor = BitConverter.ToUInt16(info, 2);
                byte[] plain;
                if (major == 4 && minor == 4)
                {
                    plain = DecryptAgile(info, package, password);
                }
                else if ((major == 3 || major == 4) && minor == 2)
                {
                    plain = DecryptStandard(info, package, password);
                }
                else
                {
                    return false;
                }
                if (plain == null)
                {
                    return false;
                }
                // The whole plaintext is held in memory and written in one call, replacing any
                // existing outFileName.
                File.WriteAllBytes(outFileName, plain);
                return true;
            }
            catch (Exception)
            {
                // Malformed XML, bad Base64, unsupported hash names, short buffers and IO errors
                // all end here as false, the same result as a wrong password.
                return false;
            }
        }

        private static byte[] ReadStream(RootStorage root, string name)
        {
            using (CfbStream stream = root.OpenStream(name))
            {
                byte[] data = new byte[stream.Length];
                int offset = 0;
                while (offset < data.Length)
                {
                    // If Read returns nothing early, the loop stops and the remaining bytes stay
                    // zero; the array keeps the full stream length.
                    int n = stream.Read(data, offset, data.Length - offset);
                    if (n <= 0) break;
                    offset += n;
                }
                return data;
            }
        }

        private static HashAlgorithm CreateHash(string name)
        {
            // Case and hyphens are ignored, so SHA-512 becomes SHA512; null falls back to SHA-1,
            // and an unknown name throws NotSupportedException.
            switch ((name ?? "SHA1").ToUpperInvariant().Replace("-", ""))
            {
                case "SHA1": return SHA1.Create();
                case "SHA256": return SHA256.Create();
                case "SHA384": return SHA384.Create();
                case "SHA512": return SHA512.Create();
                default: throw new NotSupportedException(name);
            }
        }

        private static byte[] Concat(byte[] a, byte[] b)
        {
            byte[] r = new byte[a.Length + b.Length];
            Buffer.BlockCopy(a, 0, r, 0, a.Length);
            Buffer.BlockCopy(b, 0, r, a.Length, b.Length);
            return r;
        }

        /// <summary>
        /// data cut to length, or padded with pad bytes up to it.
        /// </summary>
        private static byte[] Fit(byte[] data, int length, byte pad)
        {
            // Example: fitting a 20-byte SHA-1 digest to 32 bytes with pad 0x36 keeps the 20 bytes
            // and appends twelve 0x36; fitting a 64-byte SHA-512 digest to 16 keeps its first 16.
            byte[] r = new byte[length];
            for (int i = 0; i < length; i++)
            {
                r[i] = i < data.Length ? data[i] : pad;
            }
            return r;
        }

        /// <summary>
        /// H0 = hash(salt + password) and spinCount rounds of hash(i + H).
        /// </summary>
        private static byte[] IteratedHash(HashAlgorithm hash, byte[] salt, string password, int spinCount)
        {
            // The password is encoded as UTF-16LE and placed after the salt.
            byte[] h = hash.ComputeHash(Concat(salt, Encoding.Unicode.GetBytes(password)));
            byte[] buffer = new byte[4 + h.Length];
            for (int i = 0; i < spinCount; i++)
            {
                // The round counter goes in front of the previous hash as four little-endian
                // bytes; for i = 258 the prefix is 02 01 00 00.
                buffer[0] = (byte)i;
                buffer[1] = (byte)(i >> 8);
                buffer[2] = (byte)(i >> 16);
                buffer[3] = (byte)(i >> 24);
                Buffer.BlockCopy(h, 0, buffer, 4, h.Length);
                h = hash.ComputeHash(buffer);
            }
            return h;
        }

        /// <summary>
        /// Decrypts only. Padding is off, so the count is rounded down to whole 16-byte blocks,
        /// e.g. 4100 becomes 4096 and the last 4 bytes are dropped; a null iv becomes sixteen zero
        /// bytes.
        /// </summary>
        private static byte[] Aes(byte[] key, byte[] iv, CipherMode mode, byte[] data, int offset, int count)
        {
            using (RijndaelManaged aes = new RijndaelManaged())
            {
                aes.BlockSize = 128;
                // The key length sets the AES variant: 16, 24 or 32 bytes give 128, 192 or 256
                // bits.
                aes.KeySize = key.Length * 8;
                aes.Mode = mode;
                aes.Padding = PaddingMode.None;
                aes.Key = key;
                aes.IV = iv ?? new byte[16];
                int length = count - count % 16;
                using (ICryptoTransform decryptor = aes.CreateDecryptor())
                {
                    byte[] output = new byte[length];
                    if (length > 0)
                    {
                        // Padding is off, so a single TransformBlock over whole blocks gives the
                        // full output and no final block is needed.
                        decryptor.TransformBlock(data, offset, length, output, 0);
                    }
                    return output;
                }
            }
        }

        private static bool Same(byte[] a, byte[] b, int length)
        {
            if (a.Length < length || b.Length < length) return false;
            int diff = 0;
            // Differences are OR-ed over all length bytes instead of returning at the first
            // mismatch.
            for (int i = 0; i < length; i++) diff |= a[i] ^ b[i];
            return diff == 0;
        }

        private static byte[] Base64(XmlElement e, string name)
        {
            string s = e.GetAttribute(name);
            return string.IsNullOrEmpty(s) ? null : Convert.FromBase64String(s);
        }

        private static int Int(XmlElement e, string name)
        {
            int v;
            // A missing or unparsable attribute leaves v at 0.
            int.TryParse(e.GetAttribute(name), out v);
            return v;
        }

        /// <summary>
        /// Agile encryption: the XML descriptor after the 8-byte version header holds the key data
        /// and the password key encryptor.
        /// </summary>
        private static byte[] DecryptAgile(byte[] info, byte[] package, string password)
        {
            XmlDocument doc = new XmlDocument();
            // Without a resolver, external references in the descriptor are not fetched.
            doc.XmlResolver = null;
            using (MemoryStream ms = new MemoryStream(info, 8, info.Length - 8))
            {
                doc.Load(ms);
            }
            XmlElement keyData = null;
            XmlElement encryptedKey = null;
            // Matching is done by local name across the whole tree, whatever the prefix; only the
            // first keyData and the first password-namespace encryptedKey are kept.
            foreach (XmlNode node in doc.GetElementsByTagName("*"))
            {
                XmlElement e = node as XmlElement;
                if (e == null) continue;
                if (e.LocalName == "keyData" && keyData == null) keyData = e;
                if (e.LocalName == "encryptedKey" && e.NamespaceURI.EndsWith("/password") && encryptedKey == null) encryptedKey = e;
            }
            if (keyData == null || encryptedKey == null)
            {
                return null;
            }
            if (string.Compare(encryptedKey.GetAttribute("cipherAlgorithm"), "AES", true) != 0 ||
                string.Compare(keyData.GetAttribute("cipherAlgorithm"), "AES", true) != 0)
            {
                return null;
            }

            // password key
            byte[] salt = Base64(encryptedKey, "saltValue");
            // keyBits is in bits, so 256 gives a 32-byte AES key; blockSize and hashSize are byte
            // counts.
            int keyBytes = Int(encryptedKey, "keyBits") / 8;
            int blockSize = Int(encryptedKey, "blockSize");
            int hashSize = Int(encryptedKey, "hashSize");
            byte[] secretKey;
            using (HashAlgorithm hash = CreateHash(encryptedKey.GetAttribute("hashAlgorithm")))
            {
                byte[] h = IteratedHash(hash, salt, password, Int(encryptedKey, "spinCount"));
                // The password-key IV is the salt fitted to blockSize; a 16-byte salt with
                // blockSize 16 is used unchanged.
                byte[] iv = Fit(salt, blockSize, 0x36);

                // Each value's key is the hash of H plus its block key, fitted to keyBytes, e.g. a
                // 20-byte SHA-1 digest padded with 0x36 to 32 bytes for AES-256.
                byte[] verifierInput = Aes(Fit(hash.ComputeHash(Concat(h, BlockKeyVerifierHashInput)), keyBytes, 0x36), iv, CipherMode.CBC,
                    Base64(encryptedKey, "encryptedVerifierHashInput"), 0, Base64(encryptedKey, "encryptedVerifierHashInput").Length);
                byte[] verifierHash = Aes(Fit(hash.ComputeHash(Concat(h, BlockKeyVerifierHashValue)), keyBytes, 0x36), iv, CipherMode.CBC,
                    Base64(encryptedKey, "encryptedVerifierHashValue"), 0, Base64(encryptedKey, "encryptedVerifierHashValue").Length);
                // The decrypted verifier input is cut to the salt length, which drops block
                // padding, then hashed.
                byte[] computed = hash.ComputeHash(Fit(verifierInput, salt.Length, 0));
                // hashSize limits the comparison because the decrypted hash can carry padding; a
                // zero hashSize falls back to the computed length.
                if (!Same(computed, verifierHash, hashSize > 0 ? hashSize : computed.Length))
                {
                    return null;    // wrong password
                }
                byte[] encryptedKeyValue = Base64(encryptedKey, "encryptedKeyValue");
                // The decrypted secret key, cut to keyBytes, is the AES key for every package
                // segment.
                secretKey = Fit(Aes(Fit(hash.ComputeHash(Concat(h, BlockKeyEncryptedKey)), keyBytes, 0x36), iv, CipherMode.CBC,
                    encryptedKeyValue, 0, encryptedKeyValue.Length), keyBytes, 0);
            }

            // package: 4096-byte segments, each with its own IV from the key data salt
            byte[] keyDataSalt = Base64(keyData, "saltValue");
            int keyDataBlockSize = Int(keyData, "blockSize");
            // The plaintext length can't exceed the ciphertext after the 8-byte prefix.
            long size = BitConverter.ToInt64(package, 0);
            if (size < 0 || size > package.Length - 8)
            {
                return null;
            }
            byte[] plain = new byte[size];
            using (HashAlgorithm hash = CreateHash(keyData.GetAttribute("hashAlgorithm")))
            {
                long written = 0;
                // Example: size 10000 reads segments 0, 1 and 2 at offsets 8, 4104 and 8200, and
                // the last one supplies only 1808 bytes.
                for (int segment = 0; written < size; segment++)
                {
                    int offset = 8 + segment * SEGMENT_LENGTH;
                    int count = Math.Min(SEGMENT_LENGTH, package.Length - offset);
                    if (count <= 0) return null;
                    // The IV is the hash of keyDataSalt plus the segment index as four bytes,
                    // fitted to keyDataBlockSize.
                    byte[] iv = Fit(hash.ComputeHash(Concat(keyDataSalt, BitConverter.GetBytes(segment))), keyDataBlockSize, 0x36);
                    byte[] block = Aes(secretKey, iv, CipherMode.CBC, package, offset, count);
                    int take = (int)Math.Min(block.Length, size - written);
                    Buffer.BlockCopy(block, 0, plain, (int)written, take);
                    written += take;
                    // A segment with fewer than 16 bytes decrypts to nothing; returning null stops
                    // the loop from running without progress.
                    if (block.Length == 0) return null;
                }
            }
            return plain;
        }

        /// <summary>
        /// Standard encryption: binary EncryptionHeader and EncryptionVerifier, AES-ECB over the
        /// whole package with a key from SHA-1.
        /// </summary>
        private static byte[] DecryptStandard(byte[] info, byte[] package, string password)
        {
            // After the 8-byte version header come the header size, then the header (algorithm id
            // at offset 8, key size at 16), then salt size, salt, the 16-byte encrypted verifier,
            // hash size and encrypted hash.
            int pos = 8;
            int headerSize = BitConverter.ToInt32(info, pos);
            pos += 4;
            int algId = BitConverter.ToInt32(info, pos + 8);
            int keySize = BitConverter.ToInt32(info, pos + 16);
            pos += headerSize;
            int saltSize = BitConverter.ToInt32(info, pos);
            pos += 4;
            byte[] salt = new byte[saltSize];
            Buffer.BlockCopy(info, pos, salt, 0, saltSize);
            pos += saltSize;
            byte[] encryptedVerifier = new byte[16];
            Buffer.BlockCopy(info, pos, encryptedVerifier, 0, 16);
            pos += 16;
            int verifierHashSize = BitConverter.ToInt32(info, pos);
            pos += 4;
            // Everything after the hash size is taken as the encrypted verifier hash, so its
            // length can include block padding.
            byte[] encryptedVerifierHash = new byte[info.Length - pos];
            Buffer.BlockCopy(info, pos, encryptedVerifierHash, 0, encryptedVerifierHash.Length);
            // AES-128/192/256 only (0x660E, 0x660F, 0x6610)
            if (algId != 0x660E && algId != 0x660F && algId != 0x6610)
            {
                return null;
            }
            // A key size of 0 is read as 128 bits.
            if (keySize == 0)
            {
                keySize = 128;
            }

            byte[] key;
            using (SHA1 sha1 = SHA1.Create())
            {
                // The spin count is fixed at 50000 here, while the agile path reads it from the
                // XML.
                byte[] h = IteratedHash(sha1, salt, password, 50000);
                // Four zero bytes are appended before the final hash.
                byte[] hFinal = sha1.ComputeHash(Concat(h, new byte[4]));
                byte[] buf1 = new byte[64];
                byte[] buf2 = new byte[64];
                // Both 64-byte buffers are the final hash XORed into constant fill bytes. Past the
                // 20-byte digest they are the plain fill. Their two digests join into 40 bytes,
                // and keySize/8 of them are kept, e.g. 16 for AES-128.
                for (int i = 0; i < 64; i++)
                {
                    buf1[i] = (byte)(0x36 ^ (i < hFinal.Length ? hFinal[i] : 0));
                    buf2[i] = (byte)(0x5c ^ (i < hFinal.Length ? hFinal[i] : 0));
                }
                byte[] x3 = Concat(sha1.ComputeHash(buf1), sha1.ComputeHash(buf2));
                key = Fit(x3, keySize / 8, 0);

                byte[] verifier = Aes(key, null, CipherMode.ECB, encryptedVerifier, 0, 16);
                byte[] verifierHash = Aes(key, null, CipherMode.ECB, encryptedVerifierHash, 0, encryptedVerifierHash.Length);
                // At most 20 bytes are compared, the SHA-1 length, because the decrypted hash can
                // be longer through block padding.
                if (!Same(sha1.ComputeHash(verifier), verifierHash, Math.Min(verifierHashSize, 20)))
                {
                    return null;    // wrong password
                }
            }
            long size = BitConverter.ToInt64(package, 0);
            if (size < 0 || size > package.Length - 8)
            {
                return null;
            }
            // ECB decrypts the whole ciphertext in one pass; plain is cut to the size prefix, and
            // any tail beyond the decrypted bytes stays zero.
            byte[] all = Aes(key, null, CipherMode.ECB, package, 8, package.Length - 8);
            byte[] plain = new byte[size];
            Buffer.BlockCopy(all, 0, plain, 0, (int)Math.Min(size, all.Length));
            return plain;
        }
    }
}
