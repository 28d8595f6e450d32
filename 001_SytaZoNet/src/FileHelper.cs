/*
 * Converts byte counts to and from size text with 1024-based units, and builds HTML img tags for
 * file and folder listings. A tag uses an extension-named gif when it exists in the icons folder
 * under the given path, and a generic icon otherwise.
 */
using System;
using System.IO;
namespace SytaZo.Net
{
	public class FileHelper
	{    
		public static string BytesToText(double _bytes)
		{
			double kilobytes = 1024; //(1024 * 1);
			double megabytes = 1048576; //(1024 * 1024);
			double gigabytes = 1073741824; //(1024 * 1024 * 1024);
			// Picks the largest unit the value reaches; e.g. 1536 is below 1048576, so it gives
			// 1536/1024 = "1.50 KB".
			if(_bytes < kilobytes)
				return String.Format("{0} Bytes", _bytes);
			if(_bytes < megabytes)
			{
				double sz = _bytes / kilobytes;
				return sz.ToString("0.00") + " KB";
			}
			if(_bytes < gigabytes)
			{
				double sz = _bytes / megabytes ;
				return sz.ToString("0.00") + " MB";
			}
				double s = _bytes / gigabytes ;
				return s.ToString("0.00")+ " GB";
		}

		public static double TextToBytes(string _text)
		{
			double kilobytes = 1024; //(1024 * 1);
			double megabytes = 1048576; //(1024 * 1024);
			double gigabytes = 1073741824; //(1024 * 1024 * 1024);

			if(_text.EndsWith("Bytes"))
			{
				return double.Parse(_text.Substring(0,_text.IndexOf("Bytes")));
			}
			if(_text.EndsWith("KB"))
			{
				return double.Parse(_text.Substring(0,_text.IndexOf("KB"))) * kilobytes;
			}
			if(_text.EndsWith("MB"))
			{
				return double.Parse(_text.Substring(0,_text.IndexOf("MB"))) * megabytes;
			}
				// Text not ending in Bytes, KB or MB lands here; without "GB", IndexOf returns -1
				// and Substring throws.
				return double.Parse(_text.Substring(0,_text.IndexOf("GB"))) * gigabytes;
		}
		public static string SetIcon(string name, string path)
		{
			string icon = "<img src='icons/";
			// Names under four characters skip the extension lookup.
			if (name.Length<4)
			{
				icon = icon+"fileicon.gif";
			}
			else
			{
				// With no dot, LastIndexOf gives -1, so the whole lowercased name becomes the
				// extension.
				string extension = name.ToLower().Substring(name.LastIndexOf('.')+1 );
				string fullpath = path + "/icons/" + extension +".gif";
				
				if (System.IO.File.Exists(fullpath))
				{
					icon = icon + extension + ".gif";
				}
				else
				{
					icon = icon+"fileicon.gif";
				}
			}
	
			icon = icon+"'>";
			return icon;
		}

		public static string SetFolderIcon(string name, string path)
		{
			string icon = "<img src='icons/";
			// A last dot below index 2, including no dot (-1), means the generic folder icon.
			if (name.LastIndexOf('.') <2)
			{
				icon = icon + "foldericon.gif";
			}
			else
			{
				string extension = name.ToLower().Substring(name.LastIndexOf('.')+1);
				string fullpath = path + "/icons/" + extension+ ".gif";
				if (System.IO.File.Exists (fullpath))
				{
					icon = icon + extension + ".gif";
				}
				else
				{
                    icon = icon + "foldericon.gif";
				}
			}
			icon = icon + "'>";
			return icon;
		}
	}
}
