// Stand-in for XNA Game Studio 3.1 (Microsoft.Xna.Framework.Storage and .GamerServices): the storage
// selector completes at once with the user's save-game folder under the home directory.
using System;
using System.IO;
using System.Reflection;
using System.Threading;
using Microsoft.Xna.Framework.Storage;

namespace Microsoft.Xna.Framework.Storage
{
    public class StorageDevice
    {
        internal StorageDevice() { }

        /// <summary>
        /// This stub always reports connected, whereas XNA's device reports whether the storage is
        /// still attached.
        /// </summary>
        public bool IsConnected { get { return true; } }

        /// <summary>Home/SavedGames/program name/container name/Player1, made on demand.</summary>
        public StorageContainer OpenContainer(string titleName)
        {
            Assembly program = Assembly.GetEntryAssembly();
            string path = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "SavedGames",
                                       program == null ? "Game" : program.GetName().Name, titleName, "Player1");
            Directory.CreateDirectory(path);
            return new StorageContainer(path);
        }
    }

    public class StorageContainer : IDisposable
    {
        internal StorageContainer(string path) { Path = path; }

        public string Path { get; private set; }

        public void Dispose() { }
    }
}

namespace Microsoft.Xna.Framework.GamerServices
{
    public static class Guide
    {
        class Completed : IAsyncResult
        {
            public object AsyncState { get; set; }
            public WaitHandle AsyncWaitHandle { get { return new ManualResetEvent(true); } }
            public bool CompletedSynchronously { get { return true; } }
            public bool IsCompleted { get { return true; } }
        }

        /// <summary>Completes at once: the callback runs before this returns.</summary>
        public static IAsyncResult BeginShowStorageDeviceSelector(PlayerIndex player, AsyncCallback callback, object state)
        {
            IAsyncResult result = new Completed { AsyncState = state };
            if (callback != null) callback(result);
            return result;
        }

        public static StorageDevice EndShowStorageDeviceSelector(IAsyncResult result)
        {
            return new StorageDevice();
        }
    }
}
