/*
 * Form contract shown for a target type name that exposes an IFilter.
 */
namespace Contracts
{
    using System.ComponentModel.Composition;

    public interface ISearchForm
    {
        void Show(string targetTypeName);
        IFilter Filter { get; }
    }
}
