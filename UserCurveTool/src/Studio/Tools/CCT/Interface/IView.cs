/*
 * Contract for a view that refreshes its text from a given resource manager.
 */
using System.Resources;

namespace Studio.Tools.CCT.Interface
{
    public interface IView
    {
        void ChangeLanguage(ResourceManager rm);
    }
}
