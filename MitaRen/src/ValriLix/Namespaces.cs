// The project's files import these two ValriLix namespaces (using ValriLix.CadStructures,
// using ValriLix.DataBack) but use none of their members, so they are declared here empty.
namespace ValriLix.CadStructures { }
namespace ValriLix.DataBack { }
