/*
 * Contract for types that can produce a deep copy of themselves.
 */
namespace Zalbevio.Remark.DeepCloning
{
    public interface IDeepCloneable<T> where T : class
    {
        T DeepClone();
    }
}
