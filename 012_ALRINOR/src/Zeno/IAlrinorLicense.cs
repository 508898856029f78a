using System;

namespace ALRINOR.Zeno {
    /// <summary>
    /// ProductType enum
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("D45FF5DB-2279-4D12-AFC1-FCF2C134AE22")]
    [System.Runtime.InteropServices.ComVisible(true)]
    public enum ProductType {
        /// <summary>
        /// Unknown product
        /// </summary>
        Unknown = 0,

        /// <summary>
        /// Zeno field software
        /// </summary>
        ZenoField = 1,

        /// <summary>
        /// Zeno Connect
        /// </summary>
        ZenoConnect = 2,

        Rover = ZenoField,

        Survey = 3,

        Explorer = 4
    }

    /// <summary>
    /// Lincense type enum
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("F8BB7F88-E946-4221-BDA0-09537AB38E8C")]
    [System.Runtime.InteropServices.ComVisible(true)]
    public enum LicenseType {
        /// <summary>
        /// Unkonwn license type
        /// </summary>
        Unknown = 0,

        /// <summary>
        /// Ordered license type
        /// </summary>
        Full = 1,

        /// <summary>
        /// Demo license type
        /// </summary>
        Demonstration = 2,

        /// <summary>
        /// Evaluation license type
        /// </summary>
        Evaluation = 3,

        /// <summary>
        /// Education license type
        /// </summary>
        Education = 4,
    }

    /// <summary>
    /// Options enum.
    /// </summary>
    public enum Options {
        /// <summary>
        /// No Option.
        /// </summary>
        None = 0x0,
        /// <summary>
        /// Glonass enum.
        /// </summary>
        GlonassForSmartAntenna = 0x1
    }

    /// <summary>
    /// Sets the license of the product.
    /// </summary>
    interface IAlrinorLicense {
        /// <summary>
        /// Sets the license.
        /// </summary>
        /// <param name="eProductType">Product type.</param>
        /// <param name="eLicenseType">License type.</param>
        /// <param name="eOptions">Licensed options.</param>
        /// <param name="dtExpirationDate">Expiration date.</param>
        void SetLicense( ProductType eProductType, LicenseType eLicenseType, Options eOptions, DateTime dtExpirationDate );
    }
}
