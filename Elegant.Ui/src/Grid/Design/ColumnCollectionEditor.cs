/*
 * Column collection editor that applies the edited set of columns between BeginUpdate and
 * EndUpdate on the owning grid. The grid is refreshed once after the whole replacement rather than
 * once per item.
 */
using System.ComponentModel.Design;

namespace Elegant.Ui.Grid.Design
{
    public class ColumnCollectionEditor : CollectionEditor
    {
        public ColumnCollectionEditor() :
            base(typeof(ColumnCollection))
        {
        }

        protected override object SetItems(object editValue, object[] value)
        {
            GridControlBase gridControl =
                ((ColumnCollection)editValue).GridControl;

            object result = null;
            gridControl.BeginUpdate();
            try
            {
                result = base.SetItems(editValue, value);
            }
            finally
            {
                gridControl.EndUpdate(true, true);
            }
            return result;
        }

    }
}
