/*
 * Reads the running assembly's version and returns it as text, taken from the assembly's full
 * display name.
 */
using System;
using System.Reflection;

namespace TORVATRA.Player.Silverlight.Util
{
    public class GetVersion
    {
        public static string ApplicationVersion()
        {
            string aName = System.Reflection.Assembly.GetExecutingAssembly().FullName;
            // Parsing the display name yields an AssemblyName whose Version property holds the
            // version part.
            AssemblyName xAppName = new AssemblyName(aName);
            return xAppName.Version.ToString();
        }
    }
}
