/*
 * Keeps the designer's CommandManager and a generated commands class in the current project in
 * step, in both directions. The class is found through an assembly-level CommandSourceAttribute
 * whose second argument names it. When that attribute is missing, CreateCommandsClass writes a new
 * file holding the attribute and an empty class. Reading commands compiles a saved copy of the
 * class file in a throwaway AppDomain, reads its static Command fields and returns serializable
 * CommandInfo records. ReflectChangesFromCode then adds or disposes registered commands to match,
 * and ReflectChangesToCode adds or removes fields to match the registered commands.
 */
#region Using Directives

using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.CodeDom.Compiler;
using System.CodeDom;

using EnvDTE;

#endregion

namespace Elegant.Ui
{
	internal static class CommandCodeDesignerHelper
	{
        /// <summary>
        /// Caption of every message box this helper shows.
        /// </summary>
        public static string CommandEditorTitle = "Commands Designer";

        // Keep it const, it might be used in the codes of an existing project
		private const string CommandsClassName = "ApplicationCommands";


		/// <summary>
		/// Returns null when there is no project or no usable CommandSourceAttribute value.
		/// Otherwise it searches the project's items for a class whose full name equals the value
		/// GetCommandsSource extracts.
		/// </summary>
		private static EnvDTE.CodeClass FindCommandsClass(EnvDTE.Project project)
		{
			if (project == null)
			{
				return null;
			}

			string classFullName = GetCommandsSource(project);
			if (string.IsNullOrEmpty(classFullName))
			{
				return null;
			}

			return DTEHelper.SearchForCodeElement(project.ProjectItems, EnvDTE.vsCMElement.vsCMElementClass, classFullName) as EnvDTE.CodeClass;
		}

		/// <summary>
		/// Reads the class name from the attribute's argument text. Example:
		/// "MyApp.ApplicationCommands", "MyApp.ApplicationCommands" loses its quote characters and
		/// spaces and becomes MyApp.ApplicationCommands,MyApp.ApplicationCommands, and the second
		/// comma-separated part is returned. A single argument is returned whole.
		/// </summary>
		private static string GetCommandsSource(EnvDTE.Project project)
		{
			if (project == null)
			{
				return null;
			}

            EnvDTE.CodeAttribute attr = DTEHelper.SearchForCodeElement(project.ProjectItems, vsCMElement.vsCMElementAttribute, typeof(CommandSourceAttribute).FullName) as EnvDTE.CodeAttribute;
			if (attr == null)
			{
				return null;
			}

			string attrVal = attr.Value;
			if (string.IsNullOrEmpty(attrVal))
			{
				return null;
			}

			// The first character of a generated literal for a space is the project language's
			// string delimiter, so quotes are removed without hard-coding them for each language.
			string quotedSpace = DTEHelper.GenerateLiteralString(project.DTE, " ");
			attrVal = attrVal.Replace(new string(quotedSpace[0], 1), "");
			attrVal = attrVal.Replace(new string(' ', 1), "");

			string[] valueParts = attrVal.Split(new char[] { ',' }); // parse the value
			if (valueParts.Length == 0)
			{
				return null;
			}
			if (valueParts.Length == 1)
			{
				return attrVal;
			}

			return valueParts[1];
		}
		
		#region Classes

		/// <summary>
		/// Serializable so the list built in the compilation AppDomain is copied back to the
		/// calling domain by value.
		/// </summary>
		[Serializable]
		public class CommandInfo
		{
			/// <summary>
			/// Command name as reported by the Command instance itself.
			/// </summary>
			public string Name;
			/// <summary>
			/// Name of the static field that holds the command; RemoveDeletedCommandsFromCode uses
			/// it to find the member to remove.
			/// </summary>
			public string VariableName;
		}

		#endregion

		#region Methods

