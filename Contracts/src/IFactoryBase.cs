/*
 * Generic factory contract returning a T chosen by a type name.
 */
using System.ComponentModel.Composition;

namespace Contracts
{
    public interface IFactoryBase<T> 
    {
        T GetItem(string typeName);
    }
}
