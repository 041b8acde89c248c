/*
 * Abstract base for object models, with a protected empty constructor and no state.
 */
using Editor.Document;

namespace Editor.ObjectModel
{
    public abstract class AbstractObjectModel
    {
        protected AbstractObjectModel()
        {

        }
    }
}
