/*
 * Copies a file to a target path with File.Copy, overwriting any file already at the target.
 */
using System.IO;

namespace de.eltetor.dbToLodasAsciiConverter.controller
{
    public  class CopyController: ICopyController
    {
        
        public void CopyWrapper(string source, string target)
        {
            File.Copy(source, target, true);
        }
    }
}
