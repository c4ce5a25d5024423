/*
 * Property description attribute that treats its constructor argument as a resource key and
 * returns the translation from LanguageResources on each read.
 */
using System;

namespace UserCurveTool.Languages
{
    [AttributeUsage(AttributeTargets.Property, AllowMultiple = false, Inherited = true)]
    public sealed class GlobalizedDescriptionAttribute : System.ComponentModel.DescriptionAttribute
    {
        private readonly string mLanguageKey;

        public GlobalizedDescriptionAttribute(string languageKey) : base(languageKey)
        {
            mLanguageKey = languageKey;
        }

        /// <summary>
        /// A null or empty key skips the lookup and returns the base text.
        /// </summary>
        public override string Description => !string.IsNullOrEmpty(mLanguageKey) ? LanguageResources.GetString(mLanguageKey) : base.Description;
    }
}
