using System;
using System.Runtime.CompilerServices;
using System.Collections;
using System.Runtime.Serialization.Formatters.Binary;
using System.IO;
using System.Runtime.Serialization;

namespace ClipObjects
{
	[Serializable]
	public class ClipObjectStore
	{
		public ArrayList m_ClipObjects =null;

		public ClipObjectStore()
		{
			m_ClipObjects = new ArrayList();
		}

		public ClipObjectStore(ref ClipObjectStore clipObjects)
		{
			m_ClipObjects = new ArrayList(clipObjects.m_ClipObjects);
		}
	}


	[Serializable]
	public class MyClipObject
    {
        //The formats this object can support
        public string[] m_clipFormats;

        //The default format for this object
        public string m_selectedClipFormat;

        //The full name of the object that was cut or copied to the clipboard
        public string m_longName;

        //A short name for the object (for display purposes)
        public string m_shortName;

        //The current object
        public Object m_dataObject;

        //This object is used to display the clip object
        public Object m_displayObject;

        public MyClipObject(string[] clipFormats, string selectedClipFormat, string longName, string shortName, Object dataObject, Object displayObject)
        {
            m_clipFormats = clipFormats;
            m_selectedClipFormat = selectedClipFormat;
            m_longName = longName;
            m_shortName = shortName;
            m_dataObject = dataObject;
            m_displayObject = displayObject;
        }

        //Helper function to find if a format is listed in the m_clipFormat array
        public bool FindFormat(string format)
        {
            foreach (string f in m_clipFormats)
            {
                if (f == format)
                    return true;
            }

            return false;
        }
    }


	public class StoreRestore
	{
		private string m_SerializeFile;
		private ClipObjectStore m_clipObjects = null;

		// Class constructor which saves a copy of the store object in a member variable
		public StoreRestore(ref ClipObjectStore clipObjects, string SerializeFile)
		{
			m_clipObjects = new ClipObjectStore(ref clipObjects);
			m_SerializeFile = SerializeFile;
		}

		public void Serialize()
		{
			lock(typeof(StoreRestore))
			{
				IFormatter formatter = new BinaryFormatter();
				// The file is replaced only once the whole store has serialized, so a store that
				// cannot be saved leaves the clips saved before.
				MemoryStream buffer = new MemoryStream();
				try
				{
					formatter.Serialize(buffer, m_clipObjects);
				}
				catch (Exception)
				{
					return;
				}
				Stream stream = new FileStream(m_SerializeFile,FileMode.Create, FileAccess.Write, FileShare.None);

				try
				{
					buffer.WriteTo(stream);
				}
				finally
				{
					stream.Close();
				}
			}
		}

		// Creates a store object from the saved file
		public static ClipObjectStore Deserialize(string SerializeFile)
		{
			ClipObjectStore clipObjects = null;
			IFormatter formatter = new BinaryFormatter();
			Stream stream = new FileStream(SerializeFile,FileMode.Open, FileAccess.Read, FileShare.Read);

			try
			{
				clipObjects = (ClipObjectStore)formatter.Deserialize(stream);
			}
			catch (Exception)
			{
				clipObjects = null;
			}
			finally
			{
				stream.Close();
			}

			return clipObjects;
		}
	}

}
