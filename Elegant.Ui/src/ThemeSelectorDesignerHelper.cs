/*
 * Reads and writes an assembly-level DefaultThemeAttribute in the current Visual Studio project's
 * AssemblyInfo file through the EnvDTE code model. The file is looked up under the "Properties"
 * folder, then "My Project", with the project's code file extension. Writing deletes any existing
 * attribute, generates a new one with the project's CodeDom provider, and inserts the generated
 * line at the end of that file. Both public methods return false when the DTE or current project
 * is unavailable.
 */
using System;
using System.CodeDom;
using System.CodeDom.Compiler;
using System.IO;
using EnvDTE;
using ComponentModel = System.ComponentModel;

namespace Elegant.Ui
{
	internal static class ThemeSelectorDesignerHelper
	{
		private const string AssemblyInfoFileTitle = "AssemblyInfo";
		private const string CSharpProjectPropertiesItemName = "Properties";
		private const string VbProjectPropertiesItemName = "My Project";

		/// <summary>
		/// True when the attribute exists and its value is empty or parses as a theme; only a
		/// successful parse writes to theme. The enum's full type name prefix is removed first, so
		/// "&lt;full enum name&gt;.Member" becomes "Member". An unknown name makes Enum.Parse throw
		/// ArgumentException, which gives false.
		/// </summary>
		public static bool ReflectDefaultThemeFromCode(IServiceProvider serviceProvider, ref EmbeddedTheme theme)
		{
			if(serviceProvider == null)
			{
				throw new ArgumentNullException("serviceProvider");
			}

			var dte = DTEHelper.GetDTE(serviceProvider);
			if(dte == null)
			{
				return false;
			}

			var project = DTEHelper.GetCurrentProject(dte);
			if(project == null)
			{
				return false;
			}

			var defaultThemeAttribute = FindDefaultThemeAttribute(project);
			if(defaultThemeAttribute == null)
			{
				return false;
			}

			var themeText = defaultThemeAttribute.Value;
			if(string.IsNullOrEmpty(themeText) == false)
			{
				themeText = themeText.Trim().Replace(typeof(EmbeddedTheme).FullName + ".", "");
				try
				{
					theme = (EmbeddedTheme)Enum.Parse(typeof(EmbeddedTheme), themeText);
				}
				catch(ArgumentException)
				{
					return false;
				}
			}

			return true;
		}

		/// <summary>
		/// Without an existing attribute, the new one goes into AssemblyInfo; with one, it goes
		/// into the file that held the deleted attribute. False when no target file is found.
		/// </summary>
		public static bool ReflectDefaultThemeToCode(IServiceProvider serviceProvider, EmbeddedTheme theme)
		{
			if(serviceProvider == null)
			{
				throw new ArgumentNullException("serviceProvider");
			}

			var dte = DTEHelper.GetDTE(serviceProvider);
			if(dte == null)
			{
				return false;
			}

			var project = DTEHelper.GetCurrentProject(dte);
			if(project == null)
			{
				return false;
			}

			ProjectItem projectItem;

			var defaultThemeAttribute = FindDefaultThemeAttribute(project);
			if(defaultThemeAttribute != null)
			{
				projectItem = defaultThemeAttribute.ProjectItem;
				defaultThemeAttribute.Delete();
			}
			else
			{
				projectItem = FindAssemblyInfo(project);
			}

			return projectItem != null && CreateDefaultThemeAttribute(projectItem, theme);
		}

		/// <summary>
		/// The code model's collection is 1-based, so Item(Count) is the last top-level element.
		/// Its end point only anchors an edit point that is then moved to the end of the document.
		/// False when there is no code model or no edit point.
		/// </summary>
		private static bool CreateDefaultThemeAttribute(ProjectItem projectItem, EmbeddedTheme theme)
		{
			var fileCodeModel = projectItem.FileCodeModel;
			if(fileCodeModel == null)
			{
				return false;
			}

			EditPoint editPoint = null;
			var codeElementEndPoint = fileCodeModel.CodeElements.Item(fileCodeModel.CodeElements.Count).GetEndPoint(vsCMPart.vsCMPartWholeWithAttributes);
			if(codeElementEndPoint != null)
			{
				editPoint = codeElementEndPoint.CreateEditPoint();
			}

			if(editPoint == null)
			{
				return false;
			}

			editPoint.EndOfDocument();

			using(var writer = new StringWriter())
			{
				using(var provider = DTEHelper.GetCodeDomProvider(projectItem.DTE))
				{
					// The compile unit holds only the attribute, whose argument is the theme's
					// full enum name, so the provider emits it in the project's language.
					var compileUnit = new CodeCompileUnit();
					compileUnit.AssemblyCustomAttributes.Add(new CodeAttributeDeclaration(typeof(DefaultThemeAttribute).FullName,
						new CodeAttributeArgument(new CodeSnippetExpression(theme.GetType().FullName + "." + theme))));
					provider.GenerateCodeFromCompileUnit(compileUnit, writer, new CodeGeneratorOptions());
				}

				// Splits on both CR and LF; after trimming, the last line is taken as the
				// attribute line, skipping whatever the generator writes before it.
				var codeLines = writer.ToString().Trim().Split(Environment.NewLine.ToCharArray());
				if(codeLines.Length == 0)
				{
					return true;
				}

				var code = "";
				// When the insertion point ends a non-empty line, a line break comes first so the
				// attribute does not join existing text.
				if(editPoint.AtEndOfLine && editPoint.AtStartOfLine == false)
				{
					code += Environment.NewLine;
				}
				code += codeLines[codeLines.Length - 1];

				editPoint.Insert(code);
			}

			return true;
		}

		private static CodeAttribute FindDefaultThemeAttribute(Project project)
		{
			var assemblyInfo = FindAssemblyInfo(project);
			if(assemblyInfo == null)
			{
				return null;
			}

			var fileCodeModel = assemblyInfo.FileCodeModel;
			if(fileCodeModel == null)
			{
				return null;
			}

			// Matches attributes by DefaultThemeAttribute's full type name; null when there is no
			// AssemblyInfo, code model or match.
			return (CodeAttribute)DTEHelper.SearchForCodeElement(fileCodeModel.CodeElements, vsCMElement.vsCMElementAttribute, typeof(DefaultThemeAttribute).FullName);
		}

		/// <summary>
		/// Throws on a null project; the C# folder name is tried before the VB one.
		/// </summary>
		private static ProjectItem FindAssemblyInfo(Project project)
		{
			if(project == null)
			{
				throw new ArgumentNullException("project");
			}

			var assemblyFileName = AssemblyInfoFileTitle + DTEHelper.GetCodeFileExtension(project.DTE);

			var result = TryToFindAssemblyInfoInFolder(project, CSharpProjectPropertiesItemName, assemblyFileName);
			if(result != null)
			{
				return result;
			}

			result = TryToFindAssemblyInfoInFolder(project, VbProjectPropertiesItemName, assemblyFileName);
			return result;
		}

		/// <summary>
		/// Only the first top-level item with the folder name is searched; if it lacks the file,
		/// the search stops with null.
		/// </summary>
		private static ProjectItem TryToFindAssemblyInfoInFolder(Project project, string assemblyInfoProjectItemName, string assemblyFileName)
		{
			foreach(ProjectItem projectItem in project.ProjectItems)
			{
				if(projectItem.Name == assemblyInfoProjectItemName)
				{
					foreach(ProjectItem childProjectItem in projectItem.ProjectItems)
					{
						if(childProjectItem.Name == assemblyFileName)
						{
							return childProjectItem;
						}
					}
					break;
				}
			}
			return null;
		}
	}
}
