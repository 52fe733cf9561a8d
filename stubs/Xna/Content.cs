// Stand-in for XNA Game Studio 3.1 (Microsoft.Xna.Framework.Content): reads RootDirectory/name.xnb
// beside the program and gives a blank object of the asked type, since the art is blank placeholders.
using System;
using System.Collections.Generic;
using System.IO;
using Microsoft.Xna.Framework.Graphics;

namespace Microsoft.Xna.Framework.Content
{
    public class ContentManager
    {
        readonly Dictionary<string, object> m_Loaded = new Dictionary<string, object>();

        public string RootDirectory { get; set; }

        public virtual T Load<T>(string assetName)
        {
            object asset;
            if (m_Loaded.TryGetValue(assetName, out asset)) return (T)asset;
            string path = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, RootDirectory ?? "", assetName + ".xnb");
            File.ReadAllBytes(path);
            asset = Blank(typeof(T));
            m_Loaded[assetName] = asset;
            return (T)asset;
        }

        static object Blank(Type type)
        {
            if (type == typeof(Texture) || type == typeof(Texture2D)) return new Texture2D(null, 1, 1);
            return Activator.CreateInstance(type);
        }

        public virtual void Unload()
        {
            m_Loaded.Clear();
        }
    }
}
