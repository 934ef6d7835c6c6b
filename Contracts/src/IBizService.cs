/*
 * Contract for a service that returns a nongeneric list for an IFilter and answers per-property
 * questions by name.
 */
namespace Contracts
{
    using System.Collections.Generic;
    using System.Collections;
    using System.Runtime.CompilerServices;

    public interface IBizService
    {
        IList RetrieveList(IFilter filter);

        /// <summary>
        /// IndexerName sets the indexer's emitted property name to IsSearchProperty instead of
        /// Item.
        /// </summary>
        [IndexerName("IsSearchProperty")]
        bool this[string propertyName] { get; }

        bool CanReadProperty(string propertyName);
    }
}
