/*
 * Synchronizes commands by reading text instead of compiling. The commands class is found by the
 * fixed name ApplicationCommands among the active project's top-level code elements. Command names
 * are read by parsing each Command field's initializer string. ReflectChangesFromCode clears the
 * CommandManager and re-registers what the code declares. ReflectChangesToCode creates the class
 * file when needed and adds or removes static Command fields to match the registered commands.
 * Further methods read event subscriptions from the class's static constructor body, pairing each
 * command and event with a static handler whose parameters fit that event.
 */
#region Using Directives

using System;
using System.Collections.Generic;
using System.CodeDom;
using System.IO;
using System.CodeDom.Compiler;

using EnvDTE;

#endregion

namespace Elegant.Ui
{
	internal static class CommandCodeSerializationHelper
	{
		// keep it const, it might be used in the codes of an existing project
		private const string CommandsClassName = "ApplicationCommands";

		
		/// <summary>
		/// Any exception along this chain, including having no active document or no top-level
		/// element of that name, yields null.
		/// </summary>
		private static CodeClass FindCommandsClass(_DTE dte)
		{
			try
			{
				return dte.ActiveDocument.ProjectItem.ContainingProject.CodeModel.CodeElements.Item(CommandsClassName) as CodeClass;
			}
			catch(Exception)
			{
				return null;
			}
		}

		/// <summary>
		/// Casts the service straight to _DTE; when no such service is registered, this gives null.
		/// </summary>
		private static _DTE GetDTE(IServiceProvider serviceProvider)
		{
			return (_DTE)serviceProvider.GetService(typeof(_DTE));
		}

		#region Classes

		/// <summary>
		/// CodeElement is the field's code-model element, kept so RemoveDeletedCommandsFromCode can
		/// remove it directly.
		/// </summary>
		private class CommandInfo
		{
			public string Name;
			public CodeElement CodeElement;
		}

		/// <summary>
		/// Links a parsed command to the event it subscribes to and the static handler method found
		/// for it.
		/// </summary>
		private class CommandEventHandler
		{
			public CommandInfo Command;
			public CommandEvent Event;
			public CodeFunction Function;
		}

		/// <summary>
		/// Member names must match the event names used in code, because Enum.Parse maps the text
		/// before += onto them.
		/// </summary>
		private enum CommandEvent
		{
			Executed,
			DataChanged
		}

		#endregion

		
		
		/// <summary>
		/// Every command is unregistered first. After this call the manager holds only the commands
		/// declared in code, or none when the class is not found.
		/// </summary>
		public static void ReflectChangesFromCode(IServiceProvider serviceProvider)
		{
			_DTE dte = GetDTE(serviceProvider);

			CommandManager.UnregisterAllCommands();

			CodeClass commandsClass = FindCommandsClass(dte);
			if (commandsClass == null)
			{
				return;
			}

			List<CommandInfo> commands = GetAllCommandsFromCode(commandsClass);

			AddNewCommandsToCommandManager(commands);
			RemoveDeletedCommandsFromCommandManager(commands);
		}

		/// <summary>
		/// A newly created class receives a field for every registered command. An existing class
		/// gains fields for new commands and loses fields for commands no longer registered.
		/// </summary>
		public static void ReflectChangesToCode(IServiceProvider serviceProvider)
		{
			_DTE dte = GetDTE(serviceProvider);

			CodeClass commandsClass = FindCommandsClass(dte);
			if (commandsClass == null)
			{
				commandsClass = CreateCommandsClass(dte);
				if (commandsClass != null)
				{
					AddNewCommandsToCode(commandsClass, new List<CommandInfo>());
				}
				return;
			}
			
			List<CommandInfo> commands = GetAllCommandsFromCode(commandsClass);

			AddNewCommandsToCode(commandsClass, commands);
			RemoveDeletedCommandsFromCode(commandsClass, commands);	
		}