		/// <summary>
		/// A null command list means reading failed and a message was already shown, so the manager
		/// is left untouched. An empty list unregisters every command. Otherwise the manager gains
		/// the commands present in code and disposes those that are not.
		/// </summary>
		public static void ReflectChangesFromCode(IServiceProvider serviceProvider)
		{
			if (serviceProvider == null)
			{
				throw new ArgumentNullException("serviceProvider");
			}

			Project project = DTEHelper.GetCurrentProject(DTEHelper.GetDTE(serviceProvider));
			if (project == null)
                return;

			CodeClass commandsClass = FindCommandsClass(project);
			if (commandsClass == null)
			{
				return;
			}

			List<CommandInfo> commandInfos = GetCommandsFromCode(commandsClass);
			if (commandInfos == null)
				return;
			if (commandInfos.Count == 0)
			{
				CommandManager.UnregisterAllCommands();
				return;
			}

			AddNewCommandsToCommandManager(commandInfos);
			RemoveDeletedCommandsFromCommandManager(commandInfos);
		}

		/// <summary>
		/// When no commands class exists, one is created and every registered command is written
		/// into it, because an empty info list makes each one count as new. Otherwise fields are
		/// added for registered commands missing from code and removed for commands no longer
		/// registered. A null list from a failed read stops the method here.
		/// </summary>
		public static void ReflectChangesToCode(IServiceProvider serviceProvider)
		{
			if (serviceProvider == null)
			{
				throw new ArgumentNullException("serviceProvider");
			}

			EnvDTE.Project project = DTEHelper.GetCurrentProject(DTEHelper.GetDTE(serviceProvider));
			if (project == null)
				return;

			CodeClass commandsClass = FindCommandsClass(project);
			if (commandsClass == null)
			{
				commandsClass = CreateCommandsClass(project);
				if (commandsClass != null)
				{
					AddNewCommandsToCode(commandsClass, new List<CommandInfo>());
				}
				return;
			}
			
			List<CommandInfo> commandInfos = GetCommandsFromCode(commandsClass);
			if (commandInfos == null)
				return;
			AddNewCommandsToCode(commandsClass, commandInfos);
			RemoveDeletedCommandsFromCode(commandsClass, commandInfos);
		}

