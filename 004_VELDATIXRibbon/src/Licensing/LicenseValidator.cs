/*
 * Checks an activation serial, and reads and writes values under a key in the current user's
 * registry hive. IsValidSerial base64-decodes the serial and decrypts it with RC2, using a key and
 * IV that GetProvider takes from an embedded blob. It then cuts two halves out of the result and
 * checks an embedded RSA signature over them with SHA1; any exception gives false. The registry
 * helpers swallow their errors: SetRegistry does nothing, GetRegistryValue returns null and
 * GetRegistryDateTime returns DateTime.MinValue.
 */
using System;
using System.Globalization;
using System.Security.Cryptography;
using System.Text;
using Microsoft.Win32;
using System.Runtime.CompilerServices;

namespace VELDATIX.Ribbon.Licensing
{
    static internal class LicenseValidator
    {

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static bool IsValidSerial(string serial)
        {
            string PublicKey = "<RSAKeyValue><Modulus>lH9PriuRtueXSbZ/xIEVnLwt01xtYgOg2wMzwaygUI0vBb08K+F+r8YWBxKXOHzy0kLDv888XtrbOwTGhol2VKaBmExDyP5xwufZYtFl1GdBAMm8DIAzGBf/Oq+lA+/lQ+x+0+Od244c/CIvA0A3vqrGSSLRDWyB4TY00/tcb3M=</Modulus><Exponent>AQAB</Exponent></RSAKeyValue>";
            string License = "sZdJuvXhYkrrXzHmxYYq2UsH0+DWreNqm2cBgNsrifPaUbGokRlWzqyumKER8LkhYI6ttgVkxZc//h98dp1ZTik9eVTuwFnrkfiu0LonMcrlbtZdsRYS50rjJI7p+RijTejZXBMXimfF/KICcvwPvMsmMelzyDjwtPOgic6wFJTep0BlAD8Yfrio30ET75HzWy1wAkvqQX6Hmx2i1rXhmSwJI+T0jyTDlNaIlZNRSVDaEFBOojG2Ij+AKcuLGWJt08z+x4B8CfUaSXyRtdds28S69MpX/oQhktQjy54czjx/Y3CrdLr818AKx8XMbFugi+nfYGNshWbLiMLoaIEJMkhBYdbaqQCrKCncN802ww6ub+7xP3gDncJCmBtQ5lmhZImLkOyMgcGPMQE23T6pOkjk4p+mmRyWf5Jg+TyMLLh4QzajVLQP9N7Oe2B5zmXz7as6HWNXGBmWn3w4xPzfwSkSjiF3xBzNspyWx61FIE6TrE1yO6tw/R03V4q7cTEBNUuuB/UUTD1nx6bhxU04XTx7dpwBj8mKIWCs0aghkk0v1broxS8/ReCHGqmZDhSr432FPvQBs0yNfLYNY2JkznekFQ0XZQuiiRUdYlvjaEJ/ScRwXFKg4yjey6fzCuJlDPSP322TBdhMRZNuOftedTlFCBH/j9MjcnYSxKyJjIPW+J4bZlU=";
            string Signature = "SIGNATURE_PLACEHOLDER";
            bool valid = false;
            try
            {

                // A null or non-base64 serial throws here and ends in the catch, so the result is
                // false.
                byte[] data0 = Convert.FromBase64String(serial);
                // If GetProvider returns null, CreateDecryptor throws a NullReferenceException,
                // which the catch below also turns into false.
                RC2CryptoServiceProvider provider = GetProvider(PublicKey, License);
                byte[] decoded = Transform(data0, provider.CreateDecryptor());
                // The check keeps two equal halves and skips 4 bytes before, between and after
                // them. For example, 44 decoded bytes give test 32 bytes long: bytes 4-19 fill
                // test[0-15] and bytes 24-39 fill test[16-31]. An odd length leaves the last test
                // byte zero, and fewer than 12 decoded bytes make the allocation throw.
                byte[] test = new byte[decoded.Length - 12];
                Array.Copy(decoded, 4, test, 0, test.Length / 2);
                Array.Copy(decoded, 8 + test.Length / 2, test, test.Length / 2, test.Length / 2);

                byte[] sig = Convert.FromBase64String(Signature);
                RSACryptoServiceProvider rsa = new RSACryptoServiceProvider();
                rsa.FromXmlString(PublicKey);

                // The extracted bytes are passed as the SHA1 hash itself, and the SHA1 name is
                // mapped to its OID as VerifyHash requires.
                valid = rsa.VerifyHash(
                    test,
                    CryptoConfig.MapNameToOID("SHA1"),
                    sig);
            }
            catch
            {
                // Every failure, whether format, crypto, size or null, is reported only as false.
                valid = false;
            }
            return valid;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        static private RC2CryptoServiceProvider GetProvider(string publicKey, string data)
        {
            // An empty data string skips all work, and the method returns null.
            RC2CryptoServiceProvider result = null;
            try
            {
                if (data != String.Empty)
                {
                    result = new RC2CryptoServiceProvider();
                    RSACryptoServiceProvider rsa = new RSACryptoServiceProvider();
                    rsa.FromXmlString(publicKey);
                    byte[] b = Convert.FromBase64String(data);
                    // The decrypted bytes are read as UTF-16 text holding XML whose root element
                    // carries base64 IV and Key attributes. An XML or base64 error is not caught
                    // here and reaches the caller's catch.
                    UnicodeEncoding u = new UnicodeEncoding();
                    string info = u.GetString(rsa.Decrypt(b, false));
                    System.Xml.XmlDocument doc = new System.Xml.XmlDocument();
                    doc.LoadXml(info);
                    result.IV = Convert.FromBase64String(doc.DocumentElement.GetAttribute("IV"));
                    result.Key = Convert.FromBase64String(doc.DocumentElement.GetAttribute("Key"));
                }
            }
            catch (CryptographicException)
            {
            }
            return result;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        static private byte[] Transform(byte[] data, ICryptoTransform transform)
        {
            // TransformFinalBlock handles the padding. Data of the wrong key or length throws a
            // CryptographicException.
            return transform.TransformFinalBlock(data, 0, data.Length);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void SetRegistry(string registryEntry, object value)
        {
            string keyName = @"Software\\VELDATIX";

            try
            {
                // CreateSubKey creates the key if it is missing. Any failure is swallowed, so a
                // caller cannot tell that a write failed.
                using (RegistryKey rk = Registry.CurrentUser.CreateSubKey(keyName))
                {
                    rk.SetValue(registryEntry, value);
                }

            }
            catch (Exception)
            {

            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static object GetRegistryValue(string registryEntry)
        {
            string keyName = @"Software\\VELDATIX";

            try
            {
                // OpenSubKey returns null when the key does not exist, and the method then falls
                // through to return null.
                using (RegistryKey rk = Registry.CurrentUser.OpenSubKey(keyName, true))
                {
                    if (rk != null)
                    {
                        return rk.GetValue(registryEntry);
                    }
                }
            }
            catch (Exception)
            {

            }

            return null;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static DateTime GetRegistryDateTime(string registryEntry)
        {
            DateTime result;

            try
            {
                object str = GetRegistryValue(registryEntry);
                // The stored value must be a string in invariant-culture date format. A missing
                // value, a non-string value or unparseable text all give DateTime.MinValue.
                result = DateTime.Parse((string)str, CultureInfo.InvariantCulture);
            }
            catch (Exception)
            {
                result = DateTime.MinValue;
            }

            return result;
        }


    }
}
