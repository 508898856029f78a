using System;

namespace ALRINOR
{
    namespace Zeno.Data
    {
        /// <summary>
        /// Storage interface.
        /// </summary>
        interface IDataStorage
        {
            /// <summary>
            /// Gets the name of the data storage.
            /// </summary>
            String Name { get; }

            /// <summary>
            /// Determines if the data storage is open.
            /// </summary>
            /// <returns>True if open, false otherwise.</returns>
            bool IsOpen();

            /// <summary>
            /// Opens the data storage.
            /// </summary>
            /// <param name="Name">Name of the storage to be opened</param>
            void Open(String Name);

            /// <summary>
            /// Determines if a specified data storage exists.
            /// </summary>
            /// <param name="Name">Name of the data storage.</param>
            /// <returns>True if the data storage exists, false otherwise.</returns>
            bool Exists(String Name);

            /// <summary>
            /// Closes the data storage.
            /// </summary>
            void Close();
        };
    }
}
