using System;
using System.CodeDom.Compiler;
using System.IO;
using EnvDTE;
using CodeDomProvider = System.CodeDom.Compiler.CodeDomProvider;

namespace Elegant.Ui
{
    /// <summary>
    /// Provides simplified access to <see cref="DTE" />.
    /// </summary>
    internal static class DTEHelper
    {
        /// <summary>
        /// Gets an instance of the <see cref="DTE" /> interface for the specified service provider.
        /// </summary>
        /// <param name="serviceProvider">The service provider.</param>
        /// <returns>
        /// Instance of the <see cref="DTE" /> interface if it can be accessed; otherwise, <b>null</b>.
        /// </returns>
        public static DTE GetDTE(IServiceProvider serviceProvider)
        {
            if (serviceProvider == null)
            {
                throw new ArgumentNullException("serviceProvider");
            }

            // Returns null when the provider does not offer DTE.
            return (DTE)serviceProvider.GetService(typeof(DTE));
        }

        /// <summary>
        /// Gets current project for the specified <see cref="DTE" /> instance.
        /// </summary>
        /// <param name="dte">Instance of <see cref="DTE" />.</param>
        /// <returns>
        /// Instance of the <see cref="Project" /> interface or <b>null</b> if there's no current project.
        /// </returns>
        public static Project GetCurrentProject(DTE dte)
        {
            if (dte == null)
            {
                throw new ArgumentNullException("dte");
            }

            // Try to get project from the currently active document.
            if (dte.ActiveDocument != null)
            {
                // The active document takes priority, even when a different project is selected in
                // the solution.
                return dte.ActiveDocument.ProjectItem.ContainingProject;
            }

            // Try to get project from the currently selected editor item.
            object[] projects = dte.ActiveSolutionProjects as object[];
            // ActiveSolutionProjects is read with "as", so a value that is not an object array
            // counts as no project.
            if (projects == null || projects.Length == 0)
            {
                return null;
            }

            // When several projects are selected, only the first is used. An entry that is not a
            // Project gives null.
            return projects[0] as Project;
        }

        /// <summary>
        /// Gets default namespace name for the specified project.
        /// </summary>
        /// <param name="project">Project.</param>
        /// <returns>Default namespace name if one is specified; otherwise, <b>null</b>.</returns>
        public static string GetDefaultNameSpaceName(Project project)
        {
            if (project == null)
            {
                throw new ArgumentNullException("project");
            }

            // Any failure while reading the property is reported as null, including a project type
            // that has no "DefaultNamespace" entry.
            try
            {
                return project.Properties.Item("DefaultNamespace").Value as string;
            }
            catch (Exception)
            {
                // Default namespace is not specified.
                return null;
            }
        }

        /// <summary>
        /// Gets code file extension that corresponds to the current project language.
        /// </summary>
        /// <param name="dte">Instance of <see cref="DTE" />.</param>
        /// <returns>Code file extension that corresponds to the current project language, including the dot character.</returns>
        public static string GetCodeFileExtension(DTE dte)
        {
            if (dte == null)
            {
                throw new ArgumentNullException("dte");
            }

            // Stays null when there is no current project, and GetCodeDomProvider treats that as
            // "no provider".
            string codeExtension = null;
            Project project = GetCurrentProject(dte);
            if (project != null)
            {
                // Get Guid of current project type.
                string projectKind = project.Kind;

                // Kinds are compared as exact, case-sensitive strings, so a GUID differing only in
                // letter case falls through to the exception.
                if (projectKind == "{FAE04EC0-301F-11D3-BF4B-00C04F79EFBC}")
                {
                    // C# project
                    codeExtension = ".cs";
                }
                else if (projectKind == "{F184B08F-C81C-45F6-A57F-5ABD9991F28F}")
                {
                    // VisualBasic project
                    codeExtension = ".vb";
                }
                else
                {
                    // Any language other than C# or Visual Basic throws instead of returning null,
                    // so callers cannot confuse it with "no project".
                    throw new NotSupportedException(string.Format("The project type {0} is not supported", projectKind));
                }
            }

            return codeExtension;
        }

        /// <summary>
        /// Gets <see cref="CodeDomProvider" /> that corresponds to the current project language.
        /// </summary>
        /// <param name="dte">Instance of <see cref="DTE" />.</param>
        /// <returns>
        /// Instance of <see cref="CodeDomProvider" /> that corresponds to the current project language
        /// or <b>null</b> if there's no current project.
        /// </returns>
        public static CodeDomProvider GetCodeDomProvider(DTE dte)
        {
            if (dte == null)
            {
                throw new ArgumentNullException("dte");
            }

            string codeFileExtension = GetCodeFileExtension(dte);
            if (codeFileExtension == null)
            {
                return null;
            }

            // Maps ".cs" or ".vb" to the language name registered in configuration. Both calls
            // throw if no provider is registered for it.
            string language = CodeDomProvider.GetLanguageFromExtension(codeFileExtension);
            return CodeDomProvider.CreateProvider(language);
        }

