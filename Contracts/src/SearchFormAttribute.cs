/*
 * Exports the tagged class under the ISearchForm contract, allowing one such attribute per class.
 * MetadataAttribute turns the constructor-supplied TargetType into read-only export metadata.
 */
using System;
using System.ComponentModel.Composition;
namespace Contracts
{
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = false), MetadataAttribute()]
    public class SearchFormAttribute:ExportAttribute, ISearchFormComposition
    {
        private Type _targetType;
        public SearchFormAttribute(Type targetType) : base(typeof(ISearchForm))
        {
            _targetType = targetType;
        }
        public Type TargetType
        {
            get { return _targetType; }
        }
    }
}
