namespace SAP.FenmeRex
{
  using System.Resources;

  /// <summary>
  /// This class contains the version of the product
  /// as well as the SAP release version of this component.
  /// IMPORTANT: You need to update the constants only here.
  /// </summary>
  internal class VersionInfo
  {
    //  Update this section as often as needed. 
    //  You may change the value of any of the constants,
    //  in order to reflect changes in the product or 
    //  the component.

    // VERSION_INFO_DATA_CONSTANTS

    /// <summary>
    /// The compony name.
    /// </summary>
    public const string CompanyName = "SAP, Sampletown";

    /// <summary>
    /// The product name, in case of a service pack,
    /// the service pack version is appended to the product name.
    /// </summary>
    public const string ProductName = "SAP GUI for Windows";

    /// <summary>
    /// The copy right.
    /// </summary>
    public const string LegalCopyright = "Copyright (C) SAP SE 1993-2024";

    /// <summary>
    /// The applications or component name.
    /// </summary>
    public const string FileDescription = "SAP Native Host";

    /// <summary>
    /// The internal name of the assembly.
    /// </summary>
    public const string InternalName = "-";

    /// <summary>
    /// The original file name.
    /// </summary>
    public const string OriginalFilename = "-";

    /// <summary>
    /// This string should be filled by the perforce
    /// integration call.
    /// </summary>
    public const string Comments = "";

    /// <summary>
    /// This string should be filled by the perforce
    /// integration call.
    /// </summary>
    public const string Build_No = "2257796";

    // END OF VERSION_INFO_DATA_CONSTANTS

    // LEAVE ALONE ONLY IF YOU KNOW WHAT YOU'RE DOING

    // VERSION_INFO_BUILD_CONSTANTS

    /// <summary>
    /// The release number is only modifies, when major
    /// releases are built, i.e. 5.0, 5.1, 5.2, 5.20, ...
    /// e.g. 5.2 => 52, 5.20 => 520. 
    /// </summary>
    public const string SAPPC_RELEASE_NO = "8000";
    /// <summary>
    /// Unlike SAPPC_RELEASE_NO, this value feeds ProductVersion rather than FileVersion, so the two
    /// version strings can carry different release numbers.
    /// </summary>
    public const string SAPPC_RELEASE = "800";
    public const string SAPPC_VERSION_SEP = ".";
    public const string SAPPC_VERSION_SEPTEXT = " ";
    /// <summary>
    /// This text is appended verbatim to ProductVersion after a single space, giving "800 Final
    /// Release - 32bit".
    /// </summary>
    public const string SAPPC_RELEASE_TEXT = "Final Release - 32bit";

    /// <summary>
    /// The Patch Level number is the next within the SAPDB/SAPGUI
    /// version depends on the Java style. It is associated to the
    /// product FileVersion & ProductVersion resource string.
    /// </summary>
    public const string SAPPC_PATCH_LEVEL_STR = "1";

    /// <summary>
    /// The Patch Number defined the patch level of the component. 
    /// It is set by the patching process. We use this string for
    /// compatibility reasons.
    /// </summary>
    public const string SAPPC_PATCH_NO_STR = "10";

    /// <summary>
    /// The hint for patching processes.
    /// </summary>
    public const string SAP_Hint = "-";

    // END OF VERSION_INFO_BUILD_CONSTANTS

    internal struct product
    {
      /// <summary>
      /// Joins release, patch level and patch number with dots, for example "8000" + "." + "1" +
      /// "." + "10" gives "8000.1.10". Changing the separator or any part changes every FileVersion
      /// built from it.
      /// </summary>
      public const string FileVersion = SAPPC_RELEASE_NO + SAPPC_VERSION_SEP + SAPPC_PATCH_LEVEL_STR + SAPPC_VERSION_SEP + SAPPC_PATCH_NO_STR;
      /// <summary>
      /// Built from SAPPC_RELEASE, not SAPPC_RELEASE_NO, and yields "800 Final Release - 32bit".
      /// </summary>
      public const string ProductVersion = SAPPC_RELEASE + SAPPC_VERSION_SEPTEXT + SAPPC_RELEASE_TEXT;
    };
  }
}
