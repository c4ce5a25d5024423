/*
 * Resource manager that never returns null for a missing key: it retries without an ampersand
 * access-key marker, and otherwise returns the key itself.
 */
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Resources;

namespace UserCurveTool.Languages
{
    public class StudioResourceManager : ResourceManager
    {

        public StudioResourceManager(string baseName, Assembly assembly) : base(baseName, assembly)
        {
        }
                public override string GetString(string name)
                {
                    // base.GetString returns null for a key absent from the resource set and its
                    // fallbacks.
                    var value = base.GetString(name);
                    if (value == null)
                    {
                        // Example: key "&Open" is missing and "Open" maps to "Öffnen", so the
                        // result is "&Öffnen" with the marker back at index 0; only the first
                        // ampersand is removed.
                        if (name.Contains("&"))
                        {
                            var indexOfAmp = name.IndexOf("&");
                            var newName = name.Remove(indexOfAmp, 1);

                            value = base.GetString(newName);
                            if (value != null)
                            {
                                // The index comes from the key; a translation shorter than that
                                // index gets the ampersand at its end.
                                value = value.Insert(System.Math.Min(indexOfAmp, value.Length), "&");
                            }
                        }
                    }

                    if (value == null)
                    {
                        // Language file doesn't have it
                        return name;
                    }

                    return value;
                }

                /// <summary>
                /// Same fallback for an explicit culture; a successful retry returns at once, and
                /// anything still missing returns the key.
                /// </summary>
                public override string GetString(string name, CultureInfo culture)
                {
                    var value = base.GetString(name, culture);
                    if (value == null)
                    {
                        if (name.Contains("&"))
                        {
                            var indexOfAmp = name.IndexOf("&");
                            var newName = name.Remove(indexOfAmp, 1);

                            value = base.GetString(newName, culture);
                            if (value != null)
                            {
                                // Clamped as in the other overload: key "Save&" with translation
                                // "Spr" gives "Spr&".
                                value = value.Insert(System.Math.Min(indexOfAmp, value.Length), "&");

                                return value;
                            }
                        }

                        return name;
                    }
                    return value;
                }
        }
}