        /// <summary>
        /// Searches for code element across all code files in the specified project.
        /// </summary>
        /// <param name="projectItems">Project items.</param>
        /// <param name="elementType">Type of code element.</param>
        /// <param name="fullName">Full name of code element.</param>
        /// <returns>
        /// Instance of <see cref="CodeElement" /> that represents code element,
        /// otherwise, <b>null</b> if no such code element was found.
        /// </returns>
        public static CodeElement SearchForCodeElement(ProjectItems projectItems, vsCMElement elementType, string fullName)
        {
            // Depth-first: each item's own code model is searched before its nested items, and the
            // first match in enumeration order wins.
            if (projectItems == null || string.IsNullOrEmpty(fullName))
            {
                return null;
            }

            foreach (ProjectItem projectItem in projectItems)
            {
                FileCodeModel fileCodeModel = projectItem.FileCodeModel;
                if (fileCodeModel != null)
                {
                    CodeElement result = SearchForCodeElement(
                        fileCodeModel.CodeElements,
                        elementType,
                        fullName);

                    if (result != null)
                    {
                        return result;
                    }
                }

                // Nested items cover folders and files placed under other items, which have no
                // code model of their own at this level.
                CodeElement subItemsResult = SearchForCodeElement(
                    projectItem.ProjectItems,
                    elementType,
                    fullName);

                if (subItemsResult != null)
                {
                    return subItemsResult;
                }
            }

            return null;
        }

        /// <summary>
        /// Searches for code element inside of the specified element code elements.
        /// </summary>
        /// <param name="codeElements">Code elements to search in.</param>
        /// <param name="elementType">Type of code element.</param>
        /// <param name="fullName">Full name of code element.</param>
        /// <returns>
        /// Instance of <see cref="CodeElement" /> that represents code element,
        /// otherwise, <b>null</b> if no such code element was found.
        /// </returns>
        public static CodeElement SearchForCodeElement(CodeElements codeElements, vsCMElement elementType, string fullName)
        {
            if (codeElements == null || string.IsNullOrEmpty(fullName))
            {
                return null;
            }

            foreach (CodeElement codeElement in codeElements)
            {
                // Reading Kind, FullName or Children can throw for some elements. Such an element
                // and its subtree are skipped, and the search goes on.
                try
                {
                    // Kind and full name must both match. An element of another kind with the same
                    // name is passed over, but its children are still searched.
                    if (codeElement.Kind == elementType && codeElement.FullName == fullName)
                    {
                        return codeElement;
                    }

                    CodeElement result = SearchForCodeElement(
                        codeElement.Children,
                        elementType,
                        fullName);

                    if (result != null)
                    {
                        return result;
                    }
                }
                catch (Exception)
                {
                    // Ignore all exceptions.
                    continue;
                }
            }

            return null;
        }

        /// <summary>
        /// Indicates whether the specified string is valid identifier.
        /// </summary>
        /// <param name="dte">Instance of <see cref="DTE" />.</param>
        /// <param name="identifier">Identifier.</param>
        /// <returns><b>True</b> if the string is a valid identifier; otherwise, <b>false</b>.</returns>
        public static bool IsValidIdentifier(DTE dte, string identifier)
        {
            if (dte == null)
            {
                throw new ArgumentNullException("dte");
            }

            // A new provider is created and disposed on every call, so nothing is shared between
            // calls.
            using (CodeDomProvider codeDomProvider = GetCodeDomProvider(dte))
            {
                return codeDomProvider.IsValidIdentifier(identifier);
            }
        }

        /// <summary>
        /// Generates comment for the specified text.
        /// </summary>
        /// <param name="dte">Instance of <see cref="DTE" />.</param>
        /// <param name="commentText">Comment text.</param>
        /// <returns>Comment for the specified text.</returns>
        public static string GenerateComment(DTE dte, string commentText)
        {
            if (dte == null)
            {
                throw new ArgumentNullException("dte");
            }

            using (CodeDomProvider codeDomProvider = GetCodeDomProvider(dte))
            {
                using (StringWriter sw = new StringWriter())
                {
                    // Output uses the project's comment syntax, for example "// text" in C# and "'
                    // text" in Visual Basic.
                    codeDomProvider.GenerateCodeFromStatement(
                        new System.CodeDom.CodeCommentStatement(new System.CodeDom.CodeComment(commentText)),
                        sw,
                        new CodeGeneratorOptions());

                    return sw.ToString();
                }
            }
        }

        /// <summary>
        /// Generates literal string expression for the specified text.
        /// </summary>
        /// <param name="dte">Instance of <see cref="DTE" />.</param>
        /// <param name="text">Text.</param>
        /// <returns>Literal string expression for the specified text.</returns>
        public static string GenerateLiteralString(DTE dte, string text)
        {
            if (dte == null)
            {
                throw new ArgumentNullException("dte");
            }

            using (CodeDomProvider codeDomProvider = GetCodeDomProvider(dte))
            {
                using (StringWriter sw = new StringWriter())
                {
                    // Quotes and escapes the text per language: a"b becomes "a\"b" in C# and
                    // "a""b" in Visual Basic.
                    codeDomProvider.GenerateCodeFromExpression(
                        new System.CodeDom.CodePrimitiveExpression(text),
                        sw,
                        new CodeGeneratorOptions());

                    return sw.ToString();
                }
            }
        }
    }
}