		/// <summary>
		/// Uses the active document's project and a fixed .cs extension. It probes
		/// ApplicationCommands.cs, ApplicationCommands1.cs and so on until neither the disk nor the
		/// top-level project items have that name. The class is added at file level, with no
		/// namespace and no attribute.
		/// </summary>
		private static CodeClass CreateCommandsClass(_DTE dte)
		{
			Project project = dte.ActiveDocument.ProjectItem.ContainingProject;
			string filePath = null;

			string projectPath = Path.GetDirectoryName(project.FileName) + "\\";
			
			int i = 0;
			bool ok = false;
			while (!ok)
			{
				ok = true;

				string fileName;
				if (i == 0)
				{
					fileName = CommandsClassName + ".cs";
				}
				else
				{
					fileName = CommandsClassName + i.ToString() + ".cs";
				}

				filePath = projectPath + fileName;

				if (!File.Exists(filePath))
				{
					// Entries in the collection that are not ProjectItems are skipped.
					foreach (object o in project.ProjectItems)
					{
						ProjectItem item = o as ProjectItem;
						if (item != null)
						{
							if (item.Name == fileName)
							{
								ok = false;
								break;
							}
						}
					}
				}
				else
				{
					ok = false;
				}
				i++;
			}

			MessageBox.Show("The designer will create a file with the name \"" + filePath + "\"");
			
			try
			{
				using (FileStream stream = new FileStream(filePath, FileMode.Create))
				{
					stream.Close();
				}
			}
			catch (Exception e)
			{
				MessageBox.Show("Cannot create a file with the name: " + filePath + "\nReason: " + e.Message);
			}

			ProjectItem projectItem = project.ProjectItems.AddFromFile(filePath);
			if (projectItem == null)
			{
				throw new ApplicationException("Cannot add the file to the project.");
			}
			return projectItem.FileCodeModel.AddClass(CommandsClassName, 0, null, null, EnvDTE.vsCMAccess.vsCMAccessPublic);
		}

		private static void AddNewCommandsToCommandManager(List<CommandInfo> infos)
		{
			foreach (CommandInfo info in infos)
			{
				if (CommandManager.FindCommandByName(info.Name) == null)
				{
					new Command(info.Name);
				}
			}
		}

		private static void RemoveDeletedCommandsFromCommandManager(List<CommandInfo> infos)
		{
			Predicate<CommandInfo> commandInfoPredicate = CommandPredicate.Compare;
			Command[] commands = new Command[CommandManager.Commands.Count];
			CommandManager.Commands.CopyTo(commands, 0);

			foreach (Command command in commands)
			{
				CommandPredicate.CommandName = command.Name;
				if (infos.Find(commandInfoPredicate) == null)
				{
					command.Dispose();
				}
			}
		}

		private static void AddNewCommandsToCode(CodeClass commandsClass, List<CommandInfo> infos)
		{
			Predicate<CommandInfo> commandInfoPredicate = CommandPredicate.Compare;
			foreach (Command c in CommandManager.Commands)
			{
				CommandPredicate.CommandName = c.Name;
				if (infos.Find(commandInfoPredicate) == null)
				{
					// Inserts the field at position 0, the start of the class. The initializer is
					// written as C# text built directly from the name, for example new
					// Elegant.Ui.Command("Save") for a command named Save.
					CodeVariable item = commandsClass.AddVariable(c.Name, "Elegant.Ui.Command", 0, EnvDTE.vsCMAccess.vsCMAccessPublic, null);
					if (item != null)
					{
						item.IsShared = true;
						item.InitExpression = "new Elegant.Ui.Command(\"" + c.Name + "\")";
					}
				}
			}
		}

		/// <summary>
		/// Each info whose name the manager no longer knows has its stored code element removed.
		/// </summary>
		private static void RemoveDeletedCommandsFromCode(CodeClass commandsClass, List<CommandInfo> infos)
		{
			foreach (CommandInfo info in infos)
			{
				if (CommandManager.FindCommandByName(info.Name) == null)
				{
					commandsClass.RemoveMember(info.CodeElement);
				}
			}
		}

