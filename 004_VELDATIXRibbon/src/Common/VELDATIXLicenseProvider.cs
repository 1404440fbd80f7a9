/*
 * Supplies the license for controls that name this provider: it passes the current usage mode to
 * LicenseValidator.Valid, then returns a new VELDATIXLicence.
 */
using System;
using System.ComponentModel;

namespace VELDATIX.Ribbon.Common
{
    using System;
    using System.ComponentModel;

    public class VELDATIXLicenseProvider : LicenseProvider
    {
        public override System.ComponentModel.License GetLicense(LicenseContext context, System.Type type, object instance, bool allowExceptions)
        {
            LicenseValidator.Valid(context.UsageMode);
            return new VELDATIXLicence();
        }
    }
}
