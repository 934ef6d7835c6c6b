/*
 * Exports the tagged class under the IBizService contract, once per class. MetadataAttribute
 * publishes the constructor-supplied TargetType as read-only export metadata.
 */
using System;
using System.ComponentModel.Composition;
namespace Contracts
{
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = false), MetadataAttribute()]
    public class BizServiceAttribute : ExportAttribute, IBizServiceComposition
    {
        private Type _targetType;
        public BizServiceAttribute(Type targetType):base(typeof(IBizService))
        {
            _targetType = targetType;
        }
		public Type TargetType {
			get { return _targetType; }
		}
    }
}
