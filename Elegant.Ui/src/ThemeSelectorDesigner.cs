/*
 * When the theme selector's current theme changes, writes that theme into the project's assembly
 * attributes via ThemeSelectorDesignerHelper. It then updates the skin manager's default, repaints
 * the root control and makes a root form recompute its frame. GenerateMember is replaced with a
 * hidden, read-only descriptor whose value is false. A cached smart-tag list lets the theme be
 * picked. The change handler is attached in Initialize and detached in Dispose.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;

namespace Elegant.Ui
{
	public class ThemeSelectorDesigner : ComponentDesigner
	{
		/// <summary>
		/// Win32 SetWindowPos flags, combined below.
		/// </summary>
		private const int SwpNoSize = 0x0001;
		private const int SwpNoMove = 0x0002;
		private const int SwpNoZOrder = 0x0004;
		private const int SwpNoActivate = 0x0010;
		private const int SwpFrameChanged = 0x0020;
		private const int SwpNoOwnerZOrder = 0x0200;

		private DesignerActionListCollection _actionLists;

		public override void Initialize(IComponent component)
		{
			base.Initialize(component);
			ThemeSelector.CurrentThemeChanged += ThemeSelectorOnCurrentThemeChanged;
		}

		protected override void Dispose(bool disposing)
		{
			if(disposing)
			{
				ThemeSelector.CurrentThemeChanged -= ThemeSelectorOnCurrentThemeChanged;
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Overrides whatever the base supplied for GenerateMember with a fixed descriptor: hidden
		/// from the property browser, default false, not serialized and design-time only.
		/// </summary>
		protected override void PreFilterProperties(IDictionary properties)
		{
			base.PreFilterProperties(properties);

			properties["GenerateMember"] = new GenerateMemberPropertyDescriptor(TypeDescriptor.CreateProperty(
				Component.GetType(), "GenerateMember", typeof(bool),
				new BrowsableAttribute(false),
				new DefaultValueAttribute(false),
				new DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden),
				new DesignOnlyAttribute(true)));
		}

		/// <summary>
		/// If writing the theme to code returns false or throws, a warning box is shown. The skin
		/// manager update, repaint and frame update are then all skipped.
		/// </summary>
		private void ThemeSelectorOnCurrentThemeChanged(object sender, PropertyChangedEventArgs<EmbeddedTheme> eventArgs)
		{
			try
			{
				if(ThemeSelectorDesignerHelper.ReflectDefaultThemeToCode(DesignerHost, ThemeSelector.CurrentTheme) == false)
				{
					MessageBox.Show("Failed to apply selected theme.", "Theme Selector", MessageBoxButtons.OK, MessageBoxIcon.Warning);
					return;
				}
			}
			catch(Exception exception)
			{
				MessageBox.Show("Failed to apply selected theme. " + exception.Message, "Theme Selector", MessageBoxButtons.OK, MessageBoxIcon.Warning);
				return;
			}

			ControlDesigner.UpdateSkinManagerDefaultTheme(eventArgs.OldValue, SkinManager.DefaultTheme);
			var rootComponent = DesignerHost.RootComponent as Control;
			if(rootComponent != null)
			{
				rootComponent.Refresh();
			}

			var form = rootComponent as Form;
			if(form != null)
			{
				// Keeps size, position, Z order and activation unchanged; SwpFrameChanged only
				// makes the form recompute its non-client frame under the new theme.
				WinApi.SetWindowPos(form.Handle, IntPtr.Zero, 0, 0, 0, 0, SwpNoSize | SwpNoMove | SwpNoZOrder | SwpNoActivate | SwpFrameChanged | SwpNoOwnerZOrder);
			}
		}

		public ThemeSelector ThemeSelector
		{
			get
			{
				return (ThemeSelector)Component;
			}
		}

		/// <summary>
		/// Built on first read and reused afterwards.
		/// </summary>
		public override DesignerActionListCollection ActionLists
		{
			get
			{
				if(_actionLists == null)
				{
					_actionLists = new DesignerActionListCollection();
					_actionLists.Add(new ThemeSelectorActionList(Component));
				}
				return _actionLists;
			}
		}

		public class ThemeSelectorActionList : DesignerActionList
		{
			public readonly ThemeSelector ThemeSelector;

			public ThemeSelectorActionList(IComponent component) : base(component)
			{
				ThemeSelector = (ThemeSelector)component;
			}

			/// <summary>
			/// Throws ArgumentException when the selector has no property with the given name.
			/// </summary>
			private PropertyDescriptor GetPropertyByName(string propName)
			{
				var descriptor = TypeDescriptor.GetProperties(ThemeSelector)[propName];
				if(descriptor == null)
				{
					throw new ArgumentException("Matching ThemeSelector property not found!", propName);
				}
				return descriptor;
			}

			public EmbeddedTheme CurrentTheme
			{
				get
				{
					return ThemeSelector.CurrentTheme;
				}
				// Set through the property descriptor, as a property-grid edit would, rather than
				// by assigning the selector directly.
				set
				{
					GetPropertyByName("CurrentTheme").SetValue(ThemeSelector, value);
				}
			}

			public override DesignerActionItemCollection GetSortedActionItems()
			{
				var items = new DesignerActionItemCollection();
				items.Add(new DesignerActionPropertyItem("CurrentTheme", "Current Theme", "Appearance", "Specifies a visual theme that is used by default."));
				return items;
			}
		}

		/// <summary>
		/// Fixed descriptor: read-only, value false, reset and set do nothing, never serialized.
		/// </summary>
		public class GenerateMemberPropertyDescriptor : PropertyDescriptor
		{
			public GenerateMemberPropertyDescriptor(string name, Attribute[] attrs) : base(name, attrs)
			{
			}

			public GenerateMemberPropertyDescriptor(MemberDescriptor descr) : base(descr)
			{
			}

			public GenerateMemberPropertyDescriptor(MemberDescriptor descr, Attribute[] attrs) : base(descr, attrs)
			{
			}

			public override bool CanResetValue(object component)
			{
				return false;
			}

			public override object GetValue(object component)
			{
				return false;
			}

			public override void ResetValue(object component)
			{
			}

			public override void SetValue(object component, object value)
			{
			}

			public override bool ShouldSerializeValue(object component)
			{
				return false;
			}

			public override Type ComponentType
			{
				get
				{
					return typeof(ThemeSelector);
				}
			}

			public override bool IsReadOnly
			{
				get
				{
					return true;
				}
			}

			public override Type PropertyType
			{
				get
				{
					return typeof(bool);
				}
			}
		}
	}
}