		/// <summary>
		/// Carries the name to match into List.Find through a static field; assign CommandName
		/// before each Find call.
		/// </summary>
		private static class CommandPredicate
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
		/// Any child variable whose type's full name contains Command's full name counts as a
		/// command. Its name is the text between the first two double quotes of its initializer.
		/// Example: new Elegant.Ui.Command("Save") gives Save; an initializer without two quotes
		/// throws ApplicationException.
		/// </summary>
		private static List<CommandInfo> GetAllCommandsFromCode(CodeClass codeClass)
		{
			List<CommandInfo> infos = new List<CommandInfo>();
			foreach (CodeElement item in codeClass.Children)
			{
				CodeVariable variable = item as CodeVariable;
				if (variable != null && variable.Type.AsFullName.Contains(typeof(Command).FullName))
				{
					string expr = (string)variable.InitExpression;
					int index = expr.IndexOf('"');
					if (index == -1)
					{
						throw new ApplicationException();
					}

					int index2 = expr.IndexOf('"', index + 1);
					if (index2 == -1)
					{
						throw new ApplicationException();
					}

					string commandName = expr.Substring(index + 1, index2 - index - 1);

					CommandInfo info = new CommandInfo();
					info.Name = commandName;
					info.CodeElement = item;

					infos.Add(info);
				}
			}
			return infos;
		}

		/// <summary>
		/// Adds a constructor named after the class, marks it static and sets its comment. Throws
		/// if the code model returns no function.
		/// </summary>
		private static CodeFunction CreateStaticConstructor(CodeClass cls)
		{
			CodeFunction func = cls.AddFunction(cls.Name, EnvDTE.vsCMFunction.vsCMFunctionConstructor, null, null, EnvDTE.vsCMAccess.vsCMAccessDefault, null);
			if (func == null)
			{
				throw new ApplicationException("Failed to create a static constructor for the class " + cls.FullName);
			}
			func.IsShared = true;

			func.Comment = "Required method for commands support." + Environment.NewLine
				+ "Do not modify this method inside the editor";
			return func;
		}

		/// <summary>
		/// Subscriptions are read from the first static member function named like the class. If
		/// there is none, the result is empty.
		/// </summary>
		private static List<CommandEventHandler> GetAllSubscribersFromCode(CodeClass commandsClass)
		{
			CodeFunction func = null;

			// find the static constructor - the list of event handlers should be inside it
			foreach (object obj in commandsClass.Members)
			{
				CodeFunction currFunc = obj as CodeFunction;
				if (currFunc != null && currFunc.IsShared && currFunc.Name == commandsClass.Name)
				{
					func = currFunc;
					break;
				}
			}
			if (func == null)
			{
				return GetSubscribersFromString(commandsClass, null);
			}

			// find the function text and extract the list of the event handlers from it
			TextPoint startPoint = func.GetStartPoint(vsCMPart.vsCMPartBody);
			TextPoint endPoint = func.GetEndPoint(vsCMPart.vsCMPartBody);
			EditPoint startEditPoint = startPoint.CreateEditPoint();
			string text = startEditPoint.GetText(endPoint);
			return GetSubscribersFromString(commandsClass, text);
		}

