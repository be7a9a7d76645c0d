// Reads the images and strings the library keeps in its resources.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Resources;

namespace Valdezo.Utils.Resource
{
	public class ResourceUtils
	{
		/// <summary>
		/// Reads the resources named baseName in type's assembly and casts the entry stored under
		/// name; a non-bitmap entry makes the cast throw.
		/// </summary>
		public Bitmap LoadBitmapFormResource(Type type, string baseName, string name)
		{
			return (Bitmap)new ResourceManager(baseName, type.Assembly).GetObject(name);
		}

		/// <summary>
		/// The frame style's ToString is the resource name, so an enum value looks up the entry
		/// named after it.
		/// </summary>
		public Bitmap LoadBitmapFrameResource(Type type, string baseName, object frameStyle)
		{
			return LoadBitmapFormResource(type, baseName, frameStyle.ToString());
		}

		public string LoadStringResource(Type type, string baseName, object name)
		{
			return new ResourceManager(baseName, type.Assembly).GetString(name.ToString());
		}
	}
}
