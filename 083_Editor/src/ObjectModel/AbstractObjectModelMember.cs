/*
 * Empty base member class; it has only a parameterless constructor and no state.
 */
using Editor.Document;

namespace Editor.ObjectModel
{
    public class AbstractObjectModelMember
    {
        public AbstractObjectModelMember()
        {
        }
    }
}
