/*
 * Maps resource keys to the localized text shown by the GNSS engine and its settings pages, and
 * builds the tool-button images. Each string property reads its key through the class's
 * ResourceManager under resourceCulture on every get, so nothing is cached here. The image
 * properties take no image from the resources. Each one calls Glyph, which draws a short text mark
 * on a 24×24 tile. Every read of an image property creates a new Bitmap, so two reads return two
 * distinct objects.
 */
namespace ALRINOR.Zeno.GNSS {
    // The strings the engine and its pages name beyond the generated part (values in Resource.resx).
    internal partial class Resource {
        /// <summary>
        /// The key passed to GetString is the property's own name. ResourceManager.GetString
        /// returns null when the key is not in the resources, so a renamed key yields null text
        /// rather than an exception.
        /// </summary>
        internal static string Cable { get { return ResourceManager.GetString("Cable", resourceCulture); } }
        internal static string ExternalModem { get { return ResourceManager.GetString("ExternalModem", resourceCulture); } }
        internal static string InternalGSM { get { return ResourceManager.GetString("InternalGSM", resourceCulture); } }
        /// <summary>
        /// Nearest, OptionAny, OptionAutomatic, TypeUnknown and ValueNone read like display words
        /// for choices and empty values, not sentences; callers get whatever the resource holds for
        /// the current culture.
        /// </summary>
        internal static string Nearest { get { return ResourceManager.GetString("Nearest", resourceCulture); } }
        internal static string OptionAny { get { return ResourceManager.GetString("OptionAny", resourceCulture); } }
        internal static string OptionAutomatic { get { return ResourceManager.GetString("OptionAutomatic", resourceCulture); } }
        internal static string Radio { get { return ResourceManager.GetString("Radio", resourceCulture); } }
        internal static string RadioBeacon { get { return ResourceManager.GetString("RadioBeacon", resourceCulture); } }
        internal static string RadioCGR { get { return ResourceManager.GetString("RadioCGR", resourceCulture); } }
        internal static string TypeUnknown { get { return ResourceManager.GetString("TypeUnknown", resourceCulture); } }
        internal static string ValueNone { get { return ResourceManager.GetString("ValueNone", resourceCulture); } }
        /// <summary>
        /// The Bluetooth pair holds the outcome text of a connection attempt, one string for
        /// failure and one for success.
        /// </summary>
        internal static string BTConnectionFailed { get { return ResourceManager.GetString("BTConnectionFailed", resourceCulture); } }
        internal static string BTConnectionSuccess { get { return ResourceManager.GetString("BTConnectionSuccess", resourceCulture); } }
        /// <summary>
        /// The two Browse…FileFilter keys are read the same way as any other string. Whatever
        /// format a file dialog needs must already be in the resource text.
        /// </summary>
        internal static string BrowseGeoidFileFilter { get { return ResourceManager.GetString("BrowseGeoidFileFilter", resourceCulture); } }
        internal static string BrowseSoundFileFilter { get { return ResourceManager.GetString("BrowseSoundFileFilter", resourceCulture); } }
        internal static string CapGNSSSettings { get { return ResourceManager.GetString("CapGNSSSettings", resourceCulture); } }
        internal static string CaptionWarning { get { return ResourceManager.GetString("CaptionWarning", resourceCulture); } }
        internal static string ComPortSettings { get { return ResourceManager.GetString("ComPortSettings", resourceCulture); } }
        /// <summary>
        /// The profile and station messages that follow are looked up fresh on each call, so a
        /// change to resourceCulture shows on the next read without reloading anything.
        /// </summary>
        internal static string DeleteProfileConfirm { get { return ResourceManager.GetString("DeleteProfileConfirm", resourceCulture); } }
        internal static string EditPropertiesActiveProfile { get { return ResourceManager.GetString("EditPropertiesActiveProfile", resourceCulture); } }
        internal static string EditStationDetails { get { return ResourceManager.GetString("EditStationDetails", resourceCulture); } }
        internal static string MsgCannotEnableRawDataLogging { get { return ResourceManager.GetString("MsgCannotEnableRawDataLogging", resourceCulture); } }
        internal static string MsgCaptionDownloadFailed { get { return ResourceManager.GetString("MsgCaptionDownloadFailed", resourceCulture); } }
        /// <summary>
        /// The MsgCaption… keys sit beside the message keys they appear to head, but each is an
        /// independent lookup. Nothing here pairs a caption with a message.
        /// </summary>
        internal static string MsgCaptionInvalidEntry { get { return ResourceManager.GetString("MsgCaptionInvalidEntry", resourceCulture); } }
        internal static string MsgCaptionLoadProfileFailed { get { return ResourceManager.GetString("MsgCaptionLoadProfileFailed", resourceCulture); } }
        internal static string MsgCaptionProfileExists { get { return ResourceManager.GetString("MsgCaptionProfileExists", resourceCulture); } }
        internal static string MsgCaptionRawDataLogging { get { return ResourceManager.GetString("MsgCaptionRawDataLogging", resourceCulture); } }
        internal static string MsgCaptionValueRequired { get { return ResourceManager.GetString("MsgCaptionValueRequired", resourceCulture); } }
        internal static string MsgChannelNotSet { get { return ResourceManager.GetString("MsgChannelNotSet", resourceCulture); } }
        internal static string MsgDriverNotSupported { get { return ResourceManager.GetString("MsgDriverNotSupported", resourceCulture); } }
        /// <summary>
        /// The MsgEnter… keys form one family, one per required field of a profile or server entry,
        /// all read the same way.
        /// </summary>
        internal static string MsgEnterDialupNumber { get { return ResourceManager.GetString("MsgEnterDialupNumber", resourceCulture); } }
        internal static string MsgEnterMountpoint { get { return ResourceManager.GetString("MsgEnterMountpoint", resourceCulture); } }
        internal static string MsgEnterPassword { get { return ResourceManager.GetString("MsgEnterPassword", resourceCulture); } }
        internal static string MsgEnterPortNumber { get { return ResourceManager.GetString("MsgEnterPortNumber", resourceCulture); } }
        internal static string MsgEnterServerAddress { get { return ResourceManager.GetString("MsgEnterServerAddress", resourceCulture); } }
        internal static string MsgEnterServerName { get { return ResourceManager.GetString("MsgEnterServerName", resourceCulture); } }
        internal static string MsgEnterStationName { get { return ResourceManager.GetString("MsgEnterStationName", resourceCulture); } }
        internal static string MsgEnterUserId { get { return ResourceManager.GetString("MsgEnterUserId", resourceCulture); } }
        internal static string MsgGeoidFileNotValid { get { return ResourceManager.GetString("MsgGeoidFileNotValid", resourceCulture); } }
        internal static string MsgMountptDownloadFailed { get { return ResourceManager.GetString("MsgMountptDownloadFailed", resourceCulture); } }
        internal static string MsgProfileExistsOverwrite { get { return ResourceManager.GetString("MsgProfileExistsOverwrite", resourceCulture); } }
        internal static string MsgProfileLoadFailed { get { return ResourceManager.GetString("MsgProfileLoadFailed", resourceCulture); } }
        internal static string MsgServerExists { get { return ResourceManager.GetString("MsgServerExists", resourceCulture); } }
        internal static string MsgStationExists { get { return ResourceManager.GetString("MsgStationExists", resourceCulture); } }
        internal static string MsgValidChannel { get { return ResourceManager.GetString("MsgValidChannel", resourceCulture); } }
        internal static string NewProfileWizardTitle { get { return ResourceManager.GetString("NewProfileWizardTitle", resourceCulture); } }
        internal static string NewStationDetails { get { return ResourceManager.GetString("NewStationDetails", resourceCulture); } }
        internal static string ProfileProperties { get { return ResourceManager.GetString("ProfileProperties", resourceCulture); } }
        internal static string RadioConnSettings { get { return ResourceManager.GetString("RadioConnSettings", resourceCulture); } }
        internal static string RadioProperties { get { return ResourceManager.GetString("RadioProperties", resourceCulture); } }
        /// <summary>
        /// The three SolutionType keys name the kinds of position solution as display text.
        /// </summary>
        internal static string SolutionTypeCode { get { return ResourceManager.GetString("SolutionTypeCode", resourceCulture); } }
        internal static string SolutionTypeNavigated { get { return ResourceManager.GetString("SolutionTypeNavigated", resourceCulture); } }
        internal static string SolutionTypePhaseFixed { get { return ResourceManager.GetString("SolutionTypePhaseFixed", resourceCulture); } }
        /// <summary>
        /// The StatusText… keys are the progress texts for position, radio and RTK correction
        /// states.
        /// </summary>
        internal static string StatusTextAcquiringPosition { get { return ResourceManager.GetString("StatusTextAcquiringPosition", resourceCulture); } }
        internal static string StatusTextConnectingRadio { get { return ResourceManager.GetString("StatusTextConnectingRadio", resourceCulture); } }
        internal static string StatusTextPositionAcquired { get { return ResourceManager.GetString("StatusTextPositionAcquired", resourceCulture); } }
        internal static string StatusTextRadioConnected { get { return ResourceManager.GetString("StatusTextRadioConnected", resourceCulture); } }
        internal static string StatusTextReceivingRTKCorrections { get { return ResourceManager.GetString("StatusTextReceivingRTKCorrections", resourceCulture); } }
        internal static string StatusTextWaitingForRTKCorrections { get { return ResourceManager.GetString("StatusTextWaitingForRTKCorrections", resourceCulture); } }
        /// <summary>
        /// The TAB_NAME_ keys keep the upper-case key style; the property names match them exactly
        /// because each property passes its own name as the key.
        /// </summary>
        internal static string TAB_NAME_ANTENNA { get { return ResourceManager.GetString("TAB_NAME_ANTENNA", resourceCulture); } }
        internal static string TAB_NAME_DATAVIEW { get { return ResourceManager.GetString("TAB_NAME_DATAVIEW", resourceCulture); } }
        internal static string TAB_NAME_QUALITY { get { return ResourceManager.GetString("TAB_NAME_QUALITY", resourceCulture); } }
        internal static string TAB_NAME_RAWDATALOG { get { return ResourceManager.GetString("TAB_NAME_RAWDATALOG", resourceCulture); } }
        internal static string TAB_NAME_REALTIME { get { return ResourceManager.GetString("TAB_NAME_REALTIME", resourceCulture); } }
        internal static string TitleNmeaPortSettings { get { return ResourceManager.GetString("TitleNmeaPortSettings", resourceCulture); } }
        /// <summary>
        /// Each image property reads as Glyph(mark, kind). Kind 0 is black text on a grey tile, 1
        /// is grey text on a grey tile (disabled), 2 is the coral tile and 3 is the green tile.
        /// </summary>
        internal static System.Drawing.Bitmap BrowseFile { get { return Glyph("...", 0); } }
        /// <summary>
        /// Uses the same mark as BrowseFile with kind 1, so only the text colour differs.
        /// </summary>
        internal static System.Drawing.Bitmap BrowseFileDiabled { get { return Glyph("...", 1); } }
        internal static System.Drawing.Bitmap DeleteItem { get { return Glyph("X", 0); } }
        internal static System.Drawing.Bitmap DisabledDeleteItem { get { return Glyph("X", 1); } }
        internal static System.Drawing.Bitmap DisabledProperties { get { return Glyph("P", 1); } }
        internal static System.Drawing.Bitmap DisabledSaveItem { get { return Glyph("S", 1); } }
        internal static System.Drawing.Bitmap FolderOpen { get { return Glyph("O", 0); } }
        internal static System.Drawing.Bitmap NewProfile { get { return Glyph("+", 0); } }
        /// <summary>
        /// Kind 2 selects the LightCoral background; the text stays black because only kind 1 turns
        /// it grey.
        /// </summary>
        internal static System.Drawing.Bitmap ProcessFailed { get { return Glyph("!", 2); } }
        /// <summary>
        /// "OK" is the only two-letter mark here. Kind 3 gives it the LightGreen tile.
        /// </summary>
        internal static System.Drawing.Bitmap ProcessSuccess { get { return Glyph("OK", 3); } }
        /// <summary>
        /// Properties and DisabledProperties share the "P" mark and differ only in kind.
        /// </summary>
        internal static System.Drawing.Bitmap Properties { get { return Glyph("P", 0); } }
        internal static System.Drawing.Bitmap SaveItem { get { return Glyph("S", 0); } }

