/*
 * FindFirst takes a T key; every method returns bool and outputs an R.
 */
using System;

namespace ALRINOR.Zeno.Data
{
    interface IDataStorageReader<T, R>
    {
        bool FindFirst(T Type, out R DataRecord);

        bool FindNext(out R DataRecord);

        bool ReadFirst(out R DataRecord);

        bool ReadNext(out R DataRecord);
    }
}
