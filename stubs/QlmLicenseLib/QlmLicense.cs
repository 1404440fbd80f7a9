// Stand-in for the outside licence-server client library QlmLicenseLib (not available).
// It always refuses: no key is read or stored, every validation fails and no feature is enabled,
// so the program runs as the unregistered edition.
using System;

namespace QlmLicenseLib
{
    [Flags]
    public enum ELicenseStatus
    {
        STATUS_GENUINE = 1,
        STATUS_EVALUATION = 2,
        STATUS_EXPIRED = 4,
        STATUS_INVALID_PRODUCT_CODE = 8,
        STATUS_TAMPERED = 16,
        STATUS_INVALID_SIGNATURE = 32,
        STATUS_MISSING_INFORMATION = 64,
        STATUS_CORRUPTED = 128
    }

    public enum ELicenseType
    {
        LICENSE_BLOCKED = 1
    }

    public class QlmLicense
    {
        private ELicenseStatus status = ELicenseStatus.STATUS_MISSING_INFORMATION;

        public string PublicKey { get; set; }

        public int DaysLeft { get { return 0; } }

        public ELicenseType LicenseType { get { return ELicenseType.LICENSE_BLOCKED; } }

        public void DefineProduct(int productId, string productName, int major, int minor, string encryptionKey, string productGuid)
        {
        }

        // No key is ever stored, so none is read back.
        public void ReadKeys(ref string activationKey, ref string computerKey)
        {
            activationKey = string.Empty;
            computerKey = string.Empty;
        }

        public string ValidateLicenseEx(string licenseKey, string computerId)
        {
            status = ELicenseStatus.STATUS_INVALID_SIGNATURE;
            return "The license key is not valid.";
        }

        public ELicenseStatus GetStatus()
        {
            return status;
        }

        public void StoreKeys(string activationKey, string computerKey)
        {
        }

        public void DeleteKeys()
        {
        }

        public bool IsFeatureEnabledEx(int featureSet, int feature)
        {
            return false;
        }
    }
}
