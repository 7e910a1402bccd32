/*
 * Opens two kinds of template and checks the output. One template's theme changes accent1 while
 * its first font refers to that theme colour. The other is wrapped in standard password encryption
 * built here with OpenMcdf. Template writes a one-sheet book with text in A1, and EditPart patches
 * its parts. EncryptStandard derives an AES key from the password and writes the EncryptionInfo
 * and EncryptedPackage streams into a compound file. OpenBook(output, template, password) must
 * decrypt that file, and ReadBook then sees a plain package.
 */
using System;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using System.Xml.Linq;
using JalvoRia.ExcelCreator;
using JalvoRia.ExcelCreator.Xlsx;
using OpenMcdf;
using Xunit;
using static JalvoRia.Tests.Ooxml;

namespace JalvoRia.Tests
{
    /// <summary>
    /// Job 6: a template whose theme colours are used (DirectImportTheme) and a password-protected
    /// template opened with OpenBook(file, template, password) (Crypt).
    /// </summary>
    public class XlsxTemplateTests : IDisposable
    {
        static readonly XNamespace A = "http://schemas.openxmlformats.org/drawingml/2006/main";
        /// <summary>
        /// Each test instance gets its own uniquely named folder, which Dispose deletes with its
        /// contents.
        /// </summary>
        readonly string dir = Path.Combine(Path.GetTempPath(), "xlsxtemplate_" + Guid.NewGuid().ToString("N"));

        public XlsxTemplateTests() { Directory.CreateDirectory(dir); }
        public void Dispose() { Directory.Delete(dir, true); }

        string PathOf(string name) { return Path.Combine(dir, name); }

        string Template(string name, string a1)
        {
            string path = PathOf(name);
            using (var x = new XlsxCreator())
            {
                x.CreateBook(path, 1, xlsxVersion.ver2010);
                x.Cell("A1").Str = a1;
                x.CloseBook(true);
                Assert.Equal(ErrorNo.NoError, x.ErrorNo);
            }
            return path;
        }

        [Fact]
        public void ThemeColourOfTemplateIsUsed()
        {
            // Font 0 coloured by accent1 (theme="4"), which the template's theme sets to 1F3A93.
            string template = Template("theme_template.xlsx", "x");
            // accent1's colour child is replaced by an srgbClr, so the template's theme differs
            // from the default 4F81BD.
            EditPart(template, "xl/theme/theme1.xml", doc => doc.Descendants(A + "accent1").Single()
                .ReplaceNodes(new XElement(A + "srgbClr", new XAttribute("val", "1F3A93"))));
            EditPart(template, "xl/styles.xml", doc =>
            {
                var font = doc.Descendants(M + "font").First();
                font.Elements(M + "color").Remove();
                // Any existing colour on the first font is removed, so only the theme reference
                // remains.
                font.AddFirst(new XElement(M + "color", new XAttribute("theme", "4")));
            });
            string output = PathOf("theme.xlsx");
            using (var x = new XlsxCreator())
            {
                x.OpenBook(output, template);
                string name = null; double point = 0; int color = 0, style = 0, uline = 0;
                x.GetFont(0, ref name, ref point, ref color, ref style, ref uline);
                Assert.Equal(0x933A1F, color);          // 0xBBGGRR of the theme's 1F3A93, not 4F81BD
                x.Cell("A2").Str = "theme kept";
                x.CloseBook(true);
                Assert.Equal(ErrorNo.NoError, x.ErrorNo);
            }
            // The template's theme part is expected to pass through to the output unchanged.
            Assert.Equal("1F3A93", (string)Part(output, "xl/theme/theme1.xml").Descendants(A + "accent1").Single()
                .Element(A + "srgbClr").Attribute("val"));
        }

        [Fact]
        public void PasswordProtectedTemplateOpens()
        {
            string plain = Template("plain.xlsx", "secret data");
            string locked = PathOf("locked.xlsx");
            EncryptStandard(plain, locked, "secret");

            using (var x = new XlsxCreator())
            {
                // A wrong password makes OpenBook return -1 with ERROR_ACCESS_MEMORY, and no
                // output file is left behind.
                Assert.Equal(-1, x.OpenBook(PathOf("wrong.xlsx"), locked, "wrong"));
                Assert.Equal(ErrorNo.ERROR_ACCESS_MEMORY, x.ErrorNo);
            }
            Assert.False(File.Exists(PathOf("wrong.xlsx")));

            string output = PathOf("opened.xlsx");
            using (var x = new XlsxCreator())
            {
                x.OpenBook(output, locked, "secret");
                Assert.Equal(ErrorNo.NoError, x.ErrorNo);
                x.Cell("B2").Double = 42;
                x.CloseBook(true);
                Assert.Equal(ErrorNo.NoError, x.ErrorNo);
            }
            using (var x = new XlsxCreator())
            {
                x.ReadBook(output);                     // a plain package again
                Assert.Equal("secret data", x.Cell("A1").Str);
                Assert.Equal(42.0, x.Cell("B2").Double);
                x.CloseBook(false);
            }
        }