		/// <summary>
		/// Creates an empty code file in the project folder and adds it to the project. It then
		/// builds the namespace, the class, the assembly attribute and a header comment through the
		/// code model.
		/// </summary>
		private static CodeClass CreateCommandsClass(Project project)
		{
			string filePath = null;

			string codeFileExtension = DTEHelper.GetCodeFileExtension(project.DTE);
			string projectPath = Path.GetDirectoryName(project.FileName) + "\\";
			
			// Probes ApplicationCommands, then ApplicationCommands1, ApplicationCommands2 and so
			// on. A name is rejected if the file exists on disk or a top-level project item has
			// that name. Example: with ApplicationCommands.cs already present and a .cs extension,
			// the loop ends after i = 1 and picks ApplicationCommands1.cs.
			int i = 0;
			bool ok = false;
			while (!ok)
			{
				ok = true;

				string fileName;
				if (i == 0)
				{
					fileName = CommandsClassName + codeFileExtension;
				}
				else
				{
					fileName = CommandsClassName + i.ToString() + codeFileExtension;
				}

				filePath = projectPath + fileName;

				if (!File.Exists(filePath))
				{
					foreach (EnvDTE.ProjectItem item in project.ProjectItems)
					{
						if (item.Name == fileName)
						{
							ok = false;
							break;
						}
					}
				}
				else
				{
					ok = false;
				}
				
				i++;
			}

			MessageBox.Show("The designer will create a file with the name \"" + filePath + "\"", CommandEditorTitle);
			
			// The zero-length file exists only so AddFromFile has something on disk to add. If
			// creation fails, the message is shown and the method continues.
			try
			{
				using (FileStream stream = new FileStream(filePath, FileMode.Create))
				{
					stream.Close();
				}
			}
			catch (Exception e)
			{
				MessageBox.Show("Cannot create a file with the name: " + filePath + "\nReason: " + e.Message, CommandEditorTitle);
			}

			EnvDTE.ProjectItem projectItem = project.ProjectItems.AddFromFile(filePath);
			if (projectItem == null)
			{
				throw new ApplicationException("Cannot add the file to the project.");
			}

			string defaultNamespaceName = DTEHelper.GetDefaultNameSpaceName(project);
			
			string classFullName;
			CodeClass cls;
			EditPoint point;
			// With a default namespace, the class goes inside it and the attribute is inserted at
			// the namespace's start. Otherwise the class sits at file level and the attribute goes
			// before it.
			if (!string.IsNullOrEmpty(defaultNamespaceName))
			{
				EnvDTE.CodeNamespace cns = projectItem.FileCodeModel.AddNamespace(defaultNamespaceName, 0);
				cls = cns.AddClass(CommandsClassName, 0, null, null, EnvDTE.vsCMAccess.vsCMAccessPublic);
				classFullName = defaultNamespaceName + "." + CommandsClassName;
				point = cns.StartPoint.CreateEditPoint();
			}
			else
			{
				cls = projectItem.FileCodeModel.AddClass(CommandsClassName, 0, null, null, EnvDTE.vsCMAccess.vsCMAccessPublic);
				classFullName = CommandsClassName;
				point = cls.StartPoint.CreateEditPoint();
			}

			if (cls != null)
			{
				if (point != null)
				{

					using (StringWriter stringWriter = new StringWriter())
					{
						using (CodeDomProvider provider = DTEHelper.GetCodeDomProvider(project.DTE))
						{
							CodeCompileUnit ccu = new CodeCompileUnit();
							// The attribute carries both the computed full name and the code
							// model's own FullName; GetCommandsSource later reads back the second
							// of these.
							ccu.AssemblyCustomAttributes.Add(new CodeAttributeDeclaration(typeof(CommandSourceAttribute).FullName,
							                                                               new CodeAttributeArgument(new CodePrimitiveExpression(classFullName)),
							                                                               new CodeAttributeArgument(new CodePrimitiveExpression(cls.FullName))));
						
							provider.GenerateCodeFromCompileUnit(ccu, stringWriter, new CodeGeneratorOptions());
						}

						point.Insert(stringWriter.ToString());
					}
				}

				string comment = " This class is required for commands suppport." + Environment.NewLine + " Do not modify this code inside the editor.";
				// The text is turned into the project language's comment syntax and then inserted
				// above the class.
				comment = DTEHelper.GenerateComment(project.DTE, comment) + Environment.NewLine;
				cls.StartPoint.CreateEditPoint().Insert(comment);
			}
			
			return cls;
		}

        /// <summary>
        /// Saves the class's document first when it has unsaved edits, so the copy compiled next
        /// matches the editor's text. The caller owns the returned temp file and must delete it.
        /// </summary>
        private static string CreateCommandsClassFileCopy(CodeClass commandsClass)
        {
            ProjectItem commandsClassFileItem = commandsClass.ProjectItem;

            string fullPath = (string)commandsClassFileItem.Properties.Item("FullPath").Value;
            if (!commandsClassFileItem.Saved)
            {
                commandsClassFileItem.Save(fullPath);
            }

            string tempFilePath = Path.GetTempFileName();
            File.Copy(fullPath, tempFilePath, true);

            return tempFilePath;
        }

        /// <summary>
        /// Derives from MarshalByRefObject so GetCommandsFromCode can create it inside the separate
        /// AppDomain and call it through a proxy. As a result, both the compile and the reflection
        /// over its output run in that domain.
        /// </summary>
        public class ApplicationCommandsCompilerClass : MarshalByRefObject
        {
            public List<CommandInfo> GetCommandInfos(CodeClass commandsClass)
            {
                if (commandsClass == null)
                {
                    return new List<CommandInfo>();
                }

                string fPath = CreateCommandsClassFileCopy(commandsClass);
                try
                {
                    using (CodeDomProvider provider = DTEHelper.GetCodeDomProvider(commandsClass.DTE))
                    {
                        // The only added reference is the assembly containing CommandManager, so
                        // the class file must compile with that and the provider's defaults.
                        CompilerParameters compilerParameters = new CompilerParameters(new string[] { typeof(CommandManager).Assembly.Location });
                        compilerParameters.GenerateInMemory = true;

                        // The compiled assembly is loaded into this domain; a failed compilation
                        // throws, and FillCommandInfoObjects finds it by scanning loaded
                        // assemblies for the attribute.
                        CompilerResults results = provider.CompileAssemblyFromFile(compilerParameters, fPath);
                        if (results.Errors.HasErrors)
                        {
                            throw new InvalidOperationException("The commands class cannot be compiled.");
                        }

                        return CommandCodeDesignerHelper.FillCommandInfoObjects();
                    }
                }
                finally
                {
                    // The temp copy is deleted whether compilation succeeds or throws.
                    File.Delete(fPath);
                }
            }
        }

