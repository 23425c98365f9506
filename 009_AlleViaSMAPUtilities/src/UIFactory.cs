/*
 * Shows the About dialog, with a license summary built from license clients. ShowAbout collects a
 * company name and a comma-separated list of products and license types, and reads the file
 * version of the assembly that contains this code. It then picks a dialog by branding type. SE
 * branding gets frmSEAbout, which receives only the product name and whether an owner was given.
 * All other branding types get the shared About dialog, which receives the version, company,
 * products, links and colours.
 */
using AlleVia.Common.UserInterfaces.Dialogues;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.DB;
using AlleVia.SMAP.Base.Licensing;
using AlleVia.SMAP.Controls;
using AlleVia.SMAP.Document;
using System;
using System.Diagnostics;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;

namespace AlleVia.SMAP.Utilities
{
	public static class UIFactory
	{
        /// <summary>
        /// Loads About dialog with specified parameters
        /// </summary>
        /// <param name="Owner">The window which is the parent o the dialog - set to NULL if not known</param>
        /// <param name="ProductName">Name of the product</param>
		public static void ShowAbout(IWin32Window Owner, string ProductName, LicenseClient[] LicenseClients, string CreditText = null, Image SecondLogo = null)
		{
            string sCompany = string.Empty;
            string sProducts = string.Empty;

            // With a null or empty array, the company and product strings stay empty.
            if (LicenseClients != null && LicenseClients.Length > 0)
            {
                LicenseClient oLC = LicenseClients[0];
                // Entries whose Product is 0 are skipped. The company is taken only from the first
                // entry, and only when that entry has a nonzero Product.
                for (int i = 0; i <= LicenseClients.GetUpperBound(0); i++)
                {
                    if (LicenseClients[i].Product != 0)
                    {
                        oLC = LicenseClients[i];
                        string sLicenseType = oLC.LicenseType;
                        // Expiration is shown only when it is a real date rather than the MinValue
                        // or MaxValue sentinel. It is converted to local time and written as
                        // day.month.year without leading zeros.
                        if (oLC.Expiration != DateTime.MinValue && oLC.Expiration != DateTime.MaxValue)
                            sLicenseType += " @ " + oLC.Expiration.ToLocalTime().ToString("d.M.yyyy");

                        if (oLC != null)
                        {
                            if (i == 0)
                                sCompany = oLC.Company;

                            // Underscores in the product enum name become spaces and the license
                            // type is lowercased, so a product named A_B with type "Full" adds "A
                            // B [full], ".
                            sProducts += oLC.Product.ToString().Replace("_", " ") + " [" + sLicenseType.ToLower() + "], ";
                        }
                    }
                }
                // TrimEnd removes every trailing comma and space character, which drops the
                // separator left after the last product.
                sProducts = sProducts.TrimEnd(", ".ToCharArray());
            }

            string sVersion = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location).FileVersion;

            if (Branding.BrandingType == BRANDING_TYPE.SE)
            {
                using (frmSEAbout oFrm = new frmSEAbout(Owner == null, ProductName))
                    oFrm.ShowDialog(Owner);
            }
            else
            using (About oAbout = new About(ProductName, sVersion, sCompany, sProducts,
                (Branding.BrandingType == BRANDING_TYPE.SE ? Resources.RenvoLia_Logo : null),
                BaseSettings.SettingsProductVersion, AlleVia.Common.UserInterfaces.Dialogues.About.STRIP_COLOR_DARK_BLUE, null, null,
                Branding.BrandingType == BRANDING_TYPE.SE ? "https://www.partner-site.example/" : "http://www.product-site.example/", "info@partner-site.example",
                Color.White, Branding.BrandingType == BRANDING_TYPE.SE ? new Bitmap(1,1) : null))
                oAbout.ShowDialog(Owner);
        }
	}
}
