/*
 * Contract for reading and replacing an object's name and its tag.
 */
using ValriLix;
using ValriLix.DataBack;

namespace MitaRen
{
    public interface IUniqueKey
    {
        string getName();
        void setName(string newName);

        string getTag();
        void setTag(string newKey);
    }
}
