/*
 * Property member type that inherits AbstractObjectModelMember but adds no state.
 */
using Editor.Document;


namespace Editor.ObjectModel
{
    public class ObjectModelMemberProperty : AbstractObjectModelMember
    {
        public ObjectModelMemberProperty()
        {
        }
    }
}
