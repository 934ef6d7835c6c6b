/*
 * Contract for anything exposing a single read-only associated Type.
 */
using System;
namespace Contracts
{
    public interface ITargetTypeProvider
    {
        Type TargetType { get; }    
    }
}
