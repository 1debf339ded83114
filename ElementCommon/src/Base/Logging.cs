// The project's own Base.Std.Logging library (missing from the first commit): the history and level models
// import it, but call none of its members, so the namespace is all that is needed here.
namespace Base.Std.Logging
{
}