        /// <summary>
        /// ECMA-376 standard encryption (MS-OFFCRYPTO 2.3.4.5/2.3.4.7): version 4.2, AES-128-ECB,
        /// SHA-1 key with 50000 rounds, EncryptionInfo and EncryptedPackage in a compound file.
        /// </summary>
        static void EncryptStandard(string xlsx, string output, string password)
        {
            var rnd = RandomNumberGenerator.Create();
            byte[] salt = new byte[16], verifier = new byte[16];
            rnd.GetBytes(salt);
            rnd.GetBytes(verifier);
            byte[] key;
            using (var sha1 = SHA1.Create())
            {
                // The starting hash is SHA-1 of the salt followed by the password as UTF-16LE.
                byte[] h = sha1.ComputeHash(salt.Concat(Encoding.Unicode.GetBytes(password)).ToArray());
                // Each of the 50000 rounds hashes the 4-byte iteration counter, in BitConverter's
                // byte order, followed by the previous hash.
                for (int i = 0; i < 50000; i++) h = sha1.ComputeHash(BitConverter.GetBytes(i).Concat(h).ToArray());
                // Block number 0, as four zero bytes, finishes the hash.
                h = sha1.ComputeHash(h.Concat(new byte[4]).ToArray());
                // The 20-byte hash is padded with zeros to 64 bytes and XORed with 0x36 and with
                // 0x5c, and each result is hashed. Of the 40 bytes joined, the first 16 form the
                // AES-128 key.
                byte[] x1 = sha1.ComputeHash(Enumerable.Range(0, 64).Select(i => (byte)(0x36 ^ (i < 20 ? h[i] : 0))).ToArray());
                byte[] x2 = sha1.ComputeHash(Enumerable.Range(0, 64).Select(i => (byte)(0x5c ^ (i < 20 ? h[i] : 0))).ToArray());
                key = x1.Concat(x2).Take(16).ToArray();
                // verifier grows to 80 bytes: the 16 plain random bytes, then their 16-byte
                // encryption, then the encryption of their 20-byte SHA-1 padded with 12 zeros to
                // 32 bytes.
                verifier = verifier.Concat(Ecb(key, verifier)).Concat(Ecb(key, sha1.ComputeHash(verifier).Concat(new byte[12]).ToArray())).ToArray();
            }
            var info = new MemoryStream();
            var w = new BinaryWriter(info);
            byte[] csp = Encoding.Unicode.GetBytes("Microsoft Enhanced RSA and AES Cryptographic Provider\0");
            w.Write((ushort)4); w.Write((ushort)2); w.Write(0x24);          // version 4.2, fCryptoAPI|fAES
            // The header size is eight 4-byte fields plus the null-terminated provider name.
            w.Write(32 + csp.Length);                                        // EncryptionHeader
            w.Write(0x24); w.Write(0); w.Write(0x660E); w.Write(0x8004); w.Write(128); w.Write(0x18); w.Write(0); w.Write(0);
            w.Write(csp);
            // Writes the salt with its size, the encrypted verifier from offset 16, the hash size
            // 20, and the 32-byte encrypted hash from offset 32.
            w.Write(16); w.Write(salt); w.Write(verifier, 16, 16); w.Write(20); w.Write(verifier, 32, 32);   // EncryptionVerifier
            byte[] data = File.ReadAllBytes(xlsx);
            // EncryptedPackage is the 8-byte plain length followed by the data padded with zeros
            // to a multiple of 16. For example, 1000 bytes get 8 zeros and 1008 bytes get none,
            // since (16 - 0) % 16 is 0.
            byte[] package = BitConverter.GetBytes((long)data.Length)
                .Concat(Ecb(key, data.Concat(new byte[(16 - data.Length % 16) % 16]).ToArray())).ToArray();
            using (var root = RootStorage.Create(output))
            {
                using (var s = root.CreateStream("EncryptionInfo")) s.Write(info.ToArray(), 0, (int)info.Length);
                using (var s = root.CreateStream("EncryptedPackage")) s.Write(package, 0, package.Length);
            }
        }

        /// <summary>
        /// ECB without padding encrypts each 16-byte block on its own, so callers must pass a
        /// length that is a multiple of 16.
        /// </summary>
        static byte[] Ecb(byte[] key, byte[] data)
        {
            using (var aes = Aes.Create())
            {
                aes.Mode = CipherMode.ECB;
                aes.Padding = PaddingMode.None;
                aes.Key = key;
                using (var e = aes.CreateEncryptor()) return e.TransformFinalBlock(data, 0, data.Length);
            }
        }
    }
}
