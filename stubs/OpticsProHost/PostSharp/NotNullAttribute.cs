// Stand-in for PostSharp.Patterns.Contracts.NotNullAttribute (its package is not available
// here). PostSharp weaves a null check from it at build time; without the weaver it only marks
// the parameter, as the plug-in's own checks do the rest.
using System;

namespace PostSharp.Patterns.Contracts
{
    [AttributeUsage(AttributeTargets.Parameter | AttributeTargets.Property | AttributeTargets.Field | AttributeTargets.ReturnValue, AllowMultiple = false, Inherited = true)]
    public sealed class NotNullAttribute : Attribute
    {
    }
}
