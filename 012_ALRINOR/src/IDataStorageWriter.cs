namespace ALRINOR
{
    namespace Zeno.Data
    {
        /// <summary>
        /// Represents the interface used for write data to a storage.
        /// </summary>
        interface IDataStorageWriter<T>
        {
            /// <summary>
            /// Flushes all internal data buffers.
            /// </summary>
            void Flush();

            /// <summary>
            /// Stores record data to the storage.
            /// </summary>
            /// <param name="DataRecord">Data record to be store.</param>
            void Store(T DataRecord);
        }
    }
}
