using System;
using System.Reflection;
using System.Resources;

using Studio.Tools.CCT.Properties;

namespace Studio.Classes
{
    /// <summary>
    /// Application AssemblyInfo attribute class for AssemblyRelease attribute
    /// </summary>
    [AttributeUsage(AttributeTargets.Assembly, AllowMultiple = false, Inherited = false)]
    public sealed class AssemblyReleaseAttribute : Attribute
    {
        /// <summary>
        /// Holds whatever the constructor receives, including null. AllowMultiple = false means an
        /// assembly declares at most one release version.
        /// </summary>
        private string mVersion = String.Empty;


        /// <summary>
        /// Creates the attribute with the given release version.
        /// </summary>
        /// <param name="version">The release version.</param>
        public AssemblyReleaseAttribute(string version)
        {
            mVersion = version;
        }


        /// <summary>
        /// Returns the release version.
        /// </summary>
        public string Version
        {
            get { return mVersion; }
        }
    }
}
