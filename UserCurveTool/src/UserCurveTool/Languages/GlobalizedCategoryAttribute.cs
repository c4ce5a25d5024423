/*
 * Property-grid category attribute whose text is looked up through LanguageResources, using the
 * category string as the resource key.
 */
using System;

namespace UserCurveTool.Languages
{
    [AttributeUsage(AttributeTargets.Property, AllowMultiple = false, Inherited = true)]
    public sealed class GlobalizedCategoryAttribute : System.ComponentModel.CategoryAttribute
    {
        private readonly string mLanguageKey;

        public GlobalizedCategoryAttribute(string category) : base(category)
        {
            mLanguageKey = category;
        }

        protected override string GetLocalizedString(string value)
        {
            return LanguageResources.GetString(value);
        }

        /// <summary>
        /// Looks the key up again on each read, so it follows a later change of language.
        /// </summary>
        public string Category => LanguageResources.GetString(mLanguageKey);
    }
}
