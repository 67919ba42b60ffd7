/*
 * Static file helpers that store feed data on disk: plain text files under a folder the caller
 * gives, and whole channels as XML .chn files under the config's Data folder. When no file name is
 * given, a unique one is made from the current tick count, incremented until no file of that name
 * exists. Read failures yield an empty string or an empty Rss20Channel instead of an exception.
 */
using System;
using System.IO;
using System.Xml;
using MilaRa.Windows.Forms;
namespace SmartRss
{
	public class SmartRssFile
	{
		public SmartRssFile()
		{
		}
        public static void MkDir(string path) {
            if(Directory.Exists(path) == false) 
                Directory.CreateDirectory(path);
        }
        public static string SaveFile(string path, string itemFolder, string fileName, string content) {
            long endTicks;
            StreamWriter streamWriter = null;
            string retPath;
            try{
                // Only path itself is created. If path\itemFolder is missing, CreateText throws
                // and the catch returns an empty string.
                if(Directory.Exists(path) == false) 
                    MkDir(path);
                if(fileName==null) {
                    endTicks = DateTime.Now.Ticks;
                    do {
                        fileName = endTicks.ToString();
                        endTicks++;
                    }while(File.Exists(path+@"\"+itemFolder+@"\"+fileName)); 
                }
                streamWriter = File.CreateText(path+@"\"+itemFolder+@"\"+fileName);
                streamWriter.Write(content);
                // The result is relative to path, so ReadFile(path, result) reads the same file
                // back.
                retPath = itemFolder + @"\" + fileName;
            }catch{
                retPath = "";
            }finally{
                if(streamWriter!=null)
                    streamWriter.Close();
            }
            return retPath;
        }
        public static string ReadFile(string path, string fileName) {
            StreamReader streamReader = null;
            try {
                streamReader = File.OpenText(path+@"\"+fileName);
                string content = streamReader.ReadToEnd();
                return content;
            }catch {
                // Any failure, including a missing file, reads as empty content.
                return "";
            }finally {
                if(streamReader!=null)
                    streamReader.Close();
            }
        }

        public static string ChannelToFile(Rss20Channel channel, string fileName, SmartRssConfig config)  {
            MkDir(config.SubDataPath);

            if(fileName==null){
                long endTicks = DateTime.Now.Ticks;
                do{
                    fileName = endTicks.ToString();
                    endTicks++;
                }while(File.Exists(config.SubDataPath + @"\" + fileName + @".chn")); 
            }
            string destFilePath = config.SubDataPath + @"\" + fileName + @".chn";

            // Also creates a folder with the channel's base name next to the .chn file.
            MkDir(config.SubDataPath + "\\" + fileName);
            StreamWriter writer = new StreamWriter(destFilePath, false, System.Text.Encoding.UTF8 );

            writer.Write(Helper.Rss20ChannelToXmlString(channel,config,fileName));
            writer.Close();
            // Returns the base name without .chn, which FileToChannel takes to find the file
            // again. Write errors here are not caught.
            return fileName;
        }
        public static Rss20Channel FileToChannel(string fileName, SmartRssConfig config) {
            XmlTextReader reader = null;
            try {
            string srcFilePath = config.SubDataPath + @"\" + fileName + @".chn";
            reader = new XmlTextReader(srcFilePath);
            reader.XmlResolver = null;
            Rss20ChannelReader myReader = new Rss20ChannelReader(reader);
            
            Rss20Channel theChannel = myReader.Read();
            return theChannel;
            }catch {
                // A missing or unreadable file gives a new Rss20Channel, so callers cannot tell it
                // apart from an empty saved channel.
                return new Rss20Channel();
            } finally {
                if(reader!=null)
                    reader.Close();
            }
        }

	}
}
