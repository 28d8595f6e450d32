/*
 * Returns localized text for a key from per-language key=value files in the application's Language
 * folder. GetString picks a language from the DefaultLanguage cookie or the browser languages,
 * then reads the lowercased key from that language's table. GetLanguage builds one table per file,
 * and GetSupportedLanguages caches the set until five idle minutes pass or the folder changes.
 */
using System;
using System.Collections;
using System.Web;
using System.IO;
using System.Web.Caching;


namespace SytaZo.Net
{
	public class AppHelper
	{
		public static string GetString(string key)
		{
			HttpContext ctx = HttpContext.Current;    
			string str = "";
			try
			{
				Hashtable l = GetSupportedLanguages(ctx);
				string lan = "";
                
				
				HttpCookie lc = ctx.Request.Cookies["DefaultLanguage"];				
				if(lc!=null && l.ContainsKey(lc.Value.ToLower())) 
				{
					lan = lc.Value.ToLower();
				}
				else
				{
					// The first browser language that matches a loaded file wins, else en-us; the
					// cookie keeps that choice afterwards and replaces one that names no file.
					string[] ss = ctx.Request.UserLanguages;
					
					if(ss!=null)
					{
						foreach(string s in ss)
						{
							// Only the tag before any quality part is compared, so "fr-ca;q=0.8"
							// matches a file named fr-ca.
							if(l.ContainsKey(s.Split(';')[0].ToLower()))
							{
								lan = s.Split(';')[0].ToLower();
								break;
							}
						}
					}
					if(lan=="") lan="en-us";
					lc = new HttpCookie("DefaultLanguage",lan);
					ctx.Response.Cookies.Add(lc);
					// Setting the request cookie lets later calls in the same request take the
					// cookie branch.
					ctx.Request.Cookies.Set(lc);
				}
				Hashtable t = (Hashtable)l[lan];
				if( t.ContainsKey(key.ToLower()))
				{
					str = (string) t[key.ToLower()];
				}
				else
				{
					// A key with no entry is returned as given, in its original case.
					str = key;
				} 
			}
			catch(Exception e)
			{
				throw e;
			}
			return str;
		}

		private static Hashtable GetSupportedLanguages(HttpContext con)
		{
			Hashtable l = (Hashtable)HttpRuntime.Cache["Supportslans"];
			if(l == null)
			{
				l = new Hashtable();
				DirectoryInfo d = new DirectoryInfo(con.Server.MapPath("Language"));
				foreach(FileInfo f in d.GetFiles())
				{
					// A file named en-us.txt is stored as en-us; a name without a dot, or two
					// files sharing a prefix, makes this throw.
					l.Add(f.Name.Remove(f.Name.IndexOf(".")),GetLanguage(f));
				}
				CacheDependency cd = new CacheDependency(d.FullName);
				HttpRuntime.Cache.Add("Supportslans",l,cd,
					System.Web.Caching.Cache.NoAbsoluteExpiration,new TimeSpan(0,5,0),
					CacheItemPriority.Normal,null);
			}
			return l;
		}

		private static Hashtable GetLanguage(FileInfo f)
		{
			Hashtable t = new Hashtable();
			StreamReader sr = new StreamReader(f.OpenRead());
			try
			{
				string strline = sr.ReadLine();
				while(strline!=null)
				{
					if(strline!=null&(strline.IndexOf("=")>0))
					{
						strline = strline.Replace("\t","");
						string[] strs = new string[2];
						// The split is at the first '=', so "Title = A=B" yields key title and
						// value A=B; a repeated key throws.
						strs[0] = strline.Remove(strline.IndexOf("="));
						strs[1] = strline.Substring(strline.IndexOf("=")+1);
						t.Add(strs[0].ToLower().Trim(),strs[1].Trim());
					}
					strline = sr.ReadLine();
				}
			}
			finally
			{
				sr.Close();
			}
			return t;
		}
	}

}
