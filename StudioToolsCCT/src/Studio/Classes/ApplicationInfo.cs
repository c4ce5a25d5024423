namespace Studio.Classes
{
  using System;
  using System.IO;
  using System.Reflection;
  using System.Text;
  using System.Windows.Forms;

  /// <summary>
  /// Application information technological class
  /// </summary>
  public sealed class ApplicationInfo
  {
    /// <summary>
    /// Constructor
    /// </summary>
    private ApplicationInfo()
    {
    }
    
    #region Revision shifter

    /// <summary>
    /// Assembly revision
    /// </summary>
    public static string AssemblyTitle
    {
      // Falls back to the assembly file name when there is no Title attribute or it is empty, so
      // the result is never empty for a normally loaded assembly.
      get
      {
        // Get all Title attributes on this assembly
        object[] attributes = Assembly.GetExecutingAssembly().GetCustomAttributes(typeof(AssemblyTitleAttribute), false);
        // If there is at least one Title attribute
        if (attributes.Length > 0)
        {
          // Select the first one
          AssemblyTitleAttribute titleAttribute = (AssemblyTitleAttribute)attributes[0];
          // If it is not an empty string, return it
          if (!string.IsNullOrEmpty(titleAttribute.Title))
          {
            return titleAttribute.Title;
          }
        }
        // If there was no Title attribute, or if the Title attribute was the empty string, 
        // return the .exe name
        return Path.GetFileNameWithoutExtension(Assembly.GetExecutingAssembly().CodeBase);
      }
    }

    /// <summary>
    /// Assembly version
    /// </summary>
    public static string AssemblyVersion
    {
      get
      {
        // Application.ProductVersion comes from AssemblyInformationalVersionAttribute, or from the
        // file version when that attribute is absent. It can differ from AssemblyReleaseVersion.
        return Application.ProductVersion;
      }
    }

    /// <summary>
    /// Assembly version
    /// </summary>
    public static string AssemblyVersionShort
    {
      get
      {
        // The Version constructor accepts only two to four numeric parts. A product version such
        // as "1.2-beta" throws FormatException here.
        Version version = new Version(Application.ProductVersion);
        return string.Format("{0}.{1}.{2}", version.Major, version.Minor, version.Build);
      }
    }

    /// <summary>
    /// Assembly version with Stage
    /// </summary>
    public static string AssemblyVersionShortWithStage
    {
      get
      {
        StringBuilder sb = new StringBuilder(AssemblyVersionShort);
        sb.Append(" ");
        sb.Append(AssemblyStage);
        return sb.ToString();
      }
    }

    /// <summary>
    /// Assembly version with Stage Timestamp
    /// </summary>
    public static string AssemblyVersionWithStage
    {
      get
      {        
        StringBuilder sb = new StringBuilder(AssemblyVersion);
        sb.Append(" ");
        sb.Append(AssemblyStage);
        return sb.ToString();
      }
    }

    public static string AssemblyStage
    {
      get
      {
        StringBuilder sb = new StringBuilder();
        return sb.ToString();
    }
    }

    /// <summary>
    /// Assembly release version
    /// </summary>
    public static string AssemblyReleaseVersion
    {
      get
      {
        Version version;

        // The AssemblyName version always has all four parts, so the string parsed by
        // AssemblyReleaseVersionShort is well formed.
        version = Assembly.GetExecutingAssembly().GetName().Version;
        
        return version.ToString();
      }
    }

    /// <summary>
    /// Assembly release version
    /// </summary>
    public static string AssemblyReleaseVersionShort
    {
      get
      {
        Version version;

        version = new Version(AssemblyReleaseVersion);
        return string.Format("{0}.{1}.{2}", version.Major, version.Minor, version.Build);
      }
    }

    /// <summary>
    /// Assembly configuration
    /// </summary>
    public static string AssemblyConfiguration
    {
      get
      {
        // Only the first attribute is read. An absent attribute gives an empty string instead of
        // null, and the same rule applies to the getters below.
        object[] attributes = Assembly.GetExecutingAssembly().GetCustomAttributes(typeof(AssemblyConfigurationAttribute), false);
        if (attributes.Length == 0)
        {
          return string.Empty;
        }
        return ((AssemblyConfigurationAttribute)attributes[0]).Configuration;
      }
    }

    /// <summary>
    /// Assembly description
    /// </summary>
    public static string AssemblyDescription
    {
      get
      {
        object[] attributes = Assembly.GetExecutingAssembly().GetCustomAttributes(typeof(AssemblyDescriptionAttribute), false);
        if (attributes.Length == 0)
        {
          return string.Empty;
        }
        return ((AssemblyDescriptionAttribute)attributes[0]).Description;
      }
    }

    /// <summary>
    /// Assembly product
    /// </summary>
    public static string AssemblyProduct
    {
      get
      {
        object[] attributes = Assembly.GetExecutingAssembly().GetCustomAttributes(typeof(AssemblyProductAttribute), false);
        if (attributes.Length == 0)
        {
          return string.Empty;
        }
        return ((AssemblyProductAttribute)attributes[0]).Product;
      }
    }

    /// <summary>
    /// Assembly copyright
    /// </summary>
    public static string AssemblyCopyright
    {
      get
      {
        object[] attributes = Assembly.GetExecutingAssembly().GetCustomAttributes(typeof(AssemblyCopyrightAttribute), false);
        if (attributes.Length == 0)
        {
          return string.Empty;
        }
        return ((AssemblyCopyrightAttribute)attributes[0]).Copyright;
      }
    }

    /// <summary>
    /// Assembly company
    /// </summary>
    public static string AssemblyCompany
    {
      get
      {
        object[] attributes = Assembly.GetExecutingAssembly().GetCustomAttributes(typeof(AssemblyCompanyAttribute), false);
        if (attributes.Length == 0)
        {
          return string.Empty;
        }
        return ((AssemblyCompanyAttribute)attributes[0]).Company;
      }
    }
    #endregion
  }
}
