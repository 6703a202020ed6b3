using System;
using System.Collections;
using System.ComponentModel;
using System.IO;
using System.Xml;

namespace ProjectSpecPrint.Util
{
	/// <summary>
	/// The user's .settings file: plain XML in the application-data folder holding named lists of
	/// strings and named objects saved as their public read/write properties.
	/// <code>
	/// &lt;settings&gt;
	///   &lt;list name="recentfiles"&gt;&lt;item&gt;...&lt;/item&gt;&lt;/list&gt;
	///   &lt;object name="preferences"&gt;&lt;property name="ShowGrid"&gt;True&lt;/property&gt;&lt;/object&gt;
	/// &lt;/settings&gt;
	/// </code>
	/// </summary>
	public static class AppSettings
	{
		const string cList = "list", cObject = "object", cItem = "item", cProperty = "property";

		/// <summary>
		/// Set by removeBadFiles when it drops entries; the caller saves the list and resets it.
		/// </summary>
		public static bool changedList;

		/// <summary>
		/// Full path of the settings file.
		/// </summary>
		public static readonly string SettingsFile = Path.Combine(Path.Combine(Path.Combine(
			Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "LanleVel"), "ProjectSpecPrint"), "ProjectSpecPrint.settings");

		#region lists

		/// <summary>
		/// Returns the saved list, or an empty list when none is saved.
		/// </summary>
		public static ArrayList LoadList(string name)
		{
			ArrayList list = new ArrayList();
			XmlElement entry = FindEntry(LoadDocument(), cList, name, false);
			if (entry != null)
			{
				foreach (XmlNode n in entry.ChildNodes)
				{
					if (n is XmlElement && n.Name == cItem)
						list.Add(n.InnerText);
				}
			}
			return list;
		}

		/// <summary>
		/// Saves a list under its name, replacing what was saved. With removeDuplicates only the
		/// first of equal entries is kept.
		/// </summary>
		public static void SaveList(string name, ArrayList list, bool removeDuplicates)
		{
			XmlDocument doc = LoadDocument();
			XmlElement entry = FindEntry(doc, cList, name, true);
			while (entry.HasChildNodes)
				entry.RemoveChild(entry.FirstChild);
			ArrayList saved = new ArrayList();
			if (list != null)
			{
				foreach (object o in list)
				{
					if (o == null || (removeDuplicates && saved.Contains(o.ToString())))
						continue;
					saved.Add(o.ToString());
					XmlElement item = doc.CreateElement(cItem);
					item.InnerText = o.ToString();
					entry.AppendChild(item);
				}
			}
			SaveDocument(doc);
		}

		/// <summary>
		/// Returns the list without the files that no longer exist; sets changedList when it
		/// drops any.
		/// </summary>
		public static ArrayList removeBadFiles(ArrayList list)
		{
			if (list == null)
				return null;
			ArrayList good = new ArrayList();
			foreach (object o in list)
			{
				string file = o as string;
				if (!string.IsNullOrEmpty(file) && File.Exists(file))
					good.Add(file);
			}
			if (good.Count != list.Count)
				changedList = true;
			return good;
		}

		/// <summary>
		/// Returns the list without the "file*report" entries whose file is gone (or that have no
		/// '*'), or null when every entry is good and the list can stay as it is.
		/// </summary>
		public static ArrayList removeBadReports(ArrayList list)
		{
			if (list == null)
				return null;
			ArrayList good = new ArrayList();
			foreach (object o in list)
			{
				string entry = o as string;
				int pos = entry != null ? entry.IndexOf('*') : -1;
				if (pos > 0 && File.Exists(entry.Substring(0, pos)))
					good.Add(entry);
			}
			return good.Count == list.Count ? null : good;
		}

		/// <summary>
		/// Index of a file in a saved list, or -1 when it is not there.
		/// </summary>
		public static int CheckRecentFiles(string key, string file)
		{
			if (file == null)
				return -1;
			ArrayList list = LoadList(key);
			for (int i = 0; i < list.Count; i++)
			{
				if (string.Equals((string)list[i], file, StringComparison.Ordinal))
					return i;
			}
			return -1;
		}

		#endregion

		#region objects

		/// <summary>
		/// Saves the object's public read/write properties whose TypeConverter converts to and
		/// from a string, as invariant strings. Null values are left out.
		/// </summary>
		public static void SaveObject(string name, object obj)
		{
			if (obj == null)
				return;
			XmlDocument doc = LoadDocument();
			XmlElement entry = FindEntry(doc, cObject, name, true);
			while (entry.HasChildNodes)
				entry.RemoveChild(entry.FirstChild);
			foreach (PropertyDescriptor p in TypeDescriptor.GetProperties(obj))
			{
				if (p.IsReadOnly || !p.Converter.CanConvertTo(typeof(string))
					|| !p.Converter.CanConvertFrom(typeof(string)))
					continue;
				object value = p.GetValue(obj);
				if (value == null)
					continue;
				XmlElement prop = doc.CreateElement(cProperty);
				prop.SetAttribute("name", p.Name);
				prop.InnerText = p.Converter.ConvertToInvariantString(value);
				entry.AppendChild(prop);
			}
			SaveDocument(doc);
		}

		/// <summary>
		/// Sets the object's properties from what SaveObject saved under the name, in the saved
		/// order. A value that no longer converts or applies is skipped. Returns false when
		/// nothing is saved under the name.
		/// </summary>
		public static bool LoadObject(string name, object obj)
		{
			if (obj == null)
				return false;
			XmlElement entry = FindEntry(LoadDocument(), cObject, name, false);
			if (entry == null)
				return false;
			PropertyDescriptorCollection props = TypeDescriptor.GetProperties(obj);
			foreach (XmlNode n in entry.ChildNodes)
			{
				XmlElement prop = n as XmlElement;
				if (prop == null || prop.Name != cProperty)
					continue;
				PropertyDescriptor p = props.Find(prop.GetAttribute("name"), false);
				if (p == null || p.IsReadOnly)
					continue;
				try
				{
					p.SetValue(obj, p.Converter.ConvertFromInvariantString(prop.InnerText));
				}
				catch (Exception)
				{
					// keep the current value
				}
			}
			return true;
		}

		#endregion

		#region file

		// A missing or damaged file reads as an empty one.
		static XmlDocument LoadDocument()
		{
			XmlDocument doc = new XmlDocument();
			try
			{
				if (File.Exists(SettingsFile))
					doc.Load(SettingsFile);
			}
			catch (XmlException)
			{
				doc = new XmlDocument();
			}
			if (doc.DocumentElement == null)
				doc.AppendChild(doc.CreateElement("settings"));
			return doc;
		}

		static void SaveDocument(XmlDocument doc)
		{
			Directory.CreateDirectory(Path.GetDirectoryName(SettingsFile));
			XmlWriterSettings ws = new XmlWriterSettings();
			ws.Indent = true;
			ws.IndentChars = "\t";
			using (XmlWriter w = XmlWriter.Create(SettingsFile, ws))
				doc.Save(w);
		}

		static XmlElement FindEntry(XmlDocument doc, string kind, string name, bool create)
		{
			foreach (XmlNode n in doc.DocumentElement.ChildNodes)
			{
				XmlElement e = n as XmlElement;
				if (e != null && e.Name == kind
					&& string.Equals(e.GetAttribute("name"), name, StringComparison.OrdinalIgnoreCase))
					return e;
			}
			if (!create)
				return null;
			XmlElement entry = doc.CreateElement(kind);
			entry.SetAttribute("name", name);
			doc.DocumentElement.AppendChild(entry);
			return entry;
		}

		#endregion
	}
}