		/// <summary>
		/// Compiles in a new AppDomain whose base directory is the Command assembly's folder, so
		/// that assembly resolves there. The domain is unloaded afterwards, discarding the compiled
		/// assembly with it. Any exception is shown in a message box and returned as null, which
		/// callers treat as a signal to change nothing.
		/// </summary>
		private static List<CommandInfo> GetCommandsFromCode(CodeClass commandsClass)
		{
            Type type = typeof(ApplicationCommandsCompilerClass);
			AppDomainSetup setup = new AppDomainSetup();
			setup.ConfigurationFile = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile;
			setup.ApplicationBase = Path.GetDirectoryName(typeof(Command).Assembly.Location);

			AppDomain domain = AppDomain.CreateDomain("ApplicationCommandsDomain", null, setup); // new domain for compiling the commands class
			try
			{
                ApplicationCommandsCompilerClass container = (ApplicationCommandsCompilerClass)domain.CreateInstanceAndUnwrap(type.Assembly.FullName, type.FullName);
				return container.GetCommandInfos(commandsClass);
			}
			catch (Exception e)
			{
				MessageBox.Show("An error occured when loading the designer: " + e.Message, CommandEditorTitle);
				return null;
			}
			finally
			{
				AppDomain.Unload(domain);
			}
		}

		/// <summary>
		/// Runs inside the compilation domain. The first loaded assembly carrying
		/// CommandSourceAttribute supplies the type name. If no such assembly is found, or the type
		/// has no public fields, the result is empty.
		/// </summary>
		private static List<CommandInfo> FillCommandInfoObjects()
		{
			Type type = null;
			// we need the name of the commands source class
			foreach (Assembly assembly in AppDomain.CurrentDomain.GetAssemblies())
			{
				if (assembly.IsDefined(typeof(CommandSourceAttribute), false))
				{
					CommandSourceAttribute attr = (CommandSourceAttribute)Attribute.GetCustomAttribute(assembly, typeof(CommandSourceAttribute), false);
					type = assembly.GetType(attr.SourceType);
					break;
				}
			}
			if (type == null)
			{
				return new List<CommandInfo>();
			}
			FieldInfo[] fields = type.GetFields();
			if (fields.Length == 0)
			{
				return new List<CommandInfo>();
			}

			List<CommandInfo> infos = new List<CommandInfo>();

			// Only fields of type Command count. Reading them with a null target gets static
			// values and runs the compiled class's initializers; null fields are skipped. Example:
			// a field Save initialized to new Command("SaveCmd") yields Name SaveCmd and
			// VariableName Save.
			foreach (FieldInfo member in fields)
			{
				if (member.FieldType == typeof(Command))
				{
                    Command command = (Command)member.GetValue(null);
                    if (command != null)
                    {
                        CommandInfo info = new CommandInfo();
                        info.Name = command.Name;
                        info.VariableName = member.Name;
                        infos.Add(info);
                    }
				}
			}

			return infos;
		}

		/// <summary>
		/// Constructs a Command for each name the manager cannot find; names already registered are
		/// left alone. The new instance is not stored here.
		/// </summary>
		private static void AddNewCommandsToCommandManager(IEnumerable<CommandInfo> commandInfos)
		{
			foreach (CommandInfo info in commandInfos)
			{
				if (CommandManager.FindCommandByName(info.Name) == null)
				{
					new Command(info.Name);
				}
			}
		}

