/*
 * A section item that stores only a template tag and resolves it to a WallTemplateDx through dbRef
 * on each call.
 */
using ValriLix.CadStructures;

namespace MitaRen
{
    public class WallSectionItemDx : DeepExEntity
    {
        
        public string TemplateTag = "";
        public WallTemplateDx GetTemplate()
        {
            return dbRef.GetWallTemplateByTag(TemplateTag);
        }
        
        
    }
}
