/*
 * Exposes a control's AutoSize flag as a writable bool property, taking its name and attributes
 * from a wrapped descriptor and its default from the context attribute. Reset and serialization
 * both compare against that default, and setting reports the change to a sited control's change
 * service.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;

namespace Elegant.Ui
{
	public class AutoSizeVirtualPropertyDescriptor : PropertyDescriptor
	{
		private readonly AutoSizeDesignerContextAttribute _contextAttribute;

		public AutoSizeVirtualPropertyDescriptor(
			PropertyDescriptor propDesc, AutoSizeDesignerContextAttribute contextAttribute
			)
			: base(propDesc)
		{
			this._contextAttribute = contextAttribute;
		}

		public AutoSizeDesignerContextAttribute ContextAttribute
		{
			get { return this._contextAttribute; }
		}

		public override bool CanResetValue(object component)
		{
			return true;
		}

		public override void ResetValue(object component)
		{
			( (Control) component ).AutoSize = this._contextAttribute.DefaultValue;
		}

		public override object GetValue(object component)
		{
			return ( (Control) component ).AutoSize;
		}

		public override void SetValue(object component, object value)
		{
			Control control = (Control) component;

			// Returning early when the value is unchanged means no change notification is raised.
			if( control.AutoSize == (bool) value )
				return;

			control.AutoSize = (bool) value;

			// Notify that the Object has changed.  This is important so
			// the form is flagged as need saving and so that undo/redo
			// works.
			if( control.Site != null )
			{
				IComponentChangeService changeService = (IComponentChangeService) control.Site.GetService( typeof( IComponentChangeService ) );
				if( changeService != null )
				{
					// The early return guarantees the value flipped, so the old value is the
					// negation of the new one.
					changeService.OnComponentChanged( component, this, !control.AutoSize, control.AutoSize );
				}
			}
		}

		public override bool ShouldSerializeValue(object component)
		{
			// For example, with a default of true, AutoSize false is serialized and AutoSize true
			// is not.
			return ! ( ( (Control) component ).AutoSize == this._contextAttribute.DefaultValue );
		}

		public override Type ComponentType
		{
			get { return typeof( Component ); }
		}

		public override bool IsReadOnly
		{
			get { return false; }
		}

		public override Type PropertyType
		{
			get { return typeof( bool ); }
		}
	}
}