        /// <summary>
        /// List.Find takes a one-argument predicate, so the name to match travels through the
        /// static CommandName field. Callers must assign it before each Find. A null name or a null
        /// entry never matches.
        /// </summary>
        private static class CommandInfoPredicate
        {
            public static string CommandName;

            public static bool Compare(CommandInfo value)
            {
                if (CommandName == null || value == null)
                    return false;

                return CommandName == value.Name;
            }
        }

		/// <summary>
		/// Iterates a copied array instead of CommandManager.Commands, so disposing commands inside
		/// the loop does not enumerate the live collection. Each command whose name has no matching
		/// info is disposed.
		/// </summary>
		private static void RemoveDeletedCommandsFromCommandManager(List<CommandInfo> commandInfos)
		{
			Predicate<CommandInfo> commandInfoPredicate = CommandInfoPredicate.Compare;
			Command[] commands = new Command[CommandManager.Commands.Count];
			CommandManager.Commands.CopyTo(commands, 0);

			foreach (Command command in commands)
			{
				CommandInfoPredicate.CommandName = command.Name;
				if (commandInfos.Find(commandInfoPredicate) == null)
				{
					command.Dispose();
				}
			}
		}


		/// <summary>
		/// For every registered command without a same-named info, this appends a public field
		/// named after the command; position -1 is the end of the class. The field is made static,
		/// and its initializer is new Command(name) as rendered by the project's CodeDOM provider.
		/// The command name becomes the field name as is.
		/// </summary>
		private static void AddNewCommandsToCode(CodeClass commandsClass, List<CommandInfo> infos)
		{
			Predicate<CommandInfo> commandInfoPredicate = CommandInfoPredicate.Compare;
			foreach (Command c in CommandManager.Commands)
			{
				CommandInfoPredicate.CommandName = c.Name;
				if (infos.Find(commandInfoPredicate) == null)
				{
					CodeVariable item = commandsClass.AddVariable(c.Name, typeof(Command).FullName, -1, EnvDTE.vsCMAccess.vsCMAccessPublic, null);
					if (item != null)
					{
                        using (StringWriter stringWriter = new StringWriter())
                        {
                            CodeObjectCreateExpression codeExpression = new CodeObjectCreateExpression(typeof(Command),
                                                                                                       new CodePrimitiveExpression(c.Name));
                            using (CodeDomProvider provider = DTEHelper.GetCodeDomProvider(commandsClass.DTE))
                            {
                                provider.GenerateCodeFromExpression(codeExpression, stringWriter, new CodeGeneratorOptions());

                                item.IsShared = true;
                                item.InitExpression = stringWriter.ToString();
                            }
                        }

                        // Marks the field with SuppressMessage for rule CA2211 in the
                        // Microsoft.Usage category, both passed as literals generated for the
                        // project language.
                        item.AddAttribute(typeof(System.Diagnostics.CodeAnalysis.SuppressMessageAttribute).FullName,
                                          DTEHelper.GenerateLiteralString(commandsClass.DTE, "Microsoft.Usage") + ", " + DTEHelper.GenerateLiteralString(commandsClass.DTE,"CA2211:NonConstantFieldsShouldNotBeVisible"), null);
					}
				}
			}
		}

        /// <summary>
        /// Removes the field of each info whose command is no longer registered, looking it up by
        /// VariableName. A failure on one field does not stop the rest, and a single message
        /// reports that some failed.
        /// </summary>
        private static void RemoveDeletedCommandsFromCode(CodeClass commandsClass, IEnumerable<CommandInfo> infos)
		{
			bool isError = false;
			foreach (CommandInfo item in infos)
			{
				if (CommandManager.FindCommandByName(item.Name) == null)
				{
					try
					{
						commandsClass.RemoveMember(commandsClass.Members.Item(item.VariableName));
						
					}
					catch (Exception)
					{
						isError = true;
					}
				}
			}

			if (isError)
			{
				MessageBox.Show("Errors occured when trying to apply the changes made.", CommandEditorTitle);
			}
		}

		#endregion
	}
}
