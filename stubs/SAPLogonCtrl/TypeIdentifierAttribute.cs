// Here the linked _CSAPLogonConnection.cs is the interop type itself, not a copy embedded from a primary
// interop assembly: this attribute, found first in its namespace, stands in for the framework's
// TypeIdentifier, which would make the compiler look for that assembly.
namespace SAPLogonCtrl
{
    [System.AttributeUsage(System.AttributeTargets.Interface)]
    internal class TypeIdentifierAttribute : System.Attribute
    {
    }
}
