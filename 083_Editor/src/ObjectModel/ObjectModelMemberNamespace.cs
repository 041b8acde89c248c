/*
 * Empty namespace member class with no base class, state or behaviour.
 */
using Editor.Document;

namespace Editor.ObjectModel
{
    public class ObjectModelMemberNamespace
    {
        public ObjectModelMemberNamespace()
        {
        }
    }
}
