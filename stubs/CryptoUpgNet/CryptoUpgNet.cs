// Stand-in for CryptoUpgNet: a CMS signed-data generator that signs with the RSA key of a CryptoServiceProvider.
// Here the key is read out of the provider (Mono keeps keys exportable) and handed to BouncyCastle's own generator.
using System.Security.Cryptography;
using Org.BouncyCastle.Asn1.Cms;
using Org.BouncyCastle.Cms;
using Org.BouncyCastle.Security;
using Org.BouncyCastle.X509;

namespace CryptoUpgNet.NonExportablePK
{
    public class CmsSignedDataGenWithRsaCsp : CmsSignedDataGenerator
    {
        public void MyAddSigner(RSACryptoServiceProvider rsa, X509Certificate cert, string encryptionOid, string digestOid, AttributeTable signedAttr, AttributeTable unsignedAttr)
        {
            var key = DotNetUtilities.GetRsaKeyPair(rsa).Private;
            AddSigner(key, cert, encryptionOid, digestOid, signedAttr, unsignedAttr);
        }
    }
}
