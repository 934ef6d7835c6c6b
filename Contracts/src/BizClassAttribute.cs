/*
 * Exports the tagged class under the IBizClass contract, once per class. MetadataAttribute
 * publishes the read-only TargetType, set by the constructor, as export metadata.
 */
using System;
using System.ComponentModel.Composition;
namespace Contracts
{
    [AttributeUsage(AttributeTargets.Class, AllowMultiple=false), MetadataAttribute()]
    public class BizClassAttribute : ExportAttribute, IBizClassComposition
    {
        private Type _targetType;
        public BizClassAttribute(Type targetType):base(typeof(IBizClass))
        {
            _targetType = targetType;
        }
		public Type TargetType {
			get { return _targetType; }
		}
    }
}
