using System.Reflection;
using SAP.FenmeRex;

[assembly: AssemblyCompany(VersionInfo.CompanyName)]
[assembly: AssemblyProduct(VersionInfo.ProductName)]
[assembly: AssemblyCopyright(VersionInfo.LegalCopyright)]
[assembly: AssemblyTitle(VersionInfo.FileDescription)]
[assembly: AssemblyDescription(VersionInfo.FileDescription)]
[assembly: AssemblyFileVersion(VersionInfo.product.FileVersion)]
[assembly: AssemblyInformationalVersion(VersionInfo.product.ProductVersion)]
