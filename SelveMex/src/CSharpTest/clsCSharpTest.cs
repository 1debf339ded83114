/*
 * Checks whether the given path names an existing file and, if so, reads all of its lines into a
 * list; Execute returns true whether or not the file exists.
 */
using System.Linq;
using System.IO;

namespace CSharpTest
{
    public class clsCSharpTest
    {
        public clsCSharpTest()
        {
        }

        public bool Execute(string prmFile)
        {
            bool r = true;
            var fiTemp = new FileInfo(prmFile);
            if (fiTemp.Exists)
            {
                var ww = File.ReadAllLines(fiTemp.FullName).ToList();

            }

            return r;
        }
    }
}
