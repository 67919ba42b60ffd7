using System.Drawing;
using System.IO;
using System.Reflection;

namespace MilaRa.Drawing
{
    /// <summary>
    /// Gives the 16x16 icon a file list shows for a path: a folder icon for directories, a plain
    /// page for files (the shell's associated icons do not exist here).
    /// </summary>
    public class IconEx
    {
        public Icon GetAssociagedIcon(string path)
        {
            string name = Directory.Exists(path) ? "folderfile.ico" : "Empty.ico";
            return new Icon(Assembly.GetExecutingAssembly().GetManifestResourceStream(SmartRss.Helper.GetImageResourcePath(name)));
        }
    }
}
