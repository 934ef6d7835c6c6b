/*
 * Exports the tagged class under the IEditForm contract, allowing one such attribute per class.
 * MetadataAttribute turns the constructor-supplied TargetType into read-only export metadata.
 */
using System;
using System.ComponentModel.Composition;
namespace Contracts
{
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = false), MetadataAttribute()]
    public class EditFormAttribute:ExportAttribute, IEditFormComposition
    {
        private Type _targetType;
        public EditFormAttribute(Type targetType) : base(typeof(IEditForm))
        {
            _targetType = targetType;
        }
        public Type TargetType
        {
            get { return _targetType; }
        }
    }
}
