using System.IO;
using System.Runtime.Serialization;

using LandeZa.OpticsPro.Export.Print.Properties;
using Dop.Correction.ICC.IccProfiles;

namespace LandeZa.OpticsPro.Export.Print.Icc
{
    /// <summary>
    /// A colour profile entry for printing. It shows up in lists by its file name.
    /// </summary>
    [DataContract]
    public class PrintIccProfile : IccProfile<PrintIccProfile>
    {
        /// <summary>
        /// Generates the string that represents the file name of the profile
        /// </summary>
        /// <returns>string: file name without extension.</returns>
        public override string ToString()
        {
            // An empty profile falls back to the text from the base class.
            if (!Equals(Empty))
            {
                return Path.GetFileNameWithoutExtension(FilePath);
            }
        
            return base.ToString();
        }
    }
}