		/// <summary>
		/// Parses statements of the form Command.Event += new Handler(Class.Method). Example:
		/// Save.Executed += new SomeHandler(Handlers.OnSave); becomes
		/// Save.Executed+=newSomeHandler(Handlers.OnSave) once whitespace is stripped. That gives
		/// command Save, event Executed, class Handlers and method OnSave. Any statement that fails
		/// a step is skipped silently.
		/// </summary>
		private static List<CommandEventHandler> GetSubscribersFromString(CodeClass commandsClass, string text)
		{
			List<CommandEventHandler> eventHandlers = new List<CommandEventHandler>();

			if (string.IsNullOrEmpty(text))
			{
				return eventHandlers;
			}

			// now we should have the list of command variables
			List<CommandInfo> commands = GetAllCommandsFromCode(commandsClass);
			// Without command fields no statement can match, so parsing stops early.
			if (commands.Count == 0)
			{
				return eventHandlers;
			}

			// format the text to remove line breaks, tabs and spaces
			text = text.Replace(Environment.NewLine, "");
			text = text.Replace("\t", "");
			text = text.Replace(" ", "");

			Predicate<CommandInfo> commandInfoPredicate = CommandPredicate.Compare;

			// Splitting on ';' yields one chunk per statement. The text before a chunk's first '.'
			// must name a known command field.
			string[] commandsData = text.Split(new char[] { ';' });
			foreach (string commandData in commandsData)
			{
				int index = 0;
				
				int index2 = commandData.IndexOf('.');
				if (index2 == -1)
				{
					continue;
				}
				string commandName = commandData.Substring(index, index2);
				if (string.IsNullOrEmpty(commandName))
				{
					continue;
				}

				CommandPredicate.CommandName = commandName;
				CommandInfo command = commands.Find(commandInfoPredicate);
				if (command == null)
				{
					continue;
				}

				index = index2 + 1;
				// The event name runs from after the first '.' up to the first '+', which begins
				// +=.
				index2 = commandData.IndexOf('+');
				if (index2 == -1)
				{
					continue;
				}
				string subscribeStr = commandData.Substring(index, index2 - index);
				if (string.IsNullOrEmpty(subscribeStr))
				{
					continue;
				}

				CommandEvent subscribeType;
				try
				{
					subscribeType = (CommandEvent)Enum.Parse(typeof(CommandEvent), subscribeStr);
				}
				catch (Exception)
				{
					continue;
				}

				// The handler reference is the text between the first '(' and the first ')'; a
				// chunk with no ')' is skipped.
				index = commandData.IndexOf('(') + 1;
				index2 = commandData.IndexOf(')');
				if (index2 < index)
				{
					continue;
				}
				string handler = commandData.Substring(index, index2 - index);
				if (string.IsNullOrEmpty(handler))
				{
					continue;
				}

				// The last '.' separates the class part from the method name, so
				// Ns.Handlers.OnSave gives class Ns.Handlers and method OnSave.
				index2 = handler.LastIndexOf('.');
				if (index2 == -1)
				{
					continue;
				}

				string className = handler.Substring(0, index2);
				if (string.IsNullOrEmpty(className))
				{
					continue;
				}

				index2++;
				string methodName = handler.Substring(index2, handler.Length - index2);
				if (string.IsNullOrEmpty(methodName))
				{
					continue;
				}

				CodeClass hdrClass;
				try
				{
					// The class is looked up among the top-level elements of the commands class's
					// own file; a lookup that throws skips the chunk.
					hdrClass = commandsClass.ProjectItem.FileCodeModel.CodeElements.Item(className) as CodeClass;
				}
				catch (Exception)
				{
					continue;
				}

				CodeFunction hdrFunc = null;
				// Picks the first member of the class named methodName that fits the event
				// signature.
				foreach (object o in hdrClass.Members)
				{
					CodeFunction mtd = o as CodeFunction;
					if (mtd != null && mtd.Name == methodName)
					{
						if (IsMethodValidForCommandEventHandling(subscribeType, mtd))
						{
							hdrFunc = mtd;
							break;
						}
					}
				}

				if (hdrFunc == null)
				{
					continue;
				}

				CommandEventHandler h = new CommandEventHandler();
				h.Event = subscribeType;
				h.Command = command;
				h.Function = hdrFunc;

				eventHandlers.Add(h);
			}

			return eventHandlers;
		}

		/// <summary>
		/// EnvDTE collections are 1-based, so Item(1) and Item(2) are the first and second
		/// parameters. A handler must be static and take object first. Its second parameter must be
		/// CommandEventArgs for Executed or CommandDataEventArgs for DataChanged, compared by exact
		/// full type name.
		/// </summary>
		private static bool IsMethodValidForCommandEventHandling(CommandEvent commandEvent, CodeFunction function)
		{
			if (!function.IsShared)
			{
				return false;
			}

			if (function.Parameters.Count != 2)
			{
				return false;
			}

			if (string.Compare((function.Parameters.Item(1) as CodeParameter).Type.AsFullName, typeof(object).FullName) != 0)
			{
				return false;
			}

			string type = commandEvent == CommandEvent.Executed ? typeof(CommandEventArgs).FullName : typeof(CommandDataEventArgs).FullName;
			if (string.Compare((function.Parameters.Item(2) as CodeParameter).Type.AsFullName, type) != 0)
			{
				return false;
			}

			return true;
		}

	}
}