        /// <summary>The tool button images: a glyph on a plain tile (1 = disabled, 2 = failed, 3 = succeeded).</summary>
        private static System.Drawing.Bitmap Glyph(string strGlyph, int nKind)
        {
            // The tile size is fixed at 24×24 pixels, and the centring arithmetic below assumes
            // that size.
            System.Drawing.Bitmap bmp = new System.Drawing.Bitmap(24, 24);
            // The Graphics and the Font are disposed when drawing ends. The bitmap is returned
            // undisposed, and the caller holds it.
            using (System.Drawing.Graphics g = System.Drawing.Graphics.FromImage(bmp))
            using (System.Drawing.Font font = new System.Drawing.Font(System.Drawing.FontFamily.GenericSansSerif, 8f, System.Drawing.FontStyle.Bold))
            {
                // Only kinds 2 and 3 change the background. Kind 1 and any other value, including
                // 0, use Gainsboro.
                System.Drawing.Color back = nKind == 2 ? System.Drawing.Color.LightCoral : nKind == 3 ? System.Drawing.Color.LightGreen : System.Drawing.Color.Gainsboro;
                g.Clear(back);
                // Only kind 1 greys the text, so the failed and succeeded tiles keep black text.
                System.Drawing.Brush fore = nKind == 1 ? System.Drawing.Brushes.Gray : System.Drawing.Brushes.Black;
                System.Drawing.SizeF size = g.MeasureString(strGlyph, font);
                // The text is centred by its measured size. For example, a mark 10 px wide and 13
                // px high lands at x = (24 − 10)/2 = 7 and y = 5.5. A mark wider than 24 px gets a
                // negative x and is clipped at both sides.
                g.DrawString(strGlyph, font, fore, (24 - size.Width) / 2, (24 - size.Height) / 2);
            }
            return bmp;
        }
    }
}
