/*
 * Generic contract for reading and replacing an identifier of type T.
 */
namespace ValriLix
{
    public interface IUniqueId<T>
    {
        T GetID();
        void SetID(T newId);
    }
}
